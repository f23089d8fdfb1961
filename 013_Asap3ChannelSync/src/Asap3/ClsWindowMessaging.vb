Imports State = Asap3Main.MainFormState
Imports CalneZa

Namespace Asap3
''' <summary>
''' Hidden window titled with the ASAP3 manager name, through which the main menu closes this
''' program and sets its window state and layout. Each message only sets a request that the main
''' form's timer carries out.
''' </summary>
Public Class ClsWindowMessaging
    Inherits NativeWindow
    Implements IDisposable

    Public Const ManagerName As String = "ELVENO_ECTDN_ASAP3_MSG_MANAGER"

    Protected Overrides Sub WndProc(ByRef m As Message)
        Select Case m.Msg
            Case CommonModuleAC.WM_ECTDN_CLOSE
                State.CloseRequested = True
            Case CommonModuleAC.WM_ECTDN_WINDOWSTATE
                State.RequestedWindowState = m.WParam.ToInt32
                State.WindowStateRequested = True
            Case CommonModuleAC.WM_ECTDN_CEILING
                State.Ceiling = m.WParam.ToInt32
                State.CeilingRequested = True
                State.MaximizeRequested = True
            Case CommonModuleAC.WM_ECTDN_ALIGN_TOP
                State.TopAlignment = m.WParam.ToInt32
                State.TopAlignmentRequested = True
            Case CommonModuleAC.WM_ECTDN_ALIGN_LEFT
                State.LeftAlignment = m.WParam.ToInt32
                State.LeftAlignmentRequested = True
            Case CommonModuleAC.WM_ECTDN_ALIGN_HEIGHT
                State.HeightAlignment = m.WParam.ToInt32
                State.HeightAlignmentRequested = True
            Case CommonModuleAC.WM_ECTDN_ALIGN_WIDTH
                State.WidthAlignment = m.WParam.ToInt32
                State.WidthAlignmentRequested = True
        End Select
        MyBase.WndProc(m)
    End Sub

    Public Sub New()
        CreateHandle(New CreateParams With {.Caption = ManagerName})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Handle.Equals(IntPtr.Zero) Then ReleaseHandle()
    End Sub
End Class
End Namespace
