' Defines the columns of a DataSet table that holds the settings of one control window, and copies
' one DataRow of that table into a CtrlWinClass object, clamping sizes and ranges and scaling
' positions and widths by AppContext.ScaleX and ScaleY as it goes. Each Create…Columns method adds
' a group of typed columns, and the matching Read… method reads the same names back, so a table
' must get its columns before rows are filled and read. The rest of the module works with images:
' it captures a control into a thumbnail by having the window draw itself into a full-size bitmap
' and then stretch-copying that bitmap, it can save a bitmap as a JPEG preview, and it draws a
' grid of markers over an image that becomes a control's background. The module fields
' _thumbnailBox and _activeHooks carry state between SetScaledBackgroundImage, BuildGridCells and
' DrawGridCells, and that order of calls is required.
Imports CalneZa
Imports CalneZa.MathModule
Imports CalneZa.FormAndControlModule
Imports TalvaLor

Namespace App.DeviceStatus
Partial Module CalibrationTools

#Region " INIZIALIZZAZIONE DATATABLE VARIABILI TABELLA CTRLWIN "
    ''' <summary>
    ''' The table named e must already exist in b. Adding a column name the table already has throws
    ''' DuplicateNameException, so each Create method can run only once per table.
    ''' </summary>
    Private Sub CreateSliderColumns(ByVal b As DataSet, ByVal e As String)
        b.Tables.Item(e).Columns.Add("CustomSliderManagement", Type.GetType("System.Boolean"))
        b.Tables.Item(e).Columns.Add("SliderEnabled", Type.GetType("System.Boolean"))
        b.Tables.Item(e).Columns.Add("SliderManualDisabling", Type.GetType("System.Boolean"))
        b.Tables.Item(e).Columns.Add("SliderMaximumPercentageChange", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("SliderChangeImmediatelyApplied", Type.GetType("System.Boolean"))
    End Sub

    ''' <summary>
    ''' Order, LocationX and LocationY are stored unscaled; ReadPositionValues applies the screen
    ''' scale factors only when it reads them.
    ''' </summary>
    Private Sub CreatePositionColumns(ByVal b As DataSet, ByVal e As String)
        b.Tables.Item(e).Columns.Add("Order", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("LocationX", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("LocationY", Type.GetType("System.Int32"))
    End Sub
    Private Sub ReadPositionValues(ByVal b As DataRow, ByRef e As CtrlWinClass)
        e.OrdineScritturaPerLogStoreEChart = CType(b.Item("Order"), Integer)
        ' The stored coordinate is multiplied by the current scale factor, so a LocationX of 100
        ' with ScaleX 1.5 gives a posx of 150. The Y coordinate uses ScaleY instead.
        e.posx = CType(b.Item("LocationX"), Integer) * AppContext.AppContext.ScaleX
        e.posy = CType(b.Item("LocationY"), Integer) * AppContext.AppContext.ScaleY
    End Sub

    ''' <summary>
    ''' Address is the only column in this group with a default, so new rows get an empty string
    ''' there instead of DBNull.
    ''' </summary>
    Private Sub CreateDeviceColumns(ByVal b As DataSet, ByVal e As String)
        b.Tables.Item(e).Columns.Add("DeviceName", Type.GetType("System.String"))
        b.Tables.Item(e).Columns.Add("FactoryName", Type.GetType("System.String"))
        b.Tables.Item(e).Columns.Add("Address", Type.GetType("System.String")).DefaultValue = ""
        b.Tables.Item(e).Columns.Add("MemorySize", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("SourceVarType", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("EFIID", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("MinimumSamplingInterval", Type.GetType("System.Double"))
        b.Tables.Item(e).Columns.Add("SamplingType", Type.GetType("System.Int32"))
    End Sub
    Private Sub CreateAlignColumns(ByVal b As DataSet, ByVal e As String)
        b.Tables.Item(e).Columns.Add("AlignToDB", Type.GetType("System.Boolean"))
    End Sub

    ''' <summary>
    ''' Each column added here is read back by ReadCustomValues, and only the two auxiliary columns
    ''' may be absent from the table when it is read.
    ''' </summary>
    Private Sub CreateCustomColumns(ByVal b As DataSet, ByVal e As String)
        b.Tables.Item(e).Columns.Add("CustomTitle", Type.GetType("System.String"))
        b.Tables.Item(e).Columns.Add("CustomDescription", Type.GetType("System.String"))
        b.Tables.Item(e).Columns.Add("CustomUnit", Type.GetType("System.String"))
        b.Tables.Item(e).Columns.Add("CustomNumeratorGain", Type.GetType("System.Double"))
        b.Tables.Item(e).Columns.Add("CustomNumeratorOffset", Type.GetType("System.Double"))
        b.Tables.Item(e).Columns.Add("CustomDenominatorGain", Type.GetType("System.Double"))
        b.Tables.Item(e).Columns.Add("CustomDenominatorOffset", Type.GetType("System.Double"))
        b.Tables.Item(e).Columns.Add("CustomAuxiliaryGain", Type.GetType("System.Double"))
        b.Tables.Item(e).Columns.Add("CustomAuxiliaryOffset", Type.GetType("System.Double"))
        b.Tables.Item(e).Columns.Add("CustomFormat", Type.GetType("System.String"))
        b.Tables.Item(e).Columns.Add("CustomMinimumValue", Type.GetType("System.Double"))
        b.Tables.Item(e).Columns.Add("CustomMaximumValue", Type.GetType("System.Double"))
        b.Tables.Item(e).Columns.Add("CustomDataRepresentationType", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("UnitEnable", Type.GetType("System.Boolean"))
        b.Tables.Item(e).Columns.Add("BitSequence", Type.GetType("System.String"))
        b.Tables.Item(e).Columns.Add("BitIndex", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("RedAlertRanges", Type.GetType("System.String"))
        b.Tables.Item(e).Columns.Add("YellowAlertRanges", Type.GetType("System.String"))
        b.Tables.Item(e).Columns.Add("OkRanges", Type.GetType("System.String"))
    End Sub

    ''' <summary>
    ''' Every column read here without a Contains check must exist in the row's table and must hold
    ''' a value of a convertible type, because CType throws on DBNull or on a missing column.
    ''' </summary>
    Private Sub ReadCustomValues(ByVal b As DataRow, ByRef e As CtrlWinClass)
#Region " INIT SCALING VARIABLE FROM TABLE, AT PLC LEVEL IS ASSIGNED TO wVarScaling, At Chart Viewer is assigned directly to control "
        e.CustomTitle = CType(b.Item("CustomTitle"), String)
        e.CustomDescription = CType(b.Item("CustomDescription"), String)
        e.CustomAuxiliaryText = CType(b.Item("CustomUnit"), String)

        ' These four numerator and denominator values are passed to the ScaleConverter unchanged,
        ' in this order.
        Dim vg2 As Double = CType(b.Item("CustomNumeratorGain"), Double)
        Dim vo2 As Double = CType(b.Item("CustomNumeratorOffset"), Double)
        Dim wg2 As Double = CType(b.Item("CustomDenominatorGain"), Double)
        Dim wo2 As Double = CType(b.Item("CustomDenominatorOffset"), Double)

        Dim auxLuogogain As Double = 1.0#
        Dim auxLuogooffset As Double = 0.0#

        ' When a table has no auxiliary columns, the defaults of 1 and 0 stay in place.
        If b.Table.Columns.Contains("CustomAuxiliaryGain") Then
            auxLuogogain = CType(b.Item("CustomAuxiliaryGain"), Double)
        End If
        If b.Table.Columns.Contains("CustomAuxiliaryOffset") Then
            auxLuogooffset = CType(b.Item("CustomAuxiliaryOffset"), Double)
        End If

        ' A gain of 0 together with an offset of 0 is treated the same as absent columns and
        ' becomes 1 and 0. A gain of 0 with a nonzero offset, for example 0 and 5, is kept as it
        ' is.
        If auxLuogogain = 0.0# And auxLuogooffset = 0.0# Then
            auxLuogogain = 1.0#
            auxLuogooffset = 0.0#
        End If

        e.CustomScaling = New GallaNor.ScaleConverter(vg2, vo2, wg2, wo2, auxLuogogain, auxLuogooffset, 1, 0, 0, 0, 0)

        e.CustomFormat = CType(b.Item("CustomFormat"), String)
        e.Custom_TEXTCONTROL_LimMaximum_ING_scaled = CType(b.Item("CustomMaximumValue"), Double)
        e.Custom_TEXTCONTROL_LimMinimum_ING_scaled = CType(b.Item("CustomMinimumValue"), Double)
        e.CustomConversionANDType = CType(b.Item("CustomDataRepresentationType"), Integer)
        e.UMisEn = CByte(BoolToInt01(CType(b.Item("UnitEnable"), Boolean)))
        e.BitSequence = CType(b.Item("BitSequence"), String)
        e.BitIndex = CType(b.Item("BitIndex"), Long)
        '
        Dim aux1 As String = CType(b.Item("RedAlertRanges"), String)
        Dim aux2 As String = CType(b.Item("YellowAlertRanges"), String)
        Dim aux3 As String = CType(b.Item("OkRanges"), String)
        ' The three strings are read first and handed over together, so SetRangeValuesFromStrings
        ' sees the red, yellow and ok ranges in one call.
        e.SetRangeValuesFromStrings(aux1, aux2, aux3)
        '
#End Region
    End Sub
    Private Sub CreateCommandColumns(ByVal b As DataSet, ByVal e As String)
        b.Tables.Item(e).Columns.Add("CommandEnable", Type.GetType("System.Boolean"))
        b.Tables.Item(e).Columns.Add("CommandValueON", Type.GetType("System.String"))
        b.Tables.Item(e).Columns.Add("CommandValueOFF", Type.GetType("System.String"))
        b.Tables.Item(e).Columns.Add("CommandImageType", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("CommandShortCut", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("CommandSize", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("CommandHue", Type.GetType("System.Int32"))
    End Sub
    ''' <summary>
    ''' CommandSize is clamped to 15…300 and CommandHue to 0…360, so a stored size of 10 becomes 15,
    ''' a size of 450 becomes 300, and a hue of 400 becomes 360.
    ''' </summary>
    Private Sub ReadCommandValues(ByVal b As DataRow, ByRef e As CtrlWinClass)
        e.CommandEnabled = CType(b.Item("CommandEnable"), Boolean)
        e.CommandValue_ON = CType(b.Item("CommandValueON"), String)
        e.CommandValue_OFF = CType(b.Item("CommandValueOFF"), String)
        e.CommandImage_Type = CType(b.Item("CommandImageType"), Byte)
        e.CommandShortCutIndex = CType(b.Item("CommandShortCut"), Integer)
        e.CommandSize = CType(b.Item("CommandSize"), Integer)
        If e.CommandSize < 15 Then
            e.CommandSize = 15
        ElseIf e.CommandSize > 300 Then
            e.CommandSize = 300
        End If
        ' A table without a CommandHue column gives a hue of 0, which lies inside the allowed
        ' range.
        If b.Table.Columns.Contains("CommandHue") Then
            e.CommandHue = CType(b.Item("CommandHue"), Integer)
        Else
            e.CommandHue = 0.0F
        End If
        If e.CommandHue < 0.0F Then
            e.CommandHue = 0.0F
        ElseIf e.CommandHue > 360.0F Then
            e.CommandHue = 360.0F
        End If
    End Sub

    ''' <summary>
    ''' Every column here is optional. A missing column leaves the matching CtrlWinClass field with
    ''' the value it already had, instead of resetting it.
    ''' </summary>
    Private Sub ReadSliderValues(ByVal b As DataRow, ByRef e As CtrlWinClass)
        If b.Table.Columns.Contains("CustomSliderManagement") Then e.CustomSliderManagement = CType(b.Item("CustomSliderManagement"), Boolean)
        If b.Table.Columns.Contains("SliderEnabled") Then e.SliderEnabled = CType(b.Item("SliderEnabled"), Boolean)
        If b.Table.Columns.Contains("SliderManualDisabling") Then e.SliderNonAutomaticDisabling = CType(b.Item("SliderManualDisabling"), Boolean)
        If b.Table.Columns.Contains("SliderMaximumPercentageChange") Then e.SliderMaximumPercentageChange = CType(b.Item("SliderMaximumPercentageChange"), Integer)
        If b.Table.Columns.Contains("SliderChangeImmediatelyApplied") Then e.SliderChangeInstantlyApplied = CType(b.Item("SliderChangeImmediatelyApplied"), Boolean)
    End Sub

    Private Sub CreateStripChartColumns(ByVal b As DataSet, ByVal e As String)
        b.Tables.Item(e).Columns.Add("StripChartRightAxisIsVisible", Type.GetType("System.Boolean"))
        b.Tables.Item(e).Columns.Add("StripChartLeftAxisIsVisible", Type.GetType("System.Boolean"))
        b.Tables.Item(e).Columns.Add("StripChartAutomaticMinimum", Type.GetType("System.Double"))
        b.Tables.Item(e).Columns.Add("StripChartAutomaticMaximum", Type.GetType("System.Double"))
        b.Tables.Item(e).Columns.Add("StripChartColor", Type.GetType("System.Int32"))
    End Sub

    Private Sub ReadStripChartValues(ByVal b As DataRow, ByRef e As CtrlWinClass)
        e.RightAxisIsVisible = CType(b.Item("StripChartRightAxisIsVisible"), Boolean)
        e.LeftAxisIsVisible = CType(b.Item("StripChartLeftAxisIsVisible"), Boolean)
        e.GraphAutomaticMinimum = CType(b.Item("StripChartAutomaticMinimum"), Boolean)
        e.GraphAutomaticMaximum = CType(b.Item("StripChartAutomaticMaximum"), Boolean)
        e.GraphColor = CType(b.Item("StripChartColor"), Integer)
    End Sub

    Private Sub CreateLedColumns(ByVal b As DataSet, ByVal e As String)
#Region " Led - Threshold - 2D Chart "
        b.Tables.Item(e).Columns.Add("ControlHeight", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("LedColorID", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("ThresholdLowerExtreme", Type.GetType("System.Boolean"))
        b.Tables.Item(e).Columns.Add("ThresholdUpperExtreme", Type.GetType("System.Boolean"))
        b.Tables.Item(e).Columns.Add("ThresholdMinimumValue", Type.GetType("System.Double"))
        b.Tables.Item(e).Columns.Add("ThresholdMaximumValue", Type.GetType("System.Double"))
#End Region
    End Sub
    ''' <summary>
    ''' The size read here goes into the same field that ReadGaugeValues writes with a different
    ''' range, so when both run on one object, the reader that runs last decides the size.
    ''' </summary>
    Private Sub ReadLedValues(ByVal b As DataRow, ByRef e As CtrlWinClass)
#Region " Led - Threshold - 2D Chart "
        ' CreateLedColumns adds ControlHeight but not LedSize. LedSize wins when a table has it.
        ' When neither column exists, the size the object already held is the one that gets
        ' clamped below.
        If b.Table.Columns.Contains("LedSize") Then
            e.LedOrGaugeOrCustomControlSize = CType(b.Item("LedSize"), Integer)
        ElseIf b.Table.Columns.Contains("ControlHeight") Then
            e.LedOrGaugeOrCustomControlSize = CType(b.Item("ControlHeight"), Integer)
        End If
        ' The LED size is clamped to 15…300, so a ControlHeight of 8 becomes 15.
        If e.LedOrGaugeOrCustomControlSize < 15 Then
            e.LedOrGaugeOrCustomControlSize = 15
        ElseIf e.LedOrGaugeOrCustomControlSize > 300 Then
            e.LedOrGaugeOrCustomControlSize = 300
        End If
        e.LedColorID = CType(b.Item("LedColorID"), Short)
        e.LedLimMaxIng = Convert.ToDouble(b.Item("ThresholdMaximumValue"))
        e.LedLimMinIng = Convert.ToDouble(b.Item("ThresholdMinimumValue"))
        e.LowerBound = CType(b.Item("ThresholdLowerExtreme"), Boolean)
        e.UpperBound = CType(b.Item("ThresholdUpperExtreme"), Boolean)
#End Region
    End Sub

    Private Sub CreateGaugeColumns(ByVal b As DataSet, ByVal e As String)
#Region " Gauge "
        b.Tables.Item(e).Columns.Add("GaugeDivider", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("GaugeDelay", Type.GetType("System.Double"))
        b.Tables.Item(e).Columns.Add("GaugeMajor", Type.GetType("System.Double"))
#End Region
    End Sub
    ''' <summary>
    ''' The gauge uses a larger size range than the LED, 130…500. A ControlHeight of 60 that gives
    ''' an LED of size 60 gives a gauge of size 130.
    ''' </summary>
    Private Sub ReadGaugeValues(ByVal b As DataRow, ByRef e As CtrlWinClass)
#Region " Gauge "
        ' GaugeSize takes precedence over ControlHeight in the same way LedSize does in
        ' ReadLedValues.
        If b.Table.Columns.Contains("GaugeSize") Then
            e.LedOrGaugeOrCustomControlSize = CType(b.Item("GaugeSize"), Integer)
        ElseIf b.Table.Columns.Contains("ControlHeight") Then
            e.LedOrGaugeOrCustomControlSize = CType(b.Item("ControlHeight"), Integer)
        End If
        If e.LedOrGaugeOrCustomControlSize < 130 Then
            e.LedOrGaugeOrCustomControlSize = 130
        ElseIf e.LedOrGaugeOrCustomControlSize > 500 Then
            e.LedOrGaugeOrCustomControlSize = 500
        End If
        '
        e.GaugeRequestedDivider = CType(b.Item("GaugeDivider"), Integer)
        ' The divider is clamped to 0…10,000,000, so a negative stored value becomes 0.
        If e.GaugeRequestedDivider < 0 Then
            e.GaugeRequestedDivider = 0
        ElseIf e.GaugeRequestedDivider > 10000000 Then
            e.GaugeRequestedDivider = 10000000
        End If
        '
        e.GaugeDelay = CType(b.Item("GaugeDelay"), Double)
        ' GaugeDelay is kept within 0…1; for example 1.7 becomes 1 and -0.2 becomes 0.
        If (e.GaugeDelay < 0.0#) Then
            e.GaugeDelay = 0.0#
        ElseIf (e.GaugeDelay > 1.0#) Then
            e.GaugeDelay = 1.0#
        End If
        ' GaugeMajor shares the divider's upper limit of 10,000,000 but is a Double.
        e.GaugeMajor = CType(b.Item("GaugeMajor"), Double)
        If (e.GaugeMajor < 0.0#) Then
            e.GaugeMajor = 0.0#
        ElseIf (e.GaugeMajor > 10000000.0#) Then
            e.GaugeMajor = 10000000.0#
        End If
#End Region
    End Sub

    Private Sub CreatePotSliderColumns(ByVal b As DataSet, ByVal e As String)
#Region " Slider "
        b.Tables.Item(e).Columns.Add("SliderID", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("DefaultBinaryValue", Type.GetType("System.Int64"))
        b.Tables.Item(e).Columns.Add("SendDefaultValueWhenSliderIsDisabled", Type.GetType("System.Boolean"))
        b.Tables.Item(e).Columns.Add("Orientation", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("StoreToCalibration1Enable", Type.GetType("System.Boolean"))
        b.Tables.Item(e).Columns.Add("MapDescriptorName", Type.GetType("System.String"))
        b.Tables.Item(e).Columns.Add("MapVisibility", Type.GetType("System.Boolean"))
        b.Tables.Item(e).Columns.Add("BinaryMinimumValue", Type.GetType("System.Int64"))
        b.Tables.Item(e).Columns.Add("BinaryMaximumValue", Type.GetType("System.Int64"))
#End Region
    End Sub

    '
    Private Sub ReadPotSliderValues(ByVal b As DataRow, ByRef e As CtrlWinClass)
#Region " Slider "
        ' A SliderID of 0 is replaced with 7. Any other value, negative ones included, is kept.
        e.PotSliderID = CType(b.Item("SliderID"), Short)
        If e.PotSliderID = 0 Then
            e.PotSliderID = 7
        End If
        ' The default value and both limits are stored as Int64 but converted to ULong, so a
        ' negative value in any of these columns makes the conversion throw OverflowException.
        e.CustomDatoDefaultInBinario_positivo = CType(b.Item("DefaultBinaryValue"), ULong)
        e.CustomPotSpedDefaultSeDisab = BoolToInt01(CType(b.Item("SendDefaultValueWhenSliderIsDisabled"), Boolean))
        e.PotSliderOrientation = CType(b.Item("Orientation"), Short)
        e.StoreToCalibration1Enable = CType(b.Item("StoreToCalibration1Enable"), Boolean)
        e.StoreDescriptorName = CType(b.Item("MapDescriptorName"), String)
        e.StoreMapVisibility = CType(b.Item("MapVisibility"), Boolean)
        ' A map that is not visible always has StoreToCalibration1Enable off, whatever the row
        ' stored for that flag.
        If e.StoreMapVisibility = False Then
            e.StoreToCalibration1Enable = False
        End If
        '
        e.PotLimMaxCustom_NOT_scaled = CType(b.Item("BinaryMaximumValue"), ULong)
        e.PotLimMinCustom_NOT_scaled = CType(b.Item("BinaryMinimumValue"), ULong)
        '
#End Region
    End Sub
#End Region

#Region " INIZIALIZZAZIONE DATATABLE + PREDISPOSIZIONE CONTROLLO "
    Private Sub CreateRowGroupColumns(ByVal b As DataSet, ByVal e As String)
        b.Tables.Item(e).Columns.Add("RowGroupByteCount", Type.GetType("System.Int32"))
    End Sub
#End Region

#Region " INIZIALIZZAZIONE DATATABLE VARIABILI TABELLA CTRLWIN "
    ''' <summary>
    ''' ReadValueStyle reads both color columns as Int32 and reads Font as a string.
    ''' </summary>
    Private Sub CreateValueStyleColumns(ByVal b As DataSet, ByVal e As String)
        b.Tables.Item(e).Columns.Add("ValueForeColor", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("ValueBackColor", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("Font", Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' Each color goes through GetNETColorFromInt and back through GetIntColorFromNET, so the field
    ''' holds the integer that this round trip produces, not the raw column value.
    ''' </summary>
    Private Sub ReadValueStyle(ByVal b As DataRow, ByRef e As CtrlWinClass)
        e.CustomValueForecolor = CType(b.Item("ValueForeColor"), Integer)
        Dim valueColor As Color = GetNETColorFromInt(e.CustomValueForecolor)
        e.CustomValueForecolor = GetIntColorFromNET(valueColor)
        e.CustomValueBackcolor = CType(b.Item("ValueBackColor"), Integer)
        valueColor = GetNETColorFromInt(e.CustomValueBackcolor)
        e.CustomValueBackcolor = GetIntColorFromNET(valueColor)
        ' The Font column must hold a string that FontModule.GetFontByString can turn into a Font,
        ' because its properties are read right away.
        Dim sourceFont As Font = FontModule.GetFontByString(CType(b.Item("Font"), String))
        ' The new Font copies every property of the parsed font, so Fonte is a separate instance
        ' from the one GetFontByString returned.
        e.Fonte = New Font(sourceFont.FontFamily, sourceFont.Size, sourceFont.Style, sourceFont.Unit, sourceFont.GdiCharSet, sourceFont.GdiVerticalFont)
    End Sub

    Private Sub CreateTitleColorColumns(ByVal b As DataSet, ByVal e As String)
        b.Tables.Item(e).Columns.Add("TitleForeColor", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("TitleBackColor", Type.GetType("System.Int32"))
    End Sub
    ''' <summary>
    ''' Like ReadValueStyle, both title colors are normalised through the Color round trip before
    ''' they are stored.
    ''' </summary>
    Private Sub ReadTitleColors(ByVal b As DataRow, ByRef e As CtrlWinClass)
        e.CustomTitleForeColor = CType(b.Item("TitleForeColor"), Integer)
        Dim titleColor As Color = GetNETColorFromInt(e.CustomTitleForeColor)
        e.CustomTitleForeColor = GetIntColorFromNET(titleColor)
        e.CustomTitleBackColor = CType(b.Item("TitleBackColor"), Integer)
        titleColor = GetNETColorFromInt(e.CustomTitleBackColor)
        e.CustomTitleBackColor = GetIntColorFromNET(titleColor)
    End Sub

    Private Sub CreateTitleLayoutColumns(ByVal b As DataSet, ByVal e As String)
        b.Tables.Item(e).Columns.Add("TitlePosition", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("UnitPosition", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("TitleWidth", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("UnitWidth", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("ValueWidth", Type.GetType("System.Int32"))
    End Sub
    ''' <summary>
    ''' All three widths are horizontal measures, so all three are scaled by ScaleX; ScaleY is never
    ''' used here. A TitleWidth of 80 with ScaleX 1.25 gives 100.
    ''' </summary>
    Private Sub ReadTitleLayoutValues(ByVal b As DataRow, ByRef e As CtrlWinClass)
        e.CustomTitlePosition = CType(b.Item("TitlePosition"), Short)
        e.CustomAuxiliaryTextPosition = CType(b.Item("UnitPosition"), Short)
        e.LarghezzaTesto1 = CType(b.Item("TitleWidth"), Integer) * AppContext.AppContext.ScaleX
        e.LarghezzaTesto2 = CType(b.Item("UnitWidth"), Integer) * AppContext.AppContext.ScaleX
        e.LarghezzaTestoV = CType(b.Item("ValueWidth"), Integer) * AppContext.AppContext.ScaleX
    End Sub

    Private Sub CreateDescriptorColumns(ByVal b As DataSet, ByVal e As String)
        b.Tables.Item(e).Columns.Add("Descriptor", Type.GetType("System.String"))
        b.Tables.Item(e).Columns.Add("CalibrationNumber", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("Category", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("OffsetFromCalibrationStartAddress", Type.GetType("System.Int32"))
    End Sub
    Private Sub Create2DChartColumns(ByVal b As DataSet, ByVal e As String)
        b.Tables.Item(e).Columns.Add("TwoDChartType", Type.GetType("System.Int32"))
        b.Tables.Item(e).Columns.Add("TwoDChartSingleCurve", Type.GetType("System.Boolean"))
    End Sub
    Private Sub Create3DChartColumns(ByVal b As DataSet, ByVal e As String)
        b.Tables.Item(e).Columns.Add("ThreeDChartIsVisible", Type.GetType("System.Boolean"))
        b.Tables.Item(e).Columns.Add("ThreeDChartRotation", Type.GetType("System.Double"))
        b.Tables.Item(e).Columns.Add("ThreeDChartElevation", Type.GetType("System.Double"))
    End Sub
#End Region

#Region " ANTEPRIMA A BASSA RISOLUZIONE NEL TREE DELCONTROLLO - array of bytes DALLA FOTO COMPRESSA "

    ''' <summary>
    ''' e is a path without an extension, and ".jpeg" is appended, so "preview1" writes
    ''' "preview1.jpeg".
    ''' </summary>
    Private Sub SaveJpegImage(ByVal b As Bitmap, ByVal e As String)
        ' Files are written only when the display preview option is on (1); otherwise the call does nothing.
        If MelriZaCommonModule.DisplayPreviewEnable = 1 Then
            Try
                ' An existing file is deleted before the save, so a stale preview is replaced
                ' rather than kept.
                If IO.File.Exists(e & ".jpeg") Then IO.File.Delete(e & ".jpeg")
                '
                b.Save(e & ".jpeg", System.Drawing.Imaging.ImageFormat.Jpeg)
            Catch ex As Exception
                ' A failed delete or save is only logged; the exception does not reach the caller,
                ' and the caller gets no sign of the failure.
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub
#End Region

    ''' <summary>
    ''' b is the handle of the window to draw, and e is the device context that receives the
    ''' drawing. CaptureControlToBitmap passes the hdc of its full-size bitmap here.
    ''' </summary>
    Public Sub PrintWindowContent(ByRef b As IntPtr, ByRef e As IntPtr)
        ' Screen updates are locked while the parent may be shown, and the lock is released at the
        ' end of the method whatever path was taken.
        LockWindowUpdate(GetDesktopWindow())
        ' A parent handle of 0 means the window has no parent, and the visibility handling is then
        ' skipped.
        Dim parentHandle As Integer = GetParent(b)
        Dim parentWasVisible As Boolean
        If (parentHandle <> 0) Then
            parentWasVisible = (IsWindowVisible(parentHandle) <> 0)
            ' A parent reported as not visible gets one ShowWindow call before message 791 is
            ' sent, with e as its wParam, and a second ShowWindow call afterwards. The send
            ' therefore happens between the two calls.
            If Not parentWasVisible Then
                ShowWindow(parentHandle, 5)
            End If
        End If
        '
        MessageModule.SuperSendMessage(b, 791, CInt(e), 54)
        '
        If parentHandle > 0 Then
            If Not parentWasVisible Then
                ShowWindow(parentHandle, 0)
            End If
        End If
        'comunque la rimetto a 0
        LockWindowUpdate(0)

    End Sub

    ''' <summary>
    ''' Returns False without changing the control when the image or the control has a zero
    ''' dimension. Otherwise it sets the control's BackgroundImage to a copy of the image with the
    ''' grid markers drawn on it, and returns True.
    ''' </summary>
    Public Function SetScaledBackgroundImage(ByVal b As Control, ByVal e As Image) As Boolean
        ' Only a clone is used, so the caller keeps ownership of e. The clone is disposed on the
        ' early return, or passed to _thumbnailBox, which then owns it.
        Dim sourceImage As Image = CType(e.Clone, Image)
        Dim sizex_I As Integer = sourceImage.Width
        Dim sizey_I As Integer = sourceImage.Height
        Dim sizex_F As Integer = b.Width
        Dim sizey_F As Integer = b.Height
        If sizex_I = 0 Or sizey_I = 0 Or sizex_F = 0 Or sizey_F = 0 Then
            sourceImage.Dispose()
            Return False
        End If
        ' The previous PictureBox and its image are disposed before the field is replaced, so
        ' repeated calls do not pile up images.
        If Not _thumbnailBox Is Nothing Then
            If Not _thumbnailBox.Image Is Nothing Then _thumbnailBox.Image.Dispose()
            _thumbnailBox.Dispose()
        End If

        ' The PictureBox takes the image's own size, not the control's size, so the grid is laid
        ' out in image pixels.
        _thumbnailBox = New PictureBox With {.Width = sourceImage.Width, .Height = sourceImage.Height, .Image = sourceImage}

        _thumbnailBox.Refresh()

        ' The factors are the ratio of image size to control size. A 400×200 image on a 200×100
        ' control gives 2 and 2. The dimensions were checked above, so no factor is zero.
        Dim factorx As Double = CType(sourceImage.Width, Double) / CType(b.Width, Double)
        Dim factory As Double = CType(sourceImage.Height, Double) / CType(b.Height, Double)
        ' BuildGridCells must run before DrawGridCells, because DrawGridCells walks the
        ' _activeHooks array that BuildGridCells fills.
        BuildGridCells(_thumbnailBox, factorx, factory)
        DrawGridCells(_thumbnailBox)

        ' A clone is assigned so that the control and _thumbnailBox do not share one Image, and
        ' disposing _thumbnailBox on a later call leaves the background intact.
        b.BackgroundImage = CType(_thumbnailBox.Image.Clone, Image)

        Return True
    End Function
    ''' <summary>
    ''' The cell spacing is 8 control pixels converted into image pixels by the factors e and i.
    ''' With factors of 2, the cells are 16×16 image pixels.
    ''' </summary>
    Private Sub BuildGridCells(ByVal b As Control, ByVal e As Double, ByVal i As Double)
        Dim cellWidth As Double = 8 * e
        Dim cellHeight As Double = 8 * i
        ' CInt rounds half to even. A 400×200 box with 16-pixel cells gives 25 columns, while 200
        ' / 16 = 12.5 gives 12 rows.
        Dim columnCount As Integer = CInt(b.Width / cellWidth)
        Dim rowCount As Integer = CInt(b.Height / cellHeight)
        Dim cellIndex As Integer
        cellIndex = 0
        ' The array holds exactly columns × rows markers. When either count is 0 it is ReDim'd to
        ' an empty array, and DrawGridCells then draws nothing.
        ReDim _activeHooks(columnCount * rowCount - 1)

        Dim column As Integer
        ' The markers are filled column by column, so marker index = column × rowCount + row. In
        ' the 25×12 example, marker 13 is column 1, row 1.
        For column = 0 To columnCount - 1
            Dim row As Integer
            For row = 0 To rowCount - 1

                _activeHooks(cellIndex) = New MelriZaCommon.MelriZaCommonModule.PixelMarker
                _activeHooks(cellIndex).X = CInt(column * cellWidth)
                _activeHooks(cellIndex).Y = CInt(row * cellHeight)
                ' Pens.Black and Brushes.Black are system stock objects shared by every marker, so
                ' markers must not dispose them.
                _activeHooks(cellIndex).MarkerPen = System.Drawing.Pens.Black
                _activeHooks(cellIndex).Brush = System.Drawing.Brushes.Black

                cellIndex = cellIndex + 1
            Next
        Next
    End Sub


    ''' <summary>
    ''' b.Image must not be Nothing, and _activeHooks must already be filled by BuildGridCells.
    ''' </summary>
    Public Sub DrawGridCells(ByVal b As PictureBox)
        'creo una bitmap xchè la picturebox non mi permette di disegnare
        Dim markerBitmap As Bitmap = New Bitmap(b.Image)
        Dim markerGraphics As Graphics = Graphics.FromImage(CType(markerBitmap, Image))

        Dim markerIndex As Integer
        ' Every marker draws on the same Graphics, which is disposed once after the loop.
        For markerIndex = 0 To UBound(_activeHooks)
            _activeHooks(markerIndex).DrawMarker(markerGraphics, False)
        Next
        markerGraphics.Dispose()
        'rimetto nella picture box la grafica sotto forma di immagine
        Dim previousImage As Image = b.Image
        b.Image = CType(markerBitmap, Image)
        ' The old image is disposed only after the new one is assigned, so the PictureBox never
        ' refers to a disposed image.
        If Not previousImage Is Nothing Then previousImage.Dispose()
    End Sub
    ''' <summary>
    ''' Produces a thumbnail of control b whose longer side is at most i pixels, with the aspect
    ''' ratio kept. The thumbnail goes into e, and the caller owns it. Returns False, leaving e
    ''' unchanged, when the control has a zero dimension.
    ''' </summary>
    Public Function CaptureControlToBitmap(ByVal b As Control, ByRef e As Bitmap, ByVal i As Integer) As Boolean
        ' Calling CreateGraphics makes sure the control has a window handle before it is measured
        ' and printed.
        b.CreateGraphics().Dispose()
        Dim thumbWidth As Integer
        Dim thumbHeight As Integer
        Dim controlWidth As Integer
        Dim controlHeight As Integer
        controlWidth = b.Width
        controlHeight = b.Height
        If controlWidth = 0 Or controlHeight = 0 Then
            Return False 'esce senza aver fatto il lavoro
        End If
        ' The longer side is capped at i and the other side is scaled to match. An 800×400 control
        ' with i = 200 gives 200×100, and a 100×300 control gives 67×200. A square control takes
        ' the height branch, and a control smaller than i keeps its own size, so images are never
        ' enlarged.
        If controlWidth > controlHeight Then
            If controlWidth > i Then
                thumbWidth = i
            Else
                thumbWidth = controlWidth
            End If
            thumbHeight = CInt(thumbWidth * (controlHeight / controlWidth))
        Else
            If controlHeight > i Then
                thumbHeight = i
            Else
                thumbHeight = controlHeight
            End If
            thumbWidth = CInt(thumbHeight * (controlWidth / controlHeight))
        End If
        'creo una bitmap integrale della finestra
        Dim fullBitmap As New Bitmap(controlWidth, controlHeight)
        Dim fullGraphics As Graphics = Graphics.FromImage(CType(fullBitmap, Image))
        Dim fullHdc As IntPtr
        'punto alla finestra
        fullHdc = fullGraphics.GetHdc

        Dim thumbGraphics As Graphics
        Dim thumbHdc As IntPtr
        Dim controlHandle As IntPtr = b.Handle
        ' The window draws itself into fullHdc through PrintWindowContent. The StretchBlt below
        ' reads from that same context, so the hdc must still be held at this point.
        PrintWindowContent(controlHandle, fullHdc)
        '
        e = New Bitmap(thumbWidth, thumbHeight)
        thumbGraphics = Graphics.FromImage(CType(e, Image))
        thumbHdc = thumbGraphics.GetHdc
        ' The whole control area (controlWidth × controlHeight) is copied from the full bitmap
        ' into the thumbnail area (thumbWidth × thumbHeight), and StretchBlt does the resizing.
        StretchBlt(thumbHdc, 0, 0, thumbWidth, thumbHeight, fullHdc, 0, 0, controlWidth, controlHeight, 13369376)
        '
        thumbGraphics.ReleaseHdc(thumbHdc)
        ' Each hdc is released before its Graphics is disposed. The full-size bitmap is disposed
        ' last, after the copy is finished.
        fullGraphics.ReleaseHdc(fullHdc)
        thumbGraphics.Dispose()
        fullGraphics.Dispose()
        fullBitmap.Dispose()
        Return True
    End Function
End Module
End Namespace
