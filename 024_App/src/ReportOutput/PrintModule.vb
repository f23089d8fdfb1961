Imports CalneZa
Imports AppState.CalibrationGlobals

Namespace ReportOutput
''' <summary>
''' The printed report of a calibration (the print form's text, preview and XML exports): one
''' line per object in PrintLines (from index 1) after the device and calibration header. Written
''' from the C# CalibrationReports/CalibrationReportWriter, which stays out of this VB build.
''' </summary>
Module PrintModule
    Private Const Separator As String = "; "

    Public PrintFont As New Font("Courier New", 8.0!, FontStyle.Regular)
    ''' <summary>The report's lines; index 0 is unused.</summary>
    Public PrintLines() As String = {""}
    Public PrintBuffer As String = ""
    Public PrintCounter As Integer
    Public Proportional As Boolean
    ''' <summary>The line width in characters (the widest line once MeasureColumns ran).</summary>
    Public ColumnCount As Integer = 80
    Public PageLines As Integer
    Public PageCount As Integer
    Public LineHeight As Single
    Public PrintFontSize As Single

    Private Sub AddLine(ByVal text As String)
        ReDim Preserve PrintLines(PrintLines.Length)
        PrintLines(PrintLines.Length - 1) = text
    End Sub

    ''' <summary>The object's label: factory name, display identifier, description as the print form asks.</summary>
    Private Function ObjectLabel(ByVal item As OggettoDescrittoreClass, ByVal form As PrintSetup.PrintSetupForm) As String
        Dim label As String = ""
        If form.id_factoryname.Checked Then label = item.FactoryName
        If form.id_displayid.Checked Then label &= If(label = "", "", Separator) & item.DisplayIdentifierOggetto(LanguageId + 1)
        If form.id_description.Checked OrElse label = "" Then label &= If(label = "", "", Separator) & item.DescrizioneOggetto(LanguageId + 1)
        Return label
    End Function

    ''' <summary>
    ''' The report of calibration calIndex: device name and description, the calibration's name and
    ''' date (not for learn calibrations), then each object of the chosen group (all when none is
    ''' chosen) whose label holds the three filters, with its value as stored. failed is set when a
    ''' value can't be read.
    ''' </summary>
    Public Sub BuildPrintLines(ByVal calIndex As Integer, ByRef failed As Boolean)
        Dim form As PrintSetup.PrintSetupForm = My.Forms.PrintSetupForm
        failed = False
        PrintLines = New String() {""}
        Dim labelWidth As Integer = Math.Max(12, ColumnCount - 12)
        Dim separatorText As String = Trim(form.separatore.Text) & " "
        If Len(separatorText) > 4 Then separatorText = Left(separatorText, 4) & " "
        Dim filters() As String = {UCase(Trim(form._lettere_incluse_0.Text)), UCase(Trim(form._lettere_incluse_1.Text)), UCase(Trim(form._lettere_incluse_2.Text))}
        With Calibrations(calIndex)
            Dim deviceIndex As Integer = .CalibECTDevicesXMLClassObj.GetDevice_Index(.Device_della_calibrazione_fullPathDeviceName)
            AddLine("DEVICE NAME : " & .CalibECTDevicesXMLClassObj.GetDevice_BaseName(deviceIndex))
            AddLine("DEVICE DESCRIPTION : " & .CalibECTDevicesXMLClassObj.GetDevice_Description(deviceIndex))
            AddLine(" ")
            If .Requested_Calibration_Type <> 2 Then
                Dim name As String = If(.BasicCalibrationInfo.TabelType = 0, CalneZa.FileModule.GetFileWithoutExt(StringModule.StringaNonNull(.file_tabella)), StringModule.StringaNonNull(.NomeInCalibrazione))
                AddLine(New String("*"c, ColumnCount))
                AddLine("CALIBRATION NAME : " & name)
                AddLine("CALIBRATION DATE : " & Format(Now, "dd/MMM/yyyy") & " " & Format(Now, "H:mm"))
                AddLine(New String("*"c, ColumnCount))
                AddLine(" ")
            End If
            Dim groupIndex As Integer = 0
            If form.gruppi.SelectedIndex > 0 Then groupIndex = CType(form.gruppi.Items(form.gruppi.SelectedIndex), PrintSetup.ComboItem).ItemData
            For objectIndex As Integer = 1 To .num_oggetti
                Dim item As OggettoDescrittoreClass = .OGGETTI_ARRAY(objectIndex)
                If item.tipo = 50 OrElse item.tipo = 51 Then Continue For
                If groupIndex > 0 AndAlso Not .GroupArrayINTContiene(item.groupNList, calIndex, groupIndex) Then Continue For
                Dim label As String = ObjectLabel(item, form)
                Dim match As Boolean = True
                For Each filter As String In filters
                    If filter <> "" AndAlso InStr(UCase(label), filter) = 0 Then match = False
                Next
                If Not match Then Continue For
                Dim line As String = Left(label & New String("_"c, labelWidth), labelWidth) & separatorText & " "
                Dim values As New List(Of String)
                Dim size As Integer = Math.Max(1, CInt(item.BytesSingolaVar))
                Dim count As Integer = Math.Max(1, CInt(item.lunghezza_in_bytes.QByte) \ size)
                For v As Integer = 0 To count - 1
                    Dim raw As ULong = 0
                    If Not App.Calibration.CalibrationGridHelper.ReadPackedValue(calIndex, item, CInt(item.byte_inizio.QByte) + v * size, .BasicCalibrationInfo.Devicename, .BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), raw, False) Then
                        failed = True
                        Exit For
                    End If
                    Dim row As Integer = Math.Min(2, UBound(item.riga))
                    values.Add(App.Calibration.CalibrationGridHelper.PackedValueText(item, row, raw))
                Next
                AddLine(line & String.Join(" ", values))
            Next
        End With
    End Sub

    ''' <summary>ColumnCount becomes the width of the widest line (lines of asterisks aside).</summary>
    Public Sub MeasureColumns()
        ColumnCount = 0
        For i As Integer = 1 To UBound(PrintLines)
            If PrintLines(i) = "" Then PrintLines(i) = " "
            If Left(PrintLines(i), 10) <> New String("*"c, 10) Then ColumnCount = Math.Max(ColumnCount, Len(Trim(PrintLines(i))))
        Next
    End Sub

    ''' <summary>The objects are listed group after group: the report keeps the calibration's order.</summary>
    Public Sub SortByGroup()
        PrintCounter = 0
    End Sub

    ''' <summary>
    ''' The calibration's values as the XML data file (.ECSX, the tables the ECSX import reads back),
    ''' and transformed by the XSLT template into its own file beside it.
    ''' </summary>
    Public Sub ExportXml(ByVal calIndex As Integer, ByVal xmlFile As String, ByVal xsltFile As String, ByVal withDescription As Boolean, ByVal withDisplayId As Boolean, ByVal withFactoryName As Boolean,
                         ByVal exportLimits As Boolean, ByVal exportValues As Boolean, ByVal exportCurves As Boolean, ByVal exportMaps As Boolean, ByVal sortedByVariable As Boolean,
                         ByVal filters() As String, ByVal groupIndex As Integer, ByVal target As DataSet, ByVal silent As Boolean, ByVal append As Boolean)
        XdfExport.XdfExporter.WriteXdf(calIndex, xmlFile, "", exportValues, exportLimits, sortedByVariable, exportCurves, exportMaps, True, True, False, target, groupIndex, Nothing, silent, False)
        If IO.File.Exists(xsltFile) Then
            Dim transform As New System.Xml.Xsl.XslCompiledTransform()
            transform.Load(xsltFile)
            transform.Transform(xmlFile, IO.Path.ChangeExtension(xmlFile, ".html"))
        End If
    End Sub
End Module

''' <summary>The printer chosen and its paper (hundredths of an inch), as the print form reads them.</summary>
Module PrinterInfo
    Public PrinterName As String = ""
    Public PaperHeight As Double = 1100
    Public PaperWidth As Double = 850
    Public Landscape As Boolean
End Module
End Namespace
