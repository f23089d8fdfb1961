Imports System.IO
Imports Xunit

' The programmer's firmware programming (Programmazione > Programma la centralina, and the new kernel page), run in this
' process behind the key as ZenteVexTests runs its pages, on its device made by /CREATE.
<Collection("MainMenu")>
Public Class ZenteVexProgrammingTests

    Private ReadOnly start As MainMenuStart

    Public Sub New(ByVal start As MainMenuStart)
        Me.start = start
        Call New ZenteVexTests(start).CreateDevice()
        Directory.CreateDirectory(Path.Combine(start.DataDir, "FIRMWARE"))
    End Sub

    ''' <summary>
    ''' Behind the key, the page's Invia firmware sends APP.BIN through the ECU's kernel (the device's route 1 row: start
    ''' 0x8000 and size sent): the ECU switched off and on again as the progress window asks, the 1000 bytes are in its
    ''' memory at 0x8000, its checksum answered; the progress lines read their texts and the last the success.
    ''' </summary>
    <Fact>
    Public Sub FirmwareIsProgrammedThroughTheKernelSwitchingTheEcuOffAndOn()
        Dim firmware() As Byte = Enumerable.Range(0, 1000).Select(Function(i) CByte((i * 7 + 3) And 255)).ToArray()
        File.WriteAllBytes(Path.Combine(start.DataDir, "FIRMWARE", "APP.BIN"), firmware)
        ZenteVexTests.EcuMemory(0, 4, {0, 0, &H40, 0})
        ZenteVexTests.EcuMemory(&H8000, 1000, New Byte(999) {})
        Dim power As String = Path.Combine(Path.GetTempPath(), "EcbClientDLL-ecu.off")
        Dim page As ZenteVex.frmTrasTable = ZenteVexTests.OpenPage(Of ZenteVex.frmTrasTable)("programmenu", "FIRMWARE")
        ' The rights, set here as the key would set them; the file then chosen.
        DongleStartup.CommandFlags.CanSendFirmware = True
        DongleStartup.CommandFlags.FirmwareEnabled = True
        page.ListaBin.CurrentCell = page.ListaBin.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(1).Value) = "APP.BIN").Cells(1)
        Assert.True(page.TrasmettiFirmware.Enabled)

        ' The operator: the ECU switched off when asked, on again when asked; each progress text kept.
        Dim lines As New List(Of String)
        Dim watch As Action(Of String) = Sub(text)
                                             If lines.Count > 0 AndAlso lines.Last() = text Then Exit Sub
                                             lines.Add(text)
                                             If text.EndsWith("Spegnere la centralina") Then File.WriteAllText(power, "")
                                             If text.EndsWith("Accendere la centralina") Then File.Delete(power)
                                         End Sub
        Dim operatorTimer As New Timer With {.Interval = 100}
        AddHandler operatorTimer.Tick, Sub()
                                           Dim progress As TalvaLor.ProgressForm = Application.OpenForms.OfType(Of TalvaLor.ProgressForm)().FirstOrDefault()
                                           If progress Is Nothing OrElse progress.TestoStato.Tag IsNot Nothing Then Exit Sub
                                           progress.TestoStato.Tag = watch
                                           watch(progress.TestoStato.Text)
                                           AddHandler progress.TestoStato.TextChanged, Sub() watch(progress.TestoStato.Text)
                                       End Sub
        operatorTimer.Start()
        Dim messages As List(Of String)
        Try
            messages = ZenteVexTests.Answered(Sub() page.TrasmettiFirmware.PerformClick(), "", "")
        Finally
            operatorTimer.Dispose()
            File.Delete(power)
            DongleStartup.CommandFlags.CanSendFirmware = False
            DongleStartup.CommandFlags.FirmwareEnabled = False
        End Try
        Assert.Empty(messages)
        Assert.Equal(firmware, ZenteVexTests.EcuMemory(&H8000, 1000))
        Assert.Contains(String.Join(vbCrLf, {"Programmazione di ""ENGINE""", "Centralina spenta", "Abilitazione della scrittura", "Accendere la centralina",
                                             "Centralina accesa: cancellazione della flash", "Invio dei dati"}), lines)
        Assert.Equal("Trasmissione avvenuta con successo ", lines.Last())
    End Sub

    ''' <summary>
    ''' In silent mode an S-record area asked by a row past the device's rows of its calibration type (its one setup area,
    ''' row 2 asked) gives no area: the call fails, as without a matching row.
    ''' </summary>
    <Fact>
    Public Sub SilentSRecordAreaPastTheRowsGivesNone()
        ZenteVexTests.OpenPage(Of ZenteVex.frmTrasTable)("programmenu", "FIRMWARE")
        PriteVia.StartupModule.SilentMode = True
        Try
            Dim row As Integer, first As ULong, last As ULong, fill As Byte, cancelled As Boolean
            Assert.False(DeviceProgramming.ProgrammingConstants.TryReadMemoryMap(DeviceProgramming.ProgrammingConstants.SessionTag, 3, 2, row, 256, first, last, fill, cancelled))
        Finally
            PriteVia.StartupModule.SilentMode = False
        End Try
    End Sub

    ''' <summary>
    ''' A file for the external programmer (the new kernel page's .HDR) ends in message 195: no such programmer here.
    ''' </summary>
    <Fact>
    Public Sub ExternalProgrammerFileEndsInItsMessage()
        File.WriteAllText(Path.Combine(start.DataDir, "FIRMWARE", "KERNEL.HDR"), "HDR1")
        ' The programmer started on another page, then its new kernel page turned on, as its settings page does.
        ZenteVexTests.OpenPage(Of ZenteVex.frmTrasTable)("programmenu", "FIRMWARE")
        PriteVia.StartupModule.NkftEnabled = 1
        Dim page As ZenteVex.frmTrasTable = ZenteVexTests.OpenPage(Of ZenteVex.frmTrasTable)("newkernelfilesflashingmenu", "FIRMWARE")
        page.ListaBin.CurrentCell = page.ListaBin.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(1).Value) = "KERNEL.HDR").Cells(1)
        Assert.Equal({": Nessun programmatore esterno installato (ECUCommProg): il file non si può programmare."}, ZenteVexTests.Answered(Sub() page.TrasmettiBinario.PerformClick(), "", ""))
    End Sub

End Class
