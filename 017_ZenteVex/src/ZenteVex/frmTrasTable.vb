' Manages file lists and transfers for a device: three grids list firmware binaries and main and
' setup calibration files, and buttons save the selected file through the program manager or start
' an upload. Load2 must run first, because it builds every grid with the hidden Check column at
' index 0 and Name at index 1, and the name lookups read index 1. Each save handler follows the
' same order: connect to the server, reload session data with LoadDeviceData, build the path from
' the directory tree plus the selected name, then wait until the file is free. After a successful
' save, the MemoryMap table in ProgrammingConstants.SharedDataSet decides whether ConvertToS19
' also writes an S19 copy. The transmit handlers disable the control and run RunCalibrationUpload
' between BusyIndicator.Start and Stop on MyTimer.
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.Controls
Imports DevComponents.DotNetBar
Imports System.IO
Imports System.Type
Imports System.Data.Common
Imports CalneZa.EvneZa
Imports ControlHelper
Imports PriteVia
Imports DeviceProgramming
Imports JalriRia
Imports DeviceGridUtilities
Imports MessageTexts

Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits System.Windows.Forms.UserControl

    Public Event CloseMe As CloseMeEventHandler
#Region "Menu test and configuration"
    ''' <summary>
    ''' Resolves the data folder and window title from the menu id and localizes the control. It
    ''' then rebuilds the three file grids with the same layout, leaves them disabled, fills the
    ''' device lists and finally starts MyTimer.
    ''' </summary>
    Public Sub Load2(ByVal id_menu As String)
        _dataFolder = DorroLio.EFIDbModule.Trasforma_CallerName(id_menu)
        _hasNoChildren = False
        Carico_lingua_form(DialogTexts.AppMenuFile, StartupModule.LanguageCode, Me, Me.Name, False)
        'N.B.: nella collection deve esistere il dominio specificato dalla variabile DOMINIO che contiene il nome del caller
        AppForms.AppContext.MainFormContainer.frmMDI.Title.Text = DeviceGridHelper.GetLocalizedMenuText("frmMainMenu", id_menu, Nothing)

        '****************************
        'MEMORY MAP CALIBRATION
        MainCalibrationList.Enabled = False
        MainCalibrationList.Rows.Clear()
        MainCalibrationList.Columns.Clear()
        ' Column 0 is hidden, so Name lands at index 1, which GetSelectedBinName and
        ' GetSelectedFileName read back by position; adding or reordering columns here breaks
        ' those lookups.
        MainCalibrationList.Columns.Add("Check", "")
        MainCalibrationList.Columns("Check").Visible = False
        MainCalibrationList.Columns.Add("Name", DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_FILE_NAME", Nothing))
        MainCalibrationList.Columns.Add("Date", DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DATE", Nothing))
        MainCalibrationList.Columns.Add("Size", DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_SIZE", Nothing))

        SetupCalibrationList.Enabled = False
        SetupCalibrationList.Rows.Clear()
        SetupCalibrationList.Columns.Clear()
        SetupCalibrationList.Columns.Add("Check", "")
        SetupCalibrationList.Columns("Check").Visible = False
        SetupCalibrationList.Columns.Add("Name", DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_FILE_NAME", Nothing))
        SetupCalibrationList.Columns.Add("Date", DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DATE", Nothing))
        SetupCalibrationList.Columns.Add("Size", DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_SIZE", Nothing))
        '*****************************
        '*****************************
        ListaBin.Enabled = False
        ListaBin.Rows.Clear()
        ListaBin.Columns.Clear()
        ListaBin.Columns.Add("Check", "")
        ListaBin.Columns("Check").Visible = False
        ListaBin.Columns.Add("Name", DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_FILE_NAME", Nothing))
        ListaBin.Columns.Add("Date", DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DATE", Nothing))
        ListaBin.Columns.Add("Size", DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_SIZE", Nothing))
        '*****************************

        Call PopulateDeviceLists()

        InfoLabel.Text = DeviceGridHelper.GetLocalizedMenuText("ToolTip", "F5", Nothing)

        ' A failure to focus the device list only reaches the debug output, so loading still goes
        ' on to enable the timer.
        Try
            ListaDevice.Select()
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        CalneZa.MessageModule.SendDebugMessage(5, "Mem TT.load2 6")

        ' MyTimer is the same timer that the transmit handlers later pass to BusyIndicator.Start
        ' and Stop.
        MyTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Makes the destination table list act as a single choice: the clicked item becomes selected,
    ''' CheckOnlyOne is applied and the transfer view is refreshed.
    ''' </summary>
    Private Sub OnListaDestTabItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListaDestTab.ItemCheck
        If ListaDestTab.Enabled = False OrElse ListaDestTab.Items.Count <= 0 Then Exit Sub

        ' While the list is disabled, any ItemCheck event raised in the meantime, for instance by
        ' CheckOnlyOne changing other items, exits at the guard above instead of re-entering this
        ' handler.
        ListaDestTab.Enabled = False
        ListaDestTab.SelectedIndex = e.Index
        CalneZa.MessageModule.MessageBoxHelper.CheckOnlyOne(ListaDestTab)
        Call UpdateTransferView(False)
        ListaDestTab.Enabled = True

        Call ConnectionServices.ConnectionManager.RedrawTables(ListaDestTab)
    End Sub

#End Region
    ''' <summary>
    ''' Saves the firmware file selected in ListaBin through ProgramManager's SAVE_FIRMWARE_NK
    ''' routine and, when the MemoryMap settings allow, also writes an S19 copy. The file lists and
    ''' transfer view are refreshed afterwards.
    ''' </summary>
    Private Sub OnSaveFirmwareClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalvaBinNk.Click
        Dim nome_file_bin As String
        Dim devname As String
        Dim ok As Boolean
        Dim SaveWithInfo As Boolean

        If MainFormController.ConnectToServer(False) = MsgBoxResult.Cancel Then
            Exit Sub
        End If

        ' Session data is reloaded before the selection is read, so the save uses the current
        ' SessionTag and SharedDataSet.
        LoadDeviceData(ProgrammingConstants.SessionTag)
        nome_file_bin = GetSelectedBinName()
        devname = CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl)
        ' If nothing is selected, the name is empty and the path is just the folder; File.Exists
        ' then returns False and the handler leaves after raising FlagSeven.
        Dim nome_file_bin_full As String = CalneZa.MessageModule.MessageBoxHelper.NormalizeSlash(devname & "\" & nome_file_bin)

        If Not IO.File.Exists(nome_file_bin_full) Then
            App.Notifications.MainMenuNotifier.FlagSeven = True
            Exit Sub
        End If

        Dim tm As Stopwatch = New Stopwatch()
        tm.Start()

        ' The file is checked once before any timeout test; while FileIsInUse keeps returning
        ' True, the loop spins until _waitTimeoutMs has passed. At that point it shows message 103
        ' with the path and abandons the save.
        Do
            If (tm.ElapsedMilliseconds > _waitTimeoutMs) Then
                Dim args(0) As String
                args(0) = nome_file_bin_full
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 103, args)
                Exit Sub
            End If
        Loop While CalneZa.FileModule.FileIsInUse(nome_file_bin_full)

        Dim myHdrCptInfo As String = ""
        Dim allDbRows As New List(Of String)

        ' myHdrCptInfo is read after this call as the path of the produced .hdr or .cpt file, both
        ' for the recent-files menu and as the input to ConvertToS19.
        ok = ApplicationContext.ConfigLocations.ProgramManager.Gestione_frmTrasTable_SAVE_FIRMWARE_NK(AppForms.AppContext.MainFormContainer.frmMDI,
                                                       False,
                                                       DeviceType.NK,
                                                       ProgrammingConstants.SharedDataSet,
                                                       ProgrammingConstants.DeviceIsEncrypted,
                                                       ProgrammingConstants.SessionTag,
                                                       nome_file_bin_full,
                                                       CInt(StartupModule.CrpOutputEnabled),
                                                       False,
                                                       myHdrCptInfo,
                                                       SaveWithInfo,
                                                       allDbRows)

        If ok Then
            ApplicationContext.ConfigLocations.RefreshLastUsedFilesConfigurationMenu(myHdrCptInfo)
            ' The extension loses its dot and is upper-cased to match MemoryMap IDs: "cal.bin"
            ' gives ".bin" and then "BIN". A bare "." has length 1 and is left as it is.
            Dim file_ext As String = Path.GetExtension(nome_file_bin)
            If file_ext.Length > 1 Then
                file_ext = file_ext.Substring(1, file_ext.Length() - 1).ToUpper()
            End If
            If (ProgrammingConstants.SharedDataSet IsNot Nothing) Then
                If ((ProgrammingConstants.SharedDataSet.Tables.Count > 0) And (ProgrammingConstants.SharedDataSet.Tables.Contains("MemoryMap"))) Then
                    ' Only the first MemoryMap row whose ID equals the extension is used; with no
                    ' matching row, no S19 is produced.
                    Dim memmap As DataRow() = ProgrammingConstants.SharedDataSet.Tables("MemoryMap").Select("ID='" + file_ext + "'")
                    If (memmap.Length > 0) AndAlso ((memmap(0).Table.Columns.Contains("SRecordStartAddress")) And
                          (memmap(0).Table.Columns.Contains("SRecordMaxSize")) And
                          (memmap(0).Table.Columns.Contains("SRecordFill")) And
                          (memmap(0).Table.Columns.Contains("SRecordAutoGen"))) Then
                        ' An S19 is generated only when the start address, maximum size and fill
                        ' are all non-empty and SRecordAutoGen is true.
                        If ((memmap(0).Item("SRecordStartAddress").ToString() = "") Or
                          (memmap(0).Item("SRecordMaxSize").ToString() = "") Or
                          (memmap(0).Item("SRecordFill").ToString() = "") Or
                            (CBool(memmap(0).Item("SRecordAutoGen")) = False)
                                    ) Then
                            ' do nothing
                        Else
                            ConvertToS19(myHdrCptInfo, file_ext)
                        End If
                    End If
                Else
                    ' When the dataset has no MemoryMap table, or no dataset exists, device data
                    ' is reloaded instead of attempting S19 generation.
                    LoadDeviceData(ProgrammingConstants.SessionTag)
                End If
            Else
                LoadDeviceData(ProgrammingConstants.SessionTag)
            End If
        End If

        ' The lists and transfer view are refreshed whether the save succeeded or not.
        Call RefreshFileLists(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))
        Call UpdateTransferView(False)
    End Sub

    ''' <summary>
    ''' Writes an S19 copy of a .hdr or .cpt file with its first 64 bytes dropped. Any other
    ''' extension returns without writing anything, and so does a file of 64 bytes or fewer.
    ''' </summary>
    Private Sub ConvertToS19(ByVal fullNameHdrCpt As String, ByVal memName As String)

        Dim sson As String = ""
        Dim dataBinArray() As Byte
        Dim dataBinArraySVH() As Byte
        Dim newBinPath As String

        Select Case Path.GetExtension(fullNameHdrCpt).ToUpper
            Case ".HDR"
                sson = "_hdr"
            Case ".CPT"
                sson = "_cpt"
            Case Else
                Exit Sub
        End Select

        dataBinArray = IO.File.ReadAllBytes(fullNameHdrCpt)
        ' For a 1088-byte file, the new array gets upper bound 1088 - 64 - 1 = 1023, so it holds
        ' 1024 bytes copied from offsets 64 to 1087.
        If dataBinArray.Length > 64 Then
            '64 sono i bytes dell'ID del prodotto (Nk) che non fanno parte della traduzione s19 richiesta dalla revision
            ReDim dataBinArraySVH(dataBinArray.Length - 64 - 1)
            Array.Copy(dataBinArray, 64, dataBinArraySVH, 0, dataBinArray.Length - 64)

            ' For "C:\dev\cal.CPT", the output is "C:\dev\cal_cpt.S19": same folder and base name,
            ' plus the type suffix.
            newBinPath = IO.Path.Combine(IO.Path.GetDirectoryName(fullNameHdrCpt), IO.Path.GetFileNameWithoutExtension(fullNameHdrCpt)) + sson + ".S19"
            '----------------------------------------------------------------------------------------------------------
            ' dato che bin equivale al cpt, non crea nessun file, se bin
            SaveCalibrationRecords(ProgrammingConstants.SessionTag, dataBinArraySVH, memName, True, newBinPath)
            '----------------------------------------------------------------------------------------------------------
        End If
    End Sub

    ''' <summary>
    ''' Asks SelectRowByValue to find the row whose column 1 matches ListaBin.Tag and returns that
    ''' row's Name cell. If no row is found, it returns an empty string.
    ''' </summary>
    Private Function GetSelectedBinName() As String

        Dim row As Integer
        If CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(ListaBin, CStr(ListaBin.Tag), 1, row) = False Then
            GetSelectedBinName = ""
            Exit Function
        End If

        Return CStr(ListaBin.Rows(row).Cells(1).Value)

    End Function

    ''' <summary>
    ''' Works like GetSelectedBinName but for any grid, matching column 1 against that grid's own
    ''' Tag.
    ''' </summary>
    Private Function GetSelectedFileName(ByVal sender As DataGridView) As String

        Dim row As Integer
        If CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(sender, CStr(sender.Tag), 1, row) = False Then
            GetSelectedFileName = ""
            Exit Function
        End If

        Return CStr(sender.Rows(row).Cells(1).Value)

    End Function

    ''' <summary>
    ''' Shared by the main and setup calibration save buttons. It converts the selected PC file into
    ''' a temporary binary through a Calibration object, saves that temporary file with SAVE_MAP_NK
    ''' to the table checked in ListaDestTab, optionally writes an S19 copy, and then removes the
    ''' temporary file.
    ''' </summary>
    Private Sub OnSaveCalibrationClick2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveSetupCalibrationNK.Click, SaveMainCalibrationNK.Click
        Dim SaveWithInfo As Boolean
        Dim NomeFilesulPC As String
        Dim DirStr As String
        Dim NomeFileBin As String
        Dim index_table As Integer

        Dim ok As Boolean

        Dim dataGrid As System.Windows.Forms.DataGridView

        Select Case CType(sender, DevComponents.DotNetBar.ButtonX).Name
            Case SaveMainCalibrationNK.Name
                dataGrid = MainCalibrationList
                ' The main list uses type 1 and the setup list uses type 3; the same value goes to
                ' the Calibration object and to SAVE_MAP_NK.
                index_table = 1 ' VBasic index
            Case SaveSetupCalibrationNK.Name
                dataGrid = SetupCalibrationList
                index_table = 3
            Case Else
                Exit Sub
        End Select

        If MainFormController.ConnectToServer(False) = MsgBoxResult.Cancel Then
            Exit Sub
        End If

        LoadDeviceData(ProgrammingConstants.SessionTag)
        NomeFilesulPC = GetSelectedFileName(dataGrid)
        DirStr = CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl)
        NomeFileBin = CalneZa.MessageModule.MessageBoxHelper.NormalizeSlash(DirStr & "\" & NomeFilesulPC)

        If Not IO.File.Exists(NomeFileBin) Then
            App.Notifications.MainMenuNotifier.FlagSeven = True
            Exit Sub
        End If

        Dim tm As Stopwatch = New Stopwatch()
        tm.Start()

        Do
            If (tm.ElapsedMilliseconds > _waitTimeoutMs) Then
                Dim args(0) As String
                args(0) = NomeFileBin
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 103, args)
                Exit Sub
            End If
        Loop While CalneZa.FileModule.FileIsInUse(NomeFileBin)

        Dim calTableIndex As Integer
        ' With no destination table checked, the index is negative and the handler ends silently
        ' after the file checks.
        calTableIndex = DeviceGridHelper.FindSelectedCheckedIndex(ListaDestTab)

        If calTableIndex >= 0 Then
            Dim NomeFilesulDev As String = ""
            ' GetRandomFileName yields a unique name in the temp folder; this file links the
            ' conversion step to the map save step.
            Dim NomeFileSacrificioSavePrimaClonazione As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName)

            ' The object is built from the startup session state: the first server node's
            ' communication object, the shared data and the devices root path. The requested
            ' calibration type is set from index_table.
            Dim calObj As TalvaLor.Calibration = New TalvaLor.Calibration(
                StartupModule.DefaultLanguageId, StartupModule.ServerNodes(0).ECTCommObj, StartupModule.IsUpdateAvailable, StartupModule.SharedData, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.DevicesRootPath) With {.Requested_Calibration_Type_assignment = index_table}

            calObj.BasicCalibrationInfo.Devicename = StartupModule.CurrentDeviceId
            calObj.BasicCalibrationInfo.TabelType = CalibrazioneAssoluta_TabelType.BinData
            calObj.BasicCalibrationInfo.CurrentDeviceIsEncrypted = ProgrammingConstants.DeviceIsEncrypted

            ' The selected PC file and the temporary path go in together with calTableIndex. A
            ' False result shows the message below and skips the map save.
            ok = calObj.CreaFileBinarioCheContieneIDatiDellaCalibrazione(False, AppForms.AppContext.MainFormContainer.frmMDI, MainFormController._isDeviceMode, ProgrammingConstants.SessionTag, ProgrammingConstants.SharedDataSet, ProgrammingConstants.DeviceIsEncrypted, calTableIndex,
                                                                         NomeFileBin, "", NomeFileSacrificioSavePrimaClonazione, StartupModule.KeyField, 0)
            '--------------------------------

            If ok = True Then

                '---------------------------------------------------------------------------------------------------------
                '
                ' SAVE MAP_NK --> TEMP\FILENAME.CPT
                Dim allDbRows As New List(Of String)
                ' SAVE_MAP_NK reads the temporary file and leaves the resulting device-side path
                ' in NomeFilesulDev, which is then used for the recent-files menu and for
                ' ConvertToS19.
                ok = ApplicationContext.ConfigLocations.ProgramManager.Gestione_frmTrasTable_SAVE_MAP_NK(AppForms.AppContext.MainFormContainer.frmMDI,
                                                       False,
                                                       DeviceType.NK,
                                                       ProgrammingConstants.SharedDataSet,
                                                       ProgrammingConstants.DeviceIsEncrypted,
                                                       ProgrammingConstants.SessionTag,
                                            NomeFileSacrificioSavePrimaClonazione,
                                                   index_table, calTableIndex,
                                                       NomeFilesulDev,
                                                       SaveWithInfo,
                                                       allDbRows,
                                                       CInt(StartupModule.CrpOutputEnabled),
                                                       False)
                If ok = True Then
                    ApplicationContext.ConfigLocations.RefreshLastUsedFilesConfigurationMenu(NomeFilesulDev)
                    Dim file_ext As String = Path.GetExtension(NomeFilesulPC)
                    If file_ext.Length > 1 Then
                        file_ext = file_ext.Substring(1, file_ext.Length() - 1).ToUpper()
                    End If
                    ' If there is no dataset or no MemoryMap table, this yields an empty array, so
                    ' no S19 is written; unlike the firmware save, no LoadDeviceData fallback runs
                    ' here.
                    Dim memmap As DataRow() = If(ProgrammingConstants.SharedDataSet IsNot Nothing AndAlso ProgrammingConstants.SharedDataSet.Tables.Contains("MemoryMap"), ProgrammingConstants.SharedDataSet.Tables("MemoryMap").Select("ID='" + file_ext + "'"), New DataRow() {})
                    If (memmap.Length > 0) AndAlso ((memmap(0).Table.Columns.Contains("SRecordStartAddress")) And
                          (memmap(0).Table.Columns.Contains("SRecordMaxSize")) And
                          (memmap(0).Table.Columns.Contains("SRecordFill")) And
                          (memmap(0).Table.Columns.Contains("SRecordAutoGen"))) Then
                        If ((memmap(0).Item("SRecordStartAddress").ToString() = "") Or
                                  (memmap(0).Item("SRecordMaxSize").ToString() = "") Or
                                  (memmap(0).Item("SRecordFill").ToString() = "") Or
                                    (CBool(memmap(0).Item("SRecordAutoGen")) = False)
                                            ) Then
                            ' do nothing
                        Else
                            ConvertToS19(NomeFilesulDev, Path.GetExtension(NomeFilesulPC).Replace(".", ""))
                        End If
                    End If
                End If
            Else
                MsgBox("Failed to convert calibration file to binary format", MsgBoxStyle.Exclamation, "!")
            End If

            ' Cleanup runs after both outcomes of the conversion. The object is closed before the
            ' temporary file is deleted, and any error during deletion is ignored, which leaves
            ' the file in the temp folder.
            calObj.Close()
            ' se esiste il file temporaneo lo cancello
            If IO.File.Exists(NomeFileSacrificioSavePrimaClonazione) Then
                Try
                    IO.File.Delete(NomeFileSacrificioSavePrimaClonazione)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles TrasmettiBinario: it keeps the whole control disabled and shows the busy indicator
    ''' for the duration of RunCalibrationUpload.
    ''' </summary>
    Private Sub OnRefreshClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrasmettiBinario.Click
        If MainFormController.ConnectToServer(False) = MsgBoxResult.Cancel Then Exit Sub
        Me.Enabled = False
        DeviceUiServices.BusyIndicator.Start(MyTimer)

        Call RunCalibrationUpload(False)
        DeviceUiServices.BusyIndicator.Stop(MyTimer)
        Me.Enabled = True
    End Sub


    ''' <summary>
    ''' Refreshes the transmit buttons, then narrows them with the dongle flags: firmware needs
    ''' FirmwareEnabled, and the "both" button also needs TableEnabled.
    ''' </summary>
    Private Sub OnTransmitFirmwareClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrasmettiFirmware.Click
        If MainFormController.ConnectToServer(False) = MsgBoxResult.Cancel Then Exit Sub
        DeviceUiServices.BusyIndicator.UpdateTransmitButtons()
        TrasmettiFirmware.Enabled = TrasmettiFirmware.Enabled And DongleStartup.CommandFlags.FirmwareEnabled
        TrasmettiEntrambi.Enabled = TrasmettiEntrambi.Enabled And DongleStartup.CommandFlags.FirmwareEnabled And DongleStartup.CommandFlags.TableEnabled

        ' Without firmware permission, an authorization message appears only when an interface is
        ' connected or the device is on Ethernet; otherwise the handler returns without any
        ' message.
        If Not DongleStartup.CommandFlags.FirmwareEnabled Then
            If StartupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or
                MainFormController.IsEthernetDevice(StartupModule.CurrentDeviceId) Then
                Dim args(0) As String
                args(0) = "Send Firmware"
                DeviceGridHelper.ShowAuthorizationFailureMessage(DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, args)
                Exit Sub
            End If
        Else
            ' Same busy sequence as OnRefreshClick, except that session data is reloaded before
            ' the upload starts.
            Me.Enabled = False
            DeviceUiServices.BusyIndicator.Start(MyTimer)
            LoadDeviceData(ProgrammingConstants.SessionTag)
            Call RunCalibrationUpload(False)
            DeviceUiServices.BusyIndicator.Stop(MyTimer)
            Me.Enabled = True
        End If

    End Sub
End Class
End Namespace
