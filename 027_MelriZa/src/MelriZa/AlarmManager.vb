Imports TalvaLor

Namespace MelriZa
''' <summary>
''' The alarm of the display program: a condition on the ECU's channels (a calculated channel,
''' e.g. "{ ENGINE , [RPM] } > 6000") set in frmAlarm. While it runs, the polling reads the
''' condition's channels every CheckInterval seconds (WaitingForData until they are read) and
''' CheckIfAMessageIsToBeSent tells the user when the condition becomes true.
''' </summary>
Public Class AlarmManager
    Public alarmTrigger As CalculatedChannel
    Public ConditionText As String = ""
    Public CheckInterval As Double = 1
    Public LastCheckTime As Date
    Public WaitingForData As Boolean
    Public AlarmCheckIsRunning As Boolean
    Public AlarmIsBeingConfigured As Boolean
    Private _alarmShown As Boolean

    Public Sub StartAlarmMode()
        AlarmIsBeingConfigured = False
        AlarmCheckIsRunning = alarmTrigger IsNot Nothing AndAlso alarmTrigger.Enabled
        LastCheckTime = Date.MinValue
        _alarmShown = False
    End Sub

    Public Sub StopAlarmMode()
        AlarmCheckIsRunning = False
        AlarmIsBeingConfigured = False
        WaitingForData = False
    End Sub

    ''' <summary>Once the condition's channels are read: a message when the condition turns true, once until it turns false again.</summary>
    Public Sub CheckIfAMessageIsToBeSent()
        If WaitingForData Then Exit Sub
        Dim condition As String = ""
        Dim isTrue As Boolean = alarmTrigger.GetCalculatedChannelBooleanResult(condition)
        If isTrue And Not _alarmShown Then
            Beep()
            ClientHelpers.ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("frmAlarm", "ALARM", Nothing) & ": " & condition)
        End If
        _alarmShown = isTrue
    End Sub
End Class
End Namespace
