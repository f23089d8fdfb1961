' Tests the editor's save and export formats on window 0 of the test device: each test loads the
' device, writes a text table, opens it, then saves it (Save, whose format follows the file's
' extension) or exports it, and reads the file back or imports it into the same table. Intel HEX
' is checked line by line, CDF-X and ECSX by editing values in the text and importing, and the
' print window's XML, page, report lines and group list by their text. All tests share window 0's
' calibration and menus through AppState, so each one starts by loading the device again.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

' The calibration editor's (024) other formats: Intel HEX out, and CDF-X and ECSX out and imported back.
<Collection("DalmeTra")>
Public Class DalmeTraFormatTests

    ''' <summary>
    ''' xUnit supplies the collection's DalmeTraStart here, so it is set up before any test runs;
    ''' the constructor keeps nothing.
    ''' </summary>
    Public Sub New(ByVal start As DalmeTraStart)
    End Sub

    Private Shared Sub Save(ByVal file As String)
        Dim cancelled As Boolean
        ' The save must answer no message box, so a format that reports a problem while writing
        ' fails the test.
        Assert.Equal({}, DalmeTraDevice.Answered(Sub() App.Calibration.CalibrationGridHelper.SaveCalibrationTableToFile(0, Path.GetFullPath(file), False, cancelled)))
    End Sub

    <Fact>
    Public Sub AnElfDevicesCalibrationSavesAsIntelHex()
        DalmeTraDevice.UseCalibrationDevice(checksum:=True, elf:=True)
        ' Bytes 13 and 14 (2, 14) make the words' XOR 0x0000, matching the two zero checksum
        ' bytes, so the saved record holds the table exactly as read.
        File.WriteAllText("MAP.TAB", "1 2 3 4 5 6 7 8 9 10 11 12 2 14 0 0" & vbCrLf)
        DalmeTraDevice.Opened("MAP.TAB")
        Save("OUT.HEX")
        ' One data record of the 16 bytes at 0x1000, then the end record.
        Assert.Equal({":101000000102030405060708090A0B0C020E000082", ":00000001FF"}, File.ReadAllLines("OUT.HEX"))
    End Sub

    <Fact>
    Public Sub ACdfxSavedChangedAndImportedChangesTheValues()
        DalmeTraDevice.UseCalibrationDevice()
        File.WriteAllText("MAP.TAB", "1 2 3 4 5 6 7 8 9 10 11 12 13 14 15 16" & vbCrLf)
        DalmeTraDevice.Opened("MAP.TAB")
        Save("OUT.CDFX")
        ' K1 (0x0201 = 513) becomes 1000, the map's first breakpoint 3 becomes 30 and its last value 13 becomes 99.
        Dim text As String = File.ReadAllText("OUT.CDFX")
        Assert.Contains("<V>513</V>", text)
        ' Each replacement counts on its value being in exactly one <V> element: 513 is K1, 3 is
        ' the map's first breakpoint, and 13 is its last value.
        Dim changed As String = text.Replace("<V>513</V>", "<V>1000</V>").Replace("<V>3</V>", "<V>30</V>").Replace("<V>13</V>", "<V>99</V>")
        File.WriteAllText("IN.CDFX", changed)
        AppState.CalibrationGlobals.CalibrationMenus(0).ImportValues(TalvaLor.Calibration.KeyFieldEnum.FactoryName, "|CDFX|", Path.GetFullPath("IN.CDFX"))
        Dim table As Byte() = AppState.CalibrationGlobals.Calibrations(0).Tabella_array_0based
        ' 1000 is 0x03E8, so the table stores it low byte first: E8 03.
        Assert.Equal(New Byte() {&HE8, 3, 30, 4, 5, 6, 7, 8, 9, 10, 11, 12, 99}, table.Take(13).ToArray())
    End Sub

    <Fact>
    Public Sub ACdfxWithAChecksumImportsBackItsValuesAndChecksum()
        DalmeTraDevice.UseCalibrationDevice(checksum:=True)
        ' Bytes 7 and 11 make the XOR of the words 0x0505, which is 1285, so the checksum bytes 5
        ' 5 already match.
        File.WriteAllText("MAP.TAB", "1 2 3 4 5 6 7 8 9 10 11 12 7 11 5 5" & vbCrLf)
        Dim opened As Byte() = DalmeTraDevice.Opened("MAP.TAB")
        Save("OUT.CDFX")
        ' The checksum as stored, 0x0505, among the values and in the instance added after the maps.
        Assert.Equal(3, File.ReadAllText("OUT.CDFX").Split({"<V>1285</V>"}, StringSplitOptions.None).Length)
        Dim table As Byte() = AppState.CalibrationGlobals.Calibrations(0).Tabella_array_0based
        ' K1 and the first breakpoint are cleared, and so is the checksum at bytes 14 and 15; the
        ' import alone must restore all 16 bytes as opened.
        Array.Clear(table, 0, 3)
        Array.Clear(table, 14, 2)
        AppState.CalibrationGlobals.CalibrationMenus(0).ImportValues(TalvaLor.Calibration.KeyFieldEnum.FactoryName, "|CDFX|", Path.GetFullPath("OUT.CDFX"))
        Assert.Equal(opened, AppState.CalibrationGlobals.Calibrations(0).Tabella_array_0based.Take(16).ToArray())
    End Sub

    <Fact>
    Public Sub AnEcsxExportedChangedAndImportedChangesTheValues()
        DalmeTraDevice.UseCalibrationDevice()
        File.WriteAllText("MAP.TAB", "1 2 3 4 5 6 7 8 9 10 11 12 13 14 15 16" & vbCrLf)
        DalmeTraDevice.Opened("MAP.TAB")
        ' The print form's XML export (no XSLT template here).
        ReportOutput.PrintModule.ExportXml(0, Path.GetFullPath("OUT.ECSX"), "", False, False, True, False, True, True, True, False, {"", "", ""}, -1, Nothing, False, False)
        Dim text As String = File.ReadAllText("OUT.ECSX")
        Assert.Contains("<Values>11;12;13</Values>", text)
        ' The map's last value 13 becomes 99, its first breakpoint 3 becomes 1, and K1 (513) 1000, within its edit range.
        File.WriteAllText("IN.ECSX", text.Replace("<Values>11;12;13</Values>", "<Values>11;12;99</Values>").Replace("<Values>3;4;5</Values>", "<Values>1;4;5</Values>").Replace("<Var_Value>513</Var_Value>", "<Var_Value>1000</Var_Value>"))
        AppState.CalibrationGlobals.CalibrationMenus(0).ImportValues(TalvaLor.Calibration.KeyFieldEnum.FactoryName, "|ECSX|", Path.GetFullPath("IN.ECSX"))
        Assert.Equal(New Byte() {&HE8, 3, 1, 4, 5, 6, 7, 8, 9, 10, 11, 12, 99}, AppState.CalibrationGlobals.Calibrations(0).Tabella_array_0based.Take(13).ToArray())
    End Sub

    <Fact>
    Public Sub ThePrintWindowsXmlOptionWritesTheXmlAndItsPageThroughTheShippedTemplate()
        DalmeTraDevice.UseCalibrationDevice()
        File.WriteAllText("MAP.TAB", "1 2 3 4 5 6 7 8 9 10 11 12 13 14 15 16" & vbCrLf)
        DalmeTraDevice.Opened("MAP.TAB")
        ' The old page is deleted, so the assertion below can only read the page written by this
        ' run.
        File.Delete("DEFAULT.html")
        ' The window with its default template (templates\DEFAULT.XSLT), XML option, start button.
        Using form As New PrintSetup.PrintSetupForm
            form.Show()
            form._Option1_2.Checked = True
            Assert.Equal({}, DalmeTraDevice.Answered(Sub() form.PrintData.PerformClick()))
        End Using
        Assert.Contains("<Values>11;12;13</Values>", File.ReadAllText("DEFAULT.XML"))
        ' K1 (0x0201) and the map: its breakpoints 3 4 5 over its rows 6 and 7, each cell its own.
        Dim page As String = Regex.Replace(File.ReadAllText("DEFAULT.html"), ">\s+<", "><")
        Assert.Contains("<td>K1</td><td>K1</td><td>K1</td><td></td><td>513</td>", page)
        Assert.Contains("<th></th><td>3</td><td>4</td><td>5</td></tr><tr><th>6</th><td>8</td><td>9</td><td>10</td></tr><tr><th>7</th><td>11</td><td>12</td><td>13</td>", page)
    End Sub

    <Fact>
    Public Sub TheReportShowsTheStoredChecksum()
        DalmeTraDevice.UseCalibrationDevice(checksum:=True)
        File.WriteAllText("MAP.TAB", "1 2 3 4 5 6 7 8 9 10 11 12 7 11 5 5" & vbCrLf)
        DalmeTraDevice.Opened("MAP.TAB")
        Dim failed As Boolean
        ReportOutput.PrintModule.BuildPrintLines(0, failed)
        ' The checksum as stored, 0x0505 (the words' XOR), after the values.
        Assert.False(failed)
        ' The line is CHK, then underscores and spaces, then the stored 0x0505 as 1285.
        Assert.Matches("^CHK_+ +1285$", ReportOutput.PrintModule.PrintLines.Last())
    End Sub

    <Fact>
    Public Sub ThePrintFormOffersTheGroupOfTheMapSelected()
        DalmeTraDevice.UseCalibrationDevice()
        File.WriteAllText("MAP.TAB", "1 2 3 4 5 6 7 8 9 10 11 12 13 14 15 16" & vbCrLf)
        DalmeTraDevice.Opened("MAP.TAB")
        Dim tree As DevComponents.AdvTree.AdvTree = AppState.CalibrationGlobals.CalibrationMenus(0).ElencoGruppiEOggettiTreeDEV
        Dim all As New List(Of DevComponents.AdvTree.Node)
        ' The tree is walked depth first, each parent before its children, so all ends up holding
        ' every node.
        Dim walk As Action(Of DevComponents.AdvTree.NodeCollection) = Sub(nodes)
                                                                        For Each node As DevComponents.AdvTree.Node In nodes
                                                                            all.Add(node)
                                                                            walk(node.Nodes)
                                                                        Next
                                                                    End Sub
        walk(tree.Nodes)
        ' The last node whose first cell starts with M1 is selected; LoadGroups then offers the
        ' group of that selection.
        tree.SelectedNode = all.Last(Function(n) n.Cells.Count > 0 AndAlso n.Cells(0).Text.StartsWith("M1"))
        Using form As New PrintSetup.PrintSetupForm
            form.LoadGroups(0)
            Assert.Equal("Group", form.gruppi.Text)
        End Using
    End Sub
End Class
