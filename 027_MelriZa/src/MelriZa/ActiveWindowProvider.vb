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
End Module
End Namespace
