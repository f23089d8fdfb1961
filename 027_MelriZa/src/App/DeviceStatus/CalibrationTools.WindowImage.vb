Namespace App.DeviceStatus
Partial Module CalibrationTools
    ' The window picture of a page (its preview and JPEG) is drawn through the window's own WM_PRINT
    ' and copied scaled; the desktop is locked meanwhile.
    Private Declare Function LockWindowUpdate Lib "user32" (ByVal hWnd As IntPtr) As Integer
    Private Declare Function GetDesktopWindow Lib "user32" () As IntPtr
    Private Declare Function GetParent Lib "user32" (ByVal hWnd As IntPtr) As Integer
    Private Declare Function IsWindowVisible Lib "user32" (ByVal hWnd As Integer) As Integer
    Private Declare Function ShowWindow Lib "user32" (ByVal hWnd As Integer, ByVal nCmdShow As Integer) As Integer
    Private Declare Function StretchBlt Lib "gdi32" (ByVal hdcDest As IntPtr, ByVal xDest As Integer, ByVal yDest As Integer, ByVal wDest As Integer, ByVal hDest As Integer, ByVal hdcSrc As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal wSrc As Integer, ByVal hSrc As Integer, ByVal rop As Integer) As Integer

    ''' <summary>The picture a background image with its grid is drawn on.</summary>
    Private _thumbnailBox As PictureBox

    ''' <summary>The window list of the toolbar: one entry per loaded display window after the fixed entries; a click brings the window forward.</summary>
    Public Sub UpdateWindowMenu()
        Dim menu As ToolStripDropDownButton = AppContext.AppContext.MainForm.WindowListMenu
        For Each oldEntry As ToolStripItem In menu.DropDownItems.Cast(Of ToolStripItem)().Where(Function(item) TypeOf item.Tag Is Integer).ToList()
            menu.DropDownItems.Remove(oldEntry)
        Next
        For windowIndex As Integer = 0 To UBound(MelriZaCommonModule.FormStates)
            If MelriZaCommonModule.FormStates(windowIndex).Loaded Then
                Dim entry As New ToolStripMenuItem(MelriZaCommonModule.FormStates(windowIndex).DatabaseName) With {.Tag = windowIndex}
                AddHandler entry.Click, Sub(sender As Object, e As EventArgs) ActivateWindowByIndex(CInt(CType(sender, ToolStripItem).Tag))
                menu.DropDownItems.Add(entry)
            End If
        Next
    End Sub
End Module
End Namespace
