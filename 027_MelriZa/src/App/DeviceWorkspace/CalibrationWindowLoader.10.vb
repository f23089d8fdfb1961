' Builds and reads the DataSet layout used to save and restore calibration window controls,
' captures control images, and resets a data file's password. Each Add*Columns routine appends
' typed columns to a named table. The matching Read* routine copies the same column names back
' into a CtrlWinClass, clamping sizes and limits on the way, so both names must stay in step.
' Capturing a control has three stages: PrintWindowToDc renders it into a full-size bitmap,
' StretchBlt shrinks that copy, and TileImageAsBackground overlays grid cells kept in the module
' fields _scalingPictureBox and _gridCells.
Imports TalvaLor, DorroLio
Imports DorroLio.EFIDbModule
Imports CalneZa

Namespace App.DeviceWorkspace
Partial Module CalibrationWindowLoader
    '------------------------------------------------------------------------------------------------------------------------------
#Region "saveXMLMonDB"
    ''' <summary>
    ''' The table named nomeTabella must already exist in dts, and each column name may be added
    ''' only once, because DataColumnCollection.Add throws on a duplicate name.
    ''' </summary>
    Private Sub AddPlacementColumns(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("Order", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("LocationX", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("LocationY", System.Type.GetType("System.Int32"))
    End Sub
    ''' <summary>
    ''' Reads the three placement columns created by AddPlacementColumns; the stored location is in
    ''' saved units and becomes pixels here.
    ''' </summary>
    Private Sub ReadPlacement(ByVal dr As DataRow, ByRef obj As CtrlWinClass)
        obj.OrdineScritturaPerLogStoreEChart = CType(dr.Item("Order"), Integer)
        ' X and Y use separate factors from AppConfig.MainForm; with a factor of 4, a stored
        ' LocationX of 10 gives posx 40.
        obj.posx = CType(dr.Item("LocationX"), Integer) * AppConfig.MainForm.cFILTROX_TO_PIXEL
        obj.posy = CType(dr.Item("LocationY"), Integer) * AppConfig.MainForm.cFILTROY_TO_PIXEL
    End Sub
    ''' <summary>
    ''' Defines device identity and sampling columns; their names and types are the contract that
    ''' any reader of this table relies on.
    ''' </summary>
    Private Sub AddDeviceColumns(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("DeviceName", System.Type.GetType("System.String"))
        dts.Tables(nomeTabella).Columns.Add("FactoryName", System.Type.GetType("System.String"))
        dts.Tables(nomeTabella).Columns.Add("Address", System.Type.GetType("System.String"))
        dts.Tables(nomeTabella).Columns.Add("MemorySize", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("SourceVarType", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("EFIID", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("MinimumSamplingInterval", System.Type.GetType("System.Double"))
        dts.Tables(nomeTabella).Columns.Add("SamplingType", System.Type.GetType("System.Int32"))
    End Sub
    Private Sub AddAlignToDbColumn(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("AlignToDB", System.Type.GetType("System.Boolean"))
    End Sub
    ''' <summary>
    ''' Columns for custom text, the two gain/offset pairs, limits, bit selection and the three
    ''' alert range strings read back by ReadCustomScaling.
    ''' </summary>
    Private Sub AddCustomTextColumns(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("CustomTitle", System.Type.GetType("System.String"))
        dts.Tables(nomeTabella).Columns.Add("CustomDescription", System.Type.GetType("System.String"))
        dts.Tables(nomeTabella).Columns.Add("CustomUnit", System.Type.GetType("System.String"))
        dts.Tables(nomeTabella).Columns.Add("CustomNumeratorGain", System.Type.GetType("System.Double"))
        dts.Tables(nomeTabella).Columns.Add("CustomNumeratorOffset", System.Type.GetType("System.Double"))
        dts.Tables(nomeTabella).Columns.Add("CustomDenominatorGain", System.Type.GetType("System.Double"))
        dts.Tables(nomeTabella).Columns.Add("CustomDenominatorOffset", System.Type.GetType("System.Double"))
        dts.Tables(nomeTabella).Columns.Add("CustomFormat", System.Type.GetType("System.String"))
        dts.Tables(nomeTabella).Columns.Add("CustomMinimumValue", System.Type.GetType("System.Double"))
        dts.Tables(nomeTabella).Columns.Add("CustomMaximumValue", System.Type.GetType("System.Double"))
        dts.Tables(nomeTabella).Columns.Add("CustomDataRepresentationType", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("UnitEnable", System.Type.GetType("System.Boolean"))
        dts.Tables(nomeTabella).Columns.Add("BitSequence", System.Type.GetType("System.String"))
        dts.Tables(nomeTabella).Columns.Add("BitIndex", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("RedAlertRanges", System.Type.GetType("System.String"))
        dts.Tables(nomeTabella).Columns.Add("YellowAlertRanges", System.Type.GetType("System.String"))
        dts.Tables(nomeTabella).Columns.Add("OkRanges", System.Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' Every column is read with CType, so a row must hold a value in each column: a DBNull in a
    ''' numeric or Boolean column makes the conversion throw.
    ''' </summary>
    Private Sub ReadCustomScaling(ByVal dr As DataRow, ByRef obj As CtrlWinClass)
        obj.CustomTitle = CType(dr.Item("CustomTitle"), String)
        obj.CustomDescription = CType(dr.Item("CustomDescription"), String)
        obj.CustomAuxiliaryText = CType(dr.Item("CustomUnit"), String)
        obj.CustomG1 = CType(dr.Item("CustomNumeratorGain"), Double)
        obj.CustomO1 = CType(dr.Item("CustomNumeratorOffset"), Double)
        obj.CustomG2 = CType(dr.Item("CustomDenominatorGain"), Double)
        obj.CustomO2 = CType(dr.Item("CustomDenominatorOffset"), Double)
        obj.CustomFormat = CType(dr.Item("CustomFormat"), String)
        obj.CustomLimMaximumIng = CType(dr.Item("CustomMaximumValue"), Double)
        obj.CustomLimMinimumIng = CType(dr.Item("CustomMinimumValue"), Double)
        obj.CustomConversionANDType = CType(dr.Item("CustomDataRepresentationType"), Integer)
        ' The stored Boolean becomes 0 or 1 through BoolToInt01, then a Byte, because UMisEn holds
        ' a numeric flag rather than a Boolean.
        obj.UMisEn = CByte(BoolToInt01(CType(dr.Item("UnitEnable"), Boolean)))
        obj.BitSequence = CType(dr.Item("BitSequence"), String)
        obj.BitIndex = CType(dr.Item("BitIndex"), Long)

        ' All three range strings are read first so SetRangeValuesFromStrings receives the red,
        ' yellow and OK ranges together in one call.
        Dim RedAlert As String = CType(dr.Item("RedAlertRanges"), String)
        Dim YellowAlert As String = CType(dr.Item("YellowAlertRanges"), String)
        Dim OK As String = CType(dr.Item("OkRanges"), String)

        obj.SetRangeValuesFromStrings(RedAlert, YellowAlert, OK)
    End Sub

    ''' <summary>
    ''' Command columns hold the ON/OFF values sent by the control, its image type, shortcut index
    ''' and display size.
    ''' </summary>
    Private Sub AddCommandColumns(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("CommandEnable", System.Type.GetType("System.Boolean"))
        dts.Tables(nomeTabella).Columns.Add("CommandValueON", System.Type.GetType("System.String"))
        dts.Tables(nomeTabella).Columns.Add("CommandValueOFF", System.Type.GetType("System.String"))
        dts.Tables(nomeTabella).Columns.Add("CommandImageType", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("CommandShortCut", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("CommandSize", System.Type.GetType("System.Int32"))
    End Sub
    ''' <summary>
    ''' Copies the command settings into obj, then forces the size into the range 15 to 300.
    ''' </summary>
    Private Sub ReadCommand(ByVal dr As DataRow, ByRef obj As CtrlWinClass)

        obj.CommandEnabled = CType(dr.Item("CommandEnable"), Boolean)
        obj.CommandValue_ON = CType(dr.Item("CommandValueON"), String)
        obj.CommandValue_OFF = CType(dr.Item("CommandValueOFF"), String)
        obj.CommandImage_Type = CType(dr.Item("CommandImageType"), Byte)
        obj.CommandShortCutIndex = CType(dr.Item("CommandShortCut"), Integer)

        obj.CommandSize = CType(dr.Item("CommandSize"), Integer)
        ' Clamping keeps a bad stored size usable: 10 becomes 15, 400 becomes 300, and 120 is
        ' kept.
        If obj.CommandSize < 15 Then
            obj.CommandSize = 15
        ElseIf obj.CommandSize > 300 Then
            obj.CommandSize = 300
        End If
    End Sub
    ''' <summary>
    ''' Strip chart columns: axis visibility, automatic minimum/maximum and the line colour as an
    ''' integer.
    ''' </summary>
    Private Sub AddStripChartColumns(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("StripChartRightAxisIsVisible", System.Type.GetType("System.Boolean"))
        dts.Tables(nomeTabella).Columns.Add("StripChartLeftAxisIsVisible", System.Type.GetType("System.Boolean"))
        dts.Tables(nomeTabella).Columns.Add("StripChartAutomaticMinimum", System.Type.GetType("System.Double"))
        dts.Tables(nomeTabella).Columns.Add("StripChartAutomaticMaximum", System.Type.GetType("System.Double"))
        dts.Tables(nomeTabella).Columns.Add("StripChartColor", System.Type.GetType("System.Int32"))
    End Sub
    ''' <summary>
    ''' Reads the strip chart settings written with the column names from AddStripChartColumns.
    ''' </summary>
    Private Sub ReadStripChart(ByVal dr As DataRow, ByRef obj As CtrlWinClass)
        obj.RightAxisIsVisible = CType(dr.Item("StripChartRightAxisIsVisible"), Boolean)
        obj.LeftAxisIsVisible = CType(dr.Item("StripChartLeftAxisIsVisible"), Boolean)
        obj.GraphAutomaticMinimum = CType(dr.Item("StripChartAutomaticMinimum"), Boolean)
        obj.GraphAutomaticMaximum = CType(dr.Item("StripChartAutomaticMaximum"), Boolean)
        obj.GraphColor = CType(dr.Item("StripChartColor"), Integer)
    End Sub
    ''' <summary>
    ''' LED columns hold the size, colour id and a threshold band given by two values and two
    ''' extreme flags.
    ''' </summary>
    Private Sub AddLedColumns(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("LedSize", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("LedColorID", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("ThresholdLowerExtreme", System.Type.GetType("System.Boolean"))
        dts.Tables(nomeTabella).Columns.Add("ThresholdUpperExtreme", System.Type.GetType("System.Boolean"))
        dts.Tables(nomeTabella).Columns.Add("ThresholdMinimumValue", System.Type.GetType("System.Double"))
        dts.Tables(nomeTabella).Columns.Add("ThresholdMaximumValue", System.Type.GetType("System.Double"))
    End Sub
    ''' <summary>
    ''' Reads the LED size, colour and threshold band; the size shares the LedOrGaugeSize field with
    ''' gauges.
    ''' </summary>
    Private Sub ReadLed(ByVal dr As DataRow, ByRef obj As CtrlWinClass)
        obj.LedOrGaugeSize = CType(dr.Item("LedSize"), Integer)
        ' Same 15 to 300 range as the command size, so a stored 5 is shown at 15.
        If obj.LedOrGaugeSize < 15 Then
            obj.LedOrGaugeSize = 15
        ElseIf obj.LedOrGaugeSize > 300 Then
            obj.LedOrGaugeSize = 300
        End If
        ' The threshold maximum is read before the minimum, and the two extreme flags go to
        ' LowerBound and UpperBound.
        obj.LedColorID = CType(dr.Item("LedColorID"), Short)
        obj.LedLimMaxIng = CType(dr.Item("ThresholdMaximumValue"), ULong)
        obj.LedLimMinIng = CType(dr.Item("ThresholdMinimumValue"), ULong)
        obj.LowerBound = CType(dr.Item("ThresholdLowerExtreme"), Boolean)
        obj.UpperBound = CType(dr.Item("ThresholdUpperExtreme"), Boolean)
    End Sub
    Private Sub AddGaugeColumns(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("GaugeSize", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("GaugeDivider", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("GaugeDelay", System.Type.GetType("System.Double"))
        dts.Tables(nomeTabella).Columns.Add("GaugeMajor", System.Type.GetType("System.Double"))
    End Sub
    ''' <summary>
    ''' Gauges use a larger size range than LEDs even though they share LedOrGaugeSize: 130 to 500.
    ''' </summary>
    Private Sub ReadGauge(ByVal dr As DataRow, ByRef obj As CtrlWinClass)
        obj.LedOrGaugeSize = CType(dr.Item("GaugeSize"), Integer)
        ' A stored GaugeSize of 100 becomes 130, and 800 becomes 500.
        If obj.LedOrGaugeSize < 130 Then
            obj.LedOrGaugeSize = 130
        ElseIf obj.LedOrGaugeSize > 500 Then
            obj.LedOrGaugeSize = 500
        End If
        obj.GaugeRequestedDivider = CType(dr.Item("GaugeDivider"), Integer)
        ' The divider is limited to 0 through 10,000,000, so a negative value becomes 0.
        If obj.GaugeRequestedDivider < 0 Then
            obj.GaugeRequestedDivider = 0
        ElseIf obj.GaugeRequestedDivider > 10000000 Then '10 milioni
            obj.GaugeRequestedDivider = 10000000
        End If
        obj.GaugeDelay = CType(dr.Item("GaugeDelay"), Double)
        ' GaugeDelay is kept between 0.0 and 1.0: a stored 1.5 becomes 1.0 and -0.2 becomes 0.0.
        If obj.GaugeDelay < 0.0# Then
            obj.GaugeDelay = 0.0#
        ElseIf obj.GaugeDelay > 1.0# Then
            obj.GaugeDelay = 1.0#
        End If
        obj.GaugeMajor = CType(dr.Item("GaugeMajor"), Double)
        ' GaugeMajor gets the same 0 to 10,000,000 range as the divider.
        If obj.GaugeMajor < 0.0# Then
            obj.GaugeMajor = 0.0#
        ElseIf obj.GaugeMajor > 10000000.0# Then '10 milioni
            obj.GaugeMajor = 10000000.0#
        End If
    End Sub
    ''' <summary>
    ''' Slider columns hold the id, default and limit binary values, orientation and the map storage
    ''' options.
    ''' </summary>
    Private Sub AddSliderColumns(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("SliderID", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("DefaultBinaryValue", System.Type.GetType("System.Int64"))
        dts.Tables(nomeTabella).Columns.Add("SendDefaultValueWhenSliderIsDisabled", System.Type.GetType("System.Boolean"))
        dts.Tables(nomeTabella).Columns.Add("Orientation", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("StoreToCalibration1Enable", System.Type.GetType("System.Boolean"))
        dts.Tables(nomeTabella).Columns.Add("MapDescriptorName", System.Type.GetType("System.String"))
        dts.Tables(nomeTabella).Columns.Add("MapVisibility", System.Type.GetType("System.Boolean"))
        dts.Tables(nomeTabella).Columns.Add("BinaryMinimumValue", System.Type.GetType("System.Int64"))
        dts.Tables(nomeTabella).Columns.Add("BinaryMaximumValue", System.Type.GetType("System.Int64"))
    End Sub
    ''' <summary>
    ''' Reads the slider settings, replacing a zero id and dropping calibration storage when the map
    ''' is hidden.
    ''' </summary>
    Private Sub ReadSlider(ByVal dr As DataRow, ByRef obj As CtrlWinClass)
        obj.SliderID = CType(dr.Item("SliderID"), Short)
        ' An id of 0 is replaced with 7, so a row that never set SliderID still gets a non-zero
        ' id.
        If obj.SliderID = 0 Then
            obj.SliderID = 7
        End If
        obj.CustomDatoDefaultInBinario_positivo = CType(dr.Item("DefaultBinaryValue"), ULong)
        obj.CustomSpedDefaultSeDisab = BoolToInt01(CType(dr.Item("SendDefaultValueWhenSliderIsDisabled"), Boolean))
        obj.SliderOrientation = CType(dr.Item("Orientation"), Short)
        obj.StoreToCalibration1Enable = CType(dr.Item("StoreToCalibration1Enable"), Boolean)
        obj.StoreDescriptorName = CType(dr.Item("MapDescriptorName"), String)
        obj.StoreMapVisibility = CType(dr.Item("MapVisibility"), Boolean)
        ' This check runs after both storage fields are read, so a hidden map always ends with
        ' StoreToCalibration1Enable False, whatever the row said.
        If obj.StoreMapVisibility = False Then
            obj.StoreToCalibration1Enable = False
        End If
        obj.PotLimMaxBinario_positivo = CType(dr.Item("BinaryMaximumValue"), ULong)
        obj.PotLimMinBinario_positivo = CType(dr.Item("BinaryMinimumValue"), ULong)
    End Sub
    ''' <summary>
    ''' A single column for the text field's row grouping byte count.
    ''' </summary>
    Private Sub AddTextFieldColumns(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("RowGroupByteCount", System.Type.GetType("System.Int32"))
    End Sub
    ''' <summary>
    ''' Value colours are stored as integers, and the font as a string that GetFontByString parses.
    ''' </summary>
    Private Sub AddValueColorColumns(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("ValueForeColor", System.Type.GetType("System.Int32")) 'colore
        dts.Tables(nomeTabella).Columns.Add("ValueBackColor", System.Type.GetType("System.Int32")) 'colore
        dts.Tables(nomeTabella).Columns.Add("Font", System.Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' Reads the value colours and font; each colour passes through GetNETColorFromInt and back
    ''' through GetIntColorFromNET.
    ''' </summary>
    Private Sub ReadValueColors(ByVal dr As DataRow, ByRef obj As CtrlWinClass)
        obj.CustomValueForecolor = CType(dr.Item("ValueForeColor"), Integer)
        ' After this round trip the field holds the integer as that pair of helpers re-encodes it,
        ' not the raw stored number.
        Dim myColor As Color = GetNETColorFromInt(obj.CustomValueForecolor)
        obj.CustomValueForecolor = GetIntColorFromNET(myColor)

        obj.CustomValueBackcolor = CType(dr.Item("ValueBackColor"), Integer)
        myColor = GetNETColorFromInt(obj.CustomValueBackcolor)
        obj.CustomValueBackcolor = GetIntColorFromNET(myColor)

        ' A new Font is built from the parsed font's properties, so obj.Fonte is its own instance,
        ' separate from the object GetFontByString returned.
        Dim baseFont As Font = GetFontByString(CType(dr.Item("Font"), String))
        obj.Fonte = New Font(baseFont.FontFamily, baseFont.Size, baseFont.Style, baseFont.Unit, baseFont.GdiCharSet, baseFont.GdiVerticalFont)

    End Sub
    ''' <summary>
    ''' Title colours, stored as integers like the value colours.
    ''' </summary>
    Private Sub AddTitleColorColumns(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("TitleForeColor", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("TitleBackColor", System.Type.GetType("System.Int32"))
    End Sub
    ''' <summary>
    ''' Applies the same colour round trip as ReadValueColors to the title fore and back colours.
    ''' </summary>
    Private Sub ReadTitleColors(ByVal dr As DataRow, ByRef obj As CtrlWinClass)
        obj.CustomTitleForeColor = CType(dr.Item("TitleForeColor"), Integer)
        Dim myColor As Color = GetNETColorFromInt(obj.CustomTitleForeColor)
        obj.CustomTitleForeColor = GetIntColorFromNET(myColor)

        obj.CustomTitleBackColor = CType(dr.Item("TitleBackColor"), Integer)
        myColor = GetNETColorFromInt(obj.CustomTitleBackColor)
        obj.CustomTitleBackColor = GetIntColorFromNET(myColor)
    End Sub
    ''' <summary>
    ''' Title and unit positions plus the widths of the title, unit and value text.
    ''' </summary>
    Private Sub AddTextColumns(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("TitlePosition", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("UnitPosition", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("TitleWidth", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("UnitWidth", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("ValueWidth", System.Type.GetType("System.Int32"))
    End Sub
    ''' <summary>
    ''' Positions are copied unchanged, while the three widths are scaled to pixels.
    ''' </summary>
    Private Sub ReadTextWidths(ByVal dr As DataRow, ByRef obj As CtrlWinClass)
        obj.CustomTitlePosition = CType(dr.Item("TitlePosition"), Short)
        obj.CustomAuxiliaryTextPosition = CType(dr.Item("UnitPosition"), Short)
        ' Only the X factor is applied, because all three values are horizontal widths.
        obj.LarghezzaTesto1 = CType(dr.Item("TitleWidth"), Integer) * AppConfig.MainForm.cFILTROX_TO_PIXEL
        obj.LarghezzaTesto2 = CType(dr.Item("UnitWidth"), Integer) * AppConfig.MainForm.cFILTROX_TO_PIXEL
        obj.LarghezzaTestoV = CType(dr.Item("ValueWidth"), Integer) * AppConfig.MainForm.cFILTROX_TO_PIXEL

    End Sub

    ''' <summary>
    ''' Descriptor columns tie the control to a calibration number, category and offset from the
    ''' calibration start address.
    ''' </summary>
    Private Sub AddDescriptorColumns(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("Descriptor", System.Type.GetType("System.String"))
        dts.Tables(nomeTabella).Columns.Add("CalibrationNumber", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("Category", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("OffsetFromCalibrationStartAddress", System.Type.GetType("System.Int32"))
    End Sub

    ''' <summary>
    ''' Columns for the 2D chart type and its single-curve flag.
    ''' </summary>
    Private Sub AddTwoDChartColumns(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("TwoDChartType", System.Type.GetType("System.Int32"))
        dts.Tables(nomeTabella).Columns.Add("TwoDChartSingleCurve", System.Type.GetType("System.Boolean"))
    End Sub

    ''' <summary>
    ''' Columns for 3D chart visibility and its rotation and elevation angles.
    ''' </summary>
    Private Sub AddThreeDChartColumns(ByVal dts As System.Data.DataSet, ByVal nomeTabella As String)
        dts.Tables(nomeTabella).Columns.Add("ThreeDChartIsVisible", System.Type.GetType("System.Boolean"))
        dts.Tables(nomeTabella).Columns.Add("ThreeDChartRotation", System.Type.GetType("System.Double"))
        dts.Tables(nomeTabella).Columns.Add("ThreeDChartElevation", System.Type.GetType("System.Double"))
    End Sub
#End Region
    '------------------------------------------------------------------------------------------------------------------------------
#Region "MultiSaveJpeg"
    ''' <summary>
    ''' The name is passed without an extension, and ".jpeg" is appended for both the delete and the
    ''' save.
    ''' </summary>
    Private Sub SaveBitmapAsJpeg(ByVal TheBitmap As System.Drawing.Bitmap, ByVal nome_file_senza_estensione As String)
        ' Nothing is written unless JpegExportFlag equals 1, so with any other value the call does
        ' nothing.
        If JpegExportFlag = 1 Then
            Try
                ' Deleting an existing file first means a new capture replaces the old one.
                If IO.File.Exists(nome_file_senza_estensione & ".jpeg") Then
                    IO.File.Delete(nome_file_senza_estensione & ".jpeg")
                End If
                TheBitmap.Save(nome_file_senza_estensione & ".jpeg", System.Drawing.Imaging.ImageFormat.Jpeg)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub
#End Region
    '------------------------------------------------------------------------------------------------------------------------------
#Region "CopiaForm"
    ''' <summary>
    ''' TheBmpHandle is a device context handle; CaptureControlBitmap passes one taken from
    ''' Graphics.GetHdc.
    ''' </summary>
    Public Sub PrintWindowToDc(ByRef MyHandle As IntPtr, ByRef TheBmpHandle As IntPtr)
        Dim hPrnt As Int32
        Dim prevState As Int32

        ' Window updates are locked on the desktop window during the capture and unlocked with 0
        ' at the end; nothing in between throws back to here to skip the unlock.
        LockWindowUpdate(GetDesktopWindow)
        hPrnt = GetParent(MyHandle)
        ' ShowWindow is called on the parent only when IsWindowVisible returned 0, and prevState
        ' remembers this so the second ShowWindow call runs in exactly that case.
        If hPrnt Then
            prevState = IsWindowVisible(hPrnt)
            If prevState = 0 Then
                ShowWindow(hPrnt, 5)
            End If
        End If

        ' The message goes to the window itself with the DC handle as an argument, so the window's
        ' rendering lands in the bitmap behind that DC.
        SuperSendMessage(MyHandle, 791, CInt(TheBmpHandle), 54)

        ' Restores the parent's earlier show state, but only when the first ShowWindow call was
        ' made.
        If hPrnt > 0 Then
            If prevState = 0 Then
                ShowWindow(hPrnt, 0)
            End If
        End If
        LockWindowUpdate(0)
    End Sub
    ''' <summary>
    ''' Returns False with the control unchanged when the image or the control has a zero width or
    ''' height; otherwise the control gets a gridded copy of the image and True is returned.
    ''' </summary>
    Public Function TileImageAsBackground(ByVal mycontrol As Control, ByVal TheImage As Image) As Boolean
        Dim TheReducedImage As Image
        Dim ImageReducedWidth As Integer
        Dim ImageReducedHeight As Integer
        Dim ControlWidth As Integer
        Dim ControlHeight As Integer
        Dim ResizeFactor_X As Double
        Dim ResizeFactor_Y As Double


        ' Work is done on a clone so the caller's image is never drawn on or disposed here.
        TheReducedImage = CType(TheImage.Clone, Image)

        ImageReducedWidth = TheReducedImage.Width
        ImageReducedHeight = TheReducedImage.Height

        ' Both early exits dispose the clone, because nothing else refers to it yet.
        If ImageReducedWidth = 0 Or ImageReducedHeight = 0 Then
            TheReducedImage.Dispose()
            Return False
        End If

        ControlWidth = mycontrol.Width
        ControlHeight = mycontrol.Height

        If ControlWidth = 0 Or ControlHeight = 0 Then
            TheReducedImage.Dispose()
            Return False
        End If

        ' _scalingPictureBox is module state shared with DrawMosaicCells; it is sized to the
        ' image, not to the control.
        _scalingPictureBox = New PictureBox
        _scalingPictureBox.Width = TheReducedImage.Width
        _scalingPictureBox.Height = TheReducedImage.Height
        _scalingPictureBox.Image = TheReducedImage
        _scalingPictureBox.Refresh()

        ' The factors compare image size to control size: a 400 px wide image on a 200 px control
        ' gives ResizeFactor_X 2.0.
        ResizeFactor_X = CDbl(TheReducedImage.Width) / CDbl(mycontrol.Width)
        ResizeFactor_Y = CDbl(TheReducedImage.Height) / CDbl(mycontrol.Height)

        ' Order matters: BuildMosaicCells fills _gridCells, which DrawMosaicCells then reads.
        BuildMosaicCells(_scalingPictureBox, ResizeFactor_X, ResizeFactor_Y)
        DrawMosaicCells(_scalingPictureBox)
        ' Disposing the clone is possible here because DrawMosaicCells has already replaced the
        ' picture box image with a new bitmap.
        TheReducedImage.Dispose()
        ' The control gets its own clone, so the background stays independent of the picture box
        ' image.
        mycontrol.BackgroundImage = CType(_scalingPictureBox.Image.Clone, Image)
        Return True
    End Function
    ''' <summary>
    ''' Fills the module array _gridCells with black cells laid out on a grid, one column of cells
    ''' at a time.
    ''' </summary>
    Private Sub BuildMosaicCells(ByVal pic As Control, ByVal distance_x As Double, ByVal distance_y As Double)
        Dim newfiltro_x As Double
        Dim newfiltro_y As Double
        Dim quan_x As Integer
        Dim quan_y As Integer
        Dim ix As Integer
        Dim cont As Integer

        ' Cell spacing is 8 units scaled by the factor; with factor 2.0 the cells are 16 px apart.
        newfiltro_x = 8 * distance_x
        newfiltro_y = 8 * distance_y

        ' Because pic is as wide as the image, the count comes to about ControlWidth / 8: a 400 px
        ' image on a 200 px control gives 400 / 16 = 25 columns.
        quan_x = CInt(pic.Width / newfiltro_x)
        quan_y = CInt(pic.Height / newfiltro_y)
        cont = 0

        ' If either count rounds to 0 (control narrower than about 4 px), the array is sized with
        ' upper bound -1, it has no elements, and the loops below do not run.
        ReDim _gridCells(quan_x * quan_y - 1)

        For ix = 0 To quan_x - 1
            Dim iy As Integer
            For iy = 0 To quan_y - 1
                ' Cells are filled column by column, so index cont = ix * quan_y + iy.
                _gridCells(cont) = New AppData.ApplicationState.GridCell
                _gridCells(cont).PosX = CInt(ix * newfiltro_x)
                _gridCells(cont).PosY = CInt(iy * newfiltro_y)
                _gridCells(cont).BorderPen = Pens.Black
                _gridCells(cont).FillBrush = Brushes.Black
                cont += 1
            Next
        Next
    End Sub
    ''' <summary>
    ''' _gridCells must already be filled by BuildMosaicCells; each cell is drawn onto a copy of the
    ''' picture box image, and the copy becomes the new Image.
    ''' </summary>
    Public Sub DrawMosaicCells(ByVal thepictureBox1 As PictureBox)

        Dim myoggetto As AppData.ApplicationState.GridCell
        Dim originaleImg As Image
        Dim TheBitmap As Bitmap
        Dim myg As Graphics


        originaleImg = thepictureBox1.Image
        ' New Bitmap(originaleImg) makes a separate bitmap, so the original image is not drawn on.
        TheBitmap = New Bitmap(originaleImg)

        myg = Graphics.FromImage(TheBitmap)

        Dim ix As Integer
        ' UBound covers every cell; when the array is empty it returns -1 and nothing is drawn.
        For ix = 0 To UBound(_gridCells)
            myoggetto = _gridCells(ix)
            myoggetto.Draw(myg, False)
        Next
        ' The Graphics is disposed before the bitmap is handed to the picture box.
        myg.Dispose()

        thepictureBox1.Image = CType(TheBitmap, Image)
    End Sub

    ''' <summary>
    ''' Captures the control at full size and returns a copy scaled so its longer side is at most
    ''' Higharrayimmagini, keeping the aspect ratio; the caller owns the returned bitmap.
    ''' </summary>
    Public Function CaptureControlBitmap(ByVal mycontrol As Control, ByRef TheBitmap As Bitmap, ByVal Higharrayimmagini As Integer) As Boolean
        Dim n_width2 As Integer
        Dim n_height2 As Integer
        Dim width As Integer
        Dim height As Integer

        ' The Graphics is created and disposed at once, only so the control is touched before its
        ' size and Handle are read.
        mycontrol.CreateGraphics().Dispose()

        width = mycontrol.Width
        height = mycontrol.Height

        ' A zero width or height returns False before any bitmap is allocated, and TheBitmap is
        ' left as it was.
        If width = 0 Or height = 0 Then
            Return False
        End If

        ' The longer side is capped; when width equals height the else branch caps the height.
        If width > height Then
            If width > Higharrayimmagini Then
                n_width2 = Higharrayimmagini
            Else
                n_width2 = width
            End If
            ' Example: 800 x 600 with a limit of 400 gives width 400 and height 400 * 0.75 = 300;
            ' 300 x 600 with the same limit gives height 400 and width 200.
            n_height2 = CInt(n_width2 * (CDbl(height) / CDbl(width)))
        Else
            If height > Higharrayimmagini Then
                n_height2 = Higharrayimmagini
            Else
                n_height2 = height
            End If
            n_width2 = CInt(n_height2 * (CDbl(width) / CDbl(height)))
        End If

        ' The full-size bitmap holds the raw capture and is disposed once the scaled copy is made.
        Dim originaleImg As New System.Drawing.Bitmap(width, height)

        Dim myoriginaleG As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(originaleImg)
        ' The HDC from GetHdc is what PrintWindowToDc renders into; the Graphics cannot be used
        ' until ReleaseHdc is called.
        Dim originaleG As System.IntPtr = myoriginaleG.GetHdc()

        PrintWindowToDc(mycontrol.Handle, originaleG)

        TheBitmap = New System.Drawing.Bitmap(n_width2, n_height2)
        Dim apppG As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(TheBitmap)
        Dim appG As System.IntPtr = apppG.GetHdc()
        ' StretchBlt copies the whole source rectangle into the smaller target rectangle, which
        ' does the resizing.
        StretchBlt(appG, 0, 0, n_width2, n_height2, originaleG, 0, 0, width, height, &HCC0020)

        ' Both HDCs are released before their Graphics objects are disposed, as GDI+ requires.
        apppG.ReleaseHdc(appG)
        myoriginaleG.ReleaseHdc(originaleG)
        apppG.Dispose()
        myoriginaleG.Dispose()
        originaleImg.Dispose()

        Return True
    End Function
    ''' <summary>
    ''' Works the same way as CaptureControlBitmap, with Highbarrayimmagini as the limit on the
    ''' longer side.
    ''' </summary>
    Public Function CaptureControlBitmapAlt(ByVal mycontrol As Control, ByRef TheBitmap As Bitmap, ByVal Highbarrayimmagini As Integer) As Boolean
        Dim n_width2 As Integer
        Dim n_height2 As Integer
        Dim width As Integer
        Dim height As Integer

        mycontrol.CreateGraphics().Dispose()

        width = mycontrol.Width
        height = mycontrol.Height

        ' A zero-sized control returns False at once and leaves TheBitmap unchanged.
        If width = 0 Or height = 0 Then
            Return False
        End If

        ' Same branch rule: the longer side is capped, and a square control takes the height
        ' branch.
        If width > height Then
            If width > Highbarrayimmagini Then
                n_width2 = Highbarrayimmagini
            Else
                n_width2 = width
            End If
            n_height2 = CInt(n_width2 * (CDbl(height) / CDbl(width)))
        Else
            If height > Highbarrayimmagini Then
                n_height2 = Highbarrayimmagini
            Else
                n_height2 = height
            End If
            n_width2 = CInt(n_height2 * (CDbl(width) / CDbl(height)))
        End If

        Dim originaleImg As New System.Drawing.Bitmap(width, height)

        Dim myoriginaleG As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(originaleImg)
        ' The capture is rendered through this HDC, which is released only after the stretch
        ' below.
        Dim originaleG As System.IntPtr = myoriginaleG.GetHdc()

        PrintWindowToDc(mycontrol.Handle, originaleG)

        TheBitmap = New System.Drawing.Bitmap(n_width2, n_height2)
        Dim apppG As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(TheBitmap)
        Dim appG As System.IntPtr = apppG.GetHdc()
        ' The full-size capture is shrunk into TheBitmap, which the caller must dispose.
        StretchBlt(appG, 0, 0, n_width2, n_height2, originaleG, 0, 0, width, height, &HCC0020)

        apppG.ReleaseHdc(appG)
        myoriginaleG.ReleaseHdc(originaleG)
        apppG.Dispose()
        myoriginaleG.Dispose()
        originaleImg.Dispose()

        Return True
    End Function

#End Region
    '------------------------------------------------------------------------------------------------------------------------------
    Public Sub ResetDatabasePassword(ByVal FileName As String, ByVal nuova_parola_dentro_file_dati As String)
        ' Opens the data file and sets a new stored password on it through the DorroLio
        ' connection.
        Dim Db_Connection As DorroLio.EFITBaseNET
        Dim [ReadOnly] As Boolean
        Dim passwd As String = ""


        Db_Connection = New DorroLio.EFITBaseNET
        Try
            ' ReadOnly and passwd are the local variables, passed as they stand into EFIDbOpen.
            EFIDbOpen(Db_Connection, FileName, [ReadOnly], passwd, False, False)
            ' The new password is set right after opening, using the same passwd that was passed
            ' to EFIDbOpen.
            Db_Connection.EFIDtbSetNewParola(passwd, nuova_parola_dentro_file_dati)
        Finally
            Db_Connection.Dispose()
        End Try
    End Sub

End Module
End Namespace
