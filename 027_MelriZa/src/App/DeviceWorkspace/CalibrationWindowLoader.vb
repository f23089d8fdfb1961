' Holds shared layout and window state as public module fields, and declares Win32 window and GDI
' functions for use elsewhere. HideMdiClientBorder finds the MdiClient inside
' AppConfig.MainForm.MdiContainer, clears the sunken client-edge bit from its extended style, then
' has Windows redraw the frame so the change shows.
Imports System.Runtime.InteropServices

Namespace App.DeviceWorkspace
Partial Module CalibrationWindowLoader

    Public FirstCounter As Integer
    Public SecondCounter As Integer
    Public ThirdCounter As Integer
    Public LargeMargin As Integer = 50
    Public MediumMargin As Integer = 30
    Public SmallMargin As Integer = 20
    Public IsLayoutLocked As Boolean
    Public IsReady As Boolean
    Public CurrentWindowIndex As Integer
    ''' <summary>
    ''' Created empty rather than left as Nothing, so it can be added to or counted before any other
    ''' setup.
    ''' </summary>
    Public DuplicateControlNames As List(Of String) = New List(Of String)
    Public HostControl As Control
    Public FirstLabel As String
    Public LastTableName As String
    Public LastDescriptorType As Byte
    Public CaptionText As String
    Public EngineStatus As String
    Public EngineDatabasePath As String
    Public FooterText As String
    Public LastElfType As Byte
    Public DefaultTitle As String
    Public IsVisibleFlag As Boolean
    Public ActiveWindowAction As Byte
    Public IsEnabled As Boolean
    Public ActiveOptions As AppData.ApplicationState.DisplayOptions
    Public ActiveWindowIndex As Integer
    Public IsDirty As Boolean
    Public JpegExportFlag As Integer
    Public HeightStep As Integer
    ''' <summary>
    ''' An empty array of length zero, not Nothing, so loops and Length checks work before any file
    ''' is recorded.
    ''' </summary>
    Public RecentFiles() As String = New String(-1) {}
    Private _scalingPictureBox As System.Windows.Forms.PictureBox
    Private _gridCells() As AppData.ApplicationState.GridCell = New AppData.ApplicationState.GridCell(-1) {}

    Public Declare Function StretchBlt Lib "gdi32" Alias "StretchBlt" (ByVal hDestDC As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nW As Integer, ByVal nH As Integer, ByVal hSrcDC As IntPtr, ByVal xsrc As Integer, ByVal ySrc As Integer, ByVal nWsrc As Integer, ByVal nHsrc As Integer, ByVal dwRop As Integer) As Integer

    Private Declare Function GetWindowLongA Lib "user32" Alias "GetWindowLongA" (ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
    Private Declare Function SetWindowLongA Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As IntPtr, ByVal nIndex As Integer,
                                                                                ByVal dwNewLong As Integer) As Integer

    ''' <summary>
    ''' Under DllImport the empty body is never run; calls go straight to the user32 export.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SetWindowPos", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)>
    Public Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr,
                                 ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean
    End Function

    Public Declare Function GetDesktopWindow Lib "user32" () As Integer
    Public Declare Function LockWindowUpdate Lib "user32" (ByVal WindowHandle As Integer) As Integer
    Public Declare Function GetParent Lib "user32" (ByVal hwnd As IntPtr) As Integer
    Public Declare Function IsWindowVisible Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer


    Public Sub HideMdiClientBorder()
        Dim MDI As MdiClient = Nothing
        ' Takes the first MdiClient found among the container's controls; if there is none, the
        ' routine does nothing.
        For Each OControl As Control In AppConfig.MainForm.MdiContainer.Controls
            MDI = TryCast(OControl, MdiClient)
            If Not MDI Is Nothing Then
                Exit For
            End If
        Next
        If Not MDI Is Nothing Then
            ' Index -20 is GWL_EXSTYLE, the window's extended style.
            Dim iStyle As Integer = GetWindowLongA(MDI.Handle, -20)
            ' Xor flips the bit rather than clearing it, so a second call puts the border back.
            iStyle = iStyle Xor &H200 '&H200 = WS_EX_CLIENTEDGE
            SetWindowLongA(MDI.Handle, -20, iStyle)
            ' Flags 39 = 1 + 2 + 4 + 32, meaning no size, move or z-order change plus
            ' SWP_FRAMECHANGED, which makes Windows apply the new frame style at once.
            SetWindowPos(MDI.Handle, System.IntPtr.Zero, 0, 0, 0, 0, 39)
        End If
    End Sub
End Module
End Namespace
