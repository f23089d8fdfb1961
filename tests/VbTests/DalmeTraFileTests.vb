Imports System.IO
Imports Xunit

' The calibration editor's (024) files: what File open refuses or reports, and the text tables it reads.
<Collection("DalmeTra")>
Public Class DalmeTraFileTests

    Public Sub New(ByVal start As DalmeTraStart)
    End Sub

    Private Shared Function Opening(ByVal file As String, ByRef result As Boolean) As List(Of String)
        Dim opened As Boolean
        Dim messages As List(Of String) = DalmeTraDevice.Answered(Sub() opened = CalibrationFiles.CalibrationLoader.OpenCalibrationFile(0, "", False, Path.GetFullPath(file)))
        result = opened
        Return messages
    End Function

    <Fact>
    Public Sub AnUnknownExtensionAndADamagedFileAreRefused()
        DalmeTraDevice.UseCalibrationDevice()
        File.WriteAllText("MAP.XYZ", "1 2 3 4" & vbCrLf)
        File.WriteAllText("MAP.TABX", "<CDFA><DeviceName>ENGINE.XML</Devi")
        Dim opened As Boolean = True
        Assert.Equal({"The calibration file can't be read."}, Opening("MAP.XYZ", opened))
        Assert.False(opened)
        ' The damaged XML names no descriptor: asked whether to go on (closed, so it goes on), it is not read.
        Dim messages As List(Of String) = Opening("MAP.TABX", opened)
        Assert.Equal(2, messages.Count)
        Assert.StartsWith("The descriptor", messages(0))
        Assert.Equal("The calibration file can't be read.", messages(1))
        Assert.False(opened)
        Assert.False(AppState.CalibrationGlobals.Calibrations(0).CalibrazioneCaricata)
    End Sub

    <Fact>
    Public Sub ADamagedTableShorterThanTheDescriptorIsReportedThroughTheCalibrationsTexts()
        ' Not a text table, so 7 bytes: TalvaLor's Calibration reports them (message 38 of the
        ' texts its constructor loaded) and fills the table up to the descriptor's 13 bytes.
        DalmeTraDevice.UseCalibrationDevice()
        File.WriteAllText("BAD.TAB", "12 xx 7")
        Dim opened As Boolean
        Assert.Equal({"The calibration table is shorter than the descriptor ( 7 < 13)"}, Opening("BAD.TAB", opened))
        Assert.True(opened)
        Assert.Equal(13, AppState.CalibrationGlobals.Calibrations(0).BasicCalibrationInfo.num_bytes_tabella)
    End Sub

    <Fact>
    Public Sub ATextTableReadsValuesSeparatedByLineFeedsAndTabs()
        DalmeTraDevice.UseCalibrationDevice()
        File.WriteAllText("MAP.TAB", "1" & vbTab & "2 3 4 5 6 7 8" & vbLf & "9 10 11 12 13 14 15 16" & vbLf)
        Assert.Equal(Enumerable.Range(1, 16).Select(Function(b) CByte(b)).ToArray(), DalmeTraDevice.Opened("MAP.TAB"))
    End Sub

    <Fact>
    Public Sub AnSRecordOfADeviceWithTwoAreasOpensTheAreaChosenInTheTitledList()
        DalmeTraDevice.UseCalibrationDevice()
        File.WriteAllText("MAP.TAB", "1 2 3 4 5 6 7 8 9 10 11 12 13" & vbCrLf)
        DalmeTraDevice.Opened("MAP.TAB")
        Dim cancelled As Boolean
        Assert.Equal({}, DalmeTraDevice.Answered(Sub() App.Calibration.CalibrationGridHelper.SaveCalibrationTableToFile(0, Path.GetFullPath("TWO.S19"), False, cancelled)))
        ' A second area of the main calibration, at 0x2000: the S-record's area is asked in a list.
        Dim device As New DataSet
        Dim deviceFile As String = Path.Combine("DEVICE", "ENGINE.DEV", "ENGINE.XML")
        device.ReadXml(deviceFile)
        Dim second As DataRow = device.Tables("MemoryMap").Rows.Add(device.Tables("MemoryMap").Rows(0).ItemArray)
        second("Counter") = 1
        second("SRecordStartAddress") = "0x2000"
        device.WriteXml(deviceFile, XmlWriteMode.WriteSchema)
        File.SetLastWriteTime(deviceFile, New Date(2026, 1, 1).AddSeconds(4))
        Dim shown As String() = {}
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If TypeOf f Is CalneZa.FrmListaStringhePlain Then
                                           ' Its title and column headers, then OK on the first area.
                                           shown = {f.Text}.Concat(CType(f.Controls("Lista"), DataGridView).Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText)).ToArray()
                                           CType(f.Controls.Find("OK", True)(0), Button).PerformClick()
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Dim opened As Byte()
        Try
            opened = DalmeTraDevice.Opened("TWO.S19")
        Finally
            timer.Dispose()
        End Try
        Assert.Equal({"Scegliere l'area della calibrazione da leggere", "N.", "Descrizione", "Indirizzo iniziale", "Indirizzo finale", "Lunghezza da"}, shown)
        Assert.Equal(Enumerable.Range(1, 13).Select(Function(b) CByte(b)).ToArray(), opened.Take(13).ToArray())
    End Sub

    <Fact>
    Public Sub AChecksumThatDoesNotMatchIsReportedAndSavingWritesTheRightOne()
        DalmeTraDevice.UseCalibrationDevice(checksum:=True)
        ' XOR of the words 0x0201 ... 0x0B07 is 0x0505; the file holds 0.
        File.WriteAllText("MAP.TAB", "1 2 3 4 5 6 7 8 9 10 11 12 7 11 0 0" & vbCrLf)
        Dim opened As Boolean
        Assert.Equal({"The checksum doesn't match."}, Opening("MAP.TAB", opened))
        Assert.True(opened)
        Assert.Equal("0x0 (0)", DalmeTraStart.Part(Of Control)(AppState.CalibrationGlobals.CalibrationMenus(0), "CHECKSUM_LABEL").Text)

        Dim cancelled As Boolean
        App.Calibration.CalibrationGridHelper.SaveCalibrationTableToFile(0, Path.GetFullPath("OUT.BIN"), False, cancelled)
        Assert.Equal(New Byte() {5, 5}, File.ReadAllBytes("OUT.BIN").Skip(14).ToArray())
        Assert.Equal({}, Opening("OUT.BIN", opened))
    End Sub
    <Fact>
    Public Sub ASaveThatCannotWriteItsFileIsNotDone()
        DalmeTraDevice.UseCalibrationDevice()
        File.WriteAllText("MAP.TAB", "1 2 3 4 5 6 7 8 9 10 11 12 13 14 15 16" & vbCrLf)
        DalmeTraDevice.Opened("MAP.TAB")
        ' A folder that does not exist: the table's bytes can't be written there.
        Dim cancelled As Boolean
        Dim saved As Boolean = True
        DalmeTraDevice.Answered(Sub() saved = App.Calibration.CalibrationGridHelper.SaveCalibrationTableToFile(0, Path.GetFullPath(Path.Combine("NO_FOLDER", "OUT.TAB")), False, cancelled))
        Assert.False(saved)
    End Sub
    <Fact>
    Public Sub TheStandInsPermissionKeyAllowsNoEcuPage()
        ' A window on line, its client connected to the ECU stand-in as the line's start connects it.
        With AppState.CalibrationGlobals.Calibrations(2)
            Assert.True(.ECTCommObj.SCO_InitComunicazione("tests"))
            .FormLoaded = True
            .BasicCalibrationInfo.TabelType = 1
        End With
        AppState2.CalibrationEditorModule.IsOnline = True
        Try
            ' The table switch reads the key (from the ECU, not the copy read at connection) before an ECU page is read.
            FeatureAccess.CursorManager.abilita_bottoni_per_marcia_calib(True)
            Assert.False(FeatureAccess.CursorManager.DiordinaryCalibLoadingAllowed)
            ' Read, granting nothing: the reason the editor reports with its refusal (message 1400).
            Assert.Equal(TalvaLor.SyneBex.RAGIONE_FALLIMENTO.COMUNICAZIONE_OK, AppState.CalibrationGlobals.Calibrations(2).ECTCommObj.RisultatoLetturaAutorizzazioni_RagioneFallimento)
        Finally
            AppState2.CalibrationEditorModule.IsOnline = False
            AppState.CalibrationGlobals.Calibrations(2).FormLoaded = False
            AppState.CalibrationGlobals.Calibrations(2).ECTCommObj.SCO_ChiudiServerComunicazione()
        End Try
    End Sub
    <Fact>
    Public Sub AnEcuPageOfADeviceWithNoEditableTableEndsTheOpening()
        ' A window on line (the ECU's static table at 0x4000), its device's one table not editable.
        DalmeTraDevice.UseCalibrationDevice(locked:=True)
        ZenteVexTests.EcuMemory(0, 4, {0, 0, &H40, 0})
        Dim window As DalmeTra.CalibC = AppState.CalibrationGlobals.CalibrationMenus(1)
        window.DeviceName.Text = "ENGINE"
        With AppState.CalibrationGlobals.Calibrations(1)
            Assert.True(.ECTCommObj.SCO_InitComunicazione("tests"))
            .FormLoaded = True
            .BasicCalibrationInfo.TabelType = 1
        End With
        AppState2.CalibrationEditorModule.IsOnline = True
        Try
            ' The first table asked: there is none, so the window is emptied.
            Assert.Equal({}, DalmeTraDevice.Answered(Sub() App.Calibration.CalibrationGridHelper.LoadCalibrationTable(1, 1)))
            Assert.Equal("", window.DeviceName.Text)
        Finally
            AppState2.CalibrationEditorModule.IsOnline = False
            AppState.CalibrationGlobals.Calibrations(1).FormLoaded = False
            AppState.CalibrationGlobals.Calibrations(1).BasicCalibrationInfo.TabelType = 0
            AppState.CalibrationGlobals.Calibrations(1).ECTCommObj.SCO_ChiudiServerComunicazione()
        End Try
    End Sub
    <Fact>
    Public Sub ReloadOpensTheWindowsCalibrationAgainFromItsFile()
        DalmeTraDevice.UseCalibrationDevice()
        File.WriteAllText("MAP.TAB", "1 2 3 4 5 6 7 8 9 10 11 12 13 14 15 16" & vbCrLf)
        DalmeTraDevice.Opened("MAP.TAB")
        AppState.CalibrationGlobals.Calibrations(0).Tabella_array_0based(0) = 99
        AppState.CalibrationGlobals.CalibrationMenus(0).Reloadmenu.PerformClick()
        Assert.Equal(CByte(1), AppState.CalibrationGlobals.Calibrations(0).Tabella_array_0based(0))
    End Sub

    <Fact>
    Public Sub CloseClosesTheCalibrationWindow()
        Dim window As New DalmeTra.CalibC(3, Nothing)
        Call New Form().Controls.Add(window)
        AppState.CalibrationGlobals.CalibrationMenus(3) = window
        AppState.CalibrationGlobals.Calibrations(3).FormLoaded = True
        window.Closemenu2.PerformClick()
        Assert.False(AppState.CalibrationGlobals.Calibrations(3).FormLoaded)
        Assert.False(window.Visible)
    End Sub
End Class
