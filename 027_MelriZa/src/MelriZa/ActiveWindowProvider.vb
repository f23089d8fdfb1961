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

    ''' <summary>The key of the page shown (the name of the selected tab); "" with none.</summary>
    Public Function GetActivePageKey() As String
        Dim tab As DevComponents.DotNetBar.BaseItem = If(MainWindow.MainWindowModule.MainTabStrip Is Nothing, Nothing, MainWindow.MainWindowModule.MainTabStrip.SelectedTab)
        Return If(tab Is Nothing, "", tab.Name)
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

    ''' <summary>A right press on the window-list button lists the open windows in its drop-down.</summary>
    Public Sub HandleMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Right Then AppContext.AppContext.MainForm.WindowListMenu.ShowDropDown()
    End Sub

    ''' <summary>0 when the ECU answers again after being off line (the line is on), 1 otherwise.</summary>
    Public Function RecoverFromCentralUnitOffline() As Integer
        Return If(MelriZaCommonModule.IsGridVisible, 0, 1)
    End Function
End Module
End Namespace
