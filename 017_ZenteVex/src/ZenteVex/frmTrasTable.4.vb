' Recomputes which transfer and save buttons, file grids and split panels of the frmTrasTable
' control are shown and enabled. The inputs are DeviceGridHelper.PendingShortValue and
' PendingByteValue, the MemoryMap table in ProgrammingConstants.SharedDataSet, the dongle command
' flags and StartupModule.EcuComServerPresent. UpdateTransferView first clears the three shared
' option flags and records the path in indirizzo into the saved path history. It then walks the
' binary list, the main calibration list and the setup calibration list in that order, each time
' looking up the selected file's extension as an ID in MemoryMap, whose ToDeviceVia and SRecord
' columns decide buttons and option flags. The grids' Tag values keep the remembered selected file
' name between calls, and ListaDestTab with _destinationTabNames is filled from the upload rows
' only while it is empty.
Imports DeviceGridUtilities
Imports DeviceProgramming
Imports CalneZa
Imports PriteVia

Namespace ZenteVex
    Partial Public Class frmTrasTable
        Inherits UserControl

        ''' <summary>
        ''' Rebuilds the panel state once per call; when e is True it also trims ListaDevice's
        ''' selection to a single row. The _isInitialized flag guards the whole body, so a call made
        ''' while an update is already running does nothing; the flag is cleared at the end and
        ''' again in the Catch.
        ''' </summary>
        Private Sub UpdateTransferView(ByVal e As Boolean)
            ' firmwareSelected has no initializer, so it is False unless set from IsIdInMemoryMap
            ' on the path where a binary is remembered in ListaBin.Tag; it then decides between
            ' the separate and the combined calibration send layouts.
            Dim firmwareSelected As Boolean
            Dim e1 As Integer
            Dim tmpTab As DataTable
            ' inhibitRefresh is never changed, so the comparison with et5 further down passes
            ' whenever et5 is True.
            Dim inhibitRefresh As Boolean = True
            If Not _isInitialized Then
                _isInitialized = True
                Try

                ' All three shared option flags start False on each update and are set True below
                ' only when a matching MemoryMap row allows it, so a True left from a previous
                ' selection can't survive.
                ProgrammingConstants.IsEnabledOptionOne = False
                ProgrammingConstants.IsEnabledOptionTwo = False
                ProgrammingConstants.IsEnabledOptionThree = False

                ' Panel1 is collapsed exactly when PendingShortValue is 0, the same mode that
                ' takes the short branch below.
                MainContainer.Panel1Collapsed = (DeviceGridHelper.PendingShortValue = 0)

                UpdateSelectedBinInfo()

                ' Both calibration grids go through SelectSingleRow before their Tag values and
                ' selected rows are read further down.
                SelectSingleRow(MainCalibrationList)
                SelectSingleRow(SetupCalibrationList)

                ProgrammingConstants.ClearSettings(_dataFolder, "Device")

                ' The text in indirizzo is saved as the Directory setting and then merged into the
                ' history kept under DirectoryH: AddPathToHistory builds the new list from the
                ' stored history and this path, JoinPathHistory turns it into the string written
                ' back, and the same list refills indirizzo.
                Dim oldPath As String = indirizzo.Text
                StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _dataFolder, "Directory", oldPath, False, False)
                Dim oldPathHidden As String = StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _dataFolder, "DirectoryH", False)
                Dim newPathH As List(Of String) = ConnectionServices.ConnectionManager.AddPathToHistory(oldPathHidden, oldPath)
                Dim newPathHidden As String = ConnectionServices.ConnectionManager.JoinPathHistory(newPathH)
                StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _dataFolder, "DirectoryH", newPathHidden, False, False)
                ConnectionServices.ConnectionManager.FillPathHistory(indirizzo, newPathH)

                ' Mode 0 shows only TrasmettiBinario and hides every S-record save button; the
                ' file panel is shown only when ListaBin has rows.
                If (DeviceGridHelper.PendingShortValue = 0) Then
                    GroupBoxFirmware.Text = DeviceGridHelper.GetLocalizedMenuText("frmTrasTable", "TEXT5", Nothing)

                    TrasmettiEntrambi.Visible = False
                    TrasmettiFirmware.Visible = False
                    TrasmettiBinario.Visible = True

                    SalvaSRecord_B.Visible = False
                    SaveMainCalibrationSRecord.Visible = False
                    SaveSetupCalibrationSRecord.Visible = False


                    If ListaBin.Rows.Count = 0 Then
                        SplitFiles.Panel2Collapsed = True
                    Else
                        SplitFiles.Panel2Collapsed = False
                    End If
                Else
                    GroupBoxFirmware.Text = DeviceGridHelper.GetLocalizedMenuText("frmTrasTable", "TEXT2", Nothing)
                    TrasmettiBinario.Visible = False
                    TrasmettiFirmware.Visible = True
                    ' Or evaluates both sides; the file panel stays collapsed when ListaDevice has
                    ' no rows or _hasNoChildren is False, and none of the per-device button states
                    ' in this branch are recomputed then.
                    If ApplicationContext.ConfigLocations.CountRows(ListaDevice) = 0 Or Not _hasNoChildren Then
                        SplitFiles.Panel2Collapsed = True
                    Else
                        ' els19 is the device index for ProgrammingConstants.SessionTag; each
                        ' S-record save button is shown only when the matching exportable count
                        ' for that device is above zero.
                        Dim els19 As Integer = StartupModule.SharedData.GetDevice_Index(ProgrammingConstants.SessionTag)
                        SalvaSRecord_B.Visible = StartupModule.SharedData.GetDevice_S19HEXExportableBinaryCount(els19) > 0
                        ' For PendingByteValue 1, 2 or 3 the main S-record button follows the
                        ' main, learn or setup exportable count respectively; any other value
                        ' leaves its visibility as it was.
                        Select Case DeviceGridHelper.PendingByteValue
                            Case 1
                                SaveMainCalibrationSRecord.Visible = StartupModule.SharedData.GetDevice_S19HEXExportableMainCalibrationCount(els19) > 0
                            Case 2
                                SaveMainCalibrationSRecord.Visible = StartupModule.SharedData.GetDevice_S19HEXExportableLearnCalibrationCount(els19) > 0

                            Case 3
                                SaveMainCalibrationSRecord.Visible = StartupModule.SharedData.GetDevice_S19HEXExportableSetupCalibrationCount(els19) > 0
                        End Select

                        SaveSetupCalibrationSRecord.Visible = StartupModule.SharedData.GetDevice_S19HEXExportableSetupCalibrationCount(els19) > 0


                        ' Str puts a leading space before a positive number, so for
                        ' PendingByteValue 2 the filter reads "CalibrationType= 2", which the
                        ' DataTable expression parser accepts; matches come back sorted by
                        ' Counter.
                        Dim rowsA() As DataRow = ProgrammingConstants.SharedDataSet.Tables("MemoryMap").Select("CalibrationType=" + Str(DeviceGridHelper.PendingByteValue), "Counter ASC")

                        ' The four arrays start empty (upper bound -1) and are passed with rowsA
                        ' to RicavaInsiemi_download_upload_editable_exportable; tsCount is read
                        ' from rowsUpld after that call, and later code indexes rowsUpld and
                        ' builds one ListaDestTab entry per upload row.
                        Dim rowsDwnld(-1) As DataRow
                        Dim rowsUpld(-1) As DataRow
                        Dim rowsEditable(-1) As DataRow
                        Dim rowsExportable(-1) As DataRow

                        StartupModule.SharedData.RicavaInsiemi_download_upload_editable_exportable(rowsA, DeviceGridHelper.PendingByteValue, rowsDwnld, rowsUpld, rowsEditable, rowsExportable)
                        Dim tsCount As Integer = rowsUpld.Length

                        ' With a PrgProgrammerHeader table SalvaBinNk is shown but starts disabled
                        ' and is enabled later only if a binary exists and EcuComServerPresent is
                        ' set; TrasmettiBinario is hidden either way.
                        If ProgrammingConstants.SharedDataSet.Tables.Contains("PrgProgrammerHeader") Then
                            SalvaBinNk.Visible = True
                            TrasmettiBinario.Visible = False
                            TrasmettiBinario.Enabled = False
                            SalvaBinNk.Enabled = False
                        Else
                            SalvaBinNk.Visible = False
                            TrasmettiBinario.Visible = False
                        End If

                        ' The grid is hidden and disabled while its selection is trimmed, then
                        ' shown and refreshed again.
                        If e Then
                            ListaDevice.Visible = False
                            ListaDevice.Enabled = False
                            Dim nR As Integer
                            ' nR is the row to keep: the first entry of SelectedRows when there is
                            ' one, else the first displayed scrolling row, which gets selected. If
                            ' no row is displayed that index is -1, nR stays -1 and the loop
                            ' deselects every row.
                            If ListaDevice.SelectedRows.Count = 0 Then
                                nR = -1
                            Else
                                nR = ListaDevice.SelectedRows(0).Index
                            End If
                            If nR < 0 Then
                                If ListaDevice.SelectedRows.Count > 0 AndAlso ListaDevice.SelectedRows(0).Visible Then
                                    nR = ListaDevice.SelectedRows(0).Index
                                Else
                                    If ListaDevice.FirstDisplayedScrollingRowIndex >= 0 Then
                                        ListaDevice.Rows(ListaDevice.FirstDisplayedScrollingRowIndex).Selected = True
                                        nR = ListaDevice.SelectedRows(0).Index
                                    End If
                                End If
                            End If

                            ' Example: with rows 2 and 5 selected and SelectedRows(0) being row 5,
                            ' nR is 5 and row 2 is deselected.
                            For Rcnt = 0 To ListaDevice.Rows.Count - 1
                                If Rcnt <> nR Then
                                    If ListaDevice.Rows(Rcnt).Selected Then ListaDevice.Rows(Rcnt).Selected = False
                                End If
                            Next

                            ListaDevice.Enabled = True
                            ListaDevice.Visible = True
                            ListaDevice.Refresh()
                        End If

                        ' Replace only drops the dot, so PendingByteValue 1, 2 and 3 give the IDs
                        ' TAB, LRN and ECF.
                        Dim defId As String = ""
                        Select Case DeviceGridHelper.PendingByteValue
                            Case 1
                                defId = Replace(".TAB", ".", "")
                            Case 2
                                defId = Replace(".LRN", ".", "")
                            Case 3
                                defId = Replace(".ECF", ".", "")
                        End Select

                        ' IsEnabledOptionTwo becomes True only when this row's ToDeviceVia is 3;
                        ' without a matching row it keeps the False set at the top.
                        Dim defRows() As DataRow = ProgrammingConstants.SharedDataSet.Tables("MemoryMap").Select("ID='" + defId + "'")
                        If defRows.Length > 0 Then
                            ProgrammingConstants.IsEnabledOptionTwo = (CType(defRows(0).Item("ToDeviceVia"), Integer) = 3)
                        End If

                        ' The file panel collapses when there is no binary and MemoryMap lists BIN
                        ' or TES; then none of the per-list button states below are recomputed.
                        If ListaBin.Rows.Count = 0 AndAlso (IsIdInMemoryMap("BIN") Or IsIdInMemoryMap("TES")) Then
                            SplitFiles.Panel2Collapsed = True
                        Else
                            SplitFiles.Panel2Collapsed = False

                            Dim nomeDefFw As String = ""

                            ' An empty Tag means no binary is remembered yet: the first row is
                            ' selected and its cell 1 value, the file name, becomes the Tag that
                            ' later calls use to reselect it.
                            If ListaBin.Rows.Count > 0 Then
                                If CStr(ListaBin.Tag) = "" Then
                                    If ListaBin.Rows.Count > 0 Then
                                        e1 = 0

                                        nomeDefFw = ListaBin.Rows(e1).Cells(1).Value
                                        ListaBin.Rows(e1).Selected = True
                                        ListaBin.Tag = nomeDefFw
                                        ' The grid goes through a local variable and is assigned
                                        ' back, so whatever SelectRowByValue leaves in vhs becomes
                                        ' ListaBin.
                                        Dim vhs As DataGridView = ListaBin
                                        CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(vhs, nomeDefFw, 1, e1)
                                        ListaBin = vhs

                                    End If
                                End If
                                ' With a PrgProgrammerHeader table, sending firmware also needs
                                ' EcuComServerPresent; the extra test can only turn the button
                                ' off, never on.
                                TrasmettiFirmware.Enabled = DongleStartup.CommandFlags.CanSendFirmware

                                If ProgrammingConstants.SharedDataSet.Tables.Contains("PrgProgrammerHeader") Then
                                    SalvaBinNk.Enabled = StartupModule.EcuComServerPresent
                                    If TrasmettiFirmware.Enabled Then
                                        TrasmettiFirmware.Enabled = StartupModule.EcuComServerPresent
                                    End If
                                End If
                            Else
                                ' Without binaries neither firmware sending nor the binary save
                                ' buttons can be used.
                                TrasmettiFirmware.Enabled = False
                                SalvaBinNk.Enabled = False
                                SalvaSRecord_B.Enabled = False
                            End If

                            ' Same default selection as for ListaBin: the first row is selected
                            ' and its cell 1 value stored in Tag when nothing is remembered.
                            If MainCalibrationList.Rows.Count > 0 Then
                                If CStr(MainCalibrationList.Tag) = "" Then
                                    Dim e2 As Integer = 0
                                    MainCalibrationList.Rows(e2).Selected = True
                                    MainCalibrationList.Tag = CStr(MainCalibrationList.Rows(e2).Cells(1).Value)
                                    Dim vhs As DataGridView = MainCalibrationList
                                    CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(vhs, MainCalibrationList.Tag, 1, e1)
                                    MainCalibrationList = vhs
                                End If

                                SendMainCalibration.Enabled = DongleStartup.CommandFlags.CanSendCalibration

                                SaveMainCalibrationSRecord.Enabled = False
                                ' The selected file's extension is looked up as a MemoryMap ID;
                                ' the case labels match only an extension returned without its dot
                                ' and in upper case. Exported forms map to the base ID of the
                                ' current PendingByteValue, e.g. with value 1 a file ending in S19
                                ' gives "S19", ".S19" matches, and the lookup uses TAB; with value
                                ' 2 the same file maps to LRN.
                                Dim ext0 As String = FileModule.GetExtension(GetSelectedFileName(MainCalibrationList))
                                Select Case DeviceGridHelper.PendingByteValue
                                    Case 1
                                        Select Case "." + ext0
                                            Case ".TABX", ".CDFX", ".S19", ".S28", ".S37"
                                                ext0 = Replace(".TAB", ".", "")
                                        End Select
                                    Case 2
                                        Select Case "." + ext0
                                            Case ".LRNX", ".CDFX", ".S19", ".S28", ".S37"
                                                ext0 = Replace(".LRN", ".", "")
                                        End Select
                                    Case 3
                                        Select Case "." + ext0
                                            Case ".ECFX", ".CDFX", ".S19", ".S28", ".S37"
                                                ext0 = Replace(".ECF", ".", "")
                                        End Select
                                End Select
                                ' A matched row with ToDeviceVia 2 blocks sending unless
                                ' PrgProgrammerHeader exists; no matching row at all disables
                                ' sending.
                                Dim vvy() As DataRow = ProgrammingConstants.SharedDataSet.Tables("MemoryMap").Select("ID='" + ext0 + "'")
                                If vvy.Length > 0 Then
                                    If CType(vvy(0).Item("ToDeviceVia"), Integer) = 2 And Not ProgrammingConstants.SharedDataSet.Tables.Contains("PrgProgrammerHeader") Then
                                        SendMainCalibration.Enabled = False
                                    End If

                                    ' S-record export needs all three columns present and all
                                    ' three values non-empty; then the save button and
                                    ' IsEnabledOptionThree are turned on. The main and setup
                                    ' checks set the same shared flag, so either one is enough.
                                    If (vvy(0).Table.Columns.Contains("SRecordStartAddress") And vvy(0).Table.Columns.Contains("SRecordMaxSize") And vvy(0).Table.Columns.Contains("SRecordFill")) Then
                                        If vvy(0).Item("SRecordStartAddress").ToString() <> "" And vvy(0).Item("SRecordMaxSize").ToString() <> "" And vvy(0).Item("SRecordFill").ToString() <> "" Then
                                            SaveMainCalibrationSRecord.Enabled = True
                                            ProgrammingConstants.IsEnabledOptionThree = True
                                        End If
                                    End If
                                Else
                                    SendMainCalibration.Enabled = False
                                End If
                            Else
                                SendMainCalibration.Enabled = False
                                SaveMainCalibrationNK.Enabled = False
                                SaveMainCalibrationSRecord.Enabled = False
                            End If

                            ' The setup list follows the main list's pattern, but its exported
                            ' forms always map to ECF whatever PendingByteValue is.
                            If SetupCalibrationList.Rows.Count > 0 Then
                                If CStr(SetupCalibrationList.Tag) = "" Then
                                    Dim e3 As Integer = 0
                                    SetupCalibrationList.Rows(e3).Selected = True
                                    SetupCalibrationList.Tag = CStr(SetupCalibrationList.Rows(e3).Cells(1).Value)
                                    Dim vhs As DataGridView = SetupCalibrationList
                                    CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(vhs, SetupCalibrationList.Tag, 1, e3)
                                    SetupCalibrationList = vhs
                                End If

                                SendSetupCalibration.Enabled = DongleStartup.CommandFlags.CanSendCalibration


                                SaveSetupCalibrationSRecord.Enabled = False
                                Dim ext0 As String = FileModule.GetExtension(GetSelectedFileName(SetupCalibrationList))
                                Select Case "." + ext0
                                    Case ".ECFX", ".CDFX", ".S19", ".S28", ".S37"
                                        ext0 = Replace(".ECF", ".", "")
                                End Select

                                Dim vvy() As DataRow = ProgrammingConstants.SharedDataSet.Tables("MemoryMap").Select("ID='" + ext0 + "'")
                                If vvy.Length > 0 Then
                                    ' ToDeviceVia 2 shows SaveSetupCalibrationNK; it and
                                    ' SendSetupCalibration are then enabled only with a
                                    ' PrgProgrammerHeader table and EcuComServerPresent, and
                                    ' disabled without the table. Other values hide and disable
                                    ' the NK button and leave sending as set from the command
                                    ' flags.
                                    If CType(vvy(0).Item("ToDeviceVia"), Integer) = 2 Then
                                        SaveSetupCalibrationNK.Visible = True
                                        If ProgrammingConstants.SharedDataSet.Tables.Contains("PrgProgrammerHeader") Then
                                            SendSetupCalibration.Enabled = SetupCalibrationList.Rows.Count > 0 And StartupModule.EcuComServerPresent
                                            SaveSetupCalibrationNK.Enabled = SetupCalibrationList.Rows.Count > 0 And StartupModule.EcuComServerPresent
                                        Else
                                            SendSetupCalibration.Enabled = False
                                            SaveSetupCalibrationNK.Enabled = False
                                        End If
                                    Else
                                        SaveSetupCalibrationNK.Enabled = False
                                        SaveSetupCalibrationNK.Visible = False
                                    End If

                                    If (vvy(0).Table.Columns.Contains("SRecordStartAddress") And vvy(0).Table.Columns.Contains("SRecordMaxSize") And vvy(0).Table.Columns.Contains("SRecordFill")) Then
                                        If vvy(0).Item("SRecordStartAddress").ToString() <> "" And vvy(0).Item("SRecordMaxSize").ToString() <> "" And vvy(0).Item("SRecordFill").ToString() <> "" Then
                                            SaveSetupCalibrationSRecord.Enabled = True
                                            ProgrammingConstants.IsEnabledOptionThree = True
                                        End If
                                    End If
                                Else
                                    SendSetupCalibration.Enabled = False
                                End If
                            Else
                                SendSetupCalibration.Enabled = False
                                SaveSetupCalibrationNK.Enabled = False
                                SaveSetupCalibrationSRecord.Enabled = False
                            End If

                            If ListaBin.Rows.Count = 0 And MainCalibrationList.Rows.Count = 0 And SetupCalibrationList.Rows.Count = 0 Then
                                SplitFiles.Panel2Collapsed = True
                            Else
                                ' With no remembered binary the destinations panel depends on
                                ' tsCount alone: one upload row collapses it, more than one shows
                                ' it unless MemoryMap has BIN or TES, and zero leaves it as it
                                ' was.
                                If CStr(ListaBin.Tag) = "" Then
                                    If tsCount > 0 Then
                                        If tsCount = 1 Then
                                            TabelleEDestinazioni.Panel2Collapsed = True
                                        Else
                                            If Not (IsIdInMemoryMap("BIN") Or IsIdInMemoryMap("TES")) Then
                                                TabelleEDestinazioni.Panel2Collapsed = (tsCount <= 1)
                                            End If
                                        End If
                                    End If
                                Else
                                    ' The remembered binary is reselected by its Tag; only when
                                    ' SelectRowByValue returns True is dim15 read as the row index
                                    ' and dim21 set to the trimmed, upper-cased extension of that
                                    ' row's file name.
                                    Dim dim15 As Integer
                                    Dim dim21 As String = ""

                                    Dim tst4 As Boolean
                                    Dim vhs As DataGridView = ListaBin
                                    tst4 = CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(vhs, ListaBin.Tag, 1, dim15)
                                    ListaBin = vhs

                                    If tst4 = True Then
                                        dim21 = FileModule.GetFileExtWithoutDot(UCase(Trim(ListaBin.Rows(dim15).Cells(1).Value)))
                                    End If

                                    Dim ext_7 As String = UCase(dim21)
                                    tmpTab = ProgrammingConstants.SharedDataSet.Tables("MemoryMap")
                                    ' Str on a Byte also adds a leading space, so the filter is
                                    ' "(ToDeviceVia= 1) OR (ToDeviceVia= 3) OR (ToDeviceVia= 2) OR
                                    ' (ToDeviceVia= 4)"; inMemoryMap is True when any row has one
                                    ' of these four values.
                                    Dim inMemoryMap As Boolean = (ProgrammingConstants.SharedDataSet.Tables("MemoryMap").Select("(ToDeviceVia=" + Str(CType(1, Byte)) + ") OR (ToDeviceVia=" + Str(CType(3, Byte)) + ") OR (ToDeviceVia=" + Str(CType(2, Byte)) + ") OR (ToDeviceVia=" + Str(CType(4, Byte)) + ")").Length > 0)
                                    ' SalvaSRecord_B starts disabled and is enabled only when the
                                    ' selected binary's row has all three S-record values.
                                    SalvaSRecord_B.Enabled = False
                                    If inMemoryMap Then

                                        Dim vvy() As DataRow = tmpTab.Select("ID='" + ext_7 + "'")
                                        If vvy.Length > 0 Then
                                            ' Same ToDeviceVia 2 rule as for the calibrations;
                                            ' otherwise TrasmettiEntrambi needs both the firmware
                                            ' and the calibration flags. IsEnabledOptionOne is
                                            ' True for ToDeviceVia 1 or 3.
                                            If CType(vvy(0).Item("ToDeviceVia"), Integer) = 2 And Not ProgrammingConstants.SharedDataSet.Tables.Contains("PrgProgrammerHeader") Then
                                                TrasmettiFirmware.Enabled = False
                                                TrasmettiEntrambi.Enabled = False
                                            Else
                                                TrasmettiFirmware.Enabled = DongleStartup.CommandFlags.CanSendFirmware
                                                TrasmettiEntrambi.Enabled = DongleStartup.CommandFlags.CanSendFirmware And DongleStartup.CommandFlags.CanSendCalibration
                                            End If
                                            ProgrammingConstants.IsEnabledOptionOne = CType(vvy(0).Item("ToDeviceVia"), Integer) = 1 Or CType(vvy(0).Item("ToDeviceVia"), Integer) = 3


                                            If (vvy(0).Table.Columns.Contains("SRecordStartAddress") And vvy(0).Table.Columns.Contains("SRecordMaxSize") And vvy(0).Table.Columns.Contains("SRecordFill")) Then
                                                If vvy(0).Item("SRecordStartAddress").ToString() <> "" And vvy(0).Item("SRecordMaxSize").ToString() <> "" And vvy(0).Item("SRecordFill").ToString() <> "" Then
                                                    SalvaSRecord_B.Enabled = True
                                                End If
                                            End If

                                            ' Binaries with the extension HDR, CPT, HDP or CRP
                                            ' can't be saved through SalvaBinNk, whatever was set
                                            ' earlier.
                                            Select Case "." + ext_7
                                                Case ".HDR", ".CPT", ".HDP", ".CRP"
                                                    SalvaBinNk.Enabled = False
                                            End Select
                                        Else
                                            ' An extension missing from MemoryMap disables both
                                            ' firmware send buttons and clears IsEnabledOptionOne.
                                            ProgrammingConstants.IsEnabledOptionOne = False
                                            TrasmettiFirmware.Enabled = False
                                            TrasmettiEntrambi.Enabled = False
                                        End If
                                    End If

                                    ' When the binary's extension is a MemoryMap ID,
                                    ' TrasmettiEntrambi replaces TrasmettiFirmware and the
                                    ' destinations panel collapses; TrasmettiEntrambi is disabled
                                    ' if there is no main calibration. Otherwise TrasmettiFirmware
                                    ' is shown and the destinations panel appears only for more
                                    ' than one upload row, e.g. tsCount 3 leaves it expanded.
                                    Dim et5 As Boolean
                                    et5 = IsIdInMemoryMap(dim21)

                                    If et5 = True Then
                                        If et5 = inhibitRefresh Then
                                            TrasmettiFirmware.Visible = False
                                            TrasmettiEntrambi.Visible = True
                                            TabelleEDestinazioni.Panel2Collapsed = True
                                            If MainCalibrationList.Rows.Count = 0 Then
                                                TrasmettiEntrambi.Enabled = False
                                            End If
                                        End If
                                    Else
                                        TrasmettiFirmware.Visible = True
                                        TrasmettiEntrambi.Visible = False

                                        TabelleEDestinazioni.Panel2Collapsed = (tsCount <= 1)
                                    End If

                                    If ProgrammingConstants.SharedDataSet.Tables.Contains("MemoryMap") Then
                                        tmpTab = ProgrammingConstants.SharedDataSet.Tables("MemoryMap")
                                        firmwareSelected = IsIdInMemoryMap(dim21)
                                    End If
                                End If

                                ' Only PendingByteValue 1 together with a firmwareSelected binary
                                ' takes the Else branch that shows TrasmettiEntrambi; every other
                                ' case gets the separate destination list and SendMainCalibration.
                                If tsCount > 0 Then
                                    tmpTab = ProgrammingConstants.SharedDataSet.Tables("MemoryMap")
                                    If Not (DeviceGridHelper.PendingByteValue = 1) Or Not firmwareSelected Then
                                        ' MainCalibrationList is disabled while ListaDestTab may
                                        ' be rebuilt and enabled again at the end of this branch.
                                        MainCalibrationList.Enabled = False

                                        ' The previous choice comes from SelectedIndex, falling
                                        ' back to FindSelectedCheckedIndex when nothing is
                                        ' selected.
                                        Dim selIndex As Integer = ListaDestTab.SelectedIndex

                                        If selIndex < 0 Then
                                            selIndex = DeviceGridHelper.FindSelectedCheckedIndex(ListaDestTab)
                                        End If

                                        ' ListaDestTab is filled only while empty, so repeated
                                        ' updates add no duplicates to it or to
                                        ' _destinationTabNames, which gets the bare description at
                                        ' the same position as each item.
                                        If ListaDestTab.Items.Count = 0 Then
                                            If tsCount = 1 Then

                                                Dim str3 As String = ""
                                                Dim str4 As String = ""
                                                Dim ect As Exception
                                                Try
                                                    ' The description column is "DescL" plus the
                                                    ' language id: Str(2) is " 2", Trim gives "2", so
                                                    ' language 2 reads DescL2 and the item shows "#1 "
                                                    ' followed by that text. A failed read is only
                                                    ' logged and leaves the description empty.
                                                    str3 = StringModule.StringaNonNull(rowsUpld(0).Item("DescL" + Trim(Str(StartupModule.DefaultLanguageId))))
                                                Catch ex As Exception
                                                    ect = ex
                                                    CommonModuleAC.SuperDebugPrint(ect.Message)
                                                End Try
                                                str4 = "#" + Str(1).Trim() + " " + str3
                                                ListaDestTab.Items.Add(str4)
                                                _destinationTabNames.Add(str3)

                                            Else
                                                ' Items are numbered from 1 while rowsUpld is
                                                ' indexed from 0, so item "#3" comes from
                                                ' rowsUpld(2).
                                                For Rcnt = 1 To tsCount
                                                    Dim str3 As String = ""
                                                    Dim str4 As String = ""
                                                    Dim ect As Exception
                                                    Try
                                                        str3 = StringModule.StringaNonNull(rowsUpld(Rcnt - 1).Item("DescL" + Trim(Str(StartupModule.DefaultLanguageId))))
                                                    Catch ex As Exception
                                                        ect = ex
                                                        CommonModuleAC.SuperDebugPrint(ect.Message)
                                                    End Try
                                                    str4 = "#" + Str(Rcnt).Trim() + " " + str3
                                                    ListaDestTab.Items.Add(str4)
                                                    _destinationTabNames.Add(str3)
                                                Next
                                            End If

                                            ' The previous index is checked again while it is in
                                            ' range; a negative or too large index falls back to
                                            ' item 0, e.g. 3 items and selIndex 5 check item 0 and
                                            ' set selIndex to 0. With a single item nothing is
                                            ' checked.
                                            If ListaDestTab.Items.Count > selIndex Then
                                                If selIndex >= 0 Then
                                                    If ListaDestTab.Items.Count > 1 Then
                                                        ListaDestTab.SetItemChecked(selIndex, True)
                                                    End If
                                                Else
                                                    If ListaDestTab.Items.Count > 0 Then
                                                        If ListaDestTab.Items.Count > 1 Then
                                                            ListaDestTab.SetItemChecked(0, True)
                                                        End If
                                                        selIndex = 0
                                                    End If
                                                End If
                                            Else
                                                If ListaDestTab.Items.Count > 0 Then
                                                    If ListaDestTab.Items.Count > 1 Then
                                                        ListaDestTab.SetItemChecked(0, True)
                                                    End If
                                                    selIndex = 0
                                                End If
                                            End If

                                            ' The chosen index is saved under ListaDestTab, or -1
                                            ' when the list is empty.
                                            If ListaDestTab.Items.Count > 0 Then
                                                StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _dataFolder, "ListaDestTab", selIndex, False, False)
                                            Else
                                                StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _dataFolder, "ListaDestTab", -1, False, False)
                                            End If
                                            ' The destinations panel shows only when there are at
                                            ' least two items to choose from.
                                            TabelleEDestinazioni.Panel2Collapsed = (ListaDestTab.Items.Count < 2)
                                        End If
                                        ' The selected item's index picks the row in rowsUpld,
                                        ' relying on ListaDestTab having been built in rowsUpld
                                        ' order; with no selection row 0 is used.
                                        Dim selIndex16 As Integer = ListaDestTab.SelectedIndex
                                        If selIndex16 < 0 Then
                                            selIndex16 = 0
                                        End If

                                        ' SaveMainCalibrationNK is shown only when that upload
                                        ' row's ToDeviceVia is 2, and enabled only with main
                                        ' calibration files and EcuComServerPresent.
                                        Dim tst As Boolean = (CType(rowsUpld(selIndex16).Item("ToDeviceVia"), Integer) = 2)
                                        SaveMainCalibrationNK.Visible = tst

                                        SaveMainCalibrationNK.Enabled = MainCalibrationList.Rows.Count > 0 And StartupModule.EcuComServerPresent

                                        SendMainCalibration.Visible = Not IsCurrentDeviceInMemoryMap()
                                        TrasmettiEntrambi.Visible = False
                                        MainCalibrationList.Enabled = True
                                    Else
                                        ' In the combined layout TrasmettiEntrambi is the only
                                        ' send button shown, so the separate main send, the NK
                                        ' save and the destinations panel are hidden.
                                        SaveMainCalibrationNK.Visible = False
                                        TabelleEDestinazioni.Panel2Collapsed = True
                                        TrasmettiEntrambi.Visible = True
                                        SendMainCalibration.Visible = False
                                    End If
                                Else
                                    ' With no upload rows neither main calibration sending nor the
                                    ' NK save is offered.
                                    SaveMainCalibrationNK.Visible = False
                                    SendMainCalibration.Visible = False
                                End If
                                ' SendSetupCalibration's visibility comes from the
                                ' setup-calibration test for els19, independent of the branches
                                ' above.
                                SendSetupCalibration.Visible = StartupModule.SharedData.DtbHa_Calibrazioni_SETUP_Trasmissibili(els19)
                            End If
                        End If
                    End If
                End If


                ' The outer split depends on PendingShortValue alone: 0 collapses Panel2, 1
                ' collapses Panel1 unless _isBinaryDevice is set, 2 collapses Panel1; other values
                ' change nothing.
                If DeviceGridHelper.PendingShortValue = 0 Then
                    BinariETabelleSplitContainer.Panel2Collapsed = True
                ElseIf DeviceGridHelper.PendingShortValue = 1 Then
                    BinariETabelleSplitContainer.Panel1Collapsed = Not _isBinaryDevice
                ElseIf DeviceGridHelper.PendingShortValue = 2 Then
                    BinariETabelleSplitContainer.Panel1Collapsed = True
                    ' The calibration lists stay shown (.NET shows Panel2 again when Panel1 collapses; Mono hides both).
                    BinariETabelleSplitContainer.Panel2Collapsed = False
                    ' In mode 2, PendingByteValue 1 or 2 collapses Panel2 of
                    ' CalibrationSplitContainer and any other value collapses Panel1, so only one
                    ' calibration list stays.
                    If DeviceGridHelper.PendingByteValue = 1 Or DeviceGridHelper.PendingByteValue = 2 Then
                        CalibrationSplitContainer.Panel2Collapsed = True
                    Else
                        CalibrationSplitContainer.Panel1Collapsed = True
                    End If
                End If

                ' The guard is lowered here, before the scroll-bar corrections and
                ' LayoutCommandRows run; each correction is applied only to a grid that is
                ' visible.
                _isInitialized = False
                If ListaBin.Visible Then
                    FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaBin)
                End If


                If MainCalibrationList.Visible Then
                    FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(MainCalibrationList)
                End If

                If SetupCalibrationList.Visible Then
                    FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(SetupCalibrationList)
                End If

                LayoutCommandRows()
                Catch
                    _isInitialized = False
                    Throw
                End Try
            End If
        End Sub

    End Class
End Namespace
