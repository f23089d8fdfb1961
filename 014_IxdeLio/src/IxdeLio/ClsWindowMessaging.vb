Imports ECTDN = ApplicationState.GlobalState
Imports ECTLib = CalneZa.CommonModuleAC


Namespace IxdeLio


#Region "Window messaging class"
''' <summary>
''' Hidden native window whose caption is the device-list window name, so other tools can find it by
''' name and post to it. Each handled message only sets fields in GlobalState; the code that reads
''' those fields acts on them later.
''' </summary>
Public Class ClsWindowMessaging
    Inherits NativeWindow
    Implements IDisposable 'This isn't necessary for IDisposable, but the PPW DisposeNicely pattern test requires a minimum of one Implements IDisposable statement, even if that is the only use.

    ' message handler
    Protected Overrides Sub WndProc(ByRef m As Message)

        Select Case m.Msg
            Case 536 'WM_POWERBROADCAST
                Select Case m.WParam.ToInt32
                    Case 4 'PBT_APMSUSPEND
                    Case 5 'PBT_APMRESUMESUSPEND
                End Select

            Case ECTLib.WM_ECTDN_NOTIFY 'Notifica un cambio pervasiv (ex.geometria, visibilita' etc.
                'Do Nothing

            Case ECTLib.WM_ECTDN_WINDOWSTATE
                ECTDN.WindowStateChanged = True
                ' CShort throws OverflowException if WParam is outside the Short range.
                ECTDN.WindowState = CShort(m.WParam.ToInt32)

            Case ECTLib.WM_ECTDN_CLOSE
                ECTDN.CloseRequested = True

            Case ECTLib.WM_ECTDN_NOTIFY_REQUEST
                ECTDN.NotifyRequestState = 1
            Case ECTLib.WM_ECTDN_CEILING
                ECTDN.CeilingFlag = True
                ECTDN.CeilingValue = m.WParam.ToInt32
            Case ECTLib.WM_ECTDN_RESET_MAIN_DEVICE
                ' A reset request whose WParam is 4 leaves the flag unset.
                If CShort(m.WParam.ToInt32) <> 4 Then ECTDN.ResetMainDeviceRequested = True
            Case Else
                'Il BASE.WndProc destinatario e' questo stesso exemplar

        End Select

        ' Every message, handled or not, still goes to the default handling.
        MyBase.WndProc(m)

    End Sub

    Public Sub New()
        ' create the form's handle
        Dim cp As CreateParams
        ' ottengo i parametri necessari per creare la finestra
        cp = New CreateParams()
        ' setto il titolo della forma come descizione della piattaforma corrente, si puo' mettere solo un titolo alla Finestra
        cp.Caption = ECTDN.GetDeviceListWindowName
        ' creo l'handle della finestra
        CreateHandle(cp)

    End Sub

    ' clean up
    Public Sub Dispose() Implements System.IDisposable.Dispose

        ' Releases the handle only if one was created, so calling Dispose again does nothing.
        If (Not Me.Handle.Equals(IntPtr.Zero)) Then

            ' destroy the window and release the handle
            DestroyHandle()
        End If
    End Sub

End Class
#End Region


End Namespace
