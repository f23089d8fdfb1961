Namespace DalmeTra
''' <summary>
''' The main window's start panel, shown when a session left recent calibrations
''' (USER\&lt;profile&gt;.USR\Workspace\CalibrationEditorRecentWorkspaces): the list of them, newest
''' first; Reload opens the chosen one again in a new window, New opens a main calibration window
''' with its Opener.
''' </summary>
Public Class Start
    Inherits UserControl
    Public SelectionLayout As New Panel With {.Dock = DockStyle.Fill}
    Private ReadOnly recentList As New ListBox With {.Dock = DockStyle.Fill}
    Private ReadOnly buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
    Private ReadOnly reloadButton As New Button With {.AutoSize = True}
    Private ReadOnly newButton As New Button With {.AutoSize = True}
    Private recentRows As DataRow() = {}

    Public Sub New()
        buttons.Controls.AddRange({reloadButton, newButton})
        SelectionLayout.Controls.AddRange({recentList, buttons})
        Controls.Add(SelectionLayout)
        AddHandler reloadButton.Click, Sub() OpenRecent()
        AddHandler recentList.DoubleClick, Sub() OpenRecent()
        AddHandler newButton.Click, Sub() AppForms.AppRoot.MainForms.MainWindow.Newmapenginemenu2.PerformClick()
    End Sub

    Public Sub SetText()
        reloadButton.Text = Localization.LanguageStrings.GetLocalizedString("frmMainMenu", "reloadmenu", Nothing)
        newButton.Text = Localization.LanguageStrings.GetLocalizedString("frmMainMenu", "Newmapenginemenu", Nothing)
    End Sub

    ''' <summary>The recent calibrations listed again, the n-th chosen (-1 none).</summary>
    Public Sub SetOptions(ByVal n As Integer)
        Dim recentSet As New DataSet
        Dim readError, readFlag As Boolean
        Dim recentFile As String = CalneZa.EvneZa.GetWorkspaceDirectory(CalneZa.EvneZa.GET_Directory_Data_ECT() & "\USER\" & FileChangeNotifier.AppSettingsKeys.CurrentUserName & ".USR") & "\CalibrationEditorRecentWorkspaces"
        recentRows = {}
        If IO.File.Exists(recentFile) AndAlso CalibrationEditor.ApplicationModule.SharedData.MyReadXML_general(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, recentSet, recentFile, readError, readFlag) AndAlso recentSet.Tables.Contains("CalibrationContents") Then
            recentRows = recentSet.Tables("CalibrationContents").Select("", "Date DESC")
        End If
        recentList.Items.Clear()
        For Each row As DataRow In recentRows
            recentList.Items.Add(IO.Path.GetFileName(CStr(row("CalibrationName")).Replace("\", "/")) & "   " & CStr(row("DeviceName")) & " - " & CStr(row("DeviceDescription")) & "   " & CStr(row("Date")))
        Next
        recentList.SelectedIndex = Math.Min(n, recentList.Items.Count - 1)
    End Sub

    ''' <summary>The chosen recent calibration in a new window, as the workspace restores it.</summary>
    Private Sub OpenRecent()
        If recentList.SelectedIndex < 0 Then Exit Sub
        Dim row As DataRow = recentRows(recentList.SelectedIndex)
        CalibrationWorkspace.WorkspaceStorage.AddCalibrationEntry(-1, CStr(row("CalibrationName")), CStr(row("DeviceName")), CStr(row("DeviceDescription")), CInt(row("Category")), CInt(row("Mode")), CStr(row("CalibrationType")), CInt(Val(row("CalibrationIndex"))), CInt(Val(row("CalibrationObjectIndex"))))
    End Sub
End Class
End Namespace
