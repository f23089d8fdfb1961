' Main MDI window of the program: it hosts the child display windows, the page tab strip, the
' status strips and the toolbar, and passes almost all of its work on to shared modules. The
' constructor gives MainWindowModule its tab strip, timer, panels and status strips and registers
' the form as AppContext.MainForm, before Load and Shown call into those modules. Load sets the
' zoom factor and the MDI background. The first Shown restores a workspace from a backup, an
' auto-restore flag or a validation flag. Shown also starts the update timer. Resize and ResizeEnd
' rebuild the export workspace and the tab layout. The public properties let other code show,
' hide, enable or relabel toolbar commands through the form instance.
Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports DevComponents.DotNetBar
Imports CalneZa
Imports ApplicationRuntime
Imports DisplayWorkspace
Imports App.DeviceStatus
Imports DeviceVersionLoader
Imports EngineKeyboard
Imports MelriZaCommon
Imports CalibrationMessaging
Imports CalibrationData
Imports ApplicationState
Imports MainWindow
Imports DialogService


Namespace MelriZa
Public Class frmMDI

    ''' <summary>
    ''' Last window state acted on by Resize. It starts at Normal, so a Resize while still Normal
    ''' does nothing until the state first changes.
    ''' </summary>
    Dim WindowsState As System.Windows.Forms.FormWindowState = Windows.Forms.FormWindowState.Normal

    ''' <summary>
    ''' The module fields must be set here, not in Load: Load, Shown and Resize all call
    ''' MainWindowModule methods, and those handlers run only after construction.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        MainWindowModule.MainTabStrip = PagesTabStrip
        MainWindowModule.TabChangeTimer = EndTimer
        MainWindowModule.ContentPanel = FixedScreensContainer
        ' The container owned by MelriZaCommonModule becomes a child of this form's panel, so the
        ' shared fixed screens appear inside the side area.
        FixedScreensContainer.Controls.Add(MelriZaCommonModule.FixedScreensContainer)
        MainWindowModule.SideSplitter = FixedScreensExpandableSplitter
        MainWindowModule.SideStatusStrip = LogFixedAreaStatusStrip
        MainWindowModule.PrimaryStatusStrip = LogStatusStrip
        MainWindowModule.SecondaryStatusStrip = MainStatusStrip
        ' Shown, AlarmCommand_Click and the toolbar properties reach this same instance again
        ' through AppContext.MainForm.
        AppContext.AppContext.MainForm = Me
    End Sub

    Private Sub frmMDI_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' farlo una sola volta all'avvio

        MelriZaCommonModule.ZoomFactor = ECTSCLibrary2.screenInfo.GetScreenBasedMultiplier(Me)

        ' --------------- --------------- Gestione schermetti

        MainWindowModule.InitializeWindowMessaging()


        ' An MDI container holds an MdiClient control, the grey area where child windows live. The
        ' loop takes the first one found as the surface for the background logo. If none is found,
        ' BackgroundControl is left as it was.
        For Each AddCntrl As Control In Me.Controls
            '
            If TypeOf AddCntrl Is MdiClient Then
                CalibrationTools.BackgroundControl = AddCntrl
                Exit For
            End If
        Next AddCntrl

        ' Runs after BackgroundControl is set, so the logo is drawn on the MdiClient found above.
        CalibrationTools.ApplyBackground(My.Resources.logo_200_2015)

        ' Panel and splitter share one flag, so the splitter never stays visible beside a hidden
        ' panel.
        FixedScreensContainer.Visible = AppContext.AppContext.FixedScreenVisibile
        FixedScreensExpandableSplitter.Visible = AppContext.AppContext.FixedScreenVisibile

        ' Mono takes no input in a window that was disabled when first shown, even once Shown
        ' enables it; Shown restores the workspace on this thread, so no input comes in meanwhile.
        Me.Enabled = True
    End Sub


    Private Sub frmMDI_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Resize also fires for every size change while the user drags. This check lets only a
        ' change of state (Normal, Minimized, Maximized) through. For example, maximizing turns
        ' Normal into Maximized, stores it, and sends CInt = 2.
        If Me.WindowState = WindowsState Then Exit Sub
        WindowsState = Me.WindowState
        ' The enum is passed as its integer value: Normal 0, Minimized 1, Maximized 2.
        CalibrationNotifier.NotifyMainMenuWindowState(CInt(Me.WindowState))
        ' The export workspace is rebuilt before the tab pages are laid out. ResizeEnd repeats the
        ' same pair after a drag resize, which the state check above filters out.
        WorkspaceModule.BuildExportWorkspace()
        MainWindowModule.LayoutTabPages()
    End Sub

    Private Sub frmMDI_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        WorkspaceModule.BuildExportWorkspace()
        MainWindowModule.LayoutTabPages()
    End Sub


    Private Sub frmMDI_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        MainWindowModule.HandleKeyDown(sender, e)
    End Sub

    ''' <summary>
    ''' A Graphics object is created only on the first paint and kept in the shared context. Later
    ''' paints leave the stored object in place.
    ''' </summary>
    Private Sub frmMDI_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If AppContext.AppContext.gGraphic Is Nothing Then AppContext.AppContext.gGraphic = Me.CreateGraphics()
    End Sub

    Private Sub frmMDI_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        AppContext.AppContext.FormLoaded = True
        ' FormFirstLoaded is set at the end of this block, so the restore below runs at most once.
        If AppContext.AppContext.FormLoaded And Not AppContext.AppContext.FormFirstLoaded Then

            ' Two restore paths. A freeze backup takes priority. Without one, the auto-restore and
            ' validation flags decide.
            If CalneZa.BriraLix.GetFreezeRayStatus Then

                'RIPRISTINO WORKSPACE FROM BACK UP
                Dim currentSession As New DataSet
                ' The empty DataSet made above is replaced by the one the backup returns.
                currentSession = BriraLix.GetFreezeRayWorkspace
                Dim fileName As String
                ' The workspace directory is asked for with an empty argument, and its existence
                ' decides whether the backup is restored.
                Dim path As String = EvneZa.GetWorkspaceDirectory("")

                ' If the workspace directory is missing, there is nothing to restore into, and
                ' the start goes on without the backup.
                If IO.Directory.Exists(path) Then
                    ' The backup is written as XML to the path GetImportFilePath returns, just
                    ' before ImportWorkspace runs.
                    fileName = WorkspaceModule.GetImportFilePath()
                    currentSession.WriteXml(fileName)
                    ' solo ultima sessione

                    WorkspaceModule.ImportWorkspace()
                End If

            Else

                ' Each flag is cleared before its action, so it is used once. Both can be set, and
                ' then the import runs before LoadWorkspace.
                If MelriZaCommonModule.CFG_AUTORESTORE Then
                    MelriZaCommonModule.CFG_AUTORESTORE = False
                    WorkspaceModule.ImportWorkspace()
                End If
                If MelriZaCommonModule.ValidationPassed Then
                    MelriZaCommonModule.ValidationPassed = False
                    WorkspaceModule.LoadWorkspace()
                End If
            End If

            ' The export is marked pending before it is built, on every restore path, including
            ' when nothing was restored.
            WorkspaceModule.IsExportPending = True
            WorkspaceModule.BuildExportWorkspace()

            ' Input is enabled again only after the restore above has finished on this thread.
            AppContext.AppContext.MainForm.Enabled = True
            AppContext.AppContext.MainForm.MainToolStrip.Enabled = True
            AppContext.AppContext.FormFirstLoaded = True
            ' The start is done: the update timer tells the main menu the program runs.
            If MelriZaCommonModule.ProgressValue = 1 Then MelriZaCommonModule.ProgressValue = 2

        End If

        ' Outside the once-only block, so the update timer is started on every Shown.
        MainWindowModule.StartUpdateTimer()

    End Sub

    Private Sub frmMDI_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing the child windows is handed to the module, together with the form's current
        ' Cancel value.
        MainWindowModule.CloseAllWindows(sender, e.Cancel)
    End Sub


    Private Sub frmMDI_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Resources are released only after the close has completed, not in FormClosing, where it
        ' may still be stopped.
        MainWindowModule.DisposeResources()
    End Sub


    ''' <summary>
    ''' The key comes from msg.WParam. Ctrl and Shift are added from the live keyboard state; Alt is
    ''' never added. For example, Ctrl+S gives Keys.S Or Keys.Control. The key goes to the active
    ''' screen's controller only if a screen is active (index above -1) and its FormState is Normal.
    ''' The base result is returned every time, so the forwarding never consumes the key.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim key As System.Windows.Forms.Keys = CType(msg.WParam.ToInt32(), System.Windows.Forms.Keys)

        Dim ActiveScreenIndex As Integer = CalibrationTools.GetActiveWindowIndex()

        If ActiveScreenIndex > -1 Then
            If MelriZaCommonModule.ItemControllers(ActiveScreenIndex).FormState = CalibrationTools.LoadStatus.Normal Then
                If My.Computer.Keyboard.CtrlKeyDown Then
                    key = key Or System.Windows.Forms.Keys.Control
                End If
                If My.Computer.Keyboard.ShiftKeyDown Then
                    key = key Or System.Windows.Forms.Keys.Shift
                End If
                Dim ev As New System.Windows.Forms.KeyEventArgs(key)

                MelriZaCommonModule.ItemControllers(ActiveScreenIndex).HandleKeyDown(Me, ev)

            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function


    ''' <summary>
    ''' Close raises FormClosing and then FormClosed, so exiting from here goes through
    ''' CloseAllWindows and DisposeResources.
    ''' </summary>
    Private Sub ExitMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' chiusura programma
        Me.Close()
    End Sub

    ''' <summary>
    ''' Same pair of actions as CommunicationLine_Click, without closing the active window first.
    ''' </summary>
    Private Sub NormalizeInstrumentsMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        MainWindowModule.RequestPotAction()
        Me.CommunicationLineEnabled = False
    End Sub

    ''' <summary>
    ''' Menu twin of PotCommand_Click.
    ''' </summary>
    Private Sub ControllerMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        PollingModule.RunPeriodicScan()
    End Sub


    ''' <summary>
    ''' Menu twin of StoreCommand_Click.
    ''' </summary>
    Private Sub SystemToggleMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        MainWindowModule.HandleF2Key()
    End Sub


    ''' <summary>
    ''' ManualLogMenu and StopLogMenu match LogManMainCommand and LogF3Command.
    ''' </summary>
    Private Sub ManualLogMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        LogService.ClickButtonManual()
    End Sub

    Private Sub StopLogMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        LogService.ClickButtonStop()
    End Sub

    ''' <summary>
    ''' CheckLearn and Engine are the only menu items here that do not close the active window
    ''' first.
    ''' </summary>
    Private Sub CheckLearn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckLearn.Click
        DeviceVersionService.ReadDeviceVersions()
    End Sub

    Private Sub Engine_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Engine.Click
        EngineOnOffVersioning.ApplyEngineOnOffVersion()
    End Sub

    ''' <summary>
    ''' Same layout as CascadeToolStripMenuItem_Click. The two tile handlers below also have toolbar
    ''' twins.
    ''' </summary>
    Private Sub CascadeMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.LayoutMdi(Windows.Forms.MdiLayout.Cascade)
    End Sub

    Private Sub TileHorizontalMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.LayoutMdi(Windows.Forms.MdiLayout.TileHorizontal)
    End Sub

    Private Sub TileVerticalMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.LayoutMdi(Windows.Forms.MdiLayout.TileVertical)
    End Sub

    Private Sub OptionsMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        MainWindowModule.ShowOptionsDialog()
    End Sub

    ''' <summary>
    ''' Menu twin of AboutM_Click.
    ''' </summary>
    Private Sub AboutMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        MainWindowModule.ShowModalForm()
    End Sub

    Private Sub BackgroundLogoMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' The constructor gives MainWindowModule this timer as TabChangeTimer, so enabling it there
    ''' leads here. It is disabled first so the close runs once. A minimized form is restored to
    ''' Normal before it closes.
    ''' </summary>
    Private Sub EndTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndTimer.Tick
        ' endtimer
        EndTimer.Enabled = False
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' DoWork runs on a worker thread, so SaveDeviceTables runs off the UI thread.
    ''' </summary>
    Private Sub DataListBackgroundReader_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles DataListBackgroundReader.DoWork
        MainWindowModule.SaveDeviceTables()
    End Sub

    ''' <summary>
    ''' RunWorkerCompleted carries any exception, cancellation or result from DoWork in e. The
    ''' module decides how to use it.
    ''' </summary>
    Private Sub DataListBackgroundReader_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles DataListBackgroundReader.RunWorkerCompleted
        MainWindowModule.OnDeviceListLoaded(e)
    End Sub

    ''' <summary>
    ''' RunMenu and StopMenu match WriteReadablePageCommand and WriteReadableXLSPageCommand.
    ''' </summary>
    Private Sub RunMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        LogService.BTRUn()
    End Sub

    Private Sub StopMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        LogService.STSTOP()
    End Sub

    Private Sub RunWindowMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        MainWindowModule.CloseDuplicateWindows()
    End Sub

    Private Sub SBL_IDWARNING_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SBL_IDWARNING.DoubleClick
        MainWindowModule.ShowLoadedFileNames()
    End Sub

    Private Sub SBL_LogManRec_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SBL_LogManRec.Click
        LogService.WriteSingleRowCommand()
    End Sub

    Private Sub PagesTabStrip_ItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PagesTabStrip.ItemClick
        'gestito direttamente da item creato (centro di controllo)
    End Sub

    ''' <summary>
    ''' The form, the tab strip and the event data all go to the module, which owns the tab
    ''' bookkeeping.
    ''' </summary>
    Private Sub PagesTabStrip_ItemRemoved(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.ItemRemovedEventArgs) Handles PagesTabStrip.ItemRemoved
        MainWindowModule.OnTabRemoved(Me, sender, e)
    End Sub

    Private Sub PagesTabStrip_SelectedTabChanged(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperTabStripSelectedTabChangedEventArgs) Handles PagesTabStrip.SelectedTabChanged
        ' tab button control
        MainWindowModule.OnTabSelectedChanged(Me, sender, e)
    End Sub

    Private Sub LogFixedAreaCommand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LogFixedAreaCommand.Click
        LogService.ToggleLogFixedArea()
    End Sub

    Private Sub FindMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' cerca
    End Sub

    Private Sub FindText_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' click sul text box del find
    End Sub

    ''' <summary>
    ''' FoundTag starts False. If it comes back True after SearchControls, focus returns to the
    ''' search box, so the user can keep typing.
    ''' </summary>
    Private Sub Testoricerca_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Testoricerca.KeyDown
        Dim FoundTag As Boolean = False
        MainWindowModule.SearchControls(Testoricerca.Text, e, FoundTag)
        If FoundTag Then Testoricerca.Focus()
    End Sub

    ''' <summary>
    ''' These properties pass straight through to the toolbar items and store nothing. Other code
    ''' can change the toolbar through AppContext.MainForm without reaching the controls themselves.
    ''' </summary>
    Public Property CommunicationLineEnabled() As Boolean
        Get
            Return CommunicationLine.Enabled
        End Get
        Set(ByVal value As Boolean)
            CommunicationLine.Enabled = value
        End Set
    End Property

    Public Property CommunicationLineVisible() As Boolean
        Get
            Return CommunicationLine.Visible
        End Get
        Set(ByVal value As Boolean)
            CommunicationLine.Visible = value
        End Set
    End Property

    Public Property LogF3CommandVisible() As Boolean
        Get
            Return LogF3Command.Visible
        End Get
        Set(ByVal value As Boolean)
            LogF3Command.Visible = value
        End Set
    End Property

    Public Property LogF3CommandText() As String
        Get
            Return LogF3Command.Text
        End Get
        Set(ByVal value As String)
            LogF3Command.Text = value
        End Set
    End Property

    Public Property LogF3CommandImage() As System.Drawing.Image
        Get
            Return LogF3Command.Image
        End Get
        Set(ByVal value As System.Drawing.Image)
            LogF3Command.Image = value
        End Set
    End Property

    Public Property LogManMainCommandVisible() As Boolean
        Get
            Return LogManMainCommand.Visible
        End Get
        Set(ByVal value As Boolean)
            LogManMainCommand.Visible = value
        End Set
    End Property

    Public Property LogManMainCommandText() As String
        Get
            Return LogManMainCommand.Text
        End Get
        Set(ByVal value As String)
            LogManMainCommand.Text = value
        End Set
    End Property

    Public Property LogManMainCommandImage() As System.Drawing.Image
        Get
            Return LogManMainCommand.Image
        End Get
        Set(ByVal value As System.Drawing.Image)
            LogManMainCommand.Image = value
        End Set
    End Property

    Public Property WriteReadablePageCommandVisible() As Boolean
        Get
            Return WriteReadablePageCommand.Visible
        End Get
        Set(ByVal value As Boolean)
            WriteReadablePageCommand.Visible = value
        End Set
    End Property

    Public Property WriteReadableXLSPageCommandVisible() As Boolean
        Get
            Return WriteReadableXLSPageCommand.Visible
        End Get
        Set(ByVal value As Boolean)
            WriteReadableXLSPageCommand.Visible = value
        End Set
    End Property

    Public Property PotCommandVisible() As Boolean
        Get
            Return PotCommand.Visible
        End Get
        Set(ByVal value As Boolean)
            PotCommand.Visible = value
        End Set
    End Property

    Public Property PotCommandText() As String
        Get
            Return PotCommand.Text
        End Get
        Set(ByVal value As String)
            PotCommand.Text = value
        End Set
    End Property

    Public Property PotCommandImage() As System.Drawing.Image
        Get
            Return PotCommand.Image
        End Get
        Set(ByVal value As System.Drawing.Image)
            PotCommand.Image = value
        End Set
    End Property

    ''' <summary>
    ''' StoreCommand is the only command here whose Enabled state is exposed as well as its
    ''' visibility.
    ''' </summary>
    Public Property StoreCommandVisible() As Boolean
        Get
            Return StoreCommand.Visible
        End Get
        Set(ByVal value As Boolean)
            StoreCommand.Visible = value
        End Set
    End Property

    Public Property StoreCommandEnabled() As Boolean
        Get
            Return StoreCommand.Enabled
        End Get
        Set(ByVal value As Boolean)
            StoreCommand.Enabled = value
        End Set
    End Property

    Private Sub StatusItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub StatusItem_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Clicking the window list closes the window at currentActivePageNO.
    ''' </summary>
    Private Sub DisplayList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DisplayList.Click
        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)
    End Sub

    ''' <summary>
    ''' MouseDown fires before Click, so ActiveWindowProvider sees the press before the window at
    ''' currentActivePageNO is closed.
    ''' </summary>
    Private Sub DisplayList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DisplayList.MouseDown
        ActiveWindowProvider.HandleMouseDown(sender, e)
    End Sub

    ''' <summary>
    ''' These three layout handlers arrange the MDI children with the standard Windows Forms
    ''' layouts.
    ''' </summary>
    Private Sub CascadeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CascadeToolStripMenuItem.Click
        Me.LayoutMdi(Windows.Forms.MdiLayout.Cascade)
    End Sub

    Private Sub HorizontalToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HorizontalToolStripMenuItem.Click
        Me.LayoutMdi(Windows.Forms.MdiLayout.TileHorizontal)
    End Sub

    Private Sub VerticalToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VerticalToolStripMenuItem.Click
        Me.LayoutMdi(Windows.Forms.MdiLayout.TileVertical)
    End Sub

    Private Sub CloseAllToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseAllToolStripMenuItem.Click
        MainWindowModule.CloseDuplicateWindows()
    End Sub

    ''' <summary>
    ''' The active window is closed first, then the pot action is requested. The command is then
    ''' disabled, so it cannot be clicked again until other code sets CommunicationLineEnabled back
    ''' to True.
    ''' </summary>
    Private Sub CommunicationLine_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommunicationLine.Click
        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)
        MainWindowModule.RequestPotAction()
        Me.CommunicationLineEnabled = False
    End Sub

    ''' <summary>
    ''' Each toolbar handler below first closes the window at currentActivePageNO and then runs the
    ''' same action as its menu twin.
    ''' </summary>
    Private Sub LogF3Command_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LogF3Command.Click
        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)
        LogService.ClickButtonStop()
    End Sub

    Private Sub LogManMainCommand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LogManMainCommand.Click
        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)
        LogService.ClickButtonManual()
    End Sub

    Private Sub WriteReadablePageCommand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WriteReadablePageCommand.Click
        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)
        LogService.BTRUn()
    End Sub

    Private Sub WriteReadableXLSPageCommand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WriteReadableXLSPageCommand.Click
        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)
        LogService.STSTOP()
    End Sub

    Private Sub StoreCommand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StoreCommand.Click
        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)
        MainWindowModule.HandleF2Key()
    End Sub

    Private Sub PotCommand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PotCommand.Click
        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)
        PollingModule.RunPeriodicScan()
    End Sub

    Private Sub SettingsMenu2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SettingsMenu2.Click
        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)
        MainWindowModule.ShowOptionsDialog()
    End Sub

    Private Sub AboutM_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AboutM.Click
        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)
        MainWindowModule.ShowModalForm()
    End Sub

    ''' <summary>
    ''' Works only while the grid is visible. If the alarm check is running, it is stopped and the
    ''' icon is reset. Otherwise frmAlarm is shown modally. Only an OK result starts alarm mode, and
    ''' the bright icon appears only if the check then reports running. If it does not, a message is
    ''' shown instead.
    ''' </summary>
    Private Sub AlarmCommand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AlarmCommand.Click
        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)
        If MelriZaCommonModule.IsGridVisible Then
            If AppContext.AppContext.AlarmManager.AlarmCheckIsRunning Then
                AppContext.AppContext.AlarmManager.StopAlarmMode()
                ' The image is set through AppContext.MainForm, the same instance registered in
                ' the constructor.
                AppContext.AppContext.MainForm.AlarmCommand.Image = My.Resources.blue_light
            Else
                Dim AlarmForm As New frmAlarm()
                Dim Result As System.Windows.Forms.DialogResult = AlarmForm.ShowDialog()
                If Result = System.Windows.Forms.DialogResult.OK Then
                    AppContext.AppContext.AlarmManager.StartAlarmMode()
                    If AppContext.AppContext.AlarmManager.AlarmCheckIsRunning Then
                        AppContext.AppContext.MainForm.AlarmCommand.Image = My.Resources.blue_light_hi
                    Else
                        ' The message box gets the language data, the common menu and the operator
                        ' name from the shared context.
                        MessageBoxHelper.ShowMessage(Me, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 600, New String() {})
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens frmSetCom modally, without closing the active window first.
    ''' </summary>
    Private Sub debugbutton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles debugbutton.Click
        Dim OptionsForm As New frmSetCom()
        OptionsForm.ShowDialog()
    End Sub

    Private Sub Testoricerca_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Testoricerca.Click
    End Sub

    Private Sub WindowListMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WindowListMenu.Click
        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)
    End Sub

    Private Sub Immaginericerca2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Immaginericerca2.Click
        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)
    End Sub

    ''' <summary>
    ''' Entering the search box closes the active window, as clicking it would with the other
    ''' toolbar commands.
    ''' </summary>
    Private Sub Testoricerca_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Testoricerca.Enter
        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)
    End Sub

    Private Sub frmMDI_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Every activation of this form closes the window at currentActivePageNO, as most toolbar
        ' commands here also do before their action.
        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)
    End Sub


    ''' <summary>The theme of the display windows, switched off while a page is saved.</summary>
    Private ReadOnly StyleManager1 As New DevComponents.DotNetBar.StyleManager()
    ''' <summary>
    ''' Returns the same StyleManager instance on every call.
    ''' </summary>
    Public Function GetStyleManager() As DevComponents.DotNetBar.StyleManager
        Return StyleManager1
    End Function

End Class
End Namespace
