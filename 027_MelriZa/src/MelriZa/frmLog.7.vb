' Parts of the log settings form: a typed seconds value is snapped to a multiple of the fast
' polling period, trigger before/after values go into the current log object, a custom extension
' text is filtered to allowed characters, and the main layout is kept on screen with a scroll bar.
Imports CalneZa

Namespace MelriZa
Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    Public Sub ControlloIntervallo(ByVal controllo As TextBox)
        Dim testo As String = controllo.Text
        Dim intervallo As Double
        Dim errore As Boolean = False

        intervallo = StringModule.ValVirgole(testo, errore) * 1000 'converto in msec

        ' Clamping to one fast period keeps the ratio below at least 1, so the result is never
        ' zero.
        If intervallo < ApplicationRuntime.PollingModule.GetFastPollPeriod() Then
            intervallo = ApplicationRuntime.PollingModule.GetFastPollPeriod()
        End If

        ' Snaps to the nearest multiple of the fast period; CInt rounds halves to even, so with
        ' 100 ms, 350 ms gives 400 and 250 ms gives 200.
        intervallo = CInt(intervallo / ApplicationRuntime.PollingModule.GetFastPollPeriod()) * ApplicationRuntime.PollingModule.GetFastPollPeriod()

        ' The value is written back in seconds, so the box shows the snapped interval.
        controllo.Text = StringModule.NUM_to_STRINGA_decimali_significativi((intervallo / 1000), 3, ".")
    End Sub

    Private Sub AlternativeIntervalChanged(sender As Object, e As EventArgs) Handles TAfterAlternativeInterval.ValueChanged
        _currentLog.triggerModeLoggingAlternativeInterval_sAfter = CDbl(TAfterAlternativeInterval.Value)
    End Sub

    Private Sub TriggerAfterChanged(sender As Object, e As EventArgs) Handles TAfter.ValueChanged
        _currentLog.triggerModeLogging_sAfter = CDbl(TAfter.Value)
    End Sub

    Private Sub TriggerBeforeChanged(sender As Object, e As EventArgs) Handles TBefore.ValueChanged
        _currentLog.triggerModeLogging_sBefore = CDbl(TBefore.Value)
    End Sub

    Private Sub MainLayout_Paint(sender As Object, e As PaintEventArgs) Handles MainLayout.Paint

    End Sub

    Private Sub OnReservedEvent(sender As Object, e As EventArgs) Handles OutputDirectoryValue.TextChanged

    End Sub
    Private Sub OnReservedEventTwo(sender As Object, e As EventArgs) Handles AutoSaveInterval.TextChanged

    End Sub

    Private Sub FilterCustomTextOnEnter(sender As Object, e As KeyEventArgs) Handles MDFCustomExtension.KeyDown
        ' Enter and Leave apply the same allowed set: letters, digits, space, hyphen and
        ' underscore.
        If e.KeyCode = Keys.Enter Then MDFCustomExtension.Text = MASCHERA_INPUT_STRINGA_CUSTOM(MDFCustomExtension.Text, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_", "")
    End Sub

    Private Sub FilterCustomText(sender As Object, e As EventArgs) Handles MDFCustomExtension.Leave
        MDFCustomExtension.Text = MASCHERA_INPUT_STRINGA_CUSTOM(MDFCustomExtension.Text, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_", "")
    End Sub
    Private Sub OnFormResized(sender As Object, e As EventArgs)
        ' Caps the form height at the screen height; the scroll bar appears only while the form is
        ' shorter than TargetHeight.
        If Me.Height > System.Windows.Forms.Screen.FromControl(Me).Bounds.Height Then Me.Height = System.Windows.Forms.Screen.FromControl(Me).Bounds.Height
        VScrollBarAdv1.Visible = Me.Height < TargetHeight
        If Not (Me.Height < TargetHeight) Then MainLayout.Top = 3
        MoveMainLayout()
    End Sub
    Public Sub MoveMainLayout()
        ' The scroll bar acts as a two-position switch: zero pins the layout at the top, and any
        ' other value places its bottom 50 pixels above the form's bottom edge.
        If VScrollBarAdv1.Value = 0 Then
            MainLayout.Top = 3
        Else
            MainLayout.Top = Me.Height - MainLayout.Height - 50
        End If
    End Sub
    Private Sub OnLayoutRequested(sender As Object, e As EventArgs) Handles VScrollBarAdv1.ValueChanged
        MoveMainLayout()
    End Sub
End Class
End Namespace
