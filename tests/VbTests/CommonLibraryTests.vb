Imports System.IO
Imports CalneZa
Imports GallaNor
Imports Xunit

' The common library (034 CalneZa with 031 GallaNor on top): one test a job, then the error paths.
Public Class CommonLibraryTests

    <Fact>
    Public Sub RawAndEngineeringValuesConvertBothWaysThroughAScaling()
        ' eng = raw * 0.5 - 40 (G2 = 0, O2 = 1), one unsigned byte.
        Dim sc As New ScaleConverter(0.5, -40, 0, 1)
        Assert.Equal(10.0, sc.Bintoing_X(100, 1, False))
        Assert.Equal(100UL, sc.Ingtobin_X(10, 1, False))
        ' Signed: 0xFF is -1, and -1 is written back as 0xFF.
        Assert.Equal(-40.5, sc.Bintoing_X(255, 1, True))
        Assert.Equal(255UL, sc.Ingtobin_X(-40.5, 1, True))
        ' EvneZa does the same with the four factors, as the loaded rows hold them.
        Assert.Equal(10.0, EvneZa.Bintoing_X(100, 0.5, -40, 0, 1, 1, False))
        Assert.Equal(100UL, EvneZa.Ingtobin_X(10, 0.5, -40, 0, 1, 1, False))
    End Sub

    <Fact>
    Public Sub OutOfRangeValuesAreClampedAndFlagged()
        Dim sc As New ScaleConverter(0.5, -40, 0, 1)
        Dim clamped As Boolean
        Assert.Equal(255UL, sc.Ingtobin_X(1000, 1, False, clamped))
        Assert.True(clamped)
        Assert.Equal(0UL, sc.Ingtobin_X(-1000, 1, False, clamped))
        Assert.True(clamped)
        ' Signed, below -128 stays at -128 (0x80); a negative infinity at the lowest Double.
        Assert.Equal(128UL, EvneZa.Ingtobin_X(-200, 1, 0, 0, 1, 1, True, clamped))
        Assert.True(clamped)
        Assert.Equal(Double.MinValue, EvneZa.IngToIng_Scaled_to_Orig_X_Double(-1.0E+300, 1.0E-300, 0, 0, 1))
        ' A zero denominator reads as infinity, and more than 4 bytes as 0.
        Assert.Equal(Double.PositiveInfinity, New ScaleConverter(1, 0, 0, 0).Bintoing_X(1, 1, False))
        Assert.Equal(0.0, sc.Bintoing_X(1, 5, False))
    End Sub

    <Fact>
    Public Sub SignedAndThirdScaleValuesReachTheirRawValue()
        Dim identity As New ScaleConverter(1, 0, 0, 1)
        ' A signed 4-bit field holds -3 as 13 (two's complement); a signed byte stops at -128.
        Assert.Equal(CByte(13), identity.ingtobin_edit_bit(-3, 4, True))
        Dim clamped As Boolean
        Assert.Equal(128UL, identity.Ingtobin_X(-200, 1, True, clamped))
        Assert.True(clamped)
        ' eng = raw / (raw + 1) * 2: eng 1 is raw 1, though 1 is G1 / G2 before the third scale.
        Assert.Equal(1UL, New ScaleConverter(1, 0, 1, 1, 2, 0).Ingtobin_X(1, 1, False, clamped))
        Assert.False(clamped)
    End Sub

    <Fact>
    Public Sub FormulaBecomesALinearScaling()
        Dim vars As New Dictionary(Of String, CalibrationValueStructureAndContent)
        vars("K") = New CalibrationValueStructureAndContent With {.Value = 2}
        Dim mn, mx, g1, o1, g2, o2 As Double
        Assert.True(EvneZa.GetFormulaScaling("#B*{K}+10", vars, 1, False, mn, mx, g1, o1, g2, o2))
        Assert.Equal(10.0, mn)
        Assert.Equal(520.0, mx)
        Assert.Equal(2.0, g1)
        Assert.Equal(10.0, o1)
        Assert.Equal(0.0, g2)
        Assert.Equal(1.0, o2)
        ' Over two bytes the same formula keeps its slope.
        Assert.True(EvneZa.GetFormulaScaling("#B*{K}+10", vars, 2, False, mn, mx, g1, o1, g2, o2))
        Assert.Equal(2.0, g1)
        ' A decreasing formula still gives min <= max.
        Assert.True(EvneZa.GetFormulaScaling("100-#B", vars, 1, False, mn, mx, g1, o1, g2, o2))
        Assert.Equal(-155.0, mn)
        Assert.Equal(100.0, mx)
        ' An unknown name, or no list, fails.
        Assert.False(EvneZa.GetFormulaScaling("#B*{X}", vars, 1, False, mn, mx, g1, o1, g2, o2))
        Assert.False(EvneZa.GetFormulaScaling("#B*{K}", Nothing, 1, False, mn, mx, g1, o1, g2, o2))
    End Sub

    <Fact>
    Public Sub TabTextBecomesTheCalibrationArray()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "ect-tab-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Dim tabFile As String = Path.Combine(dir, "MAP.TAB")
            File.WriteAllText(tabFile, "  1 2    3" & vbCrLf & "255" & vbCrLf)
            Dim bytes() As Byte = Nothing
            Assert.True(ECTCalibrationMethods.CalibrationASCIIFormatOrXML(tabFile))
            Assert.True(ECTCalibrationMethods.ConvertiTabellaInArrayBase0(tabFile, bytes))
            Assert.Equal(New Byte() {1, 2, 3, 255}, bytes)
            Dim binFile As String = Path.Combine(dir, "MAP.BIN")
            Assert.True(ECTCalibrationMethods.ConvertiTabellaInBinarioBase0(tabFile, binFile))
            Assert.Equal(bytes, File.ReadAllBytes(binFile))

            ' A value above a byte, a sign or text rejects the table.
            File.WriteAllText(tabFile, "1 300")
            Assert.False(ECTCalibrationMethods.CalibrationASCIIFormatOrXML(tabFile))
            Assert.False(ECTCalibrationMethods.ConvertiTabellaInBinarioBase0(tabFile, binFile))
            File.WriteAllText(tabFile, "1 -2")
            Assert.False(ECTCalibrationMethods.CalibrationASCIIFormatOrXML(tabFile))
            Assert.False(ECTCalibrationMethods.CalibrationASCIIFormatOrXML(Path.Combine(dir, "MAP.TXT")))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub MapWithItsOwnAxesIsReadFromItsBytes()
        ' A 2 x 2 map of one-byte elements with its own axes (type 5): the first axis, the second, then the
        ' values row by row, each element one byte after the other.
        Dim map As New OggettoDescrittoreClass With {.tipo = 5, .Bp1Count = 2, .Bp2Count = 2}
        For r As Integer = 2 To 4
            map.riga(r).ParaDes1 = 1
            map.riga(r).ParaDes4 = 1
        Next
        Dim eng(,) As Double = Nothing, text(,) As String = Nothing, raw(,) As Long = Nothing
        ECTCalibrationMethods.GetIngMatrixOfCalibrationArray(map, Nothing, New Byte() {10, 20, 1, 2, 11, 12, 21, 22}, True, eng, text, raw)
        Assert.Equal(New Double() {10, 20, 1, 2, 11, 12, 21, 22}, New Double() {eng(0, 1), eng(0, 2), eng(1, 0), eng(2, 0), eng(1, 1), eng(1, 2), eng(2, 1), eng(2, 2)})
    End Sub

    <Fact>
    Public Sub HexAndStringHelpers()
        Assert.True(ValidEsa0x("addr 0x1F"))
        Assert.False(ValidEsa0x("1F"))
        Assert.Equal(31UL, ValEsa(" 0x1f(abc)"))
        Assert.Equal(0UL, ValEsa("1F"))
        Assert.Equal(0UL, ValEsa("0xZZ"))
        Assert.Equal("FF", HEX_From_Dec(255))
        Assert.Equal("AB", STRING_FROM_HEX("0A4142", 3))
        Assert.Equal("", STRING_FROM_HEX("4a", 1))
        Assert.Equal("3412", FromOneBasedByteArrayToHexString(2, True, New Byte() {0, &H12, &H34}))
        Assert.Equal("1234", FromOneBasedByteArrayToHexString(2, False, New Byte() {0, &H12, &H34}))
        Assert.Equal("1010.0011b", BIN_FROM_HEX("0xA3"))
        Assert.Equal("NAME", PULISCI_STRINGA(vbTab & "NAME" & Chr(0) & "junk", False))
        Assert.Equal("a &amp; &lt;b&gt;", PULISCI_STRINGA_PER_XML("a & <b>"))
        Assert.Equal("12_3", MASCHERA_INPUT_STRINGA_CUSTOM("12a3", "0123456789", "_"))
        Assert.Equal("100000000000000000000", CalneZa.StringModule.FORMATTA_VALORE(1.0E+20, "MAX"))
        Assert.Equal("-0.000015", CalneZa.StringModule.FORMATTA_VALORE(-1.5E-05, "MAX"))
        ' A closing bracket with no opening one is a wrong name, found at once.
        Dim check As Threading.Tasks.Task(Of Boolean) = Threading.Tasks.Task.Run(Function() CalneZa.StringModule.NomeErrato("ABC]"))
        Assert.True(check.Wait(5000) AndAlso check.Result)
        ' Under a decimal comma, 1,5 is no integer, nor is 1.5.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("it-IT")
        Try
            Assert.False(CalneZa.StringModule.IsInt("1,5"))
            Assert.False(CalneZa.StringModule.IsInt("1.5"))
            Assert.True(CalneZa.StringModule.IsInt("15"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub CalibrationHandOffRecordComesBackWhole()
        Dim sent As New EvneZa.PassaggioDatiEditazioneCalibrazione
        sent.Initialize()
        sent.ChangedMemoryAreaStartAddress = &H100001000UL
        sent.ChangedMemoryAreaSize = 16
        Dim received As New EvneZa.PassaggioDatiEditazioneCalibrazione
        received.FromByteArray(sent.ToByteArray())
        Assert.Equal(&H100001000UL, received.ChangedMemoryAreaStartAddress)
        Assert.Equal(16, received.ChangedMemoryAreaSize)
    End Sub

    <Fact>
    Public Sub DatasetCacheStaysBoundedAndKeepsDevices()
        Dim cache As New DatasetDictionary(2)
        Dim d As Date
        cache.SetDataset("devices.xml", True, False, New DataSet, Now, 1)
        cache.SetDataset("a.xml", True, False, New DataSet, Now, 1)
        cache.SetDataset("b.xml", True, False, New DataSet, Now, 1)
        Assert.True(cache.GetFileDate(" DEVICES.XML ", d))
        Assert.False(cache.GetFileDate("A.XML", d))
        Assert.True(cache.GetFileDate("B.XML", d))
        ' A "~" name goes first; Lock makes a busy placeholder for an unknown name.
        cache.SetDataset("~tmp.xml", True, False, New DataSet, Now, 1)
        Assert.True(cache.Lock("c.xml", 1))
        Assert.True(cache.IsBusy("C.XML"))
        Assert.False(cache.GetFileDate("~TMP.XML", d))
        Assert.True(cache.GetFileDate("DEVICES.XML", d))
        cache.UnLock("C.XML")
        Assert.False(cache.IsBusy("C.XML"))
        ' A cached entry whose file is gone is stale.
        Dim ds As DataSet = Nothing, t As Integer
        Assert.False(cache.GetDataset("DEVICES.XML", ds, d, t))
        Assert.NotNull(ds)
    End Sub

    <Fact>
    Public Sub DamagedSettingsFileIsMadeAgainAndKeepsANewSetting()
        ' A program's settings file that no longer reads is made again from the data folder's
        ' template, and a setting saved into it is there at the next start.
        Dim oldPath As Object = GetJalriRiaSettingRegistryValue("Path")
        Dim dir As String = Path.Combine(Path.GetTempPath(), "ect-set-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "Templates"))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "Templates", "Template.XDBX"), Path.Combine(dir, "Templates", "Template.XDBX"))
        SetJalriRiaSettingRegistryValue("Path", dir)
        Dim app As String = "Test" & Guid.NewGuid().ToString("N")
        Dim appDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ELVENO Technology", "ECT", app)
        Try
            Directory.CreateDirectory(appDir)
            File.WriteAllText(Path.Combine(appDir, app & ".MDBX"), "<Settings><Section>")
            Assert.True(New ECTGPSettings(Environment.SpecialFolder.ApplicationData, app).SetGeneralSetting("Line", New JalroTec("2")))
            Assert.Equal("2", New ECTGPSettings(Environment.SpecialFolder.ApplicationData, app).GetGeneralSetting("Line", "1").settingValue)
        Finally
            SetJalriRiaSettingRegistryValue("Path", If(oldPath, ""))
            Directory.Delete(dir, True)
            Directory.Delete(appDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub CalibrationHistoryIsWrittenAsXmlThatReadsBack()
        ' A history as a CDFX file holds it, its texts with an ampersand and a less-than sign.
        Dim doc As New Xml.XmlDocument
        doc.LoadXml("<SW-CS-HISTORY><CS-ENTRY><STATE>checked</STATE><DATE>2024-05-06T07:08:09</DATE><CSUS>R&amp;D</CSUS><REMARK><P>idle &lt; 900 rpm</P></REMARK></CS-ENTRY></SW-CS-HISTORY>")
        Dim written As New Xml.XmlDocument
        written.LoadXml(New calibrationHistoryClass(doc.DocumentElement).GetXMLString(""))
        Dim entry As calibrationHistoryEntryClass = New calibrationHistoryClass(written.DocumentElement).HistoryEntries(0)
        Assert.Equal("checked", entry.r_STATE)
        Assert.Equal("R&D", entry.r_CSUS)
        Assert.Equal("idle < 900 rpm", entry.r_REMARK)
    End Sub

    <Fact>
    Public Sub SettingIsWrittenAndReadBackThroughTheRegistry()
        Dim name As String = "Test" & Guid.NewGuid().ToString("N")
        SetJalriRiaSettingRegistryValue(name, "C:\ECT")
        Assert.Equal("C:\ECT", GetJalriRiaSettingRegistryValue(name))
        Assert.Equal("C:\ECT", GetJalriRiaSettingRegistryValue(False, name, "other"))
        ' A missing value gives Nothing, or the default given, which is stored for the next read.
        Dim other As String = name & "X"
        Assert.Null(GetJalriRiaSettingRegistryValue(other))
        Assert.Equal("7", GetJalriRiaSettingRegistryValue(other, "7"))
        Assert.Equal("7", GetJalriRiaSettingRegistryValue(other))
        Assert.Null(GetKey32("HKEY_NOWHERE\Software", False))
    End Sub

    <Fact>
    Public Sub ASubkeyOnlyTheMachineHoldsIsCopiedToTheUser()
        Dim name As String = "Test" & Guid.NewGuid().ToString("N")
        Dim settings As String = "Software\ELVENO Technology Srl\ECUCommClient\ECTSettings"
        CreateSubKey32("HKEY_CURRENT_USER\" & settings).Close()
        CreateSubKey32("HKEY_LOCAL_MACHINE\" & settings & "\" & name).SetValue("Baud", "500")
        Try
            ' A value the subkey lacks, with no default, gives Nothing and copies nothing.
            Assert.Null(GetJalriRiaSettingSubKeyRegistryValue(name, "Missing"))
            Assert.Equal("500", GetJalriRiaSettingSubKeyRegistryValue(name, "Baud"))
            Assert.Equal("500", GetValue("HKEY_CURRENT_USER\" & settings & "\" & name, "Baud"))
        Finally
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(settings & "\" & name, False)
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(settings & "\" & name, False)
        End Try
    End Sub

    <Fact>
    Public Sub ProgramStartedWithARelativeDataFolderRunsInTheCallersFolder()
        ' As the oscilloscope starts the charting tool from Bin: with the data folder ".", the program
        ' must run where its caller does, or it reads another data folder (no texts, no devices).
        Dim oldPath As Object = GetJalriRiaSettingRegistryValue("Path"), oldDir As String = Environment.CurrentDirectory
        Dim dir As String = Path.Combine(Path.GetTempPath(), "ect-exec-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Environment.CurrentDirectory = dir
        SetJalriRiaSettingRegistryValue("Path", ".")
        Try
            Assert.Equal(0, ProcessAndWindowModule.ExecProcess("/bin/sh", "-c ""pwd > '" & dir & "/folder.txt'""", True))
            Assert.Equal(dir, File.ReadAllText(Path.Combine(dir, "folder.txt")).Trim())
            ' Not waited for, a program that ends at once does not hold its caller.
            Dim watch As Stopwatch = Stopwatch.StartNew()
            ProcessAndWindowModule.ExecProcess("/bin/true")
            Assert.InRange(watch.ElapsedMilliseconds, 0, 5000)
        Finally
            SetJalriRiaSettingRegistryValue("Path", If(oldPath, ""))
            Environment.CurrentDirectory = oldDir
            Directory.Delete(dir, True)
        End Try
    End Sub

End Class

' The suite's input box. It runs in the collection that runs alone: under Mono, fonts built on two
' test threads at once can crash the test host (fontconfig asserts).
<Collection("MainMenu")>
Public Class CommonLibraryWindowTests

    <Fact>
    Public Sub InputBoxKeepsItsTextBoxAndButtonsInsideTheWindow()
        Using box As New frmCustomInputBox
            box.frmCustomInputBox_var.Prompt = "Nome" & vbCrLf & "del profilo"
            box.caricoValori(Nothing, "")
            ' The buttons' row, below the text box in the table that fills the form, ends inside it.
            Assert.InRange(box._comandi_0.Parent.Bottom, 0, box.ClientSize.Height)
        End Using
    End Sub

    <Fact>
    Public Sub TwipsAndPixelsGoByTheScreensDotsPerInch()
        ' 1440 twips are an inch, as many pixels as the screen has dots per inch.
        Using c As New Windows.Forms.Control, g As Drawing.Graphics = c.CreateGraphics()
            Assert.Equal(CInt(g.DpiX), FormAndControlModule.TwipsToPixelsX(c, 1440))
            Assert.Equal(CInt(g.DpiY), FormAndControlModule.TwipsToPixelsY(c, 1440))
            Assert.Equal(1440, FormAndControlModule.PixelsToTwipsX(c, CInt(g.DpiX)))
            Assert.Equal(1440, FormAndControlModule.PixelsToTwipsY(c, CInt(g.DpiY)))
        End Using
    End Sub

End Class
