' Lets the user pick a device and a calibration or bin file, then either programs that file into
' the device or saves a copy of it under a new name. SendCalibrationToDevice and
' SaveCalibrationFile take the same steps first: resolve the selected device row, reject
' containers and missing files, then wait for the file to be free of other users within
' _waitTimeoutMs. ReloadDeviceSelection refreshes the file lists when the device selection
' changes, and the collapse handlers use _isCollapsing to keep it from running mid-collapse.
' ChiusuraControllo saves per-device state and the three lists' selected names before raising
' CloseMe.
Imports System.IO
Imports App.Notifications
Imports DeviceGridUtilities
Imports DeviceProgramming
Imports TalvaLor
Imports DorroLio
Imports CalneZa
Imports JalriRia
Imports PriteVia
Imports RemoteDeviceManagementInterface

Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits System.Windows.Forms.UserControl


#Region " Private Member"

    ''' <summary>
    ''' Emptied together with ListaDestTab.Items on every device selection change, so it always
    ''' describes the destination tabs of the current device only.
    ''' </summary>
    Private _destinationTabNames As New List(Of String)
    ''' <summary>
    ''' Delay massimo(in millisecondi) di attesa autorizzazione lettura/scrittura file calibrazione
    ''' </summary>
    Private _waitTimeoutMs As Integer = 5000

#End Region

    Public Sub New()
        ' The debug message goes out before InitializeComponent, so it is sent even if building
        ' the designer controls fails.
        SendDebugMessage(5, "frmTrasTable start")

        ' Chiamata richiesta da Progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        CalneZa.MessageModule.MessageBoxHelper.InitializeDirectoryTree(TreeDirectoryControl)

        ' All four grids take the same row height, read from StartupModule.WriteRetryCount, so
        ' changing that value resizes the rows of every list at once.
        ListaDevice.RowTemplate.Height = StartupModule.WriteRetryCount
        ListaBin.RowTemplate.Height = StartupModule.WriteRetryCount
        MainCalibrationList.RowTemplate.Height = StartupModule.WriteRetryCount
        SetupCalibrationList.RowTemplate.Height = StartupModule.WriteRetryCount
    End Sub

#Region " Avvio Calibrazione da DataGrid "

    ''' <summary>
    ''' Starts the Programming/Loading for the selected File and Device
    ''' </summary>
    ''' <param name="selectedCalibDatagridview"></param>
    ''' <remarks></remarks>
    Private Sub SendCalibrationToDevice(ByVal selectedCalibDatagridview As DataGridView)
        ' ShowWarning and RetryBonding are passed to ProgramDevice and read only after it returns
        ' 0, to decide whether message 40 is shown.
        Dim ShowWarning As Boolean
        Dim RetryBonding As Boolean
        ' An upper bound of -1 gives an empty array with zero elements, passed where ProgramDevice
        ' expects an instruction list.
        Dim dummy_list(-1) As TalvaLor.Programming.Instruction
        '
        Dim CurrentDeviceFileFolderPath As String
        ' With no selected row the method ends before anything is checked or disabled.
        If ListaDevice.SelectedRows.Count = 0 Then Exit Sub
        Dim rowIndex As Integer = ListaDevice.SelectedRows.Item(0).Index
        ' The hidden DeviceIndexColumn holds the row index into the Devices table, which need not
        ' match the grid row index.
        Dim deviceIndex As Integer = ListaDevice.Rows(rowIndex).Cells("DeviceIndexColumn").Value
        ' Stays 0 when the setup list is used; for the main list it becomes the checked
        ' destination index, and both password calls receive it plus one.
        Dim branchCheckedInTheCurrentDeviceProgrammingCommand As Integer = 0
        Dim TabelType As Byte
        ' verifico se il device selezionato è un container  vero o falso
        'Che non sia un container
        'verifico se il device esiste
        Dim currentDeviceFileFullPath As String
        Dim calibrationFileFullPath As String

        ' A device with ChildrenCount above zero is a container, and only leaf devices can be
        ' programmed.
        If CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(deviceIndex).Item("ChildrenCount")) > 0 Then Exit Sub
        currentDeviceFileFullPath =
            StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, rowIndex)
        '
        If Not File.Exists(StartupModule.SharedData.CleanMultiDeviceSuffix(currentDeviceFileFullPath)) Then
            MainMenuNotifier.FlagSeven = True
            Exit Sub
        End If
        ' The file name comes from whichever grid was passed in and is joined to the current tree
        ' folder to form the full calibration path.
        CurrentDeviceFileFolderPath = GetSelectedFileName(selectedCalibDatagridview)
        calibrationFileFullPath = CalneZa.MessageModule.MessageBoxHelper.NormalizeSlash(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl) & "\" & CurrentDeviceFileFolderPath)
        'Controllo se il file esiste 
        If File.Exists(calibrationFileFullPath) = False Then
            MainMenuNotifier.FlagSeven = True
            Exit Sub
        End If
        ' If the calibration does not match the device, nothing happens and no message is shown.
        If VerificaCalibrazioneXMLCondevice(calibrationFileFullPath, currentDeviceFileFullPath) Then
            Dim sw As New Stopwatch : sw.Start()
            ' The timeout is checked before each FileIsInUse test, so a file that is free at once
            ' passes after one pass; a file still locked after 5000 ms shows message 103 with its
            ' path and aborts.
            Do
                If sw.ElapsedMilliseconds > _waitTimeoutMs Then
                    Dim inUseParams() As String = {calibrationFileFullPath}
                    CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 103, inUseParams)
                    Exit Sub
                End If
            Loop While FileIsInUse(calibrationFileFullPath)
            ' The main calibration list needs a checked destination tab and takes its type from
            ' DeviceGridHelper.PendingByteValue; the setup list always uses type 3 and branch 0.
            If selectedCalibDatagridview.Name = MainCalibrationList.Name Then
                branchCheckedInTheCurrentDeviceProgrammingCommand = DeviceGridHelper.FindSelectedCheckedIndex(ListaDestTab)
                ' A negative index means no tab is checked, so the method ends while the control
                ' is still enabled.
                If branchCheckedInTheCurrentDeviceProgrammingCommand < 0 Then Exit Sub
                TabelType = DeviceGridHelper.PendingByteValue
            Else
                TabelType = 3
            End If
            StartupModule.ServerNodes(0).ECTCommObj.SCO_Server_CheckCodiceInterfacciaCan(DongleStartup.CommandFlags.DeviceConnected, 0, 0)
            ' The control stays disabled until the end of this block, which also makes
            ' ChiusuraControllo set CloseRequested instead of closing during programming.
            Me.Enabled = False
            Dim CurrentPassword As String = "" : Dim PswDescription() As CalneZa.CommonModuleAC.KeyValue = {}
            ' Branch numbers are passed one-based here, so a checked index of 0 is sent as 1.
            ProcessAndWindowModule.CalibrationPasswordNeedsToBeCleared(TabelType, branchCheckedInTheCurrentDeviceProgrammingCommand + 1)

            ' Builds a random name in the temporary folder to hold the binary; it is deleted after
            ' programming whether or not programming succeeded.
            Dim TempBinFile As String = Path.Combine(Path.GetTempPath(), path2:=Path.GetRandomFileName)
            Dim NewCalibrationThread As Calibration = New Calibration _
                (StartupModule.DefaultLanguageId, StartupModule.ServerNodes(0).ECTCommObj, StartupModule.IsUpdateAvailable, StartupModule.SharedData, _
                 StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.DevicesRootPath)
            NewCalibrationThread.Requested_Calibration_Type_assignment = TabelType
            NewCalibrationThread.BasicCalibrationInfo.Devicename = StartupModule.CurrentDeviceId
            ' The requested type is set to TabelType while BasicCalibrationInfo.TabelType is set
            ' to 0, so the two fields differ.
            NewCalibrationThread.BasicCalibrationInfo.TabelType = 0
            NewCalibrationThread.BasicCalibrationInfo.CurrentDeviceIsEncrypted = ProgrammingConstants.DeviceIsEncrypted
            ' When the binary is built into TempBinFile, ProgramDevice is called; otherwise only
            ' the conversion failure box is shown.
            If NewCalibrationThread.CreaFileBinarioCheContieneIDatiDellaCalibrazione _
              (False, AppForms.AppContext.MainFormContainer.frmMDI, MainFormController._isDeviceMode, ProgrammingConstants.SessionTag, ProgrammingConstants.SharedDataSet, ProgrammingConstants.DeviceIsEncrypted, _
               branchCheckedInTheCurrentDeviceProgrammingCommand, calibrationFileFullPath, "", TempBinFile, StartupModule.KeyField, 0) Then
                ' Message 40 is considered only when ProgramDevice returns 0.
                If ProgrammingConstants.ProgramDevice(AppForms.AppContext.MainFormContainer.frmMDI, False, "", "", 0, "", 0, TempBinFile, calibrationFileFullPath, TabelType, branchCheckedInTheCurrentDeviceProgrammingCommand, currentDeviceFileFullPath, "", _
                                dummy_list, PswDescription, 1, CurrentPassword, "0", ShowWarning, RetryBonding) = 0 Then
                    If ShowWarning Then
                        ' The flags are sent as strings, so RetryBonding = False gives the
                        ' parameters {"True", "False"}.
                        Dim params(1) As String : params(0) = CStr(Not RetryBonding) : params(1) = CStr(RetryBonding)
                        CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 40, params)
                    End If
                End If
                ' Runs whenever the binary was built, whatever ProgramDevice returned.
                ProcessAndWindowModule.CalibrationPasswordHasChanged(TabelType, branchCheckedInTheCurrentDeviceProgrammingCommand + 1, MainMenuNotifier.ProgrammerMessageManagerName())
            Else
                MsgBox("Failed to convert calibration file to binary format", MsgBoxStyle.Exclamation, "!")
            End If
            ' The Calibration object is closed on both the success and the conversion-failure
            ' paths.
            NewCalibrationThread.Close()
            If File.Exists(TempBinFile) Then
                ' Any error while deleting is ignored, which can leave the temporary file behind.
                Try
                    File.Delete(TempBinFile)
                Catch ex As Exception
                End Try
            End If
            ' Enabled again only on paths that reached the programming block; the earlier exits
            ' never disabled it.
            Me.Enabled = True
        End If
    End Sub

    Private Sub UpdateInfoVisibility(ByVal sender As Object, ByVal e As EventArgs)
        ' F5 sets FlagSeven only when CheckDev returns False and GetAsyncKeyState reports the key.
        If Not CheckDev() AndAlso MainFormController.GetAsyncKeyState(Keys.F5) <> 0 Then
            MainMenuNotifier.FlagSeven = True
        End If
        StartupModule.AdjustTimerInterval(MyTimer)
        If info.Items.Count > 0 Then
            ' And is not short-circuiting, so all three conditions are always evaluated; the first
            ' info item is shown only for a device without children, with ConsistencyCheckEnabled
            ' equal to 1 and StatusFlagOne off.
            If _hasNoChildren And StartupModule.ConsistencyCheckEnabled = 1 And (Not MainMenuNotifier.StatusFlagOne) Then
                Try
                    ' Any error while changing the item's visibility is ignored, and the status
                    ' bar update still runs.
                    info.Items(0).Visible = True
                Catch
                End Try
                MainFormController.UpdateDeviceStatusBar(info, StartupModule.CurrentDeviceId)
            Else
                Try
                    info.Items(0).Visible = False
                Catch
                End Try
            End If
        End If
    End Sub


#Region "Gestione Comprimi Deviceselezionato"

    ''' <summary>
    ''' Undoes OnTreeCollapsing once the node has collapsed, so selection changes are handled again
    ''' and input is accepted.
    ''' </summary>
    Private Sub OnTreeCollapsed(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsedEventArgs) Handles ListaDevice.NodeCollapsed
        _isCollapsing = False
        Me.Cursor = Cursors.Default
        Me.Enabled = True
    End Sub
    Private Sub OnTreeCollapsing(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsingEventArgs) Handles ListaDevice.NodeCollapsing
        ' Setting the flag first makes ReloadDeviceSelection ignore the selection changes the
        ' collapse raises.
        _isCollapsing = True
        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor
    End Sub

#End Region

    ''' <summary>
    '''  Mostra i file di calibrazione installati per il device ed i file Bin da programmare
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ReloadDeviceSelection(ByVal sender As Object, ByVal e As EventArgs) Handles ListaDevice.SelectionChanged
        ' Skips reloading while busy, while IsLicenseValid is set, while a node is collapsing, or
        ' when the grid is disabled, empty or has no selection; the inner Or is not
        ' short-circuiting, so all three checks inside the parentheses run.
        If _isBusy OrElse StartupModule.IsLicenseValid OrElse _isCollapsing OrElse (Not ListaDevice.Enabled Or ApplicationContext.ConfigLocations.CountRows(ListaDevice) = 0 Or ListaDevice.SelectedRows.Count = 0) Then Exit Sub
        Dim SelectedRowIndex As Integer = ListaDevice.SelectedRows(0).Index
        'trovo device file path
        Dim currentDeviceFileFullPath As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, SelectedRowIndex)
        LoadDeviceData(currentDeviceFileFullPath)
        ' Destination tabs are cleared before the view is rebuilt for the newly selected device.
        ListaDestTab.Items.Clear() : _destinationTabNames.Clear()
        ' The transfer view is updated both before and after the file lists are reloaded from the
        ' current tree folder.
        UpdateTransferView(True)
        RefreshFileLists(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))
        UpdateTransferView(True)
        ConnectionServices.ConnectionManager.Scroll_Lista_Devices_All_Desired_CurrentCondition(ListaDevice)
        DeviceGridHelper.AttachGridAndApply(ListaDevice)
    End Sub


#End Region

#Region "Gestione Comandi a MenuTendina"


    ''' <summary>
    ''' Stops the file watcher and inputs first; if the control is already disabled by programming
    ''' or a collapse, it only sets CloseRequested and returns without saving anything.
    ''' </summary>
    Public Sub ChiusuraControllo()
        AppForms.AppContext.MainFormContainer.frmMDI.MyFileSystemWatcher.EnableRaisingEvents = False
        indirizzo.Enabled = False

        TreeDirectoryControl.Enabled = False
        If Not Me.Enabled Then
            ConnectionServices.ConnectionManager.CloseRequested = True : Exit Sub
        End If

        ListaDevice.Enabled = False
        ' The file lists' handlers act only while enabled: Mono's disposal of the page clears the lists' selections.
        ListaBin.Enabled = False : MainCalibrationList.Enabled = False : SetupCalibrationList.Enabled = False
        MyTimer.Enabled = False

        Dim listaDevicesIndex As Integer = 0
        Dim selectedDeviceGridRowIndex As Integer
        Dim deviceIndex As Integer
        Dim deviceFileFullPath As String
        ' Each selected device row is saved with its file path and the unique id taken from its
        ' Devices table row.
        For Each selectedRow As DataGridViewRow In ListaDevice.SelectedRows
            selectedDeviceGridRowIndex = selectedRow.Index
            deviceIndex = ListaDevice.Rows(selectedDeviceGridRowIndex).Cells("DeviceIndexColumn").Value
            deviceFileFullPath = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, selectedDeviceGridRowIndex)
            ApplicationContext.ConfigLocations.ResetCallbackMenuBack(_dataFolder, _
                            "Device", _
                            deviceFileFullPath, _
                            StartupModule.SharedData.GetIdUnicoDaRiga(deviceIndex))
            listaDevicesIndex = listaDevicesIndex + 1
        Next
        'salvo l'ultima riga selezionata nella listaCalibrazione di destinazione
        Try
            ' CStr of a Nothing tag compares equal to "", so lists with no remembered selection
            ' are skipped.
            If CStr(ListaBin.Tag) <> "" Then
                ' Each list's name is saved inside its own Try, so one failure is logged and does
                ' not stop the other two saves.
                StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _dataFolder, "ListaBinSelectedName", CStr(ListaBin.Tag), False, False)
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        Try
            If CStr(MainCalibrationList.Tag) <> "" Then
                StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, _
                 StartupModule.DeviceAlterMode, _
                    ApplicationContext.ConfigLocations.UserFileName, _
                    _dataFolder, _
                    "ListaTabSelectedName", _
                    CStr(MainCalibrationList.Tag), _
                    False, _
                    False)
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        Try
            If CStr(SetupCalibrationList.Tag) <> "" Then
                StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, _
                StartupModule.DeviceAlterMode, _
                   ApplicationContext.ConfigLocations.UserFileName, _
                   _dataFolder, _
                   "ListaSetupTabSelectedName", _
                   CStr(SetupCalibrationList.Tag), _
                   False, _
                   False)
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        ' The data set is disposed only after the device loop and the three saves.
        DisposeDataSet()
        If Not AppForms.AppContext.MainFormContainer.frmMDI.MainBarLayout.Enabled Then AppForms.AppContext.MainFormContainer.frmMDI.MainBarLayout.Enabled = True
        RaiseEvent CloseMe()
    End Sub
#End Region

#Region "Drag Drop"
    ''' <summary>
    ''' Runs on mouse up, despite its name, and passes the click to DeviceGridHelper to show the
    ''' grid's context menu.
    ''' </summary>
    Private Sub OnDeviceListMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ListaDevice.MouseUp
        Call DeviceGridHelper.ShowGridContextMenu(ListaDevice, e)
    End Sub
#End Region

#Region " Salvataggio calibrazione "

    ''' <summary>
    ''' Copies the selected bin file to a path the user picks, using the same device and file checks
    ''' and the same wait as SendCalibrationToDevice.
    ''' </summary>
    Private Sub SaveCalibrationFile(ByVal sender As Object, ByVal e As EventArgs) Handles SalvaSRecord_B.Click
        Dim dummy_list(-1) As TalvaLor.Programming.Instruction
        '
        If ListaDevice.SelectedRows.Count = 0 Then Exit Sub
        Dim selectedBinName As String
        Dim calibrationFileFullPath As String
        Dim SelectedRowIndex As Integer
        ' This one-byte array is replaced by the file contents once the file is free.
        Dim Array_Calibration As Byte() = New Byte(0) {}
        SelectedRowIndex = ListaDevice.SelectedRows(0).Index
        Dim deviceIndex As Integer = ListaDevice.Rows(SelectedRowIndex).Cells("DeviceIndexColumn").Value
        ' verifico se il device selezionato è un container  vero o falso
        If CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(deviceIndex).Item("ChildrenCount")) > 0 Then Exit Sub
        'trovo device file path
        Dim currentDeviceFileFullPath As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, SelectedRowIndex)
        ' Unlike the missing calibration file case, a missing device file ends without setting
        ' FlagSeven.
        If Not File.Exists(StartupModule.SharedData.CleanMultiDeviceSuffix(currentDeviceFileFullPath)) Then Exit Sub
        selectedBinName = GetSelectedBinName()
        'controllo se il file di calibrazione esiste
        calibrationFileFullPath = CalneZa.MessageModule.MessageBoxHelper.NormalizeSlash(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl) & "\" & selectedBinName)
        If Not File.Exists(calibrationFileFullPath) Then
            MainMenuNotifier.FlagSeven = True
            Exit Sub
        End If
        Dim sw As New Stopwatch
        sw.Start()
        Do
            If sw.ElapsedMilliseconds > _waitTimeoutMs Then
                Dim inUseParams() As String = {calibrationFileFullPath}
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 103, inUseParams)
                Exit Sub
            End If
        Loop While FileIsInUse(calibrationFileFullPath)
        Array_Calibration = File.ReadAllBytes(calibrationFileFullPath)
        ' An empty source file ends the method without opening a dialog.
        If Array_Calibration.Length <> 0 Then
            Dim dialogTitle As String = ""
            Dim fileFilter As String = ""
            fileFilter = ECTConst.filtroAltreCalibrazioniSxx_Save1
            ' A leading pipe would leave an empty first entry in the filter string, so it is
            ' removed.
            If fileFilter.StartsWith("|") Then fileFilter = fileFilter.Substring(1)
            dialogTitle = MessageTexts.DialogTexts.GetText("SAVE_XBIN_TITLE", "STANDARD_SAVE")
            Dim saveDialog As New SaveFileDialog()
            Dim previousServerConnected As Boolean
            Dim fileAccepted As Boolean
            Do
                saveDialog.InitialDirectory = CalneZa.MessageModule.MessageBoxHelper.NormalizeSlash(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))
                saveDialog.FileName = GetFileWithoutExt(selectedBinName)
                saveDialog.Title = dialogTitle
                ' Evaluates to "S19".
                saveDialog.DefaultExt = UCase(Replace(".S19", ".", ""))
                saveDialog.Filter = fileFilter
                saveDialog.RestoreDirectory = True
                ' The system overwrite prompt is off because the overwrite question is asked with
                ' message 25 below.
                saveDialog.OverwritePrompt = False
                previousServerConnected = StartupModule.IsServerConnected
                ' IsServerConnected is forced to True while the dialog is open and restored after
                ' both Cancel and OK.
                StartupModule.IsServerConnected = True
                If saveDialog.ShowDialog(AppForms.AppContext.MainFormContainer.frmMDI) <> DialogResult.OK Then
                    StartupModule.IsServerConnected = previousServerConnected
                    Exit Sub
                End If
                StartupModule.IsServerConnected = previousServerConnected
                fileAccepted = False
                If File.Exists(saveDialog.FileName) Then
                    Dim overwriteParams() As String = {vbCrLf & saveDialog.FileName}
                    Dim answer As MsgBoxResult = CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.YesNo, 25, overwriteParams)
                    ' Cancel ends the method; No leaves fileAccepted False, so the dialog opens
                    ' again.
                    If answer = MsgBoxResult.Cancel Then Exit Sub
                    If answer = MsgBoxResult.Yes Then fileAccepted = True
                Else
                    fileAccepted = True
                End If
            Loop While Not fileAccepted OrElse Len(GetFileExtWithoutDot(saveDialog.FileName)) <= 0
            Dim destinationFileFullPath As String = ""
            ' A trimmed name of four characters or fewer is not saved; a full path such as
            ' "C:\x.s19" has eight and passes.
            If Len(Trim(saveDialog.FileName)) > 4 Then
                destinationFileFullPath = Trim(saveDialog.FileName)
                Dim destinationExtension As String = "." & GetExtension(destinationFileFullPath)
                If destinationFileFullPath <> "" Then
                    ' The source extension is passed upper-cased, so a selected "cal.s19" gives
                    ' "S19".
                    SaveCalibrationRecords(currentDeviceFileFullPath, Array_Calibration, UCase(GetFileExtWithoutDot(selectedBinName)), False, destinationFileFullPath)
                End If
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
