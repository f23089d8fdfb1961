' Checks that the polling read plan can still be built while the alarm window is open: the alarm
' trigger, cleared first, must exist afterwards with an empty channel list.
Imports Xunit
Imports MelriZaCommon

' 027 MelriZa, the display program: the tool bar's alarm window (frmAlarm) while the polling runs.
Public Class MelriZaAlarmTests
    Implements IClassFixture(Of MelriZaMainWindow)

    Public Sub New(ByVal start As MelriZaMainWindow)
    End Sub

    <Fact>
    Public Sub PollingGoesOnWhileTheAlarmIsBeingSet()
        ' Cleared so the assertion below sees only a trigger set during this test.
        AppContext.AppContext.AlarmManager.alarmTrigger = Nothing
        Using alarm As New MelriZa.frmAlarm()
            Dim plan As New Dictionary(Of String, ApplicationRuntime.PollingModule.DeviceBlockInfo)
            Dim buffer() As ApplicationRuntime.PollingModule.BufferEntry = Nothing
            ApplicationRuntime.PollingModule.BuildReadPlan(plan, buffer)
            Assert.Empty(AppContext.AppContext.AlarmManager.alarmTrigger.channelList)
        End Using
        ' Reset so later tests do not run as if an alarm were being configured.
        AppContext.AppContext.AlarmManager.AlarmIsBeingConfigured = False
    End Sub
End Class
