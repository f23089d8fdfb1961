' Hosts the calibration editor windows and switches them between a side-by-side split layout and a
' tabbed layout. Load disables the form, sizes fonts from the screen scale, fills the layout combo
' with localized names and applies the current layout mode. Picking a combo entry calls
' ShowSplitLayout or ShowTabbedLayout, which move each editor control between tab pages and
' splitter panels; CalibrationWindowModule.CalibrationLayoutMode records the active layout. The
' Compare button builds a radial menu whose item tags select a comparison mode, and the form stays
' disabled until that menu closes. Closing first asks each loaded calibration form to hide, which
' can cancel the close, then stops communication, saves the layout mode and disposes the shared
' application objects.
Imports DorroLio
Imports CalneZa
Imports AppState
Imports AppState2
Imports AppWindowState
Imports ApplicationState
Imports CalibrationEditor
Imports CalibrationEditor2
Imports CalibrationWorkspace
Imports App.Calibration
Imports Calibration.Comparison
Imports Calibration.Utilities
Imports MainMenuUi
Imports Localization
Imports FileChangeNotifier

Namespace CalibrationEditorUi
Friend Class MainForm

    ''' <summary>
    ''' These fields hold the comparison radial menu and its buttons. Compare2_Click fills them in,
    ''' and OnRadialMenuClosed detaches their click handlers and disposes the container.
    ''' </summary>
    Private radialContextMenu As DevComponents.DotNetBar.RadialMenuContainer
    Private button_status As DevComponents.DotNetBar.BaseItem
    Private button_factoty_main As DevComponents.DotNetBar.BaseItem
    Private button_factoty_other As DevComponents.DotNetBar.BaseItem
    Private button_devID_main As DevComponents.DotNetBar.BaseItem
    Private button_devID_other As DevComponents.DotNetBar.BaseItem
    Private button_tsindex_main As DevComponents.DotNetBar.BaseItem
    Private button_tsindex As DevComponents.DotNetBar.BaseItem

    Private savedWindowState As FormWindowState
    ''' <summary>
    ''' Raised only by the shadowing WindowState setter below, so it fires only when the state
    ''' actually changes.
    ''' </summary>
    Public Shadows Event WindowStateChanged As EventHandler

    ''' <summary>
    ''' Built in Load with one image at index 0 and assigned to CalibTab as its image list.
    ''' </summary>
    Public CalibImageList As ImageList

    Private mLeft As Integer
    Private mTop As Integer

    ''' <summary>
    ''' Created in Load right after the window messages are registered, and disposed first thing in
    ''' FormClosed.
    ''' </summary>
    Private ClsMsg As DalmeTra.clsWindowMessaging

    Protected Overridable Sub OnWindowStateChanged(ByVal e As EventArgs)
        RaiseEvent WindowStateChanged(Me, e)
    End Sub
    ''' <summary>
    ''' Because this property shadows Form.WindowState, the event fires only when code reaches it
    ''' through a MainForm reference; code that sets it through a plain Form reference goes straight
    ''' to the base property.
    ''' </summary>
    Public Shadows Property WindowState() As FormWindowState
      Get
        Return MyBase.WindowState
      End Get
      Set(ByVal Value As FormWindowState)
        ' Guard so that setting the current state again (for example Normal while already Normal)
        ' raises no event.
        If MyBase.WindowState <> Value Then
          MyBase.WindowState = Value
          OnWindowStateChanged(EventArgs.Empty)
        End If
      End Set
    End Property

  Private Sub EndTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EndTimer.Tick
    ' The check runs before the timer is switched off, so a tick that arrives while the form is
    ' disabled is ignored and the timer keeps firing until a later tick finds the form enabled.
    If Enabled = False Then Exit Sub
    EndTimer.Enabled = False

    ' A minimized window is restored to Normal through the shadowing property, which raises
    ' WindowStateChanged before Close runs.
    If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
    Close()
  End Sub

    Private Sub MainTime_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MainTime.Tick
        ' WaitFlag is True for exactly the duration of ProcessPendingActions, so other code can
        ' tell that a processing pass is under way.
        CalibrationEditorModule.WaitFlag = True
        CalibrationEditorModule.ProcessPendingActions()
        CalibrationEditorModule.WaitFlag = False
    End Sub

    Private Sub frmMDI_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The form starts disabled, and EndTimer_Tick ignores its ticks while it stays that way.
        Me.Enabled = False
        ' DisplayScale must be computed here because the combo font size further down is derived
        ' from it.
        CalibrationGlobals.DisplayScale = ECTSCLibrary2.screenInfo.GetScreenBasedMultiplier(Me)
        ' Starts in mode 0 (split layout); UpdateControlContainer at the end of Load applies
        ' whatever mode is set by then.
        CalibrationWindowModule.CalibrationLayoutMode = 0

        ' Initial state matches the split branch of UpdateControlContainer: both editor containers
        ' are hidden, row 1 takes the full height, and rows 0 and 2 are collapsed.
        CalibTab.Visible = False
        CalibSplitter.Visible = False
        ContainerSContainer.RowStyles(0).Height = 0
        ContainerSContainer.RowStyles(1).Height = 100
        Start1.Visible = False
        ContainerSContainer.RowStyles(2).Height = 0

        alternatetreearrayviewmenu2.Checked = False

        CalibImageList = New ImageList
        CalibImageList.Images.Clear()

        CalibImageList.Images.Add(My.Resources.Resources.Exmark)

        CalibTab.ImageList = CalibImageList

        CalneZa.CommonModuleAC.Register_WM_ECTDN_x()
        ClsMsg = New DalmeTra.clsWindowMessaging

        '_______________________________________________________________________________

        If CalibrationGlobals.IsLoading Then Me.Text = Me.Text & " - Beta version"

        ' Runs after the image list and the messaging object exist.
        CalibrationEditorModule.InitializeForm()

        ' CloseMode is set to 1 only when the main menu module is found running; otherwise it is
        ' left unchanged.
        If CalneZa.ProcessAndWindowModule.MainManuModuleIsNOTRunning() Then

        Else
            CalibrationProgressMonitor.CloseMode = 1
        End If

        ' The font size is scaled by DisplayScale so the combo text follows the screen multiplier.
        view_controlcontainter.Font = New Drawing.Font(view_controlcontainter.Font.FontFamily, CalneZa.FontModule.GetCustomFontSize(CalibrationGlobals.DisplayScale))

        view_controlcontainter.Items.Clear()
        ' The order of these two items is relied on elsewhere: index 0 means the split layout and
        ' index 1 the tabbed layout. Replace removes the "&" mnemonic markers from the menu text.
        view_controlcontainter.Items.Add(Replace(CalneZa.EvneZa.GetMenuItem(ApplicationModule.SettingsDataSet, "frmMainMenu", CalibrationGlobals.LanguageCode, "view_controlcontainter_splitter", "", Nothing, False), "&", ""))
        view_controlcontainter.Items.Add(Replace(CalneZa.EvneZa.GetMenuItem(ApplicationModule.SettingsDataSet, "frmMainMenu", CalibrationGlobals.LanguageCode, "view_controlcontainter_tab", "", Nothing, False), "&", ""))

        ' Must come after the items are added, because UpdateControlContainer reads Items(0) or
        ' Items(1).
        UpdateControlContainer()
    End Sub

    Private Sub frmMDI_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Works on a local copy of Cancel and writes it back to eventArgs at the end, so every
        ' branch below only has to set the local value.
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        If ApplicationModule.IsBusy Then
            Cancel = True
        Else
            ' Only loaded calibrations that are not of the reference type are asked to hide. The
            ' loop stops at the first one that leaves Cancel True, and later forms are not asked.
            For i As Integer = 0 To UBound(CalibrationGlobals.Calibrations)
                If CalibrationGlobals.Calibrations(i).ReferenceCalibrationType = False Then
                    If CalibrationGlobals.Calibrations(i).FormLoaded = True Then
                        CalibrationFormHelper.HideCalibrationForm(i, Cancel, True)
                        If Cancel Then Exit For
                    End If
                End If
            Next
            ' Runs whether or not a form cancelled the close.
            CalibrationFormHelper.RefreshAllForms()
        End If

        If Not Cancel Then
            ' The same index range as Calibrations is used for CalibrationMenus, so the two arrays
            ' are expected to be indexed in parallel; Nothing entries are skipped.
            For i As Integer = 0 To UBound(CalibrationGlobals.Calibrations)
                If CalibrationGlobals.CalibrationMenus(i) IsNot Nothing Then CalibrationGlobals.CalibrationMenus(i).ChiusuraComunicazioneFinestra()
            Next
            ' The timer is stopped before WaitWhileBusy, so no new ProcessPendingActions pass can
            ' start while the close waits.
            MainTime.Enabled = False
            CalibrationEditorModule.WaitWhileBusy()
        End If
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub frmMDI_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        ' The enum is passed as its integer value: Normal 0, Minimized 1, Maximized 2.
        CalibrationProgressMonitor.UpdateWindowState(CInt(WindowState))
    End Sub

    Private Sub frmMain_ResizeEnd(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.ResizeEnd
        Dim nm As Form
        WorkspaceStorage.ExportWorkspace()
        ' ToList takes a snapshot because closing a form removes it from OpenForms, which would
        ' break a live enumeration. Every open CalibrationCategoryChoiceMenu is closed, and
        ' ActiveWindowIndex is reset to -1 for each one.
        For Each nm In My.Application.OpenForms.Cast(Of Form)().ToList()
            If nm.Name = "CalibrationCategoryChoiceMenu" Then
                CalibrationWindowModule.ActiveWindowIndex = -1
                nm.Close()
            End If
        Next
    End Sub

    Private Sub frmMDI_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        ClsMsg.Dispose()

        ' When online, communication is closed only for loaded forms whose table type is
        ' Calibration.
        If CalibrationEditorModule.IsOnline Then
            For a As Int16 = 0 To UBound(CalibrationGlobals.Calibrations)
                If CalibrationGlobals.Calibrations(a).FormLoaded = True Then
                    If CalibrationGlobals.Calibrations(a).BasicCalibrationInfo.TabelType = TipoTabella.Calibration Then
                        CalibrationGlobals.Calibrations(a).CloseCommunication()
                    End If
                End If
            Next
        End If

        WorkspaceStorage.DeleteTempWorkspaceFiles()

        ' CloseMode 3 is turned into 4 here, after the main menu has been told the editor closed.
        If CalibrationProgressMonitor.CloseMode = 3 Then
            CalibrationProgressMonitor.SetStartupMode(0)
            CalibrationProgressMonitor.CloseMode = 4
        End If
        ' Persists the current layout mode under "EditorChildContainer"/"Type". This must run
        ' before SharedData is disposed a few lines below.
        ApplicationModule.SharedData.Salva_Settaggi(ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, AppSettingsKeys.AppSettings, "EditorChildContainer", "Type", CalibrationWindowModule.CalibrationLayoutMode, False, False)

        ApplicationModule.SettingsDataSet.Dispose()
        ApplicationModule.CalibrationDataSet.Dispose()
        ApplicationModule.SharedData.Dispose()
        ApplicationModule.DeviceScanner.Dispose()
        ApplicationModule.CalibrationEditor.Dispose()

        ApplicationModule.RemoteDeviceStarter.EndRemoting() 'Disconnessione dal server REMOTO
        ApplicationModule.RemoteDeviceStarter.Dispose() 'Rilascio di tutte le risorse
    End Sub

    Private Sub Newmapenginemenu2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Newmapenginemenu2.Click
        CalibrationGridHelper.RefreshLoadedCalibrations()
        ' The three new-map handlers differ only in the arguments given to OpenCalibrationWindow.
        ' A negative index means no window was opened and the Opener dialog is skipped.
        Dim index As Integer = CalibrationWindowModule.OpenCalibrationWindow(400601, 1, False)
        If index > -1 Then
            Dim modulo As New DalmeTra.Opener(index)
            modulo.ShowDialog(Me)
            ' ShowDialog does not dispose the form when it closes, so the dialog is disposed
            ' explicitly.
            modulo.Dispose()
        End If
    End Sub

    Private Sub newmapsetupmenu2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles newmapsetupmenu2.Click
        CalibrationGridHelper.RefreshLoadedCalibrations()
        Dim index As Integer = CalibrationWindowModule.OpenCalibrationWindow(400602, 3, False)
        If index > -1 Then
            Dim modulo As New DalmeTra.Opener(index)
            modulo.ShowDialog(Me)
            modulo.Dispose()
        End If
    End Sub
    Private Sub newmaplearnmenu2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles newmaplearnmenu2.Click
        CalibrationGridHelper.RefreshLoadedCalibrations()
        Dim index As Integer = CalibrationWindowModule.OpenCalibrationWindow(400603, 2, False)
        If index > -1 Then
            Dim modulo As New DalmeTra.Opener(index)
            modulo.ShowDialog(Me)
            modulo.Dispose()
        End If
    End Sub
    Private Sub un_MainKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    End Sub

    Private Sub Viewoptionsmenu_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles viewoptionsmenu2.Click
        ' Saves IsFileDialogOpen, forces it True while the modal dialog is up, then restores the
        ' saved value, so an outer dialog's True survives the call.
        Dim temp_always_on_top As Boolean = CalibrationUtilities.IsFileDialogOpen
        CalibrationUtilities.IsFileDialogOpen = True
        My.Forms.frmCustomizeView.ShowDialog(Me)
        CalibrationUtilities.IsFileDialogOpen = temp_always_on_top
        Dim i As Integer
        ' Fixed range 0 to 3, so Calibrations and CalibrationMenus must have at least four
        ' entries; only loaded calibrations have their tree resized.
        For i = 0 To 3
            If CalibrationGlobals.Calibrations(i).CalibrazioneCaricata Then CalibrationGlobals.CalibrationMenus(i).AutoResizeTree(False)
        Next
    End Sub

    Public Sub ShowSplitLayout()
        CalibTab.Visible = False
        ' Both panels are collapsed first, so a panel that receives no control stays collapsed.
        CalibSplitter.Panel1Collapsed = True
        CalibSplitter.Panel2Collapsed = True

        If CalibrationWindowModule.CountLoadedEditorWindows() > 0 Then
            ' Each tab page's first control is reparented: page 0 goes to Panel1 and every later
            ' page to Panel2, which empties the pages without removing them. Each control on a
            ' later page is assumed to be at Controls(0).
            For i As Integer = 0 To CalibTab.TabPages.Count - 1
                If i = 0 Then
                    CalibTab.TabPages(i).Controls(0).Parent = CalibSplitter.Panel1
                    CalibSplitter.Panel1Collapsed = False
                Else
                    CalibTab.TabPages(i).Controls(0).Parent = CalibSplitter.Panel2
                    CalibSplitter.Panel2Collapsed = False
                    ' The splitter sits at half the width plus half the splitter bar. For example,
                    ' width 801 and bar 4 give 400.5 + 2 = 402.5, which CInt rounds to 402 (to
                    ' even).
                    CalibSplitter.SplitterDistance = CInt((CalibSplitter.Width / 2) + (CalibSplitter.SplitterWidth / 2))
                End If
            Next
            CalibSplitter.Visible = True
        Else
            CalibSplitter.Visible = False
        End If

        ' Row 1 holds the splitter and gets the full height; the tab row 0 is collapsed.
        ContainerSContainer.RowStyles(0).Height = 0
        ContainerSContainer.RowStyles(1).Height = 100
        Start1.Visible = False
        ContainerSContainer.RowStyles(2).Height = 0

        ' With no editor windows loaded the splitter stays hidden and the start panel is shown
        ' instead.
        If CalibrationWindowModule.CountLoadedEditorWindows() = 0 Then ApplicationModule.ShowStartPanel()
    End Sub

    Public Sub ShowTabbedLayout()
        CalibSplitter.Visible = False

        ' Reverses ShowSplitLayout, moving each control out of the splitter panels into tab pages.
        ' It expects Panel1, and for two windows also Panel2, to hold the editor control, as left
        ' by the split layout. Counts other than 0, 1 and 2 leave the tab control unchanged.
        Select Case CalibrationWindowModule.CountLoadedEditorWindows()
            Case 0
                CalibTab.Visible = False

            Case 1
                ' With one window a leftover second page is removed, so only page 0 remains.
                If CalibTab.TabPages.Count = 2 Then
                    CalibTab.TabPages.RemoveAt(1)
                End If
                CalibSplitter.Panel1.Controls(0).Parent = CalibTab.TabPages(0)
                ' Each tab title is built from the window index stored on the editor control now
                ' hosted in that page.
                CalibTab.TabPages(0).Text = CalibrationGridHelper.BuildTabTitle(CType(CalibTab.TabPages(0).Controls(0), DalmeTra.CalibC).myWindowIndex)
                CalibTab.Visible = True
            Case 2
                If CalibTab.TabPages.Count < 2 Then
                    ' Two windows need two pages, so a page is added when only one exists.
                    CalibTab.TabPages.Add(New TabPage)
                End If
                CalibSplitter.Panel1.Controls(0).Parent = CalibTab.TabPages(0)
                CalibTab.TabPages(0).Text = CalibrationGridHelper.BuildTabTitle(CType(CalibTab.TabPages(0).Controls(0), DalmeTra.CalibC).myWindowIndex)

                CalibSplitter.Panel2.Controls(0).Parent = CalibTab.TabPages(1)
                CalibTab.TabPages(1).Text = CalibrationGridHelper.BuildTabTitle(CType(CalibTab.TabPages(1).Controls(0), DalmeTra.CalibC).myWindowIndex)

                CalibTab.SelectedTab = CalibTab.TabPages(0)
                CalibTab.Visible = True
        End Select

        ' Row 0 holds the tab control and gets the full height here.
        ContainerSContainer.RowStyles(0).Height = 100
        ContainerSContainer.RowStyles(1).Height = 0
        Start1.Visible = False
        ContainerSContainer.RowStyles(2).Height = 0

        If CalibrationWindowModule.CountLoadedEditorWindows() = 0 Then ApplicationModule.ShowStartPanel()
    End Sub


    Private Sub alternatetreearrayviewmenu2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles alternatetreearrayviewmenu2.CheckedChanged
        If alternatetreearrayviewmenu2.Checked = True Then
            ' The check state is stored as 1 or 0, saved under
            ' "EditorAlwaysAlternateTreeArray"/"Enabled", and then reapplied to every loaded
            ' calibration form through SetLayoutMode.
            CalibrationWindowModule.PendingCalibrationIndex = 1
        Else
            CalibrationWindowModule.PendingCalibrationIndex = 0
        End If

        ApplicationModule.SharedData.Salva_Settaggi(ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, AppSettingsKeys.AppSettings, "EditorAlwaysAlternateTreeArray", "Enabled", CalibrationWindowModule.PendingCalibrationIndex, False, False)

        For i As Int16 = 0 To UBound(CalibrationGlobals.Calibrations)
            If CalibrationGlobals.Calibrations(i).FormLoaded = True Then
                CalibrationGridHelper.SetLayoutMode(i, CalibrationGridHelper.IsVectorFlagSet(i))
            End If
        Next
    End Sub

    Private Sub Compare2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Compare2.Click
        Dim num_index_reference As Integer = -1

        Dim i As Integer
        Dim num_comp As Integer

        ' Takes the first of slots 0 to 3 that is not of the reference type, is loaded, has a
        ' Calibration or Calibration_library table and has a finestra_confronto value of 0 or
        ' more; that value is then used as the index of the second calibration.
        For i = 0 To 3
            If CalibrationGlobals.Calibrations(i).ReferenceCalibrationType = False Then
                If CalibrationGlobals.Calibrations(i).CalibrazioneCaricata Then
                    If CalibrationGlobals.Calibrations(i).BasicCalibrationInfo.TabelType = TipoTabella.Calibration_library Or CalibrationGlobals.Calibrations(i).BasicCalibrationInfo.TabelType = TipoTabella.Calibration Then
                        If CalibrationGlobals.Calibrations(i).finestra_confronto >= 0 Then
                            num_index_reference = i
                            Exit For
                        End If
                    End If
                End If
            End If
        Next

        ' With no matching slot the method returns before disabling the form, so nothing else
        ' changes.
        If num_index_reference = -1 Then
            Exit Sub
        End If

        num_comp = CalibrationGlobals.Calibrations(num_index_reference).finestra_confronto

        ' The form stays disabled while the radial menu is open; OnRadialMenuClosed enables it
        ' again.
        Me.Enabled = False


        radialContextMenu = New DevComponents.DotNetBar.RadialMenuContainer
        radialContextMenu.Font = New Drawing.Font(Me.Font.FontFamily, 7)

        Dim str As String
        str = LanguageStrings.GetLocalizedString("frmMDI", "STATUSBAR_COMPARE_OFF", Nothing)

        ' Each button's tag is the mode number later passed to CycleCompareMode. Items made with
        ' empty text and tag 0 get no click handler and act only as spacers.
        button_status = create_radial_button(str, My.Resources.Resources.bilancia_no_48, 0)
        AddHandler button_status.Click, AddressOf OnRadialItemClick
        radialContextMenu.SubItems.Add(button_status)

        ' Tags 4 and 3 are offered when BothElfOriented is True, and tags 6 and 5 as well when
        ' both calibrations pass HasUniqueObjectIds. Otherwise tag 1 is always offered and tag 2
        ' only if AreCalibrationsEquivalent. For example, not oriented but equivalent gives
        ' status, spacer, tag 2, tag 1, spacer: five items.
        If ComparisonHelpers.BothElfOriented(num_index_reference, num_comp) Then
            radialContextMenu.SubItems.Add(create_radial_button("", Nothing, 0))
            str = LanguageStrings.GetLocalizedString("frmMDI", "STATUSBAR_COMPARE_FACTORYNAME_VAL", Nothing)
            button_factoty_main = create_radial_button(str, My.Resources.Resources.bilancia_factory_ing_48, 4)
            AddHandler button_factoty_main.Click, AddressOf OnRadialItemClick
            radialContextMenu.SubItems.Add(button_factoty_main)

            str = LanguageStrings.GetLocalizedString("frmMDI", "STATUSBAR_COMPARE_FACTORYNAME_BB", Nothing)
            button_factoty_other = create_radial_button(str, My.Resources.Resources.bilancia_factory_01_48, 3)
            AddHandler button_factoty_other.Click, AddressOf OnRadialItemClick
            radialContextMenu.SubItems.Add(button_factoty_other)

            ' And does not short-circuit, so HasUniqueObjectIds is called for both indexes even
            ' when the first returns False.
            If ComparisonHelpers.HasUniqueObjectIds(num_index_reference) And ComparisonHelpers.HasUniqueObjectIds(num_comp) Then
                radialContextMenu.SubItems.Add(create_radial_button("", Nothing, 0))
                str = LanguageStrings.GetLocalizedString("frmMDI", "STATUSBAR_COMPARE_DISPLAYID_VAL", Nothing)
                button_devID_main = create_radial_button(str, My.Resources.Resources.bilancia_display_ing_48, 6)
                AddHandler button_devID_main.Click, AddressOf OnRadialItemClick
                radialContextMenu.SubItems.Add(button_devID_main)

                str = LanguageStrings.GetLocalizedString("frmMDI", "STATUSBAR_COMPARE_DISPLAYID_BB", Nothing)
                button_devID_other = create_radial_button(str, My.Resources.Resources.bilancia_display_01_48, 5)
                AddHandler button_devID_other.Click, AddressOf OnRadialItemClick
                radialContextMenu.SubItems.Add(button_devID_other)
            End If
        Else
            radialContextMenu.SubItems.Add(create_radial_button("", Nothing, 0))
            If ComparisonHelpers.AreCalibrationsEquivalent(num_index_reference, num_comp) Then
                str = LanguageStrings.GetLocalizedString("frmMDI", "STATUSBAR_COMPARE_TS_VAL", Nothing)
                button_tsindex_main = create_radial_button(str, My.Resources.Resources.bilancia_index_48, 2)
                AddHandler button_tsindex_main.Click, AddressOf OnRadialItemClick
                radialContextMenu.SubItems.Add(button_tsindex_main)
            End If

            str = LanguageStrings.GetLocalizedString("frmMDI", "STATUSBAR_COMPARE_TS_BB", Nothing)
            button_tsindex = create_radial_button(str, My.Resources.Resources.bilancia_order_48, 1)
            AddHandler button_tsindex.Click, AddressOf OnRadialItemClick
            radialContextMenu.SubItems.Add(button_tsindex)
        End If

        radialContextMenu.SubItems.Add(create_radial_button("", Nothing, 0))

        radialContextMenu.Diameter = 260
        ' The menu opens at the current mouse position; setting Expanded shows it.
        radialContextMenu.MenuLocation = MousePosition
        radialContextMenu.Expanded = True

        AddHandler radialContextMenu.Closed, AddressOf OnRadialMenuClosed
    End Sub

    Public Sub OnRadialMenuClosed(ByVal sender As Object, ByVal e As EventArgs)

        ' The button fields keep their references from earlier menus, so some removals may target
        ' buttons with no handler attached; RemoveHandler then has no effect.
        If Not IsNothing(button_status) Then RemoveHandler button_status.Click, AddressOf OnRadialItemClick
        If Not IsNothing(button_factoty_main) Then RemoveHandler button_factoty_main.Click, AddressOf OnRadialItemClick
        If Not IsNothing(button_factoty_other) Then RemoveHandler button_factoty_other.Click, AddressOf OnRadialItemClick
        If Not IsNothing(button_devID_main) Then RemoveHandler button_devID_main.Click, AddressOf OnRadialItemClick
        If Not IsNothing(button_devID_other) Then RemoveHandler button_devID_other.Click, AddressOf OnRadialItemClick
        If Not IsNothing(button_tsindex_main) Then RemoveHandler button_tsindex_main.Click, AddressOf OnRadialItemClick
        If Not IsNothing(button_tsindex) Then RemoveHandler button_tsindex.Click, AddressOf OnRadialItemClick
        RemoveHandler radialContextMenu.Closed, AddressOf OnRadialMenuClosed
        radialContextMenu.Dispose()
        radialContextMenu = Nothing

        ' Re-enables the form that Compare2_Click disabled before it opened the menu.
        Me.Enabled = True

    End Sub
    Public Sub OnRadialItemClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim Button As DevComponents.DotNetBar.BaseItem = CType(eventSender, DevComponents.DotNetBar.BaseItem)

        ' The tag was stored as an Integer in create_radial_button, and CInt turns it back into
        ' the mode number passed to CycleCompareMode.
        ComparisonHelpers.CycleCompareMode(CInt(Button.Tag))
    End Sub

    Private Function create_radial_button(text As String, image As Drawing.Image, ID_radial_menu As Integer) As DevComponents.DotNetBar.BaseItem
        Dim Button As New DevComponents.DotNetBar.RadialMenuItem
        ' The text becomes only the item's tooltip; the item shows just the image.
        Button.Tooltip = text
        Button.Image = image
        Button.Tag = ID_radial_menu
        Return Button
    End Function

    Private Sub deletemapmenu2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles deletemapmenu2.Click
        ' Hands the click to CalibrationUtilities.BrowseCalibrationFile, with this form as the
        ' argument.
        CalibrationUtilities.BrowseCalibrationFile(Me)
    End Sub

    Private Sub Line_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Line.Click
        Dim mode_value As Integer = 1
        ' Passes mode 1 to the shared toolbar command handler.
        CalibrationUtilities.HandleToolbarCommand(mode_value)
    End Sub

    Private Sub settingsmenu_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles settingsmenu.Click
        Dim temp_always_on_top As Boolean = CalibrationUtilities.IsFileDialogOpen
        CalibrationUtilities.IsFileDialogOpen = True
        Dim modulo As DalmeTra.Options = New DalmeTra.Options
        ' Uses the same save, force and restore of IsFileDialogOpen as the view options handler.
        ' This dialog is shown without an owner, and UpdateMainMenuState then refreshes the main
        ' menu after the options have closed.
        modulo.ShowDialog()
        modulo.Dispose()
        CalibrationUtilities.IsFileDialogOpen = temp_always_on_top
        MainMenuManager.UpdateMainMenuState()
    End Sub

    Private Sub aboutmenu2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles aboutmenu2.Click
        Dim temp_always_on_top As Boolean = CalibrationUtilities.IsFileDialogOpen
        CalibrationUtilities.IsFileDialogOpen = True
        ' The About dialog belongs to ApplicationModule, so it is shown here but not disposed.
        ApplicationModule.AboutDialog.ShowDialog(Me)
        CalibrationUtilities.IsFileDialogOpen = temp_always_on_top
    End Sub

    '_______________________________________________________________________________________

    Private Sub SuperMainLayout_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles SuperMainLayout.Paint

    End Sub

    Private Sub _StatusBar_Panel1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' These status bar handlers set WindowState through the shadowing property, so each real
        ' change raises WindowStateChanged.
        WindowState = FormWindowState.Minimized
    End Sub
    Private Sub _StatusBar_Panel2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Close()
    End Sub
    Private Sub _StatusBar_Panel3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Toggles only between Normal and Maximized; a minimized window is left unchanged.
        If WindowState = FormWindowState.Normal Then
            WindowState = FormWindowState.Maximized
        ElseIf WindowState = FormWindowState.Maximized Then
            WindowState = FormWindowState.Normal
        End If
    End Sub

    Private Sub view_controlcontainter_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles view_controlcontainter.SelectedIndexChanged
        Dim variabile_provvisoria As Integer
        ' Index 0 switches to the split layout and index 1 to the tabbed layout, each only when
        ' the mode actually differs. The mode is recorded after the layout method has run, and any
        ' other index, such as -1, is ignored.
        variabile_provvisoria = view_controlcontainter.SelectedIndex
        If variabile_provvisoria = 0 Then
            If CalibrationWindowModule.CalibrationLayoutMode <> 0 Then
                ShowSplitLayout()
                CalibrationWindowModule.CalibrationLayoutMode = 0
            End If
        ElseIf variabile_provvisoria = 1 Then
            If CalibrationWindowModule.CalibrationLayoutMode <> 1 Then
                ShowTabbedLayout()
                CalibrationWindowModule.CalibrationLayoutMode = 1
            End If
        End If

    End Sub

    Public Sub UpdateControlContainer()
        Dim temp_variable As Integer = CalibrationWindowModule.CalibrationLayoutMode
        ' Resets the containers for the current mode: mode 1 is the tabbed row and any other value
        ' the split row. Both CalibTab and CalibSplitter end up hidden, so loaded editor windows
        ' appear only once ShowSplitLayout or ShowTabbedLayout runs.
        Select Case temp_variable
            Case 1
                CalibTab.Visible = False
                CalibSplitter.Visible = False
                ContainerSContainer.RowStyles(0).Height = 100
                ContainerSContainer.RowStyles(1).Height = 0
                Start1.Visible = False
                ContainerSContainer.RowStyles(2).Height = 0
                ' The combo text is set to the item for the current mode, using the same 0 split,
                ' 1 tabbed order filled in during Load.
                view_controlcontainter.Text = view_controlcontainter.Items.Item(1).ToString
            Case Else
                CalibTab.Visible = False
                CalibSplitter.Visible = False
                ContainerSContainer.RowStyles(0).Height = 0
                ContainerSContainer.RowStyles(1).Height = 100
                Start1.Visible = False
                ContainerSContainer.RowStyles(2).Height = 0
                view_controlcontainter.Text = view_controlcontainter.Items.Item(0).ToString
        End Select

        ' Forces the table layout to repaint after its row heights change.
        ContainerSContainer.Refresh()

    End Sub

    Private Sub TabPage1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabPage1.Click

    End Sub


    Private Sub CalibSplitter_Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles CalibSplitter.Panel1.Paint

    End Sub
End Class
End Namespace
