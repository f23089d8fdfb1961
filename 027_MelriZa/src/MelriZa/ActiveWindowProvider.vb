Namespace MelriZa
''' <summary>
''' The state of the main window's pages and display windows that the modules share: the page shown
''' (its tab's name is the page key), the window style, a window to close at the next pass and the
''' password and calibration requests waiting for the active window.
''' </summary>
Module ActiveWindowProvider
    ''' <summary>The display windows are Metro-styled forms (ChildForm_METRO) instead of plain ones (ChildForm_NATIVE).</summary>
    Public IsMetroStyle As Boolean
    Public IsLoadingProject As Boolean
    ''' <summary>The index of a display window to close; -1 none.</summary>
    Public WindowToClose As Integer = -1
    Public ReadOnly PasswordClearRequest As New PendingRequest()
    Public ReadOnly CalibrationReloadRequest As New PendingRequest()

    ''' <summary>A request for the active window: its category and index, and the message shown when it is done.</summary>
    Public Class PendingRequest
        Public IsPending As Boolean
        Public Category As Integer
        Public Index As Integer
        Public Message As String = ""
    End Class

    ''' <summary>The key of the page shown (the name of the selected tab); "" with none (the hidden tab of the windows of no page is never shown as a page).</summary>
    Public Function GetActivePageKey() As String
        Dim tab As DevComponents.DotNetBar.BaseItem = If(MainWindow.MainWindowModule.MainTabStrip Is Nothing, Nothing, MainWindow.MainWindowModule.MainTabStrip.SelectedTab)
        Return If(tab Is Nothing OrElse tab.Name = MainWindow.MainWindowModule.GetHiddenTabName(), "", tab.Name)
    End Function
    ''' <summary>A tool window open over the pages (closed before another page is opened); Nothing with none.</summary>
    Public ActiveWindow As Form
    ''' <summary>The display window the editor asked to select; -1 none.</summary>
    Public RequestedWindowIndex As Integer = -1
    ''' <summary>The editor's popup offers calibration curves and maps.</summary>
    Public CurveEditingEnabled As Boolean = True
    ''' <summary>The page loaded is kept inside the program's database (not in a file of its own).</summary>
    Public IsLoadedDisplayResidentInDbInternal As Boolean
    ''' <summary>The selection of the active page's editor is on.</summary>
    Public SelectionActive As Boolean

    Public Sub CloseActiveWindow()
        If ActiveWindow IsNot Nothing Then ActiveWindow.Close()
    End Sub

    Public Sub SetWindowVisible(ByVal visible As Boolean)
        If ActiveWindow IsNot Nothing AndAlso Not ActiveWindow.IsDisposed Then ActiveWindow.Visible = visible
    End Sub

    Public Sub ResetActiveWindow()
        ActiveWindow = Nothing
    End Sub

    Public Sub SetSelectionActive(ByVal active As Boolean)
        SelectionActive = active
    End Sub

    ''' <summary>No page is opened while a project loads or a dialog is open.</summary>
    Public ReadOnly Property CanOpenWindow As Boolean
        Get
            Return Not IsLoadingProject AndAlso Not AppContext.AppContext.IsModalOpen
        End Get
    End Property

    ''' <summary>Brings forward the loaded display window whose database is fileName (no path, no extension).</summary>
    Public Sub ActivateWindow(ByVal fileName As String)
        For i As Integer = 0 To UBound(MelriZaCommonModule.FormStates)
            If MelriZaCommonModule.FormStates(i).Loaded AndAlso UCase(Trim(MelriZaCommonModule.FormStates(i).DatabaseName)) = UCase(Trim(fileName)) Then
                SelectWindow(i)
                Exit Sub
            End If
        Next
    End Sub

    Public Sub SelectWindow(ByVal windowIndex As Integer)
        App.DeviceStatus.CalibrationTools.ActivateWindowByIndex(windowIndex)
    End Sub

    ''' <summary>A new page database as a copy of the template; False when the copy fails.</summary>
    Public Function CreateDatabaseFromTemplate(ByVal templateFile As String, ByVal databaseFile As String, ByVal overwrite As Boolean) As Boolean
        Try
            IO.File.Copy(templateFile, databaseFile, overwrite)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>The folder the device paths of the pages are kept relative to (the data folder).</summary>
    Public Function GetProjectRootPath() As String
        Return CalneZa.EvneZa.Directory_Base_ECT()
    End Function

    ''' <summary>The main window's title loses the mark of unsaved changes ("?").</summary>
    Public Sub RimuoviInterrogativo()
        AppContext.AppContext.MainForm.Text = AppContext.AppContext.MainForm.Text.TrimEnd("?"c, " "c)
    End Sub

    ''' <summary>The workspace changed: the title shows the mark, and the workspace is exported again.</summary>
    Public Sub SetModified()
        If Not AppContext.AppContext.MainForm.Text.EndsWith("?") Then AppContext.AppContext.MainForm.Text &= " ?"
        DisplayWorkspace.WorkspaceModule.IsExportPending = True
    End Sub

    ''' <summary>A page saved into another folder: the workspace is written again with its new path.</summary>
    Public Sub NewSaveRTDBchanges(ByVal export As Boolean)
        If export Then DisplayWorkspace.WorkspaceModule.BuildExportWorkspace()
    End Sub

    Public Sub SetFixedScreensExpanded(ByVal expanded As Boolean)
        AppContext.AppContext.MainForm.FixedScreensExpandableSplitter.Expanded = expanded
    End Sub

    Public Sub RefreshActiveWindow()
        If AppContext.AppContext.MainForm.ActiveMdiChild IsNot Nothing Then AppContext.AppContext.MainForm.ActiveMdiChild.Refresh()
    End Sub

    ''' <summary>A press on the display-list button lists its commands: a new page, or a page opened from its file.</summary>
    Public Sub HandleMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim button As ToolStripItem = AppContext.AppContext.MainForm.DisplayList
        Dim menu As New ContextMenuStrip()
        menu.Items.Add(MenuText("MDI_NEWDISPLAY"), Nothing, Sub() AskNewDisplayPage())
        menu.Items.Add(MenuText("MDI_OPENDISPLAY"), Nothing, Sub() AskOpenDisplayPage())
        menu.Show(button.Owner, New Point(button.Bounds.Left, button.Bounds.Bottom))
    End Sub

    Private Function MenuText(ByVal id As String) As String
        Return CalneZa.EvneZa.GetMenuItem(AppContext.AppContext.LanguageData, "frmMDI", MelriZaCommonModule.OperatorName, id, "", Nothing, False)
    End Function

    ''' <summary>Asks the new page's name (as save-as does) and opens it.</summary>
    Private Sub AskNewDisplayPage()
        Dim cancelled As Boolean
        Dim name As String = Trim(UCase(CalneZa.MessageBoxHelper.ReadInputValue(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, App.DeviceStatus.CalibrationTools.listOfAvailableFileTypes.displays, New String() {}, "", "", cancelled, False)))
        If name <> "" And Not cancelled Then NewDisplayPage(name)
    End Sub

    ''' <summary>
    ''' A new empty page of the profile's folder (USER\profile.USR\NAME.WIN, where the workspace looks
    ''' for its pages), open in the editor; saved, it is written there. The window's index, -1 when none.
    ''' </summary>
    Public Function NewDisplayPage(ByVal name As String) As Integer
        If Not CalneZa.FileModule.DisplayContainerNameIsOK(name) Then Return -1
        Dim slot As Short = App.DeviceStatus.CalibrationTools.AllocateDisplaySlot()
        MelriZaCommonModule.ControlCache(slot) = New Dictionary(Of Integer, TalvaLor.CtrlWinClass)
        With MelriZaCommonModule.FormStates(slot)
            .Databasepath = CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\USER\" & ClientHelpers.ClientUtilityModule.LastDeviceName & ".USR\" & name & ".WIN"
            .DatabaseName = name
            .DatabaseExtension = ".WDB"
            .Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
            IO.Directory.CreateDirectory(.Databasepath)
        End With
        App.DeviceStatus.CalibrationTools.CreateWindowForm(slot, 0, 0, 800, 600, Nothing, PageOfNewWindow(), "", name, True, True)
        MelriZaCommonModule.ItemControllers(slot).ShowWindow()
        ' The page's status bar and the window list, as the opening of a page leaves them.
        App.DeviceStatus.CalibrationTools.RefreshWindowControls(slot)
        App.DeviceStatus.CalibrationTools.UpdateWindowMenu()
        App.DeviceStatus.CalibrationTools.UpdateCommandVisibility()
        MelriZaCommonModule.FormStates(slot).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True
        Return slot
    End Function

    ''' <summary>The page tab a window opened from the display list goes on: the tab shown, else the hidden tab of the windows shown on every page (no tab: the fixed area).</summary>
    Private Function PageOfNewWindow() As String
        Return If(GetActivePageKey() <> "", GetActivePageKey(), MainWindow.MainWindowModule.EnsureHiddenTab())
    End Function

    ''' <summary>Opens a page chosen from its XML file (.WDBX, .XML); a page database (.WDB) opens only with the program's key, which the efiskN stand-in does not hold.</summary>
    Private Sub AskOpenDisplayPage()
        Using dialog As New OpenFileDialog With {.Filter = "*.WDBX;*.XML|*.WDBX;*.XML"}
            If dialog.ShowDialog(AppContext.AppContext.MainForm) <> DialogResult.OK Then Exit Sub
            ' The program upper-cases page paths, so a page under the data folder is named from it.
            Dim file As String = dialog.FileName
            Dim current As String = IO.Directory.GetCurrentDirectory() & IO.Path.DirectorySeparatorChar
            If file.StartsWith(current) Then file = "." & IO.Path.DirectorySeparatorChar & file.Substring(current.Length)
            OpenPageFile(file)
        End Using
    End Sub

    ''' <summary>Opens a page file on the page shown: a calibration page (in its NAME.CWD folder, as save-as and the workspace keep it) as a calibration window, any other as a display page; the window's index, -1 when none.</summary>
    Public Function OpenPageFile(ByVal file As String) As Integer
        If IO.Path.GetExtension(IO.Path.GetDirectoryName(file)).ToUpper() = ".CWD" Then
            Return App.DeviceStatus.CalibrationTools.OpenDatabaseWindow(file, True, DisplayFormStateClass.CONTAINER_TYPE.CALIBRATIONITEMS, PageOfNewWindow())
        End If
        Return App.DeviceStatus.CalibrationTools.OpenDeviceWindow(file, True, DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS, PageOfNewWindow())
    End Function

    ''' <summary>0 when the ECU answers again after being off line (the line is on), 1 otherwise.</summary>
    Public Function RecoverFromCentralUnitOffline() As Integer
        Return If(MelriZaCommonModule.IsGridVisible, 0, 1)
    End Function
End Module
End Namespace
