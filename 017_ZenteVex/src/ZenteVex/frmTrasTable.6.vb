' Rebuilds the state of the transfer panel: the device grid, the folder browser, the binary and
' calibration lists, the destination table list and the transmit buttons. PopulateDeviceLists
' first disables the input controls and raises _isBusy. It reloads the device grid for the current
' connection kind and hides devices with nothing to transmit. It then restores the saved folder
' and list selections through Carica_Settaggi and fills ListaDestTab from the MemoryMap table. The
' two transmit buttons are enabled from the Tag values the lists were left with.
Imports GallaNor.ProceduresModuleAC
Imports CalneZa.CommonModuleAC
Imports CalneZa.StringModule
Imports CalneZa.FormAndControlModule
Imports PriteVia
Imports DeviceGridUtilities
Imports DeviceProgramming
Imports App.Notifications


Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits System.Windows.Forms.UserControl


#Region "Variables"

#End Region


#Region "Subroutines"


    ''' <summary>
    ''' Runs in a fixed order: device grid, then device data, folder, file lists, list selections,
    ''' destination tables, buttons. Later steps read the grid row and the list Tags that earlier
    ''' steps set.
    ''' </summary>
    Private Sub PopulateDeviceLists()

        '------------------------------------------------------------------------------------
        _isBusy = True

        ' The busy indicator log is cleared on each reload, so only messages from this run remain.
        DeviceUiServices.BusyIndicator.PulisciLog()

        ' Each input control is disabled here and enabled again near the end. The two transmit
        ' buttons are the exception: their final state is decided only by the Tag checks after the
        ' destination tables are loaded.
        Me.ListaDevice.Enabled = False

        Me.indirizzo.Enabled = False

        Me.TreeDirectoryControl.Enabled = False

        Me.ListaBin.Enabled = False

        Me.MainCalibrationList.Enabled = False

        Me.ListaDestTab.Enabled = False

        Me.SetupCalibrationList.Enabled = False

        Me.TrasmettiFirmware.Enabled = False
        Me.TrasmettiEntrambi.Enabled = False
        '------------------------------------------------------------------------------------

        ' ricarica lista device in DGV
        '------------------------------------------------------------------------------------
        Dim NumeroDispAttivi As Integer
        Dim i As Integer
        Dim j As Integer
        Dim ExistMapInsideFWDevice As Boolean = False
        ' One-element arrays left at their default element, passed as the selection arguments to
        ' the grid loader in both connection branches.
        Dim selectDeviceWhere As String() = New String(0) {}
        Dim selectDeviceWhat As Object() = New Object(0) {}


        ' PendingShortValue picks the connection kind (1 USB, 2 network), and with it which count
        ' columns the device grid gets. Any other value leaves the grid unloaded here.
        Select Case DeviceGridHelper.PendingShortValue

            Case 1 ' connessione usb

                ' Over USB the extra columns are fixed: binary counts plus main and setup
                ' calibration counts, both uploadable and S19/HEX exportable.
                StartupModule.SharedData.CaricaListDeviceInExpandableDataGridView(AppForms.AppContext.MainFormContainer.frmMDI,
                                                                                  StartupModule.RemoteDeviceManager,
                                                                                  StartupModule.DeviceAlterMode,
                                                                                  MainMenuNotifier.ProgrammerMessageManagerName(),
                                                                                  Me.ListaDevice,
                                                                                  0,
                                                                                  DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_NAME", Nothing),
                                                                                  DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_ACTIVE", Nothing),
                                                                                  DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing),
                                                                                  selectDeviceWhere,
                                                                                  selectDeviceWhat,
                                                                                  False,
                                                                                  {"BinariesCount", "S19HEXExportableBinaryCount", "UploadableMainCalibrationCount", "S19HEXExportableMainCalibrationCount", "UploadableSetupCalibrationCount", "S19HEXExportableSetupCalibrationCount"})

            Case 2 ' connessione rete

                ' Starts as an empty array, so a PendingByteValue outside 1 to 3 loads the grid
                ' with no extra count columns.
                Dim SupplementalColumns As String() = New String(-1) {}

                ' Over the network PendingByteValue selects one calibration kind: 1 main, 2 learn,
                ' 3 setup. Only that kind's two count columns are added.
                Select Case DeviceGridHelper.PendingByteValue

                    Case 1

                        SupplementalColumns = New String() {"UploadableMainCalibrationCount", "S19HEXExportableMainCalibrationCount"}

                    Case 2

                        SupplementalColumns = New String() {"UploadableLearnCalibrationCount", "S19HEXExportableLearnCalibrationCount"}

                    Case 3

                        SupplementalColumns = New String() {"UploadableSetupCalibrationCount", "S19HEXExportableSetupCalibrationCount"}

                End Select

                StartupModule.SharedData.CaricaListDeviceInExpandableDataGridView(AppForms.AppContext.MainFormContainer.frmMDI,
                                                                                  StartupModule.RemoteDeviceManager,
                                                                                  StartupModule.DeviceAlterMode,
                                                                                  MainMenuNotifier.ProgrammerMessageManagerName(),
                                                                                  Me.ListaDevice,
                                                                                  0,
                                                                                  DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_NAME", Nothing),
                                                                                  DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_ACTIVE", Nothing),
                                                                                  DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing),
                                                                                  selectDeviceWhere,
                                                                                  selectDeviceWhat,
                                                                                  False,
                                                                                  SupplementalColumns)

        End Select

        ' Adjusts the vertical scrollbar after the reload; it is done again at the end, once rows
        ' have been hidden and removed.
        CorreggiRappresentazioneVerticalScrollBarDataGridView(Me.ListaDevice)

        Me.ListaDevice.MultiSelect = True
        ' Each grid row is matched to its Devices table row through the index in
        ' DeviceIndexColumn, not through its grid position. So j, not i, is used for every table
        ' and capability lookup.
        For i = 0 To Me.ListaDevice.Rows.Count - 1
            j = CInt(Me.ListaDevice.Rows(i).Cells("DeviceIndexColumn").Value)
            Dim LocalValue As String = CStr(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(j).Item("Description"))
            NumeroDispAttivi = CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(j).Item("ChildrenCount"))
            ExistMapInsideFWDevice = StartupModule.SharedData.DtbHa_MapInsideFw(j)
            '-------------------------------------------------------------------------------------------------------
            If NumeroDispAttivi = 0 Or NumeroDispAttivi = -1 Then
                Select Case DeviceGridHelper.PendingShortValue
                    Case 1 ' connessione usb
                        ' Over USB a device is hidden only when it has no binaries, no
                        ' transmissible calibrations and no transmissible setup calibrations; any
                        ' one of the three keeps it.
                        If Not StartupModule.SharedData.DtbHa_Binari(j) And Not StartupModule.SharedData.DtbHa_Calibrazioni_Trasmissibili(j) And Not StartupModule.SharedData.DtbHa_Calibrazioni_SETUP_Trasmissibili(j) Then
                            Me.ListaDevice.Rows(i).Visible = False
                        End If
                    Case 2 ' connessione rete
                        Select Case DeviceGridHelper.PendingByteValue
                            Case 1
                                ' For main calibrations over the network a device is hidden when
                                ' it has none to transmit, and also when its map lies inside the
                                ' firmware.
                                If Not StartupModule.SharedData.DtbHa_Calibrazioni_Trasmissibili(j) Then
                                    Me.ListaDevice.Rows(i).Visible = False
                                ElseIf ExistMapInsideFWDevice Then
                                    Me.ListaDevice.Rows(i).Visible = False
                                End If
                            Case 2
                                If Not StartupModule.SharedData.DtbHa_Calibrazioni_LEARN_Trasmissibili(j) Then
                                    Me.ListaDevice.Rows(i).Visible = False
                                End If
                            Case 3
                                If Not StartupModule.SharedData.DtbHa_Calibrazioni_SETUP_Trasmissibili(j) Then
                                    Me.ListaDevice.Rows(i).Visible = False
                                End If
                        End Select
                End Select
            Else
                Me.ListaDevice.Rows(i).Visible = True
            End If
        Next i

        ' Rows hidden above are removed from the grid, so the row lookups below only see devices
        ' that can be shown.
        StartupModule.SharedData.EliminaNodiRigheInvisibili(Me.ListaDevice)
        ' Tries to reselect the device stored under the "Device" setting for _dataFolder.
        ProgrammingConstants.SelectDeviceRow(Me.ListaDevice, _dataFolder, "Device")
        i = DeviceGridHelper.FindCurrentRowIndex(Me.ListaDevice)
        ' If no row is current, the first displayed row is selected when the grid has rows. For
        ' example, a saved device that was just filtered out falls back to the top visible device.
        If i < 0 Then
            If ApplicationContext.ConfigLocations.CountRows(Me.ListaDevice) > 0 Then
                If Me.ListaDevice.FirstDisplayedScrollingRowIndex >= 0 Then
                    Me.ListaDevice.Rows(Me.ListaDevice.FirstDisplayedScrollingRowIndex).Selected = True
                    i = DeviceGridHelper.FindCurrentRowIndex(Me.ListaDevice)
                End If
            End If
        End If
        If i >= 0 Then
            ' The device file path for the current row is built by the shared helper and handed to
            ' LoadDeviceData before the folder and list selections are restored.
            Dim go As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(Me.ListaDevice, i)
            LoadDeviceData(go)
        End If

        '------------------------------------------------------------------------------------

        ' carica conf da db (da dtb)
        '------------------------------------------------------------------------------------
        If StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _dataFolder, "Directory", False) <> "" Then
            ' The history setting "DirectoryH" is read only when a "Directory" setting exists; it
            ' is loaded into the address box's history list.
            If StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _dataFolder, "DirectoryH", False) <> "" Then
                Dim ListaRecentVisited As List(Of String) = ConnectionServices.ConnectionManager.StringaToStringList(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _dataFolder, "DirectoryH", False), "")
                ConnectionServices.ConnectionManager.FillPathHistory(Me.indirizzo, ListaRecentVisited)
            End If

            Dim gd As String
            gd = StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _dataFolder, "Directory", False)

            ' Paths of two characters or fewer are ignored. A saved folder that no longer exists
            ' falls back to the root of drive C, and the address box is then validated.
            If Len(gd) > 2 Then
                Try
                    If System.IO.Directory.Exists(gd) Then
                        CalneZa.MessageModule.MessageBoxHelper.SelectPath(Me.TreeDirectoryControl, gd)                    'cambia la directory visualizzando nel listbox i files contenuti nella directory specificata
                        Me.indirizzo.Text = gd
                    Else
                        CalneZa.MessageModule.MessageBoxHelper.SelectPath(Me.TreeDirectoryControl, "c:\")                    'cambia la directory visualizzando nel listbox i files contenuti nella directory specificata
                        Me.indirizzo.Text = "c:\"
                    End If
                    validazione_indirizzo()
                Catch ex As System.Exception

                    ' A failure while moving the tree or validating is only written to the debug
                    ' output; loading continues with whatever folder the tree shows.
                    SuperDebugPrint(ex.Message)

                End Try
            End If
        End If

        ' File lists are refreshed from the tree's current path even when no folder setting was
        ' found, so the lists match what the tree shows.
        RefreshFileLists(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(Me.TreeDirectoryControl))

        Dim Str1 As String
        Dim Str2 As String
        Dim Codice As Integer
        Dim CodiceTabella As Integer
        Dim ListaSetupTabSel As String

        '--------------------------------------------------

        Str1 = Trim(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _dataFolder, "ListaBinSelectedName", False))
        ' The saved binary name is looked up in column 1 of ListaBin. Tag ends up holding the
        ' selected binary name, or "" when nothing was chosen.
        Me.ListaBin.Enabled = False
        Me.ListaBin.Tag = ""

        ' When the name is found, Codice is used as the row to select. Row 0 is deselected first
        ' so that the restored row is the only selection.
        If CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(Me.ListaBin, Str1, 1, Codice) Then
            Me.ListaBin.Tag = Str1
            CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(Me.ListaBin, Str1, 1, Codice)
            Me.ListaBin.Rows(0).Selected = False
            Me.ListaBin.Rows(Codice).Selected = True
        Else
            ' The fallback to row 0 happens only when ListaBin has more than one row. With a
            ' single row and no saved match, Tag stays "" and firmware transmission stays disabled
            ' below.
            If Me.ListaBin.Rows.Count > 1 Then
                Codice = 0
                Str1 = CStr(Me.ListaBin.Rows(Codice).Cells(1).Value)
                Me.ListaBin.Tag = Str1
                CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(Me.ListaBin, Str1, 1, Codice)
                Me.ListaBin.Rows(Codice).Selected = True
            End If
        End If
        Me.ListaBin.Enabled = True


        '--------------------------------------------------

        Str2 = Trim(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _dataFolder, "ListaTabSelectedName", False))
        Me.MainCalibrationList.Enabled = False
        Me.MainCalibrationList.Tag = ""
        ' Same restore for the main calibration list, using the "ListaTabSelectedName" setting.
        ' Its fallback to row 0 applies whenever the list has at least one row.
        If CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(Me.MainCalibrationList, Str2, 1, CodiceTabella) Then
            Me.MainCalibrationList.Tag = Str2
            CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(Me.MainCalibrationList, Str2, 1, CodiceTabella)
            Me.MainCalibrationList.Rows(0).Selected = False
            Me.MainCalibrationList.Rows(CodiceTabella).Selected = True
        Else
            If Me.MainCalibrationList.Rows.Count > 0 Then
                CodiceTabella = 0
                ' Example: no saved match and three rows; row 0 is chosen and its column-1 text
                ' becomes the Tag that later enables TrasmettiEntrambi.
                Str2 = CStr(Me.MainCalibrationList.Rows(CodiceTabella).Cells(1).Value)
                Me.MainCalibrationList.Tag = Str2
                CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(Me.MainCalibrationList, Str2, 1, CodiceTabella)
                Me.MainCalibrationList.Rows(CodiceTabella).Selected = False
                Me.MainCalibrationList.Rows(CodiceTabella).Selected = True
            End If
        End If
        Me.MainCalibrationList.Enabled = True

        '--------------------------------------------------

        ListaSetupTabSel = Trim(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _dataFolder, "ListaSetupTabSelectedName", False))
        Me.SetupCalibrationList.Enabled = False
        Me.SetupCalibrationList.Tag = ""
        ' Same restore for the setup calibration list, using the "ListaSetupTabSelectedName"
        ' setting. CodiceTabella is reused from the main list, so it holds that list's row until
        ' this lookup sets it.
        If CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(Me.SetupCalibrationList, ListaSetupTabSel, 1, CodiceTabella) Then
            Me.SetupCalibrationList.Tag = ListaSetupTabSel
            CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(Me.SetupCalibrationList, ListaSetupTabSel, 1, CodiceTabella)
            Me.SetupCalibrationList.Rows(0).Selected = False
            Me.SetupCalibrationList.Rows(CodiceTabella).Selected = True
        Else
            If Me.SetupCalibrationList.Rows.Count > 0 Then
                CodiceTabella = 0
                ' Here the Tag is filled straight from the cell, and that Tag is then passed as
                ' the value to look up.
                Me.SetupCalibrationList.Tag = CStr(Me.SetupCalibrationList.Rows(CodiceTabella).Cells(1).Value)
                CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(Me.SetupCalibrationList, Me.SetupCalibrationList.Tag, 1, CodiceTabella)
                Me.SetupCalibrationList.Rows(CodiceTabella).Selected = False
                Me.SetupCalibrationList.Rows(CodiceTabella).Selected = True
            End If
        End If
        Me.SetupCalibrationList.Enabled = True

        ' Runs after ListaBin's selection and Tag are settled, since it reflects the selected
        ' binary.
        UpdateSelectedBinInfo()

        ' Both calibration lists are reduced to a single selected row before the transfer view is
        ' updated.
        SelectSingleRow(Me.MainCalibrationList)
        SelectSingleRow(Me.SetupCalibrationList)

        UpdateTransferView(True)
        '------------------------------------------------------------------------------------

        Try

            ' If the lookup throws, i keeps the row index found earlier in this method.
            i = DeviceGridHelper.FindCurrentRowIndex(Me.ListaDevice)

        Catch ex As System.Exception

        End Try

        If i >= 0 Then

            ' The device name in ValueColumn is turned into the main device's full path. Its
            ' multi-device suffix is stripped before checking that the file exists.
            Dim DeviceFileName As String = CStr(Me.ListaDevice.Rows(i).Cells("ValueColumn").Value)
            Dim DeviceFileFullPath As String = StartupModule.SharedData.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(DeviceFileName)

            If System.IO.File.Exists(StartupModule.SharedData.CleanMultiDeviceSuffix(DeviceFileFullPath)) Then
                ' Destination tables come from the shared MemoryMap table only when that table has
                ' been loaded.
                If ProgrammingConstants.SharedDataSet IsNot Nothing AndAlso ProgrammingConstants.SharedDataSet.Tables.Contains("MemoryMap") Then
                    ' Str of a positive number starts with a space, so type 2 gives the filter
                    ' "CalibrationType= 2". Rows come back in Counter order, which fixes the
                    ' numbering of destination entries.
                    Dim rowsToCopy As DataRow() = ProgrammingConstants.SharedDataSet.Tables("MemoryMap").Select("CalibrationType=" & Str(DeviceGridHelper.PendingByteValue), "Counter ASC")
                    Dim listaRowsTabDownload As DataRow() = {}
                    Dim listaRowsTabUpload As DataRow() = {}
                    Dim listaRowsTabEditable As DataRow() = {}
                    Dim listaRowsTabExportable As DataRow() = {}
                    ' Splits the matching rows into download, upload, editable and exportable
                    ' sets. Only the upload set is used in this method.
                    StartupModule.SharedData.RicavaInsiemi_download_upload_editable_exportable(rowsToCopy,
                                                      DeviceGridHelper.PendingByteValue,
                                                      listaRowsTabDownload,
                                                      listaRowsTabUpload,
                                                      listaRowsTabEditable,
                                                      listaRowsTabExportable)
                    Dim ind_max_table As Integer = listaRowsTabUpload.Length
                    ' With no uploadable tables, ListaDestTab and _destinationTabNames keep their
                    ' previous contents.
                    If ind_max_table > 0 Then
                        Me.ListaDestTab.Items.Clear()
                        ' _destinationTabNames is kept parallel to ListaDestTab, holding the bare
                        ' description at the same index as each display entry.
                        _destinationTabNames.Clear()
                        If ind_max_table = 1 Then
                            Dim StrLingua As String
                            StrLingua = ""
                            Str1 = ""
                            Try
                                ' The description column follows the default language: language id
                                ' 2 gives "DescL2". A missing column leaves the description empty
                                ' and the entry reads "#1 ".
                                StrLingua = StringaNonNull(listaRowsTabUpload(0)("DescL" & Trim(Str(StartupModule.DefaultLanguageId))))
                            Catch Exx As Exception

                                SuperDebugPrint(Exx.Message)

                            End Try
                            ' Display text is the 1-based position plus the description, for
                            ' example "#1 " followed by the first table's description.
                            Str1 = "#" + Str(1).Trim + " " + StrLingua
                            Me.ListaDestTab.Items.Add(Str1)
                            _destinationTabNames.Add(StrLingua)
                        Else
                            ' i counts from 1 for display while rows are read at i - 1, so row 0
                            ' becomes "#1", row 1 "#2", and so on.
                            For i = 1 To ind_max_table
                                Dim StrLingua As String
                                StrLingua = ""
                                Str1 = ""
                                Try
                                    StrLingua = StringaNonNull(listaRowsTabUpload(i - 1)("DescL" & Trim(Str(StartupModule.DefaultLanguageId))))
                                Catch Exx As Exception

                                    SuperDebugPrint(Exx.Message)

                                End Try
                                Str1 = "#" + Str(i).Trim + " " + StrLingua
                                Me.ListaDestTab.Items.Add(Str1)
                                _destinationTabNames.Add(StrLingua)
                            Next i
                        End If
                        For i = 0 To Me.ListaDestTab.Items.Count - 1
                            ' Unchecking is done only when there is more than one entry; a lone
                            ' entry's check state is not touched here.
                            If Me.ListaDestTab.Items.Count > 1 Then
                                Me.ListaDestTab.SetItemChecked(i, False)
                            End If

                        Next i

                        Dim LastSelected As Integer = -1

                        Try

                            ' The stored index goes through Val, which turns non-numeric text into
                            ' 0. Any exception leaves LastSelected at -1, so the first entry is
                            ' checked.
                            LastSelected = CInt(Val(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _dataFolder, "ListaDestTab", False)))

                        Catch Exx As Exception

                        End Try

                        ' A stored index is applied only if it lies within the list and the list
                        ' has more than one entry. For example, with three entries, index 5 checks
                        ' nothing, while index 1 checks "#2".
                        If LastSelected > -1 Then
                            If ListaDestTab.Items.Count > 0 Then
                                If ListaDestTab.Items.Count > LastSelected Then
                                    If ListaDestTab.Items.Count > 1 Then
                                        Me.ListaDestTab.SetItemChecked(LastSelected, True)
                                    End If
                                End If
                            End If
                        Else
                            If Me.ListaDestTab.Items.Count > 0 Then
                                If ListaDestTab.Items.Count > 1 Then
                                    Me.ListaDestTab.SetItemChecked(0, True)
                                End If
                            End If
                        End If

                    End If

                End If

            End If

        End If

        ' TrasmettiEntrambi needs a main calibration Tag here, and the ListaBin check below can
        ' still switch it off. So it ends enabled only when both Tags are non-empty.
        If CStr(Me.MainCalibrationList.Tag) = "" Then
            Me.TrasmettiEntrambi.Enabled = False
        Else
            Me.TrasmettiEntrambi.Enabled = True
        End If

        ' TrasmettiFirmware depends on ListaBin's Tag alone.
        If CStr(Me.ListaBin.Tag) = "" Then
            Me.TrasmettiFirmware.Enabled = False
            Me.TrasmettiEntrambi.Enabled = False
        Else
            Me.TrasmettiFirmware.Enabled = True
        End If

        ' Adjusted again because rows were hidden and removed after the first adjustment.
        CorreggiRappresentazioneVerticalScrollBarDataGridView(Me.ListaDevice)

        Me.ListaDevice.Enabled = True

        Me.TreeDirectoryControl.Enabled = True

        Me.indirizzo.Enabled = True

        Me.ListaBin.Enabled = True

        Me.MainCalibrationList.Enabled = True

        Me.ListaDestTab.Enabled = True

        Me.SetupCalibrationList.Enabled = True

        i = DeviceGridHelper.FindCurrentRowIndex(Me.ListaDevice)

        ' Called with False here after True earlier, once all lists and destination tables hold
        ' their final selections.
        UpdateTransferView(False)

        i = DeviceGridHelper.FindCurrentRowIndex(Me.ListaDevice)
        ' Runs after every control is enabled and filled, just before _isBusy is cleared.
        AppendShortcutTexts()

        ' _isBusy is cleared as the last step, after all controls and buttons have their final
        ' state.
        _isBusy = False

    End Sub


#End Region


End Class
End Namespace
