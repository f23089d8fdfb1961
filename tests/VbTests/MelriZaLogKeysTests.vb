Imports Xunit
Imports W7kHE9rWcbWLx9JQ3mTM

' 027 MelriZa, the display program: the general log started and stopped from the keys (F10, F3).
Public Class MelriZaLogKeysTests
    Implements IClassFixture(Of MelriZaMainWindow)

    Public Sub New(ByVal start As MelriZaMainWindow)
        AppContext.AppContext.ExportDataWindowEnabled = True
    End Sub

    <Fact>
    Public Sub GeneralLogStartsAndStopsFromTheKeys()
        MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        MelriZa.LogService.StartStop()
        Assert.True(MelriZa.LogService.IsLogging)
        MelriZa.LogService.ToggleLog()
        Assert.False(MelriZa.LogService.IsLogging)
    End Sub
End Class
