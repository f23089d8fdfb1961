' Hosts the application's main window. On load it derives a DPI scale factor, uses it to scale the
' retry counts and connection timeout, and sets up a file watcher whose events raise a
' MainMenuNotifier flag. Almost all menu and toolbar clicks forward the clicked item's Tag string
' to MenuNavigator.HandleMenuCommand, and a timer drives MainFormController.RunPeriodicTasks.
' Shared state lives in static members of StartupModule and MainMenuNotifier. Closing either
' cancels or shuts down the active page and the timer, and only a completed close deletes the
' exchange files.
Imports PriteVia
Imports App.Notifications
Imports JalriRia
Imports DeviceGridUtilities
Imports App.MenuNavigation
Imports App.MemoryInterface
Imports ApplicationContext
Imports CalneZa
Imports DorroLio
Imports RemoteDeviceManagementInterface
Imports ECTSCLibrary2

Namespace FormHost
    Partial Friend Class MainForm

        ''' <summary>
        ''' InitializeComponent creates MainTime, MainPanel, MyFileSystemWatcher and the menu items,
        ''' so the Handles-bound events and MainForm_Load depend on this call running first.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'Chiamata richiesta da Progettazione Windows Form.
            InitializeComponent()

        End Sub

        Private previousWindowState As FormWindowState

        Shadows Event WindowStateChanged As EventHandler
        ''' <summary>
        ''' Shadows rather than overrides Form.WindowState, so only assignments made through a
        ''' MainForm-typed reference reach this setter. A user maximizing from the title bar, or
        ''' code holding a plain Form reference, changes the state without raising
        ''' WindowStateChanged.
        ''' </summary>
        Shadows Property WindowState() As FormWindowState
            Get
                Return MyBase.WindowState
            End Get
            Set(ByVal value As FormWindowState)
                ' The value is compared before assigning, so setting the current state again
                ' raises no event.
                If MyBase.WindowState <> value Then
                    MyBase.WindowState = value
                    OnWindowStateChanged(EventArgs.Empty)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Overridable so a derived form can act before or after the event is raised.
        ''' </summary>
        Protected Overridable Sub OnWindowStateChanged(ByVal e As EventArgs)

            RaiseEvent WindowStateChanged(Me, e)

        End Sub

#Region "moduleSubProperties"

#End Region

#Region "GENERIC_MODULE"

#Region "EVENT_HANDLERS"


        ''' <summary>
        ''' Every tick hands control to the controller, so the periodic work stops as soon as
        ''' MainTime is disabled during closing.
        ''' </summary>
        Private Sub MainTime_Tick(sender As Object, e As EventArgs) Handles MainTime.Tick

            MainFormController.RunPeriodicTasks()

        End Sub

        ''' <summary>
        ''' Runs on every activation, so other open forms stay above this window whenever it gets
        ''' focus.
        ''' </summary>
        Private Sub MainForm_Activated(sender As Object, e As EventArgs) Handles Me.Activated

            If True Then
                BringOtherFormsToFront()
            End If

        End Sub

        Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            'inizializza il moltiplicatore dipendente dalla risoluzione del monitor
            DeviceGridHelper.DefaultScale = screenInfo.GetScreenBasedMultiplier(Me)

            'inizializza la variabile globale di DPIX
            Using g As Graphics = Me.CreateGraphics()
                ' Pixels per inch relative to 96. For example, 144 DPI gives 1.5, which turns the
                ' values below into 24 read retries, 27 write retries and a timeout of 30.
                StartupModule.ScaleFactor = g.DpiX / 96.0!
            End Using

            'inizializza gli settings standard dipendentemente
            'dal DPIX
            StartupModule.ReadRetryCount = CInt(16 * StartupModule.ScaleFactor)
            ' CInt rounds halves to even. At 120 DPI the factor is 1.25, and 18 * 1.25 = 22.5
            ' becomes 22, while the read and timeout values become 20 and 25.
            StartupModule.WriteRetryCount = CInt(18 * StartupModule.ScaleFactor)
            StartupModule.ConnectionTimeout = CInt(20 * StartupModule.ScaleFactor)

            ' The check is double-negated, so ShortValueFour is set to 1 only when
            ' MainManuModuleIsNOTRunning returns False.
            If Not (ProcessAndWindowModule.MainManuModuleIsNOTRunning()) Then
                MainMenuNotifier.ShortValueFour = 1
            End If


            ' The suffix is appended to whatever caption the designer set, only while IsLoading is
            ' true.
            If StartupModule.IsLoading Then
                Text = Text + " - Beta version"
            End If


            'Istanzia il file watcher
            With Me.MyFileSystemWatcher
                ' The watcher stays disabled here, so the handlers added below get nothing until
                ' EnableRaisingEvents is set to True.
                .EnableRaisingEvents = False
                .NotifyFilter = System.IO.NotifyFilters.FileName Or
                                System.IO.NotifyFilters.DirectoryName Or
                                System.IO.NotifyFilters.LastWrite
                ' "*.*" matches every file name; the extension filtering happens in
                ' SomethingChanged.
                .Filter = "*.*"
                ' Changed, Created and Deleted share one handler; renames use their own handler
                ' because they carry RenamedEventArgs.
                AddHandler .Changed, AddressOf SomethingChanged
                AddHandler .Created, AddressOf SomethingChanged
                AddHandler .Deleted, AddressOf SomethingChanged
                AddHandler .Renamed, AddressOf SomethingRenamed
            End With


        End Sub

        ''' <summary>
        ''' The extension is upper-cased, so ".pdbx" and ".PDBX" are both ignored. A file with no
        ''' extension yields an empty string and falls to Case Else, which sets the flag.
        ''' </summary>
        Private Shared Sub SomethingChanged(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)
            Dim fileName As String = System.IO.Path.GetExtension(e.FullPath).ToUpper
            Select Case fileName
                Case ".PDBX"
                    'Non fare nulla
                Case Else
                    MainMenuNotifier.FlagSeven = True
            End Select
        End Sub

        ''' <summary>
        ''' Renames set the flag for any extension, including ".PDBX".
        ''' </summary>
        Private Shared Sub SomethingRenamed(ByVal sender As Object, ByVal e As System.IO.RenamedEventArgs)
            MainMenuNotifier.FlagSeven = True
        End Sub

        ''' <summary>
        ''' When IsAccessAllowed is true, the close is always cancelled. Otherwise the active page
        ''' is closed, the timer stopped and IsLicensed cleared.
        ''' </summary>
        Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

            ' Kept so it can be written back at the end of the Else branch.
            Dim OriginalCancel = e.Cancel
            Dim OriginalCloseReason = e.CloseReason


            If StartupModule.IsAccessAllowed Then

                e.Cancel = True

            Else

                StartupModule.IsLicenseValid = True

                ' Whatever CloseActivePage does with e.Cancel, the value restored below is the one
                ' on entry, so that value decides whether the form closes.
                MenuNavigator.CloseActivePage(e.Cancel)

                ' Stopping the timer here means RunPeriodicTasks cannot tick while the form is
                ' being torn down.
                MainTime.Enabled = False

                If StartupModule.IsLicensed Then
                    StartupModule.IsLicensed = False
                End If

                e.Cancel = OriginalCancel

            End If


        End Sub

        Private Sub MainForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize


            ' This getter is the shadowed property, which returns the base value: 0 for Normal, 1
            ' for Minimized, 2 for Maximized.
            MainMenuNotifier.NotifyMainMenuWindowState(CInt(Me.WindowState))


        End Sub

        Private Sub MainForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

            ' FormClosed follows only a FormClosing that was not cancelled, so a blocked close
            ' leaves the exchange files in place.
            MemoryInterfaceStore.DeleteExchangeFiles()

        End Sub

        ''' <summary>
        ''' There is no Handles clause, so this runs only when attached with AddHandler. The sender
        ''' must be a ToolStripMenuItem, otherwise the cast throws InvalidCastException.
        ''' </summary>
        Private Sub settingsmenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub

        Private Sub aboutmenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub

        Public Sub BringOtherFormsToFront()

            ' The loop includes this form too. The name is upper-cased on both sides, so any
            ' casing of "frmMDI" is skipped.
            For Each f As Form In My.Application.OpenForms

                If f.Name.ToUpper = "frmMDI".ToUpper Then

                    'NOTHING DO HERE

                Else

                    f.BringToFront()

                End If

            Next


        End Sub

        Private Sub MainForm_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus


        End Sub

        Private Sub MainForm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

            ' Reads the page stored under MemoryInterface/CurrentPage in the user settings file
            ' and exports it each time a resize drag ends.
            MemoryInterfaceStore.ExportPage(StartupModule.SharedData.Carica_Settaggi(
                    StartupModule.RemoteDeviceManager,
                    StartupModule.DeviceAlterMode,
                    ConfigLocations.UserFileName,
                    "MemoryInterface",
                    "CurrentPage",
                    False))
        End Sub

        'customtoolsmenu2
        Private Sub customtoolsmenu2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles customtoolsmenu2.Click

            ' The sender is cast to ToolStripButton, unlike the menu-item handlers, so this
            ' handler works only for a toolbar button.
            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripButton).Tag))

        End Sub

        Private Sub selectedControlLayout_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles selectedControlLayout.Paint


        End Sub

        Private Sub Ekey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ekey.Click

            ' Any value other than 0, not just 1, becomes 0, so after one click the setting always
            ' holds 0 or 1.
            If StartupModule.CrpOutputEnabled = 0 Then
                StartupModule.CrpOutputEnabled = 1
            Else
                StartupModule.CrpOutputEnabled = 0
            End If

            ' The new value is saved as the text "0" or "1" under CRPOutput/Enabled before the
            ' page check below.
            StartupModule.SharedData.Salva_Settaggi(
                    StartupModule.RemoteDeviceManager,
                    StartupModule.DeviceAlterMode,
                    ConfigLocations.UserFileName,
                    "CRPOutput",
                    "Enabled",
                    CStr(StartupModule.CrpOutputEnabled),
                    False,
                    False)

            ' The open settings page is synchronized only when the stored current page is
            ' "settingsmenu" and MainPanel is not empty.
            If (StartupModule.SharedData.Carica_Settaggi(
                StartupModule.RemoteDeviceManager,
                StartupModule.DeviceAlterMode,
                ConfigLocations.UserFileName,
                "MemoryInterface",
                "CurrentPage",
                False) = "settingsmenu") AndAlso MainPanel.Controls.Count > 0 Then
                ' Expects the most recently added control in MainPanel to be a frmSetCom;
                ' DirectCast throws if it is any other type.
                DirectCast(MainPanel.Controls(MainPanel.Controls.Count - 1), ZenteVex.frmSetCom)._CRPenable_0.Checked = (StartupModule.CrpOutputEnabled = 1)
            End If
        End Sub

        ''' <summary>
        ''' Like the other menu handlers, this one passes the item's Tag through CStr, so an item
        ''' without a Tag sends Nothing to HandleMenuCommand.
        ''' </summary>
        Private Sub resetdiagnosticdatamenu2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles resetdiagnosticdatamenu2.Click

            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub

        Private Sub outputdiagnosemenu2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles outputdiagnosemenu2.Click

            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub

        Private Sub resetcountersmenu2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles resetcountersmenu2.Click


            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub

        Private Sub transmitlearnmapmenu2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles transmitlearnmapmenu2.Click

            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub

        Private Sub receivelearnmapmenu2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles receivelearnmapmenu2.Click

            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub

        Private Sub learnfunctionsmenu2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles learnfunctionsmenu2.Click

            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub

        Private Sub HDRCRPmenu2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HDRCRPmenu2.Click

            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub


        Private Sub MainForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        End Sub

#End Region

#Region "GENERIC_MODULE__TOOLBAR"

        Private Sub trasrecmenuSubMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles trasrecmenuSubMenu.Click

            ' The sender here is a DotNetBar ButtonItem, so its Tag is read through that type
            ' instead of a ToolStrip item.
            MenuNavigator.HandleMenuCommand(CStr(CType(sender, DevComponents.DotNetBar.ButtonItem).Tag))

        End Sub

        Private Sub trasrecmenuOpening(ByVal sender As System.Object, ByVal e As System.EventArgs)

        End Sub

        Private Sub programmenu2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles programmenu2.Click

            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub

        Private Sub transmitmainmapmenu2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles transmitmainmapmenu2.Click

            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub

        Private Sub receivemainmapmenu2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles receivemainmapmenu2.Click

            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub

        Private Sub transmitsetupmapmenu2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles transmitsetupmapmenu2.Click


            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub

        Private Sub receivesetupmapmenu2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles receivesetupmapmenu2.Click

            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub

        Private Sub newkernelfilesflashingmenu2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles newkernelfilesflashingmenu2.Click

            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub

        Private Sub memoryuploadmenu2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles memoryuploadmenu2.Click

            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripMenuItem).Tag))

        End Sub

        Private Sub trasrecmenuClosing(ByVal sender As System.Object, ByVal e As System.EventArgs)

        End Sub

        Private Sub aboutmenu2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles aboutmenu2.Click

            ' The sender is cast as a ToolStripButton, so this handler works only when aboutmenu2
            ' is a toolbar button.
            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripButton).Tag))

        End Sub

        Private Sub settingsmenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles settingsmenu.Click

            MenuNavigator.HandleMenuCommand(CStr(CType(sender, ToolStripButton).Tag))

        End Sub

        Private Sub Line_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Line.Click

            ' Line clicks bypass MenuNavigator and go straight to the controller with the argument
            ' 0.
            MainFormController.SuspendLineIfEnabled(0)

        End Sub

        Private Sub MainPanel_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainPanel.Enter
        End Sub

        Private Sub MainForm_StyleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.StyleChanged

        End Sub

#End Region

#End Region

#Region "Property modMetodiGenerali"

#End Region

    End Class
End Namespace
