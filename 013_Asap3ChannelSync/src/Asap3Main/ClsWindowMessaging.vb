Imports AV = av0hbOfCRpsLGqMeSia.ommGjnfDGtY43Y102EA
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
                AV.p2gZEfPxnP = True
            Case CommonModuleAC.WM_ECTDN_WINDOWSTATE
                AV.J5aZ3FU4vb = m.WParam.ToInt32
                AV.SNEZYxwsdG = True
            Case CommonModuleAC.WM_ECTDN_CEILING
                AV.QbqZPDEoHT = m.WParam.ToInt32
                AV.DVgZckUiXw = True
                AV.nEaZT3WKg0 = True
            Case CommonModuleAC.WM_ECTDN_ALIGN_TOP
                AV.R5mZy5OpRR = m.WParam.ToInt32
                AV.cCdZXWoUm9 = True
            Case CommonModuleAC.WM_ECTDN_ALIGN_LEFT
                AV.r1MZbuQ0pS = m.WParam.ToInt32
                AV.MkJZ7RWQFt = True
            Case CommonModuleAC.WM_ECTDN_ALIGN_HEIGHT
                AV.poYZRbhjug = m.WParam.ToInt32
                AV.ty4ZBveAkM = True
            Case CommonModuleAC.WM_ECTDN_ALIGN_WIDTH
                AV.MtUZJEN23t = m.WParam.ToInt32
                AV.Xa0Z1YSbc6 = True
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
