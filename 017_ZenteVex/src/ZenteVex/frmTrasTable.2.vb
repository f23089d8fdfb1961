' Lets the user pick firmware, table and calibration files from a device data folder and send them
' to the connected device. RefreshFileLists fills three grids (ListaBin, MainCalibrationList,
' SetupCalibrationList) from a folder path. It decides which grids and send buttons appear from
' DeviceGridHelper.PendingShortValue, PendingByteValue and the MemoryMap table of
' ProgrammingConstants.SharedDataSet, and hands per-extension scanning to AddTableRows and
' ListFilesIntoGrid. The two click handlers connect to the server, check dongle command flags, and
' run the transfer while the control is disabled and the busy indicator runs. ListFilesIntoGrid
' only appends rows, so RefreshFileLists clears each grid first and restores its previously
' selected "Name" afterwards.
Imports System.Windows.Forms
Imports System.IO
Imports CalneZa
Imports JalriRia
Imports PriteVia
Imports DeviceGridUtilities
Imports DeviceProgramming

Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits System.Windows.Forms.UserControl

#Region "Variabili"
#End Region

#Region "Table"

    ''' <summary>
    ''' Sends firmware plus calibration together. The ConnectToServer prompt comes first, so Cancel
    ''' aborts before the log is cleared or any button changes. When both TablePcAllowed and
    ''' TableCmdAllowed are set, the control is disabled and the busy indicator started around
    ''' LoadDeviceData followed by RunCalibrationUpload(True). Device data is therefore loaded
    ''' before the upload, and the user cannot click again mid-transfer.
    ''' </summary>
    Private Sub SendFirmwareClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrasmettiEntrambi.Click
        Dim Messaggio As String()
        '-----------------------------------------------------
        If MsgBoxResult.Cancel = MainFormController.ConnectToServer(False) Then Exit Sub
        '-----------------------------------------------------
        DeviceUiServices.BusyIndicator.PulisciLog()
        '-----------------------------------------------------
        TrasmettiFirmware.Enabled = TrasmettiFirmware.Enabled And DongleStartup.CommandFlags.TablePcAllowed
        ' These lines can only turn buttons off, never back on: combining the flag with And and
        ' the current Enabled keeps an already disabled button disabled.
        TrasmettiEntrambi.Enabled = TrasmettiEntrambi.Enabled And DongleStartup.CommandFlags.TablePcAllowed And DongleStartup.CommandFlags.TableCmdAllowed
        '--------------------------------------------
        If Not (DongleStartup.CommandFlags.TablePcAllowed And DongleStartup.CommandFlags.TableCmdAllowed) Then
            ' The denial message is shown only when the interface reports connected or the current
            ' device is Ethernet; otherwise the handler ends without transferring anything.
            If (StartupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormController.IsEthernetDevice(StartupModule.CurrentDeviceId)) Then
                '--------------------------------------------
                Messaggio = New String() {"Send Firmware + Calibration"}
                DeviceGridHelper.ShowAuthorizationFailureMessage(MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, Messaggio)
                Exit Sub
            End If
        Else
            '-----------------------------------------------------
            Me.Enabled = False
            '-----------------------------------------------------
            DeviceUiServices.BusyIndicator.Start(MyTimer)
            '--------------------------------------------
            LoadDeviceData(ProgrammingConstants.SessionTag)
            '--------------------------------------------
            RunCalibrationUpload(True)
            '--------------------------------------------
            DeviceUiServices.BusyIndicator.Stop(MyTimer)
            '-----------------------------------------------------
            Me.Enabled = True
            '-----------------------------------------------------
        End If
    End Sub
    ''' <summary>
    ''' Handles both calibration send buttons. The sender's Name picks the grid whose files go to
    ''' SendCalibrationToDevice, and any other sender exits before connecting. Main calibration
    ''' needs TableCmdAllowed when PendingByteValue is 1 and TableFwAllowed otherwise; setup
    ''' calibration needs TableBinAllowed. A missing flag disables the button and always ends the
    ''' handler, with the authorization message shown only if the interface is connected or the
    ''' device is Ethernet.
    ''' </summary>
    Private Sub SendCalibrationClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SendMainCalibration.Click, SendSetupCalibration.Click
        Dim Messaggio As String()
        Dim ListaTrasmissione As DataGridView
        '-----------------------------------------------------
        If CType(sender, DevComponents.DotNetBar.ButtonX).Name = SendMainCalibration.Name Then
            ListaTrasmissione = MainCalibrationList
        ElseIf CType(sender, DevComponents.DotNetBar.ButtonX).Name = SendSetupCalibration.Name Then
            ListaTrasmissione = SetupCalibrationList
        Else
            Exit Sub
        End If
        '-----------------------------------------------------
        If MsgBoxResult.Cancel = MainFormController.ConnectToServer(False) Then Exit Sub
        '-----------------------------------------------------
        DeviceUiServices.BusyIndicator.PulisciLog()
        '-----------------------------------------------------
        If CType(sender, DevComponents.DotNetBar.ButtonX).Name = SendMainCalibration.Name Then
            ' PendingByteValue is the same value RefreshFileLists compares with the MemoryMap
            ' CalibrationType column when filling MainCalibrationList. Value 1 is checked against
            ' TableCmdAllowed; any other value is reported as learn calibration and checked
            ' against TableFwAllowed.
            If DeviceGridHelper.PendingByteValue = 1 Then
                SendMainCalibration.Enabled = SendMainCalibration.Enabled And DongleStartup.CommandFlags.TableCmdAllowed
                If Not DongleStartup.CommandFlags.TableCmdAllowed Then
                    If Not (StartupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormController.IsEthernetDevice(StartupModule.CurrentDeviceId)) Then Exit Sub
                    '--------------------------------------------
                    Messaggio = New String() {"Send Main Calibration"}
                    DeviceGridHelper.ShowAuthorizationFailureMessage(MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, Messaggio)
                    Exit Sub
                End If
            Else
                SendMainCalibration.Enabled = SendMainCalibration.Enabled And DongleStartup.CommandFlags.TableFwAllowed
                If Not DongleStartup.CommandFlags.TableFwAllowed Then
                    If Not (StartupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormController.IsEthernetDevice(StartupModule.CurrentDeviceId)) Then Exit Sub
                    '--------------------------------------------
                    Messaggio = New String() {"Send Learn Calibration"}
                    DeviceGridHelper.ShowAuthorizationFailureMessage(MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, Messaggio)
                    Exit Sub
                End If
            End If
        ElseIf CType(sender, DevComponents.DotNetBar.ButtonX).Name = SendSetupCalibration.Name Then
            SendSetupCalibration.Enabled = SendSetupCalibration.Enabled And DongleStartup.CommandFlags.TableBinAllowed
            If Not DongleStartup.CommandFlags.TableBinAllowed Then
                If Not (StartupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormController.IsEthernetDevice(StartupModule.CurrentDeviceId)) Then Exit Sub
                '--------------------------------------------
                Messaggio = New String() {"Send Setup Calibration"}
                DeviceGridHelper.ShowAuthorizationFailureMessage(MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, Messaggio)
                Exit Sub
            End If
        End If
        '-----------------------------------------------------
        Me.Enabled = False
        '-----------------------------------------------------
        DeviceUiServices.BusyIndicator.Start(MyTimer)
        '--------------------------------------------------------
        LoadDeviceData(ProgrammingConstants.SessionTag)
        '--------------------------------------------------------
        SendCalibrationToDevice(ListaTrasmissione)
        '--------------------------------------------------------
        DeviceUiServices.BusyIndicator.Stop(MyTimer)
        '--------------------------------------------------------
        Me.Enabled = True
        '-----------------------------------------------------
    End Sub

#End Region

#Region "PROCEDURE Interne"
    ''' <summary>
    ''' Lists into DgExt the files in sPath for each extension named by the ID column of table
    ''' SheetName in DSToadd. Filter False skips everything. IDs, trimmed and upper-cased, that
    ''' appear in TabExts are skipped, so TabExts must hold upper-case names without the dot, as
    ''' RefreshFileLists does with {"TAB","ECF"}. With bWHole set, only rows whose ToDeviceVia is
    ''' non-zero are listed. A repeated ID lists the same files twice, because the grid is only
    ''' appended to.
    ''' </summary>
    Private Sub AddTableRows(ByVal sPath As String, ByVal DSToadd As DataSet, _
                                  ByVal DgExt As DataGridView, _
                                  ByVal SheetName As String, _
                                  ByVal TabExts As List(Of String), _
                                  ByVal Filter As Boolean, _
                                  ByVal bWHole As Boolean, ByVal FWH As Boolean, ByVal NFWH As Boolean)
        Dim T As String = ""

        If Not Filter Then Exit Sub
        With DSToadd
            Dim Table As DataTable = .Tables(SheetName)

            If Table.Rows.Count > 0 Then
                For Q1 As Integer = 0 To Table.Rows.Count - 1
                    T = Trim(UCase(CStr(Table.Rows(Q1).Item("ID"))))
                    If Not TabExts.Contains(UCase(T)) Then
                        Dim bPerform As Boolean = False
                        If bWHole Then
                            If CInt(Table.Rows(Q1).Item("ToDeviceVia")) <> 0 Then bPerform = True
                        Else
                            bPerform = True
                        End If
                        If bPerform Then
                            ListFilesIntoGrid(sPath, T, DgExt, FWH, NFWH)
                        End If
                    End If
                Next
            End If
        End With
    End Sub
    ''' <summary>
    ''' Appends one row per matching file in sPath to Grid: a blank first cell, the file name, the
    ''' last-write time as "yyyy/MM/dd HH:mm", and the size followed by " Byte". For extensions TAB,
    ''' ECF or LRN, FWH also adds *.CDFX files and NFWH also adds *.S19, *.S28 and *.S37 files. For
    ''' example, sExt ".ecf" with both flags set gathers ECF, CDFX, S19, S28 and S37 files into one
    ''' list. Paths matched by MatchesFilter are dropped and the rest are sorted with
    ''' FileDateComparer before being added.
    ''' </summary>
    Private Sub ListFilesIntoGrid(ByVal sPath As String, ByVal sExt As String, _
                             ByVal Grid As DataGridView, _
                             ByVal FWH As Boolean, ByVal NFWH As Boolean)
        '-----------------------------------------------------
        Dim FileInfo(3) As String
        ' Grid is disabled while rows are added and then set back to this saved state, so a grid
        ' the caller had already disabled stays disabled.
        Dim wasEnabled As Boolean = Grid.Enabled
        '-----------------------------------------------------
        Grid.Enabled = False
        '----------------------------
        sExt = Replace(sExt, ".", "")
        '----------------------------
        Dim dir As String()
        ' Starts as a zero-length array, so a missing folder leaves nothing to list instead of
        ' Nothing.
        ReDim dir(-1)
        Try
            If Directory.Exists(sPath) Then
                ' Directory.GetFiles with a three-character extension pattern such as "*.TAB" also
                ' matches longer extensions that begin with it, such as ".TABX".
                dir = Directory.GetFiles(sPath, "*." & sExt)
                If FWH AndAlso (UCase(sExt) = "TAB" Or UCase(sExt) = "ECF" Or UCase(sExt) = "LRN") Then
                    Dim dir1 As String() = Directory.GetFiles(sPath, "*.CDFX")
                    ' Each extra set is appended by growing dir and copying into the new tail.
                    ' With 3 files and 2 CDFX files, dir grows to 5 and the CDFX names land at
                    ' indexes 3 and 4.
                    Array.Resize(dir, dir.Length + dir1.Length)
                    Array.Copy(dir1, 0, dir, dir.Length - dir1.Length, dir1.Length)
                End If
                If NFWH AndAlso (UCase(sExt) = "TAB" Or UCase(sExt) = "ECF" Or UCase(sExt) = "LRN") Then
                    Dim dir1 As String() = Directory.GetFiles(sPath, "*.S19")
                    Array.Resize(dir, dir.Length + dir1.Length)
                    Array.Copy(dir1, 0, dir, dir.Length - dir1.Length, dir1.Length)
                    Dim dir2 As String() = Directory.GetFiles(sPath, "*.S28")
                    Array.Resize(dir, dir.Length + dir2.Length)
                    Array.Copy(dir2, 0, dir, dir.Length - dir2.Length, dir2.Length)
                    Dim dir3 As String() = Directory.GetFiles(sPath, "*.S37")
                    Array.Resize(dir, dir.Length + dir3.Length)
                    Array.Copy(dir3, 0, dir, dir.Length - dir3.Length, dir3.Length)
                End If
            End If
        Catch ex As Exception
            ' A failure during scanning is only printed. dir keeps whatever was assigned before
            ' the failure, and those files are still listed.
            SuperDebugPrint(ex.Message)
        End Try
        '----------------------------
        Dim myFNC As New DeviceGridHelper.FileDateComparer
        '----------------------------
        If dir.Length > 0 Then
            Dim ListElem As New List(Of String)
            ListElem = dir.ToList()
            ' RemoveAll drops every path for which MatchesFilter returns True; if none remain, the
            ' grid gets no rows from this call.
            ListElem.RemoveAll(AddressOf MatchesFilter)
            If ListElem.Count > 0 Then
                dir = ListElem.ToArray()
                '----------------------------
                Array.Sort(dir, myFNC)
                '-----------------------------------------------------
                Dim Q1 As Integer
                '----------------------------
                If dir.Length > 0 Then
                    For Q1 = 0 To dir.Length - 1
                        FileInfo(0) = ""
                        FileInfo(1) = Path.GetFileName(dir(Q1))
                        FileInfo(2) = VB6_Formatxx(File.GetLastWriteTime(dir(Q1)), "yyyy/MM/dd HH:mm")
                        FileInfo(3) = New System.IO.FileInfo(dir(Q1)).Length & " Byte"
                        Grid.Rows.Add(FileInfo)
                    Next
                End If
                '----------------------------
            End If
        End If
        '----------------------------
        CorreggiRappresentazioneVerticalScrollBarDataGridView(Grid)
        '-----------------------------------------------------
        Grid.Enabled = wasEnabled
        '----------------------------
    End Sub
    ''' <summary>
    ''' Returns True for Nothing, for a zero-length string and for a string made only of whitespace.
    ''' Returns False as soon as it finds the first non-whitespace character.
    ''' </summary>
    Private Function IsBlankText(ByVal text As String) As Boolean
        If text Is Nothing Then
            IsBlankText = True
        Else
            For Q1 As Integer = 0 To text.Length - 1
                If Not Char.IsWhiteSpace(text(Q1)) Then
                    IsBlankText = False
                    Exit Function
                End If
            Next
            IsBlankText = True
        End If
    End Function
#End Region
#Region "Random"
    '-----------------------------------------------------
    Private Sub RefreshFileLists(ByVal s20 As String)
        ' Rebuilds the three file grids from folder s20 and sets which send buttons and split
        ' panels are shown. Each grid's selected "Name" is read before clearing and put back
        ' afterwards, so the choice survives a refresh if that file is still listed.
        ' PendingShortValue 0 lists HDR, CPT, HDP and CRP files with TrasmettiBinario and
        ' collapses the calibration panel. Any other value shows TrasmettiFirmware and lists
        ' MemoryMap extensions unless the value is 2. The calibration grids are filled only when
        ' MemoryMap and PendingByteValue call for them.
        Dim SelectedTag As String
        Dim SelectedMainTag As String
        Dim SelectedSetupTag As String
        '----------------------------
        ListaBin.Enabled = False
        SelectedTag = GetCurrentItem(ListaBin, "Name")
        ListaBin.Rows.Clear()
        ListaBin.Tag = ""
        MainCalibrationList.Enabled = False
        SelectedMainTag = GetCurrentItem(MainCalibrationList, "Name")
        MainCalibrationList.Rows.Clear()
        MainCalibrationList.Tag = ""
        SetupCalibrationList.Enabled = False
        SelectedSetupTag = GetCurrentItem(SetupCalibrationList, "Name")
        SetupCalibrationList.Rows.Clear()
        SetupCalibrationList.Tag = ""
        '-----------------------------------------------------
        TrasmettiFirmware.Enabled = False
        '-----------------------------------------------------
        Dim s As String = DeviceGridHelper.GetFileExtensionByType(ProgrammingConstants.SharedDataSet, DeviceGridHelper.PendingByteValue)
        '----------------------------
        If DeviceGridHelper.PendingShortValue = 0 Then
            ' Each call sorts only its own batch of files, so before RestoreSortSettings the rows
            ' are grouped by extension in this order.
            ListFilesIntoGrid(s20, ".HDR", ListaBin, False, False)
            ListFilesIntoGrid(s20, ".CPT", ListaBin, False, False)
            ListFilesIntoGrid(s20, ".HDP", ListaBin, False, False)
            ListFilesIntoGrid(s20, ".CRP", ListaBin, False, False)
            DeviceGridHelper.RestoreSortSettings(_dataFolder, ListaBin, 1)
            '--------------------------------------------
            TrasmettiFirmware.Visible = False
            TrasmettiBinario.Visible = True
            '-----------------------------------------------------
            TrasmettiBinario.Enabled = ListaBin.Rows.Count > 0
            '--------------------------------------------
        Else
            TrasmettiFirmware.Visible = True
            ' When PendingShortValue is 2, ListaBin stays empty and TrasmettiFirmware stays
            ' visible but disabled from the earlier reset.
            If DeviceGridHelper.PendingShortValue <> 2 Then
                '--------------------------------------------
                Dim s9 As String = "MemoryMap"
                '----------------------------
                Dim bTabella As Boolean
                If Not ProgrammingConstants.SharedDataSet Is Nothing Then
                    If ProgrammingConstants.SharedDataSet.Tables.Count > 0 Then
                        ' bTabella is True if any MemoryMap row goes via CAN, UART2, CAN2 or UART.
                        ' It becomes the Filter argument of AddTableRows, so without such a row
                        ' nothing is listed. Str puts a leading space before non-negative numbers,
                        ' which DataTable filter syntax accepts.
                        bTabella = ProgrammingConstants.SharedDataSet.Tables("MemoryMap").Select("(ToDeviceVia=" & Str(Dispositivo.Canali.CAN) & ") OR (ToDeviceVia=" & Str(Dispositivo.Canali.UART2) & ") OR (ToDeviceVia=" & Str(Dispositivo.Canali.CAN2) & ") OR (ToDeviceVia=" & Str(Dispositivo.Canali.UART) & ")").Length > 0
                        '--------------------------------------------
                        Dim TabExts As List(Of String) = New List(Of String) From {Replace(".TAB", ".", ""), Replace(".ECF", ".", "")}
                        ' bWHole True lists only IDs whose ToDeviceVia is non-zero, and TAB and
                        ' ECF are excluded from ListaBin. ECF files are listed in
                        ' SetupCalibrationList below instead.
                        AddTableRows(s20, ProgrammingConstants.SharedDataSet, ListaBin, s9, TabExts, bTabella, True, False, False)
                        DeviceGridHelper.RestoreSortSettings(_dataFolder, ListaBin, 1)
                        '--------------------------------------------
                    End If
                End If
                '-----------------------------------------------------
                TrasmettiFirmware.Enabled = ListaBin.Rows.Count > 0
                '--------------------------------------------
            End If
        End If
        '--------------------------------------------
        Call SetCurrentItem(ListaBin, "Name", SelectedTag)
        ' Scrolling to the restored selection is wrapped so that any exception it raises is
        ' ignored and the refresh continues.
        If ListaBin.SelectedRows.Count > 0 Then
            Try
                ListaBin.FirstDisplayedScrollingRowIndex = ListaBin.SelectedRows(0).Index
            Catch ex As Exception

            End Try

        End If
        '--------------------------------------------
        ListaBin.Enabled = True
        ListaBin.Visible = True
        ListaBin.Refresh()
        '----------------------------
        If DeviceGridHelper.PendingShortValue = 0 Then
            '-----------------------------------------------------
            BinariETabelleSplitContainer.Panel2Collapsed = True
        Else
            Dim trovato As Boolean = False
            ' And binds tighter than Or, so this reads PendingShortValue = 1 Or (PendingShortValue
            ' = 2 And PendingByteValue is 1 or 2). With values 1 and 3 the MemoryMap is searched;
            ' with 2 and 3 it is not.
            If DeviceGridHelper.PendingShortValue = 1 Or DeviceGridHelper.PendingShortValue = 2 And (DeviceGridHelper.PendingByteValue = 1 Or DeviceGridHelper.PendingByteValue = 2) Then
                If Not ProgrammingConstants.SharedDataSet Is Nothing Then
                    If ProgrammingConstants.SharedDataSet.Tables.Count > 0 Then
                        For Each r As DataRow In ProgrammingConstants.SharedDataSet.Tables("MemoryMap").Rows
                            ' A row matches when "." plus its ID equals s case-insensitively and
                            ' its CalibrationType equals PendingByteValue. For example, s ".TAB"
                            ' with ID "tab", CalibrationType 1 and PendingByteValue 1 matches, and
                            ' the search stops at the first hit.
                            If ("." & UCase(CStr(r.Item("ID")))) = UCase(s) And CInt(r.Item("CalibrationType")) = DeviceGridHelper.PendingByteValue Then
                                trovato = True
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
            '--------------------------
            If trovato Then
                ' With IsEnabledOptionTwo off, CDFX and S-record files from the same folder are
                ' added alongside when s is TAB, ECF or LRN.
                ListFilesIntoGrid(s20, s, MainCalibrationList, Not ProgrammingConstants.IsEnabledOptionTwo, Not ProgrammingConstants.IsEnabledOptionTwo)
                '-----------------------------------------------------
                DeviceGridHelper.RestoreSortSettings(_dataFolder, MainCalibrationList, 1)
                '-----------------------------------------------------
                BinariETabelleSplitContainer.Panel2Collapsed = False
            Else
                BinariETabelleSplitContainer.Panel2Collapsed = True
            End If
            '--------------------------------------------
            Dim trovato1 As Boolean = False
            ' Same precedence as above: PendingShortValue = 1 Or (PendingShortValue = 2 And
            ' PendingByteValue = 3).
            If DeviceGridHelper.PendingShortValue = 1 Or DeviceGridHelper.PendingShortValue = 2 And DeviceGridHelper.PendingByteValue = 3 Then
                If Not ProgrammingConstants.SharedDataSet Is Nothing Then
                    If ProgrammingConstants.SharedDataSet.Tables.Count > 0 Then
                        For Each r As DataRow In ProgrammingConstants.SharedDataSet.Tables("MemoryMap").Rows
                            ' Only the first ECF row counts, and it shows the setup list only when
                            ' StartupModule.SetupMapEnabled is 1.
                            If ("." & UCase(CStr(r.Item("ID")))) = UCase(Trim(".ECF")) Then
                                trovato1 = (StartupModule.SetupMapEnabled = 1)
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
            '--------------------------
            If trovato1 Then
                ' ECF files are always listed together with CDFX, S19, S28 and S37 files here.
                ListFilesIntoGrid(s20, UCase(Trim(".ECF")), SetupCalibrationList, True, True)
                '-----------------------------------------------------
                DeviceGridHelper.RestoreSortSettings(_dataFolder, SetupCalibrationList, 1)
                '-----------------------------------------------------
                CalibrationSplitContainer.Panel2Collapsed = False
            Else
                CalibrationSplitContainer.Panel2Collapsed = True
            End If
            ' Selections are restored only after both lists are filled. This block runs only for
            ' non-zero PendingShortValue; for 0, both calibration grids stay cleared and disabled
            ' behind the collapsed panel.
            Call SetCurrentItem(MainCalibrationList, "Name", SelectedMainTag)
            If MainCalibrationList.SelectedRows.Count > 0 Then
                Try
                    MainCalibrationList.FirstDisplayedScrollingRowIndex = MainCalibrationList.SelectedRows(0).Index
                Catch ex As Exception

                End Try
            End If
            MainCalibrationList.Enabled = True
            MainCalibrationList.Visible = True
            MainCalibrationList.Refresh()
            '-------------------------------------------------
            Call SetCurrentItem(SetupCalibrationList, "Name", SelectedSetupTag)
            If SetupCalibrationList.SelectedRows.Count > 0 Then
                Try
                    SetupCalibrationList.FirstDisplayedScrollingRowIndex = SetupCalibrationList.SelectedRows(0).Index
                Catch ex As Exception

                End Try
            End If
            SetupCalibrationList.Enabled = True
            SetupCalibrationList.Visible = True
            SetupCalibrationList.Refresh()

        End If
        '--------------------------------------------
        If ListaBin.Visible Then CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaBin)
        ' Scrollbar correction applies only to visible grids. LayoutCommandRows runs last, after
        ' all the button visibility and enablement changes above.
        If MainCalibrationList.Visible Then CorreggiRappresentazioneVerticalScrollBarDataGridView(MainCalibrationList)
        If SetupCalibrationList.Visible Then CorreggiRappresentazioneVerticalScrollBarDataGridView(SetupCalibrationList)
        '--------------------------------------------
        LayoutCommandRows()
    End Sub


#End Region
End Class
End Namespace
