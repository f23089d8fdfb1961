' Hosts the device list window: a grid of device definition files with commands to create, import,
' duplicate, delete, validate, protect, export and open them. Opening or exporting a device hides
' this form and starts a separate editor process. That process's Exited event only sets a flag,
' and a 500 ms timer running TimerCode picks the flag up on the UI thread, reads the exit code and
' either restores the form or closes the application. The same timer polls
' ApplicationState.GlobalState for window, close and refresh requests. After import, duplication,
' deletion and creation, the list is rebuilt with RefreshDeviceList and the other modules are
' asked to reload through ECTDeviceChangeNotification. Window position and size persist as a
' comma-separated registry value, saved before the editor starts and when the form closes.
Imports System.IO
Imports DevComponents.DotNetBar.SuperGrid
Imports DorroLio
Imports DorroLio.ECTDeviceUILanguageManager
Imports CalneZa.CommonModuleAC
Imports CalneZa.DialogModule
Imports CalneZa.MessageModule
Imports CalneZa.ProcessAndWindowModule
Imports CalneZa.FormAndControlModule
Imports CalneZa.RegistryUtilityModule
Imports DeviceManagement


Namespace IxdeLio
Public Class FrmDeviceList

    ''' <summary>
    ''' Windows Forms timer, so Tick runs on the UI thread. It is created and started at the end of
    ''' Load with a 500 ms interval, stopped in FormClosing and restarted after a resume from sleep;
    ''' each tick runs TimerCode.
    ''' </summary>
    Private WithEvents MainTimerAsTimersTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Cancel flag for the validate-all loop in VerificaEValidaDatabase: it is cleared before the
    ''' loop starts and set by the Escape key in FrmDeviceList_KeyDown.
    ''' </summary>
    Private ExitProgressBar As Boolean
    ''' <summary>
    ''' Hand-off between the editor process's Exited event and TimerCode. AvviaDeviceEditor2 and
    ''' Esporta_1252 clear it before launch, DeviceEditor2_Exited sets it, and TimerCode clears it
    ''' again when it handles the exit, so each exit is processed once.
    ''' </summary>
    Private Property DeviceEditor2Exited As Boolean

    Sub New()


        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        Icon = My.Resources.memory
        ' Registered as the current form because every message box and dialog here receives
        ' SharedVars.CurrentForm as its owner; RestoreAfterDeviceEditor points it back here after
        ' the editor returns.
        SharedVars.CurrentForm = CType(Me, Form)

        ' Sizes toolbar icons for the screen DPI before the form is first shown; SizeChanged
        ' repeats this on every resize.
        RicalcoloParametriDipenendentiDaRisoluzioneSchermo()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Shared entry point for the load button, double-click and Enter. It acts only with a
    ''' non-empty grid and a current device index of 0 or more. A device whose Unsupported column is
    ''' true only gets message 141 and is never opened; any other device goes to LoadDatabase.
    ''' </summary>
    Public Sub EntraInEditazioneDevice()
        If ListaDeviceSuperGrid.PrimaryGrid.Rows.Count > 0 Then
            Dim IndiceDevice As Integer = SharedVars.ECTDevicesXMLClassObj.GetIndiceDeviceCorrente(ListaDeviceSuperGrid)
            If Not IndiceDevice < 0 Then
                If CBool(SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("Unsupported")) Then
                    Dim MyxRet As MsgBoxResult = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 141, {""})
                Else
                    LoadDatabase(IndiceDevice)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the device at the given dataset index. Nothing happens, and no message is shown, for a
    ''' negative index or when the device file is missing on disk. The current grid device is
    ''' written to the registry before either branch runs. An unencrypted device is opened in the
    ''' external editor; an encrypted one is not opened, and the list is reloaded with the
    ''' protected-device message instead.
    ''' </summary>
    Public Sub LoadDatabase(IndiceDevice As Integer)
        If Not IndiceDevice < 0 Then
            Dim DeviceIsEncrypted As Boolean = False
            Dim DeviceIsSuperProtected As Boolean = False
            SharedVars.ECTDevicesXMLClassObj.GetDevice_IsEncrypted(IndiceDevice, DeviceIsEncrypted, DeviceIsSuperProtected)
            Dim DevicePath As String = SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceDevice)
            If File.Exists(DevicePath) Then
                Call MemorizzaDeviceCorrenteInRegistro()
                If Not DeviceIsEncrypted Then
                    AvviaDeviceEditor2(IndiceDevice)
                Else
                    Call ReloadListWithWarning()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Used when an encrypted device is asked to be opened or exported, and when the editor exits
    ''' with code 10. It reloads the list with arguments (False, False, True), reselects the last
    ''' used device and only then shows message 71.
    ''' </summary>
    Private Sub ReloadListWithWarning()
        DeviceFileOperations.RefreshDeviceList(False, False, True)
        SharedVars.ECTDevicesXMLClassObj.IndividuaNelDatabaseIndiceDiRigaDiUltimoDeviceUtilizzato(ListaDeviceSuperGrid)
        ShowProtectedDeviceMessage()
    End Sub

    ''' <summary>
    ''' Launches the editor for one device and hands control to it. The form is hidden and its
    ''' coordinates saved first, because RestoreAfterDeviceEditor reads them back when the editor
    ''' returns. IxdeLioNewDeviceVersion is reset to False, so unless it reads True afterwards the
    ''' return path does the lighter refresh. The command line is "/EDIT n", plus " /DEBUGFILE" when
    ''' that switch is on; for index 5 it reads "/EDIT 5 /DEBUGFILE".
    ''' </summary>
    Private Sub AvviaDeviceEditor2(IndiceDevice As Integer)
        Me.Visible = False
        extern_shared_IndiceDevice = IndiceDevice
        Call SaveWindowCoordinates()
        Dim NewDeviceVersion As Boolean = False
        SetJalriRiaSettingRegistryValue("IxdeLioNewDeviceVersion", NewDeviceVersion)
        DeviceEditor2Exited = False
        Dim Parametri As String = "/EDIT " & IndiceDevice.ToString()
        If extern_debugfile_parameter Then Parametri &= " /DEBUGFILE"
        ' The executable is looked up under the installation directory's Bin folder. The call
        ' returns the Process or Nothing. Nothing means no editor is running, so the hidden form
        ' is restored at once instead of waiting for an exit that would never be reported.
        extern_DeviceEditor2_Process = ExecProcessLetGoAndReturnProcess(CalneZa.EvneZa.GET_Directory_Installation_ECT("") & "\Bin\IxdeLio2.exe", Parametri)
        If extern_DeviceEditor2_Process IsNot Nothing Then
            ' EnableRaisingEvents must be True or Process.Exited never fires and the form stays
            ' hidden. With no SynchronizingObject, Exited is raised on a thread-pool thread, which
            ' is why the handler only sets a flag.
            extern_DeviceEditor2_Process.EnableRaisingEvents = True
            AddHandler extern_DeviceEditor2_Process.Exited, AddressOf DeviceEditor2_Exited
        Else
            Call RestoreAfterDeviceEditor()
        End If
    End Sub

    ''' <summary>
    ''' Runs off the UI thread, so it touches no controls. TimerCode sees the flag on its next tick,
    ''' at most about 500 ms later, and does the actual restore or close. The handler is detached
    ''' here, before TimerCode closes and disposes the process.
    ''' </summary>
    Private Sub DeviceEditor2_Exited(sender As Object, e As EventArgs)
        DeviceEditor2Exited = True
        RemoveHandler extern_DeviceEditor2_Process.Exited, AddressOf DeviceEditor2_Exited
    End Sub

    ''' <summary>
    ''' Stores Left, Top, Width, Height and the numeric WindowState as one comma-separated string.
    ''' For example, a normal 800x600 window at (100, 50) gives "100,50,800,600,0" (Minimized is 1,
    ''' Maximized 2). Any failure is swallowed, so saving coordinates cannot stop the editor launch
    ''' or the form from closing.
    ''' </summary>
    Private Sub SaveWindowCoordinates()
        Try
            Dim Coordinate As String = Me.Left.ToString.Trim & "," & Me.Top.ToString.Trim & "," & Me.Width.ToString.Trim & "," & Me.Height.ToString.Trim & "," & CInt(WindowState).ToString.Trim
            SetJalriRiaSettingRegistryValue("IxdeLioCoordinates", Coordinate)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reverses SaveWindowCoordinates. A missing value yields the empty default, which splits into
    ''' one part, so nothing is restored unless exactly five parts are present. A non-numeric part
    ''' makes CInt throw, and the catch leaves the form as it was.
    ''' </summary>
    Private Sub RestoreWindowCoordinates()
        Try
            Dim Coordinate As String = CStr(GetJalriRiaSettingRegistryValue(False, "IxdeLioCoordinates", ""))
            Dim Parti() As String = Coordinate.Split(","c)
            If Parti.Length = 5 Then
                WindowState = CType(CInt(Parti(4)), FormWindowState)
                Dim Posizione As New Point(CInt(Parti(0)), CInt(Parti(1)))
                ' Position is checked per axis: an X that lies on no screen, for example from a
                ' monitor no longer attached, becomes 0, and the same for Y, so the window cannot
                ' reappear out of view.
                If Not ECTSCLibrary2.ScreenInfo.IsXCoordinateOnAnyScreen(Posizione.X) Then Posizione.X = 0
                If Not ECTSCLibrary2.ScreenInfo.IsYCoordinateOnAnyScreen(Posizione.Y) Then Posizione.Y = 0
                Location = Posizione
                ' Size is restored as stored, with no bounds check.
                Size = New Drawing.Size(CInt(Parti(2)), CInt(Parti(3)))
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Called only from ReloadListWithWarning; message 71 takes no arguments.
    ''' </summary>
    Private Shared Sub ShowProtectedDeviceMessage()
        Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 71, {})
    End Sub

    ''' <summary>
    ''' The form is disabled for the whole duplication, so no second command can start while its
    ''' input boxes and message boxes are open. DuplicaDevice has several early exits, so the form
    ''' is re-enabled here after it returns.
    ''' </summary>
    Private Sub copiaDevice_Click(sender As Object, e As EventArgs) Handles copiaDevice.Click
        Me.Enabled = False
        DuplicaDevice()
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Imports a device file chosen by the user into the devices folder. Because the form is
    ''' disabled at the start, every return path sets Me.Enabled back to True itself. The last used
    ''' folder is read from and saved to the "LoadNewDevice"/"Directory" setting, so the dialog
    ''' reopens in the folder last used.
    ''' </summary>
    Private Sub aggiungiDevice_Click(sender As Object, e As EventArgs) Handles aggiungiDevice.Click
        Me.Enabled = False
        Dim ReloadedDevice As Boolean
        Dim MyxRet As MsgBoxResult
        Dim FileNames(0) As String
        Dim FolderName As String = ""
        Dim FileName As String = ""
        Dim Extension As String = ""
        Dim NomeDevice As String = ""
        Dim NomeCompleto As String = ""
        Dim DirectoryIniziale As String
        Dim DeviceDataSet As DataSet
        Dim ConverSebernonImpConv, IsEncryptedFile As Boolean
        Dim CartellaDevice, PercorsoDevice As String

        DirectoryIniziale = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "LoadNewDevice", "Directory", False)
        ' The filter argument is Strings.Right(".XML", 3), which evaluates to "XML". When the
        ' dialog is cancelled, FileNames is reset to one empty entry, which the test below treats
        ' as nothing to do.
        If ApriFile(SharedVars.CurrentForm, FileNames, IxdeLioSharedFunctionsModule.Determina_titolo_filedialog(SharedVars, "OPEN_DEV_TITLE", "STANDARD_OPEN"), "", Strings.Right(".XML", 3), DirectoryIniziale, "", False) Then
            CalneZa.FileModule.dividi_nome_file(FileNames(0), FolderName, FileName, Extension)
            SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "LoadNewDevice", "Directory", FolderName, False, False)
        Else
            FileNames = New String(0) {}
            FileNames(0) = ""
        End If

        If FileNames(0) = "" Then
            Me.Enabled = True
        Else
            DeviceDataSet = New DataSet
            ConverSebernonImpConv = False
            IsEncryptedFile = False
            ' Reads the chosen file into DeviceDataSet. A dataset without a CAN_Id table is
            ' rejected with message 19. If reading fails, message 10 names the file and
            ' NomeCompleto stays empty, so the copy step below is skipped.
            If SharedVars.ECTDevicesXMLClassObj.MyRead_GENERAL_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, 1, CInt(SharedVars.MyAlterParameter), DeviceDataSet, FileNames(0), ReloadedDevice, ConverSebernonImpConv, IsEncryptedFile) Then
                If Not DeviceDataSet.Tables.Contains("CAN_Id") Then
                    MyxRet = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 19, {""})
                    Me.Enabled = True
                    Exit Sub
                End If
                ' The target name comes from the dataset name, not from the file name picked. If
                ' ELFData has a non-empty ELFName in its first row, the complete name becomes
                ' NAME.ELF in upper case: dataset "Abc" with ELFName "fw" gives "ABC.FW". Without
                ' it, the dataset name keeps its original case.
                NomeDevice = DeviceDataSet.DataSetName
                NomeCompleto = NomeDevice
                If DeviceDataSet.Tables.Contains("ELFData") Then
                    Dim ElfName As String = ""
                    If DeviceDataSet.Tables("ELFData").Rows.Count > 0 Then ElfName = CalneZa.StringModule.StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFName")
                    If ElfName <> "" Then NomeCompleto = UCase(NomeDevice & "." & ElfName)
                End If
            Else
                MyxRet = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 10, {FileNames(0)})
            End If
            ' The dataset is only needed for the names, so it is released before any file is
            ' touched.
            DeviceDataSet.Dispose()

            If NomeCompleto = "" Then
                Me.Enabled = True
            Else
                ' The destination is the folder that GetDevice_Path_FromStringa returns for the
                ' base name, plus NomeCompleto and ".XML", e.g. folder\ABC.FW.XML. An existing
                ' file there triggers message 16 with No as the default button, and No cancels the
                ' import.
                CartellaDevice = SharedVars.ECTDevicesXMLClassObj.GetDevice_Path_FromStringa(NomeDevice)
                PercorsoDevice = CartellaDevice & "\" & NomeCompleto & ".XML"
                If File.Exists(PercorsoDevice) Then
                    Dim Risposta As MsgBoxResult = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 16, {PercorsoDevice})
                    If Risposta = MsgBoxResult.No Then
                        Me.Enabled = True
                        Exit Sub
                    End If
                End If
                ' The folder for this base name is created if needed, before the copy writes into
                ' it.
                If Not Directory.Exists(CartellaDevice) Then Directory.CreateDirectory(CartellaDevice)
                ' Paths are compared after GetFullPath and lower-casing, so picking the file
                ' already at the destination, even spelled differently, shows message 39 instead
                ' of copying a file onto itself. CopyFile overwrites, which the earlier prompt
                ' already allowed. A copy failure shows message 183 with source and destination,
                ' and the refresh below still runs.
                If Path.GetFullPath(FileNames(0)).ToLower = Path.GetFullPath(PercorsoDevice).ToLower Then
                    Dim RispostaStessoFile As MsgBoxResult = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 39, {})
                Else
                    Try
                        My.Computer.FileSystem.CopyFile(FileNames(0), PercorsoDevice, True)
                    Catch ex As Exception
                        Dim RispostaErrore As MsgBoxResult = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 183, {FileNames(0), PercorsoDevice})
                    End Try
                End If
                ' The list is rebuilt with all three flags set. The five
                ' ECTDeviceChangeNotification calls then ask the other modules to reload; the same
                ' sequence follows duplication, deletion, the explorer dialog and creation. The
                ' base and complete names are stored in the registry last.
                DeviceFileOperations.RefreshDeviceList(True, True, True)
                ECTDeviceChangeNotification.ReloadRequest_To_Display()
                ECTDeviceChangeNotification.Reset_Device_List_Request_Calibration()
                ECTDeviceChangeNotification.ReloadRequest_To_Calibration()
                ECTDeviceChangeNotification.ReloadRequest_To_Memory()
                ECTDeviceChangeNotification.ReloadRequest_To_Oscilloscope()
                SharedVars.ECTDevicesXMLClassObj.MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(NomeDevice)
                SharedVars.ECTDevicesXMLClassObj.MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(NomeCompleto)
                Me.Enabled = True
            End If
        End If
    End Sub

    Private Sub OptionsMenu_Click(sender As Object, e As EventArgs) Handles OptionsMenu.Click
        FrmOptions.ShowDialog(SharedVars.CurrentForm)
    End Sub

    ''' <summary>
    ''' Writes the current device to the registry before opening the explorer dialog. Afterwards it
    ''' fully rebuilds the list, reselects the last used device and sends the reload requests, so
    ''' any file changes made in the dialog are picked up.
    ''' </summary>
    Private Sub DeviceExplorer_Click(sender As Object, e As EventArgs) Handles DeviceExplorer.Click
        Dim IndiceScelto As Integer
        Call MemorizzaDeviceCorrenteInRegistro() 'Aggiorna i derpath di registro
        DExplorer.ShowDialog(SharedVars.CurrentForm)
        Call DeviceFileOperations.RefreshDeviceList(True, True, True)
        IndiceScelto = SharedVars.ECTDevicesXMLClassObj.IndividuaNelDatabaseIndiceDiRigaDiUltimoDeviceUtilizzato(ListaDeviceSuperGrid)
        ECTDeviceChangeNotification.ReloadRequest_To_Display()
        ECTDeviceChangeNotification.Reset_Device_List_Request_Calibration()
        ECTDeviceChangeNotification.ReloadRequest_To_Calibration()
        ECTDeviceChangeNotification.ReloadRequest_To_Memory()
        ECTDeviceChangeNotification.ReloadRequest_To_Oscilloscope()

    End Sub

    ''' <summary>
    ''' Validates only the selected device; a negative index means no row is selected, and nothing
    ''' happens. Unlike Valida_MC_Click, this path does not check the Unsupported column.
    ''' </summary>
    Private Sub verificaEvalidaMenu_Click(sender As Object, e As EventArgs) Handles verificaEvalidaMenu.Click
        Dim IndiceScelto As Integer
        'Chiamata al Database Referente
        IndiceScelto = SharedVars.ECTDevicesXMLClassObj.GetIndiceDeviceCorrente(ListaDeviceSuperGrid)
        If IndiceScelto >= 0 Then
            Call ValidaDevice(IndiceScelto)
        End If

    End Sub

    ''' <summary>
    ''' Runs validation over every device. SlaveMode is True only while the loop runs, and the form
    ''' is disabled meanwhile. ExitProgressBar is cleared first, so an Escape from an earlier run
    ''' does not stop this one at once.
    ''' </summary>
    Private Sub verificaEvalidaTUTTIMenu_Click(sender As Object, e As EventArgs) Handles verificaEvalidaTUTTIMenu.Click

        ExitProgressBar = False
        Me.Enabled = False
        SharedVars.SlaveMode = True
        Call VerificaEValidaDatabase()
        SharedVars.SlaveMode = False
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Walks the Devices table by dataset index, from 0 to Rows.Count - 1, with a progress bar
    ''' whose maximum is the row count and whose counter is 1-based (device i shows as i + 1). Each
    ''' device is loaded into a temporary ECTDevice inside Using, so it is disposed before the next
    ''' one. Devices that fail to load are skipped without a message.
    ''' CommandLineOptions.ValidationResult is overwritten for every loaded device, so afterwards it
    ''' holds the last one's result.
    ''' </summary>
    Private Sub VerificaEValidaDatabase()

        Dim ReadElfOK As Boolean = False
        Dim MyxRet As String
        Dim SvMyBarFormObj As CalneZa.BarForm
        SvMyBarFormObj = New CalneZa.BarForm("")
        SvMyBarFormObj.Show()
        SvMyBarFormObj.MoveMe(0, -250) 'Esce leggermente fuori dallo schermo
        SvMyBarFormObj.Refresh()
        SvMyBarFormObj.SetMax(SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows.Count, False)
        SvMyBarFormObj.MyMessageVisibility(True)
        For i = 0 To SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows.Count - 1
            ' Checked before each device: either the bar's own escape or the form's Escape flag
            ' ends the loop. The second check after validation catches an escape pressed while a
            ' device was being validated, so the loop stops before starting the next one.
            If SvMyBarFormObj.EscapeInProgressBar Or ExitProgressBar Then
                Exit For
            End If
            MyxRet = SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(i)
            SvMyBarFormObj.SetMessage(Path.GetFileNameWithoutExtension(MyxRet))
            SvMyBarFormObj.UpdateNumber(i + 1, -1)
            Dim bErrorFounded As Boolean = False
            Dim DevNotLoaded As Boolean = False
            Using MydevTmp As New ECTDevice(SharedVars, DevNotLoaded, i)
                If MydevTmp.Loaded Then
                    Dim ElfObj As New ElfClass
                    Dim myRealWaitORHwndForPaint As Boolean = False
                    Dim myForceFirstVisibility As Boolean = False
                    Dim ReadElfOK2 As Boolean = False
                    ' The per-device ReadElfOK2 is ORed into ReadElfOK, which becomes True once
                    ' any device reports True.
                    CommandLineOptions.ValidationResult = ECTDeviceValidationModule.SimpleDatabaseValidation(SharedVars, MydevTmp, ElfObj, myRealWaitORHwndForPaint, myForceFirstVisibility, ReadElfOK2)
                    ReadElfOK = ReadElfOK Or ReadElfOK2
                End If
            End Using

            If SvMyBarFormObj.EscapeInProgressBar Then bErrorFounded = True
            If bErrorFounded Then
                Exit For
            End If

        Next i

        ' The bar is closed and disposed before the grid is touched. The grid is hidden during
        ' RefreshDeviceList(True, False, False) and shown again after a Refresh, the same pattern
        ' ValidaDevice uses.
        SvMyBarFormObj.Close()
        SvMyBarFormObj.Dispose()

        ListaDeviceSuperGrid.Visible = False
        Call DeviceFileOperations.RefreshDeviceList(True, False, False) 'aggiorno table status ed istogramma delle unsupported
        ListaDeviceSuperGrid.Refresh()
        ListaDeviceSuperGrid.Visible = True
    End Sub

    ''' <summary>
    ''' Toggles whether device properties are shown and keeps the menu check mark in step. The
    ''' choice is stored as the string "True" or "False" under the DeviceProperties general setting.
    ''' The list is then rebuilt with (False, False, True) and the last used device reselected, with
    ''' the form disabled throughout.
    ''' </summary>
    Private Sub tipoprop_Click(sender As Object, e As EventArgs) Handles tipoprop.Click
        Me.Enabled = False
        If CommandLineOptions.ShowDeviceProperties Then
            CommandLineOptions.ShowDeviceProperties = False
            tipoprop.Checked = False
        Else
            CommandLineOptions.ShowDeviceProperties = True
            tipoprop.Checked = True
        End If


        If CommandLineOptions.ShowDeviceProperties Then
            ApplicationLevelSettingsObj.SetGeneralSetting("DeviceProperties", New CalneZa.JalroTec(Boolean.TrueString))
        Else
            ApplicationLevelSettingsObj.SetGeneralSetting("DeviceProperties", New CalneZa.JalroTec(Boolean.FalseString))
        End If
        Call DeviceFileOperations.RefreshDeviceList(False, False, True)
        Call SharedVars.ECTDevicesXMLClassObj.IndividuaNelDatabaseIndiceDiRigaDiUltimoDeviceUtilizzato(ListaDeviceSuperGrid)
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' The previous extern_DialogIsActive value is restored rather than set to False, so opening
    ''' the about box while another dialog is marked active leaves that state as it was.
    ''' </summary>
    Private Sub infoMenu_Click(sender As Object, e As EventArgs) Handles infoMenu.Click
        Dim bDialogStatusPrecedente As Boolean
        bDialogStatusPrecedente = SharedVars.extern_DialogIsActive
        SharedVars.extern_DialogIsActive = True
        CType(CommonAboutBox, Form).ShowDialog(SharedVars.CurrentForm)
        SharedVars.extern_DialogIsActive = bDialogStatusPrecedente
    End Sub

    Private Sub eliminaDevice_Click(sender As Object, e As EventArgs) Handles eliminaDevice.Click
        Call DeleteDatabase()
    End Sub

    ''' <summary>
    ''' Runs after the form has closed. It disposes the shared menus. If NotifyRequestState is 3,
    ''' which TimerCode sets after sending NotifyMainMenu(1), it sends NotifyMainMenu(0) and moves
    ''' the state to 4. Finally it shuts the application down. Nothing on this form may use
    ''' SharedVars.ApplicationMenu or CommonMenu after this point.
    ''' </summary>
    Private Sub FrmDeviceList_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        SharedVars.ApplicationMenu.Dispose()
        SharedVars.CommonMenu.Dispose()
        If ApplicationState.GlobalState.NotifyRequestState = 3 Then
            ApplicationState.GlobalState.NotifyMainMenu(0)
            ApplicationState.GlobalState.NotifyRequestState = 4
        End If
        DeviceEditorLauncher.StartupModule.ShutdownApplication()
    End Sub

    ''' <summary>
    ''' The timer is stopped first, so no tick runs TimerCode while the form is closing; the
    ''' coordinates are then saved for the next start.
    ''' </summary>
    Private Sub FrmDeviceList_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        MainTimerAsTimersTimer.Stop()
        Call SaveWindowCoordinates()
    End Sub

    ''' <summary>
    ''' Escape only raises the cancel flag read by VerificaEValidaDatabase; other keys are ignored.
    ''' </summary>
    Private Sub FrmDeviceList_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                ExitProgressBar = True
        End Select
    End Sub


    ''' <summary>
    ''' Load order matters. Translation and menu texts come first, then the device list is built.
    ''' The validator menu and the last used row are set from that list, then the window coordinates
    ''' are restored, and the timer starts last. Timer ticks go through the message loop on the UI
    ''' thread, so none can run before Load returns.
    ''' </summary>
    Private Sub FrmDeviceList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim MyWatch As Stopwatch

        Call Traduzione_Form_e_Settaggio_Proprietà_Generali_Form(Me, Me.Name)

        ' Menu captions are looked up by key through VoceDiDatabaseMenu. ValidateMainMenu shows
        ' only its icon, and its caption goes to the tooltip.
        NuovoDevice.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD9", Nothing)
        CaricaDevice.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD0", Nothing)
        copiaDevice.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD1", Nothing)
        aggiungiDevice.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD4", Nothing)
        eliminaDevice.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD8", Nothing)
        tipoprop.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD6", Nothing)
        DeviceExplorer.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD13", Nothing)
        ValidateMainMenu.Text = ""
        ValidateMainMenu.Tooltip = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD10", Nothing)
        verificaEvalidaMenu.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD103", Nothing)
        verificaEvalidaTUTTIMenu.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD107", Nothing)
        ' The check mark mirrors CommandLineOptions.ShowDeviceProperties, which tipoprop_Click
        ' toggles and persists.
        If CommandLineOptions.ShowDeviceProperties Then
            tipoprop.Checked = True
        Else
            tipoprop.Checked = False
        End If
        CommandLineOptions.CustomWindowTitle = ""
        MyWatch = New Stopwatch
        MyWatch.Restart()
        Call DeviceFileOperations.RefreshDeviceList(False, True, True)
        MyWatch.Stop()

        ' NotifyRequestState is set to 1 only when the main menu module is running; otherwise it
        ' is left as it was. TimerCode reacts when it becomes 2, and FormClosed when it is 3.
        If MainManuModuleIsNOTRunning() Then
            'Do Nothing
        Else
            ApplicationState.GlobalState.NotifyRequestState = 1
        End If
        VerificaVisibilityValidatore()

        ' The command bar is pinned to the top-left corner of the form.
        MainCommandItems.Left = 0
        MainCommandItems.Top = 0
        Call SharedVars.ECTDevicesXMLClassObj.IndividuaNelDatabaseIndiceDiRigaDiUltimoDeviceUtilizzato(ListaDeviceSuperGrid)

        Call RestoreWindowCoordinates()

        'preparo il timer
        MainTimerAsTimersTimer = New System.Windows.Forms.Timer
        AddHandler MainTimerAsTimersTimer.Tick, AddressOf MainTimerAsTimersTimer_Tick
        MainTimerAsTimersTimer.Interval = 500
        MainTimerAsTimersTimer.Enabled = True

        ' Registers for system power events; on resume the timer is restarted so polling
        ' continues.
        AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged
    End Sub

    ''' <summary>
    ''' Stop followed by Start restarts the timer's countdown after the system resumes; other power
    ''' modes are ignored.
    ''' </summary>
    Private Sub SystemEvents_PowerModeChanged(ByVal sender As Object, ByVal e As Microsoft.Win32.PowerModeChangedEventArgs)
        If e.Mode = Microsoft.Win32.PowerModes.Resume Then
            MainTimerAsTimersTimer.Stop()
            MainTimerAsTimersTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Copies the selected device under a new name typed by the user. It returns without a message
    ''' when no row is selected or when the device is encrypted. The current device is stored in the
    ''' registry before any prompt appears.
    ''' </summary>
    Public Sub DuplicaDevice()

        If SharedVars.ECTDevicesXMLClassObj.GetIndiceDeviceCorrente(ListaDeviceSuperGrid) < 0 Then 'Non c'è un device caricato
            Exit Sub
        End If
        Call MemorizzaDeviceCorrenteInRegistro()

        Dim ReloadedDevice As Boolean
        Dim NuovoNome As String
        Dim ActiveDeviceIndex As Integer = SharedVars.ECTDevicesXMLClassObj.GetIndiceDeviceCorrente(ListaDeviceSuperGrid)
        Dim FolderPath, FullPath, DeviceElfName As String
        Dim Notvalidid As Boolean
        Dim NOME_NUOVO_CON_PATH, FullNUOVOPATH As String
        Dim DeviceIsEncrypted As Boolean = False
        Dim DeviceIsSuperProtected As Boolean = False

        SharedVars.ECTDevicesXMLClassObj.GetDevice_IsEncrypted(ActiveDeviceIndex, DeviceIsEncrypted, DeviceIsSuperProtected)
        If DeviceIsEncrypted Then                                                                           'Device Protetto
            Return
        End If

        Dim activeDeviceName As String
        activeDeviceName = SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseNameFromDeviceDatabaseIndex(ActiveDeviceIndex)
        FolderPath = SharedVars.ECTDevicesXMLClassObj.GetDevice_Path_FromDeviceDatabaseIndex(ActiveDeviceIndex)
        FullPath = SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(ActiveDeviceIndex)
        DeviceElfName = SharedVars.ECTDevicesXMLClassObj.GetDevice_ElfEstNameDevice(ActiveDeviceIndex)

        Dim newchild As Integer
        Dim KKK As Integer

' The input box loops back to this label until the name passes IsValidDeviceName and its resulting
' path differs from the source file, compared without case. An empty answer or Notvalidid cancels,
' and the answer is trimmed and upper-cased.
NEWINPUTBOX:
        NuovoNome = Trim(UCase(IxdeLioSharedFunctionsModule.Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 0, {}, "", "", Notvalidid, False)))
        If NuovoNome = "" Or Notvalidid Then                                         'Annullato
            Exit Sub
        End If

        ' The new path reuses the source's ELF name. New name "NEW" with ELF name "FW" gives
        ' folder\NEW.FW.XML; without an ELF name it gives folder\NEW.XML. The folder comes from
        ' GetDevice_Path_FromStringa for the new name.
        NOME_NUOVO_CON_PATH = SharedVars.ECTDevicesXMLClassObj.GetDevice_Path_FromStringa(NuovoNome)
        FullNUOVOPATH = NOME_NUOVO_CON_PATH + "\" + NuovoNome
        If DeviceElfName <> "" Then
            FullNUOVOPATH += "." + DeviceElfName
        End If
        FullNUOVOPATH += ".XML"

        If Not (DeviceFileOperations.IsValidDeviceName(NuovoNome) And UCase(FullPath) <> UCase(FullNUOVOPATH)) Then
            'do the inputbox
            GoTo NEWINPUTBOX
        End If

        '##################################
        '#########	DUPLICA	##############
        newchild = SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseIndex(NuovoNome)       'trovo il nuovo child

        ' GetDevice_BaseIndex gives -1 when no entry with that base name exists, and then there is
        ' no restriction. If one exists, the copy must match its shape. An existing entry with 0
        ' children accepts only a source with 0 children, else message 37. An existing entry with
        ' children rejects a source with 0 children, with message 36. Both counts non-zero passes.
        If newchild > -1 Then    'ho già un child base...
            If SharedVars.ECTDevicesXMLClassObj.GetDevice_ChildrenCount(newchild) = 0 Then
                If SharedVars.ECTDevicesXMLClassObj.GetDevice_ChildrenCount(ActiveDeviceIndex) = 0 Then
                    'bene. Posso scrivere!
                Else
                    Call Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 37, {})
                    Exit Sub
                End If
            Else
                If SharedVars.ECTDevicesXMLClassObj.GetDevice_ChildrenCount(ActiveDeviceIndex) = 0 Then
                    Call Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 36, {})
                    Exit Sub
                End If
            End If
        End If

        ' An existing target file is overwritten only after message 16 is answered Yes; No, the
        ' default button, abandons the copy.
        If File.Exists(FullNUOVOPATH) Then
            Dim keys(0) As String
            keys(0) = FullNUOVOPATH

            If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 16, keys) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If

        ' Reads the source, with CleanMultiDeviceSuffix applied to its path and its encryption
        ' flags passed along, renames the dataset to the new name and writes it straight to the
        ' new path. ReloadedDevice is cleared before the write. Any exception is caught and only
        ' logged with SuperDebugPrint, and the list refresh below runs either way, so a failed
        ' copy shows no message.
        Try

            ' The target folder is created before the write because a new base name may map to a
            ' folder that does not exist yet.
            If Not System.IO.Directory.Exists(NOME_NUOVO_CON_PATH) Then System.IO.Directory.CreateDirectory(NOME_NUOVO_CON_PATH)
            Dim NewDeviceDataSet As New DataSet
            Dim ConverSebernonImpConv As Boolean = False
            Dim IsEncryptedFile As Boolean = False
            Dim extern_Crc16_Str As String = ""
            If SharedVars.ECTDevicesXMLClassObj.MyRead_DEVICE_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyRemotable32AgentInterfaceObj, SharedVars.MyAlterParameter, NewDeviceDataSet, SharedVars.ECTDevicesXMLClassObj.CleanMultiDeviceSuffix(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(ActiveDeviceIndex)), ReloadedDevice, ConverSebernonImpConv, IsEncryptedFile, extern_Crc16_Str, False, DeviceIsEncrypted, DeviceIsSuperProtected, False, True) Then
                NewDeviceDataSet.DataSetName = NuovoNome

                ReloadedDevice = False
                SharedVars.ECTDevicesXMLClassObj.MyWrite_DEVICE_MACRO_DIRECT(SharedVars.MyRemotableDatabaseManagementInterfaceObj, NewDeviceDataSet, FullNUOVOPATH, DeviceIsEncrypted, ReloadedDevice, "", False, "", False, False)
            End If

            NewDeviceDataSet.Dispose()
        Catch

            SuperDebugPrint("catch")
        End Try

        DeviceFileOperations.RefreshDeviceList(True, True, True)
        KKK = SharedVars.ECTDevicesXMLClassObj.IndividuaNelDatabaseIndiceDiRigaDiUltimoDeviceUtilizzato(ListaDeviceSuperGrid)
        ECTDeviceChangeNotification.ReloadRequest_To_Display()
        ECTDeviceChangeNotification.Reset_Device_List_Request_Calibration()
        ECTDeviceChangeNotification.ReloadRequest_To_Calibration()
        ECTDeviceChangeNotification.ReloadRequest_To_Memory()
        ECTDeviceChangeNotification.ReloadRequest_To_Oscilloscope()

    End Sub
    ''' <summary>
    ''' Deletes the selected device's files after confirmation. It refuses, with message 70, while a
    ''' window with any of the three names below exists. Rows are read through IndiceScelto
    ''' throughout, and the list is only rebuilt at the end, so the index keeps pointing at the same
    ''' row while files are removed.
    ''' </summary>
    Public Sub DeleteDatabase()
        Dim MyxRet As MsgBoxResult
        Dim bCalibrationIsActive As Boolean = ProcessDefinedByWindowNameExists("ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")
        Dim bdisplayIsActive As Boolean = ProcessDefinedByWindowNameExists("ELVENO_ECTDN_DISPLAY_MSG_MANAGER")
        Dim bProgrammerIsActive As Boolean = ProcessDefinedByWindowNameExists("ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER")

        If bdisplayIsActive Or bCalibrationIsActive Or bProgrammerIsActive Then
            MyxRet = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 70, Nothing)
            Exit Sub
        End If

        Dim IndiceScelto As Integer
        Dim FolderPath As String

        'Trovo il device da cancellare
        If SharedVars.ECTDevicesXMLClassObj.GetIndiceDeviceCorrente(ListaDeviceSuperGrid) < 0 Then
            Exit Sub
        End If
        Call MemorizzaDeviceCorrenteInRegistro()

        'Devo prendere l'id del device corrente
        IndiceScelto = SharedVars.ECTDevicesXMLClassObj.GetIndiceDeviceCorrente(ListaDeviceSuperGrid)
        If IndiceScelto < 0 Then
            Exit Sub
        End If
        'trovo la deviceID
        Dim myid As String = SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseNameFromDeviceDatabaseIndex(IndiceScelto)
        Dim descrittore As String = SharedVars.ECTDevicesXMLClassObj.GetDevice_Description(IndiceScelto)

        FolderPath = SharedVars.ECTDevicesXMLClassObj.GetDevice_Path_FromDeviceDatabaseIndex(IndiceScelto)
        Dim IsMain As Boolean = SharedVars.ECTDevicesXMLClassObj.GetDevice_IsMain(IndiceScelto)
        ' A missing device folder reports message 18 with the base name and description and stops
        ' before anything is deleted. Otherwise, message 1 asks for confirmation with No as the
        ' default.
        If Not System.IO.Directory.Exists(FolderPath) Then
            MyxRet = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 18, {" " & myid & vbCrLf & descrittore})
            Exit Sub
        End If

        MyxRet = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 1, {" " & myid & vbCrLf & descrittore})
        If MyxRet = MsgBoxResult.No Then
            Exit Sub
        End If
        ' The XML file is removed first, then each of the four sibling extensions if present.
        ' Path.ChangeExtension replaces only the last extension, so "D\ABC.FW.XML" becomes
        ' "D\ABC.FW.DDB", keeping the ELF part of the name.
        File.Delete(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceScelto))

        '################# Cancello tutte e 4 le possibili estensioni del device *.ddb, *.ebk, *.ebk2, *.mdb ##########################

        Dim bMyresult As Boolean
        bMyresult = File.Exists(Path.ChangeExtension(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceScelto), ".DDB"))
        If bMyresult Then
            File.Delete(Path.ChangeExtension(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceScelto), ".DDB"))
        End If

        bMyresult = File.Exists(Path.ChangeExtension(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceScelto), ".EBK"))
        If bMyresult Then
            File.Delete(Path.ChangeExtension(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceScelto), ".EBK"))
        End If

        bMyresult = File.Exists(Path.ChangeExtension(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceScelto), ".EBK2"))
        If bMyresult Then
            File.Delete(Path.ChangeExtension(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceScelto), ".EBK2"))
        End If

        bMyresult = File.Exists(Path.ChangeExtension(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceScelto), ".MDB"))
        If bMyresult Then
            File.Delete(Path.ChangeExtension(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceScelto), ".MDB"))
        End If

        'controllo se si tratta di device padre...
        Dim isbase As Integer

        ' A ChildrenCount of -1 marks a base entry here. The loop finds the first row whose
        ' DeviceName equals the base name and acts on that row only, because of Exit For. With a
        ' count of 1, it deletes that row's base form file and offers, through message 17, to
        ' delete the device folder. With a count above 1, it deletes the base form file only when
        ' its ELFName matches the chosen device's, ignoring case.
        isbase = CInt(SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows(IndiceScelto).Item("ChildrenCount"))
        If isbase = -1 Then 'è un base...cerchiamoci dentro gli elfdata propri
            'Il devicename è uguale al devicename dello scelto il suo id  è diverso da myid
            'ed il deviceparentid è diverso da zero
            Dim jjjj As Integer
            Dim Mystr As String
            For jjjj = 0 To SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows.Count - 1

                Mystr = CStr(SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows(jjjj).Item("DeviceName"))

                If Mystr = myid Then
                    If CInt(SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows(jjjj).Item("ChildrenCount")) = 1 Then
                        If File.Exists(SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseFormFullPath_FromIndex(jjjj)) Then File.Delete(SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseFormFullPath_FromIndex(jjjj))

                        'cancello la directory
                        Dim mykeys(0) As String
                        mykeys(0) = Path.GetDirectoryName(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceScelto))
                        Select Case Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 17, mykeys)
                            Case MsgBoxResult.Yes
                                Try
                                    ' Recursive delete of the folder that held the chosen device's
                                    ' XML; errors such as files in use are logged and otherwise
                                    ' ignored.
                                    Directory.Delete(Path.GetDirectoryName(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceScelto)), True)
                                Catch ex As Exception
                                    SuperDebugPrint(ex.Message)
                                End Try
                            Case MsgBoxResult.No
                        End Select

                    ElseIf CInt(SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows(jjjj).Item("ChildrenCount")) > 1 Then

                        If UCase(CStr(SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows(jjjj).Item("ELFName"))) = UCase(CStr(SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows(IndiceScelto).Item("ELFName"))) Then
                            File.Delete(SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseFormFullPath_FromIndex(jjjj))
                        End If

                    End If

                    Exit For
                End If
            Next

        Else
            ' For any entry whose ChildrenCount is not -1, message 17 asks whether to remove the
            ' folder containing the device file; the delete is recursive, and its failures are
            ' only logged.
            Dim mykeys(0) As String
            mykeys(0) = Path.GetDirectoryName(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceScelto))
            Select Case Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 17, mykeys)
                Case MsgBoxResult.Yes
                    Try
                        Directory.Delete(Path.GetDirectoryName(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceScelto)), True)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                Case MsgBoxResult.No
            End Select

        End If

        'scrivo settaggio
        Call DeviceFileOperations.RefreshDeviceList(True, True, True)
        Call SharedVars.ECTDevicesXMLClassObj.IndividuaNelDatabaseIndiceDiRigaDiUltimoDeviceUtilizzato(ListaDeviceSuperGrid)
        ECTDeviceChangeNotification.ReloadRequest_To_Display()
        ECTDeviceChangeNotification.Reset_Device_List_Request_Calibration()
        ECTDeviceChangeNotification.ReloadRequest_To_Calibration()
        ECTDeviceChangeNotification.ReloadRequest_To_Memory()
        ECTDeviceChangeNotification.ReloadRequest_To_Oscilloscope()


    End Sub
    Private Sub MainTimerAsTimersTimer_Tick(sender As Object, e As EventArgs) Handles MainTimerAsTimersTimer.Tick

        Call TimerCode()

    End Sub
    ''' <summary>
    ''' Per-tick work, in two exclusive branches. If the editor has exited, its exit code decides
    ''' the next step. Code 2 closes this form and so the application. Code 10 reloads the list with
    ''' the protected-device warning and then restores the form. Any other value restores the form.
    ''' Otherwise, while the form is visible, pending ApplicationState.GlobalState requests are
    ''' applied, each flag cleared before it is acted on so a request runs once. Close and refresh
    ''' requests are checked last.
    ''' </summary>
    Public Sub TimerCode()

        If DeviceEditor2Exited Then
            DeviceEditor2Exited = False
            ' retcode stays 0 when no process object is left, which leads to the restore branch.
            ' The process is read, closed, disposed and set to Nothing before any UI work, so a
            ' later launch starts from a clean variable.
            Dim retcode As IxdeLioSharedEnumsModule.IxdeLioExitCode = 0
            If extern_DeviceEditor2_Process IsNot Nothing Then
                retcode = CType(extern_DeviceEditor2_Process.ExitCode, IxdeLioSharedEnumsModule.IxdeLioExitCode)
                extern_DeviceEditor2_Process.Close()
                extern_DeviceEditor2_Process.Dispose()
                extern_DeviceEditor2_Process = Nothing
            End If

            Dim FinishWithAnLoad As Boolean = False

            If retcode = 2 Then
                FinishWithAnLoad = False
            Else
                If retcode = 10 Then    'load
                    Call ReloadListWithWarning()
                    FinishWithAnLoad = True
                Else
                    FinishWithAnLoad = True
                End If
            End If

            If FinishWithAnLoad Then
                Call RestoreAfterDeviceEditor()
            Else
                ' Tick counts are logged in seconds around Close; FormClosed then disposes the
                ' menus and shuts the application down.
                SendDebugMessage(3, "BEFOREMAINCLOSE" + Str(My.Computer.Clock.TickCount / 1000))
                Me.Close()  'Chiude l'applicazione
                SendDebugMessage(3, "AFTERMAINCLOSE" + Str(My.Computer.Clock.TickCount / 1000))
            End If


        Else
            'Processa la window position
            If Me.Visible Then
                ' A NotifyRequestState of 2 sends NotifyMainMenu(1), moves the state to 3 and ends
                ' this tick, so the other requests wait for the next one. At 3 the state is left
                ' alone until FormClosed.
                Dim Appoggio As Short
                Appoggio = ApplicationState.GlobalState.NotifyRequestState
                Select Case Appoggio
                    Case 2
                        'Minimizza
                        ApplicationState.GlobalState.NotifyMainMenu(1)
                        ApplicationState.GlobalState.NotifyRequestState = 3
                        Exit Sub
                End Select
                ' The alignment requests follow one pattern: a flag is cleared, then the matching
                ' helper runs with its value or counter. The ceiling request needs both
                ' CeilingFlag and NotifyPending. CeilingFlag is cleared even when NotifyPending is
                ' not set, so that request is then dropped.
                If ApplicationState.GlobalState.CeilingFlag Then
                    ApplicationState.GlobalState.CeilingFlag = False
                    If ApplicationState.GlobalState.NotifyPending Then
                        ApplicationState.GlobalState.NotifyPending = False
                        Call MaximizeFormWithCeiling(Screen.FromControl(Me), CType(Me, Form), ApplicationState.GlobalState.CeilingValue)
                    End If
                End If
                If ApplicationState.GlobalState.IsBusy Then
                    ApplicationState.GlobalState.IsBusy = False
                    Call TryTopAlignment(CType(Me, Form), ApplicationState.GlobalState.BusyCounter)
                End If
                If ApplicationState.GlobalState.RestoreFlag Then
                    ApplicationState.GlobalState.RestoreFlag = False
                    Call TryLeftAlignment(CType(Me, Form), ApplicationState.GlobalState.LoadedCount)
                End If
                If ApplicationState.GlobalState.IsDirty Then
                    ApplicationState.GlobalState.IsDirty = False
                    Call TryHeightAlignment(CType(Me, Form), ApplicationState.GlobalState.DirtyCount)
                End If
                If ApplicationState.GlobalState.IsLocked Then
                    ApplicationState.GlobalState.IsLocked = False
                    Call TryWidthAlignment(CType(Me, Form), ApplicationState.GlobalState.LockCount)
                End If

                ' WindowStateChanged is cleared before the open-form check, so while another form
                ' is open the request is dropped, not retried. Only a change into or out of
                ' Minimized is applied. Normal to Maximized, or back, is ignored; Minimized to
                ' Normal, or Normal to Minimized, takes the requested state.
                If ApplicationState.GlobalState.WindowStateChanged Then
                    ApplicationState.GlobalState.WindowStateChanged = False
                    If My.Application.OpenForms.Count = 1 Then
                        Try
                            If (Me.WindowState = FormWindowState.Minimized And (NumeroInWindowState(ApplicationState.GlobalState.WindowState) <> FormWindowState.Minimized)) Or (Me.WindowState <> FormWindowState.Minimized And NumeroInWindowState(ApplicationState.GlobalState.WindowState) = FormWindowState.Minimized) Then
                                Me.WindowState = NumeroInWindowState(ApplicationState.GlobalState.WindowState)
                            End If

                        Catch ex As Exception
                            Call SuperDebugPrint("catch")
                        End Try

                    End If
                End If
            End If
            ' This check and the reset check below run even while the form is hidden for the
            ' editor. CloseRequested is cleared only when this is the sole open form; with a
            ' dialog open, the flag stays set and is retried every 500 ms.
            If ApplicationState.GlobalState.CloseRequested Then
                If My.Application.OpenForms.Count = 1 Then
                    ApplicationState.GlobalState.CloseRequested = False
                    Me.Close()
                End If
            End If
            'Base_RefreshRequest
            If ApplicationState.GlobalState.ResetMainDeviceRequested Then
                ApplicationState.GlobalState.ResetMainDeviceRequested = False
                Call DeviceFileOperations.RefreshDeviceList(True, True, True)
            End If

        End If


    End Sub

    ''' <summary>
    ''' Updates the copy and validate commands for the active row. The dataset index comes from the
    ''' row's DeviceIndexColumn cell, not from the row position. Copy is enabled only for entries
    ''' with a ChildrenCount of 0 or less that are not encrypted. An underlined DeviceVersionColumn
    ''' font switches the validate caption from BUTTON_CMD103 to BUTTON_CMD104.
    ''' </summary>
    Public Sub VerificaVisibilityValidatore()
        If ListaDeviceSuperGrid.Visible Then
            If ListaDeviceSuperGrid.PrimaryGrid.ActiveRow IsNot Nothing Then
                Dim RigaAttiva As Integer = ListaDeviceSuperGrid.PrimaryGrid.ActiveRow.RowIndex
                Dim IndiceDevice As Integer = CInt(CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(RigaAttiva), GridRow).Cells(ListaDeviceSuperGrid.PrimaryGrid.Columns("DeviceIndexColumn").ColumnIndex).Value)
                Dim NumeroFigli As Integer = CInt(SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("ChildrenCount"))
                Dim Sottolineato As Boolean = False
                If CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(RigaAttiva), GridRow).Cells("DeviceVersionColumn").CellStyles.Default.Font IsNot Nothing Then Sottolineato = CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(RigaAttiva), GridRow).Cells("DeviceVersionColumn").CellStyles.Default.Font.Underline
                Dim DeviceIsEncrypted As Boolean = False
                Dim DeviceIsSuperProtected As Boolean = False
                SharedVars.ECTDevicesXMLClassObj.GetDevice_IsEncrypted(IndiceDevice, DeviceIsEncrypted, DeviceIsSuperProtected)
                copiaDevice.Enabled = NumeroFigli <= 0 And Not DeviceIsEncrypted
                If Not Sottolineato Then
                    verificaEvalidaMenu.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD103", Nothing)
                Else
                    verificaEvalidaMenu.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD104", Nothing)
                End If
                ' The three-part condition reduces to ChildrenCount being -1 or 0, whatever the
                ' underline. For example, 2 children hides the item, while -1 shows it with or
                ' without underline.
                verificaEvalidaMenu.Visible = (NumeroFigli = -1 And Sottolineato) Or NumeroFigli = 0 Or (NumeroFigli = -1 And Not Sottolineato)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates a device through TryCreateDevice, then updates the UI with NomeNuovoDevice as it
    ''' stands after that call; the form is disabled meanwhile.
    ''' </summary>
    Private Sub NuovoDevice_Click(sender As Object, e As EventArgs) Handles NuovoDevice.Click
        Me.Enabled = False
        Dim NomeNuovoDevice As String = ""
        Dim Creato As Boolean = DeviceFileOperations.TryCreateDevice(NomeNuovoDevice, 0, "")
        CreazioneNuovoDevice_AggiornamentoInterfaccia(NomeNuovoDevice)
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Rebuilds the list with all flags set and stores the same name as both base and complete name
    ''' in the registry. It then reselects the last used device and sends the five reload requests.
    ''' </summary>
    Public Sub CreazioneNuovoDevice_AggiornamentoInterfaccia(NomeNuovodevice As String)
        DeviceFileOperations.RefreshDeviceList(True, True, True)
        SharedVars.ECTDevicesXMLClassObj.MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(NomeNuovodevice)
        SharedVars.ECTDevicesXMLClassObj.MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(NomeNuovodevice)
        Dim IndiceDevice As Integer = SharedVars.ECTDevicesXMLClassObj.IndividuaNelDatabaseIndiceDiRigaDiUltimoDeviceUtilizzato(ListaDeviceSuperGrid)
        ECTDeviceChangeNotification.ReloadRequest_To_Display()
        ECTDeviceChangeNotification.Reset_Device_List_Request_Calibration()
        ECTDeviceChangeNotification.ReloadRequest_To_Calibration()
        ECTDeviceChangeNotification.ReloadRequest_To_Memory()
        ECTDeviceChangeNotification.ReloadRequest_To_Oscilloscope()
    End Sub

    ''' <summary>
    ''' Context menu entry, with the same effect as the toolbar delete.
    ''' </summary>
    Public Sub EliminaDevice_MC_Click(sender As Object, e As EventArgs)
        DeleteDatabase()
    End Sub

    ''' <summary>
    ''' Context menu validate: like verificaEvalidaMenu_Click, except that an Unsupported device
    ''' only gets message 141.
    ''' </summary>
    Public Sub Valida_MC_Click(sender As Object, e As EventArgs)
        Dim IndiceDevice As Integer = SharedVars.ECTDevicesXMLClassObj.GetIndiceDeviceCorrente(ListaDeviceSuperGrid)
        If Not IndiceDevice < 0 Then
            If CBool(SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("Unsupported")) Then
                Dim MyxRet As MsgBoxResult = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 141, {""})
            Else
                ValidaDevice(IndiceDevice)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates one device in a temporary ECTDevice disposed by Using, with the form disabled.
    ''' myRealWaitORHwndForPaint is True here and False in the batch run. The list is rebuilt with
    ''' (True, False, False) only when ReadElfOK comes back True, with the grid hidden while it is
    ''' rebuilt.
    ''' </summary>
    Private Sub ValidaDevice(IndiceDevice As Integer)
        Me.Enabled = False
        Dim DevNotLoaded As Boolean = False
        Using MydevTmp As New ECTDevice(SharedVars, DevNotLoaded, IndiceDevice)
            If MydevTmp.Loaded Then
                Dim ElfObj As New ElfClass
                Dim myRealWaitORHwndForPaint As Boolean = True
                Dim myForceFirstVisibility As Boolean = False
                Dim ReadElfOK As Boolean = False
                CommandLineOptions.ValidationResult = ECTDeviceValidationModule.SimpleDatabaseValidation(SharedVars, MydevTmp, ElfObj, myRealWaitORHwndForPaint, myForceFirstVisibility, ReadElfOK)
                If ReadElfOK Then
                    ListaDeviceSuperGrid.Visible = False
                    ListaDeviceSuperGrid.Refresh()
                    DeviceFileOperations.RefreshDeviceList(True, False, False)
                    ListaDeviceSuperGrid.Refresh()
                    ListaDeviceSuperGrid.Visible = True
                End If
            End If
        End Using
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Delegates to SetDevicePassword with the current index and an empty string; no list refresh
    ''' happens in this method.
    ''' </summary>
    Public Sub ProteggiDevice_MC_Click(sender As Object, e As EventArgs)
        Dim IndiceDevice As Integer = SharedVars.ECTDevicesXMLClassObj.GetIndiceDeviceCorrente(ListaDeviceSuperGrid)
        DeviceFileOperations.SetDevicePassword(IndiceDevice, "")
    End Sub

    ''' <summary>
    ''' Reads the selected device through MyRead_DEVICE_MACRO with the argument after
    ''' DeviceIsSuperProtected set to True, where DuplicaDevice passes False. The dataset itself is
    ''' discarded, and only the list refresh and reload requests follow. Display is asked to reload
    ''' only for the main device, and the calibration list reset is not sent here.
    ''' </summary>
    Public Sub SProteggiDevice_MC_Click(sender As Object, e As EventArgs)
        Dim IndiceDevice As Integer = SharedVars.ECTDevicesXMLClassObj.GetIndiceDeviceCorrente(ListaDeviceSuperGrid)
        Dim DeviceDataSet As DataSet
        Dim ReloadedDevice As Boolean
        If Not IndiceDevice < 0 Then
            Call MemorizzaDeviceCorrenteInRegistro()
            DeviceDataSet = New DataSet
            Dim ConverSebernonImpConv As Boolean = False
            Dim IsEncryptedFile As Boolean = False
            Dim extern_Crc16_Str As String = ""
            Dim DeviceIsEncrypted As Boolean = False
            Dim DeviceIsSuperProtected As Boolean = False
            SharedVars.ECTDevicesXMLClassObj.MyRead_DEVICE_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyRemotable32AgentInterfaceObj, SharedVars.MyAlterParameter, DeviceDataSet, SharedVars.ECTDevicesXMLClassObj.CleanMultiDeviceSuffix(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceDevice)), ReloadedDevice, ConverSebernonImpConv, IsEncryptedFile, extern_Crc16_Str, False, DeviceIsEncrypted, DeviceIsSuperProtected, True, True)
            DeviceDataSet.Dispose()
            DeviceFileOperations.RefreshDeviceList(False, False, True)
            SharedVars.ECTDevicesXMLClassObj.IndividuaNelDatabaseIndiceDiRigaDiUltimoDeviceUtilizzato(ListaDeviceSuperGrid)
            If SharedVars.ECTDevicesXMLClassObj.GetDevice_IsMain(IndiceDevice) Then ECTDeviceChangeNotification.ReloadRequest_To_Display()
            ECTDeviceChangeNotification.ReloadRequest_To_Calibration()
            ECTDeviceChangeNotification.ReloadRequest_To_Memory()
            ECTDeviceChangeNotification.ReloadRequest_To_Oscilloscope()
        End If
    End Sub

    ''' <summary>
    ''' Hands the selected index to ResetMainDeviceAndRefresh together with the remote database
    ''' interface.
    ''' </summary>
    Public Sub RendiCorrenteDevice_MC_Click(sender As Object, e As EventArgs)
        Dim IndiceDevice As Integer = SharedVars.ECTDevicesXMLClassObj.GetIndiceDeviceCorrente(ListaDeviceSuperGrid)
        DeviceFileOperations.ResetMainDeviceAndRefresh(SharedVars.MyRemotableDatabaseManagementInterfaceObj, IndiceDevice)
    End Sub

    Private Sub CaricaDevice_Click(sender As Object, e As EventArgs) Handles CaricaDevice.Click
        EntraInEditazioneDevice()
    End Sub

    ''' <summary>
    ''' Merged cells, and the header whose RowIndex is negative, do not open the editor.
    ''' </summary>
    Private Sub ListaDeviceSuperGrid_CellDoubleClick(sender As Object, e As GridCellDoubleClickEventArgs) Handles ListaDeviceSuperGrid.CellDoubleClick
        If Not e.GridCell.Merged Then
            If Not e.GridCell.RowIndex < 0 Then
                EntraInEditazioneDevice()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter opens the active row. Handled and SuppressKeyPress stop the grid from also processing
    ''' the key, and nothing happens when no row is selected.
    ''' </summary>
    Private Sub ListaDeviceSuperGrid_KeyDown(sender As Object, e As KeyEventArgs) Handles ListaDeviceSuperGrid.KeyDown
        If e.KeyCode = Keys.Return Then
            If ListaDeviceSuperGrid.PrimaryGrid.SelectedRowCount = 0 Then Exit Sub
            Dim RigaAttiva As GridRow = CType(ListaDeviceSuperGrid.PrimaryGrid.ActiveRow, GridRow)
            If RigaAttiva IsNot Nothing Then
                e.Handled = True
                e.SuppressKeyPress = True
                EntraInEditazioneDevice()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Right-click rebuilds the context menu from scratch, and each AddHandler targets the item
    ''' just added at Count - 1. Load needs ChildrenCount 0 or less and no encryption; make current
    ''' needs 0 or less and not the main device. Validate is always added, with its caption chosen
    ''' by the underline. Delete needs no positive count. Protect appears for unencrypted devices,
    ''' unprotect only for encrypted super-protected ones, and export only for unencrypted ones. The
    ''' menu still opens, empty, when no device index is found.
    ''' </summary>
    Private Sub ListaDeviceSuperGrid_MouseClick(sender As Object, e As MouseEventArgs) Handles ListaDeviceSuperGrid.MouseClick
        If e.Button = MouseButtons.Right Then
            If ListaDeviceSuperGrid.PrimaryGrid.ActiveRow IsNot Nothing Then
                Dim RigaAttiva As Integer = ListaDeviceSuperGrid.PrimaryGrid.ActiveRow.RowIndex
                ContextMenuDList.Items.Clear()
                Dim IndiceDevice As Integer = SharedVars.ECTDevicesXMLClassObj.GetIndiceDeviceCorrente(ListaDeviceSuperGrid)
                If Not IndiceDevice < 0 Then
                    Dim DeviceIsEncrypted As Boolean = False
                    Dim DeviceIsSuperProtected As Boolean = False
                    SharedVars.ECTDevicesXMLClassObj.GetDevice_IsEncrypted(IndiceDevice, DeviceIsEncrypted, DeviceIsSuperProtected)
                    If SharedVars.ECTDevicesXMLClassObj.GetDevice_ChildrenCount(IndiceDevice) <= 0 And Not DeviceIsEncrypted Then
                        ContextMenuDList.Items.Add(IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD0", Nothing))
                        AddHandler ContextMenuDList.Items(ContextMenuDList.Items.Count - 1).Click, AddressOf CaricaDevice_Click
                    End If
                    If SharedVars.ECTDevicesXMLClassObj.GetDevice_ChildrenCount(IndiceDevice) <= 0 And Not SharedVars.ECTDevicesXMLClassObj.GetDevice_IsMain(IndiceDevice) Then
                        ContextMenuDList.Items.Add(IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD102", Nothing))
                        AddHandler ContextMenuDList.Items(ContextMenuDList.Items.Count - 1).Click, AddressOf RendiCorrenteDevice_MC_Click
                    End If
                    Dim Sottolineato As Boolean = False
                    If CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(RigaAttiva), GridRow).Cells("DeviceVersionColumn").CellStyles.Default.Font IsNot Nothing Then Sottolineato = CType(ListaDeviceSuperGrid.PrimaryGrid.Rows(RigaAttiva), GridRow).Cells("DeviceVersionColumn").CellStyles.Default.Font.Underline
                    If Not Sottolineato Then
                        ContextMenuDList.Items.Add(IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD103", Nothing))
                    Else
                        ContextMenuDList.Items.Add(IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD104", Nothing))
                    End If
                    AddHandler ContextMenuDList.Items(ContextMenuDList.Items.Count - 1).Click, AddressOf Valida_MC_Click
                    If Not SharedVars.ECTDevicesXMLClassObj.GetDevice_ChildrenCount(IndiceDevice) > 0 Then
                        ContextMenuDList.Items.Add("-")
                        ContextMenuDList.Items.Add(IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD101", Nothing))
                        AddHandler ContextMenuDList.Items(ContextMenuDList.Items.Count - 1).Click, AddressOf EliminaDevice_MC_Click
                    End If
                    If Not DeviceIsEncrypted Then
                        ContextMenuDList.Items.Add("-")
                        ContextMenuDList.Items.Add(IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD105", Nothing))
                        AddHandler ContextMenuDList.Items(ContextMenuDList.Items.Count - 1).Click, AddressOf ProteggiDevice_MC_Click
                    Else
                        If DeviceIsSuperProtected Then
                            ContextMenuDList.Items.Add("-")
                            ContextMenuDList.Items.Add(IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD106", Nothing))
                            AddHandler ContextMenuDList.Items(ContextMenuDList.Items.Count - 1).Click, AddressOf SProteggiDevice_MC_Click
                        End If
                    End If
                    If Not DeviceIsEncrypted Then
                        ContextMenuDList.Items.Add("-")
                        ContextMenuDList.Items.Add(IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "EXPORT_ENCODING1252", Nothing))
                        AddHandler ContextMenuDList.Items(ContextMenuDList.Items.Count - 1).Click, AddressOf Esporta1252_MC_Click
                    End If
                End If
                ContextMenuDList.Show(CType(sender, Control), e.X, e.Y)
            End If
        End If
    End Sub

    Private Sub Esporta1252_MC_Click(sender As Object, e As EventArgs)
        Esporta_1252()
    End Sub

    ''' <summary>
    ''' Mirrors LoadDatabase and AvviaDeviceEditor2, but launches the editor with "/EXPORT1252 n"
    ''' and no debug switch. The form is hidden and the same exit handling applies, so TimerCode
    ''' later restores or closes the form according to the exit code. Unsupported devices get
    ''' message 141, encrypted ones the reload with warning, and a missing file does nothing.
    ''' </summary>
    Public Sub Esporta_1252()
        If ListaDeviceSuperGrid.PrimaryGrid.Rows.Count > 0 Then
            Dim IndiceDevice As Integer = SharedVars.ECTDevicesXMLClassObj.GetIndiceDeviceCorrente(ListaDeviceSuperGrid)
            If Not IndiceDevice < 0 Then
                If CBool(SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("Unsupported")) Then
                    Dim MyxRet As MsgBoxResult = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 141, {""})
                Else
                    If Not IndiceDevice < 0 Then
                        Dim DeviceIsEncrypted As Boolean = False
                        Dim DeviceIsSuperProtected As Boolean = False
                        SharedVars.ECTDevicesXMLClassObj.GetDevice_IsEncrypted(IndiceDevice, DeviceIsEncrypted, DeviceIsSuperProtected)
                        Dim DevicePath As String = SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(IndiceDevice)
                        If File.Exists(DevicePath) Then
                            If Not DeviceIsEncrypted Then
                                Me.Visible = False
                                extern_shared_IndiceDevice = IndiceDevice
                                Call SaveWindowCoordinates()
                                Dim NewDeviceVersion As Boolean = False
                                SetJalriRiaSettingRegistryValue("IxdeLioNewDeviceVersion", NewDeviceVersion)
                                DeviceEditor2Exited = False
                                extern_DeviceEditor2_Process = ExecProcessLetGoAndReturnProcess(CalneZa.EvneZa.GET_Directory_Installation_ECT("") & "\Bin\IxdeLio2.exe", "/EXPORT1252 " & IndiceDevice.ToString())
                                If extern_DeviceEditor2_Process IsNot Nothing Then
                                    extern_DeviceEditor2_Process.EnableRaisingEvents = True
                                    AddHandler extern_DeviceEditor2_Process.Exited, AddressOf DeviceEditor2_Exited
                                Else
                                    Call RestoreAfterDeviceEditor()
                                End If
                            Else
                                Call ReloadListWithWarning()
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the selected device in the registry under both a base and a complete name. The
    ''' complete name adds "." and ELFName only when ChildrenCount is negative: DeviceName "ABC"
    ''' with ELFName "FW" and count -1 gives "ABC.FW". Any other count stores "ABC" for both.
    ''' </summary>
    Private Sub MemorizzaDeviceCorrenteInRegistro()
        Dim IndiceDevice As Integer = SharedVars.ECTDevicesXMLClassObj.GetIndiceDeviceCorrente(ListaDeviceSuperGrid)
        If Not IndiceDevice < 0 Then
            Dim NomeBase As String = CStr(SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("DeviceName"))
            Dim NomeCompleto As String = CStr(SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("DeviceName"))
            If CInt(SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("ChildrenCount")) < 0 Then NomeCompleto = NomeCompleto & "." & CStr(SharedVars.ECTDevicesXMLClassObj.deviceListDataSet.Tables("Devices").Rows(IndiceDevice).Item("ELFName"))
            SharedVars.ECTDevicesXMLClassObj.MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(NomeBase)
            SharedVars.ECTDevicesXMLClassObj.MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(NomeCompleto)
        End If
    End Sub

    Private Sub ListaDeviceSuperGrid_SelectionChanged(sender As Object, e As GridEventArgs) Handles ListaDeviceSuperGrid.SelectionChanged
        ' EnsureOneRowIsSelected runs first because VerificaVisibilityValidatore only acts when
        ' there is an active row.
        SharedVars.ECTDevicesXMLClassObj.EnsureOneRowIsSelected(ListaDeviceSuperGrid)
        VerificaVisibilityValidatore()
    End Sub

    Private Sub ListaDeviceSuperGrid_Scroll(sender As Object, e As GridScrollEventArgs) Handles ListaDeviceSuperGrid.Scroll
        ' Forces a full repaint on every scroll.
        ListaDeviceSuperGrid.Refresh()
    End Sub

    Private Sub SearchTextBox_TextChanged(sender As Object, e As EventArgs) Handles SearchTextBox.TextChanged
        ' Each keystroke filters the grid again through SearchDevice, using the whole text.
        SharedVars.ECTDevicesXMLClassObj.SearchDevice(ListaDeviceSuperGrid, SearchTextBox.Text)
    End Sub

    Private Sub OBSOLETE_ExtendedCompact_Click(sender As Object, e As EventArgs) Handles OBSOLETE_ExtendedCompact.Click
    End Sub

    ''' <summary>
    ''' Return path after the editor process ends or fails to start. CurrentForm is pointed back at
    ''' this form so message boxes are owned by it again, and the coordinates are reloaded from the
    ''' registry. IxdeLioNewDeviceVersion, reset to False before launch, chooses the rebuild: True
    ''' gives RefreshDeviceList(True, True, True), False the lighter (True, False, False). The form
    ''' stays disabled and the grid hidden until the rebuild is done, and the last used row is
    ''' reselected afterwards.
    ''' </summary>
    Private Sub RestoreAfterDeviceEditor()
        SharedVars.CurrentForm = Me
        Call RestoreWindowCoordinates()
        ListaDeviceSuperGrid.Visible = False
        ListaDeviceSuperGrid.Refresh()
        Me.Enabled = False
        Me.Visible = True
        Me.Refresh()
        Dim NewDeviceVersion As Boolean = CBool(GetJalriRiaSettingRegistryValue(False, "IxdeLioNewDeviceVersion", False))
        If NewDeviceVersion Then
            DeviceFileOperations.RefreshDeviceList(True, True, True)
        Else
            DeviceFileOperations.RefreshDeviceList(True, False, False)
        End If
        ListaDeviceSuperGrid.Refresh()
        ListaDeviceSuperGrid.Visible = True
        ListaDeviceSuperGrid.Refresh()
        Me.Enabled = True
        SharedVars.ECTDevicesXMLClassObj.IndividuaNelDatabaseIndiceDiRigaDiUltimoDeviceUtilizzato(ListaDeviceSuperGrid)
    End Sub

    ''' <summary>
    ''' Drops merged display ranges that start in column 1 when that cell of the range's first row
    ''' is empty, so empty cells are not merged. The loop runs from the last index down because a
    ''' removal would shift the later entries, and a forward loop would then skip one.
    ''' </summary>
    Private Sub ListaDeviceSuperGrid_UpdateCellDisplayRanges(sender As Object, e As GridUpdateCellDisplayRangesEventArgs) Handles ListaDeviceSuperGrid.UpdateCellDisplayRanges
        Dim Pannello As GridPanel = e.GridPanel
        Dim Colonne As GridColumnCollection = Pannello.Columns
        Dim ColonnaUnita As Integer = 1
        For i As Integer = e.CellRanges.Count - 1 To 0 Step -1
            Dim Intervallo As CellRange = e.CellRanges(i)
            If Intervallo.ColumnStart = ColonnaUnita Then
                If CStr(CType(Pannello.Rows(Intervallo.RowStart), GridRow).Cells(ColonnaUnita).Value) = "" Then e.CellRanges.Remove(Intervallo)
            End If
        Next
    End Sub

    Private Sub FrmDeviceList_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        RicalcoloParametriDipenendentiDaRisoluzioneSchermo()
    End Sub

    ''' <summary>
    ''' Scales toolbar and validate submenu icons, and the filter picture, to the screen DPI
    ''' relative to 96, capped at 1.3. 96 dpi gives 16 px and 120 dpi gives 1.25, so 20 px. 144 dpi
    ''' would give 1.5 but is capped to 1.3, and 16 * 1.3 = 20.8, which CInt rounds to 21 px. Only
    ''' ButtonItem entries are resized.
    ''' </summary>
    Public Sub RicalcoloParametriDipenendentiDaRisoluzioneSchermo()
        Dim MyGraph As Graphics = Me.CreateGraphics
        Dim DpiX As Single
        DpiX = MyGraph.DpiX / 96
        If DpiX > 1.3 Then DpiX = 1.3

        For Each mybaritem As DevComponents.DotNetBar.BaseItem In MainCommandItems.Items
            If TypeOf mybaritem Is DevComponents.DotNetBar.ButtonItem Then
                CType(mybaritem, DevComponents.DotNetBar.ButtonItem).ImageFixedSize = New Drawing.Size(CInt(16 * DpiX), CInt(16 * DpiX))
            End If
        Next
        For Each mybaritem As DevComponents.DotNetBar.BaseItem In ValidateMainMenu.SubItems
            If TypeOf mybaritem Is DevComponents.DotNetBar.ButtonItem Then
                CType(mybaritem, DevComponents.DotNetBar.ButtonItem).ImageFixedSize = New Drawing.Size(CInt(16 * DpiX), CInt(16 * DpiX))
            End If
        Next

        ' A new scaled Bitmap is made from the 16 px resource on each call, so one is made on
        ' every resize.
        FilterPictureBox.Image = New Bitmap(My.Resources.Filter16, New Drawing.Size(CInt(16 * DpiX), CInt(16 * DpiX)))

    End Sub


End Class

End Namespace
