' Saves one device-workspace window to an XML file built from an in-memory DataSet, and can
' replace that file with an encrypted copy of its text. The steps run in a fixed order. First it
' compares the requested encryption and the window's logging flag with the flags read from the
' existing file. Then it describes the window in Version and Main tables and creates the control
' tables for the window's mode through the column helper methods. Finally it walks the shared
' control list and turns each matching control into a row of the table for its type. Window bounds
' come from ApplicationState.DisplayWindows, window settings from
' ApplicationState.LastCreatedDisplay and controls from ApplicationState.WindowControls, all
' picked by the same window index. Column names written in the row loops must match those the
' helpers and the direct column adds create, because a DataRow throws on a column name it does not
' hold.
Imports CalneZa.ECTConst
Imports MelriZa.DisplayFormStateClass.DISPLAYFORMMODE
Imports MelriZa
Imports CalneZa
Imports System.Xml
Imports System.IO
Imports TalvaLor, DorroLio
Imports System.Math
Imports AppData
Imports AppConfig



Namespace App.DeviceWorkspace
Partial Module CalibrationWindowLoader
    ''' <summary>
    ''' Builds a DataSet named DataWindow with a Version table, a Main table for the window itself,
    ''' and one table per control kind, then writes it to XML and encrypts it when asked. Display
    ''' and strip-chart modes save text, value, memory, LED, gauge and slider controls. Calibration
    ''' mode saves calibration values, curves and maps.
    ''' </summary>
    Private Sub SaveWindowLayout(ByVal windowIndex As Integer, ByVal fileName As String, ByVal encrypt As Boolean, ByRef flagsMatch As Boolean)
        ' Holds the current control's type in the display branch, so the table choice, the range
        ' step and the per-type fill all test the same value. The calibration branch reads
        ' loc_ctrl.tipo directly instead.
        Dim ctrlType As Short
        ' Key for the final encryption step. It is read nowhere else in the method.
        Dim cipherKey As String
        ' Counts the controls saved so far in the current branch and feeds the wait form's
        ' progress value, one step per saved control.
        Dim progressCount As Integer
        ' Starts as the caller's file name, but it is replaced before its first use by the same
        ' name with an .XML extension.
        Dim xml_path As String = fileName
        ' Holds the whole file in memory. Nothing is written to disk until WriteXml runs, after
        ' every table and row exists.
        Dim o_xml As DataSet
        ' Reused for the single Main row and then for each control's row. Each new assignment
        ' replaces the previous row object, which by then has already been added to its table or
        ' left out.
        Dim loc_DataRow As DataRow
        ' Reused for each strip-chart column so that its default can be set before the column
        ' joins the Main table.
        Dim loc_DataColumn As DataColumn

        ' The same flag also drives the flag comparison below, the clearing of slider store
        ' settings in the display loop, and the final encryption of the written file.
        If encrypt Then
            ' Takes the first 100 bytes of cooler() as ASCII, and GetString throws if fewer than
            ' 100 bytes come back. The key is built only when encrypting; otherwise it stays empty
            ' and the encryption step below never runs.
            cipherKey = PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(cooler(), 0, 100))
        Else
            cipherKey = ""
        End If

        ' Both start as False, the Boolean default, and keep that value wherever TryReadFlags does
        ' not assign them.
        Dim lcrc As Boolean
        Dim tcrc As Boolean
        ' Reads the flags stored in the existing file. flagsMatch is only ever cleared here and
        ' never set to True, so the caller must set it to True before the call for the result to
        ' mean anything.
        TryReadFlags(fileName, lcrc, tcrc)
        ' There is a mismatch when the encryption choice differs from the stored flag, or when the
        ' window's LogEnable differs from the other stored flag. The save goes ahead in either
        ' case.
        If encrypt <> lcrc Or
            ApplicationState.LastCreatedDisplay(windowIndex).LogEnable <> tcrc Then
            ' Because flagsMatch is ByRef, this False reaches the caller even though the method
            ' carries on. Or, unlike OrElse, evaluates both comparisons every time, so
            ' LastCreatedDisplay(windowIndex) is read even when the encryption flags already
            ' differ.
            flagsMatch = False
        End If

        ' Only the extension changes and the folder stays the same, so panel.win becomes
        ' panel.XML. A name with no folder gives an empty directory, and Combine then returns just
        ' the new name. The flags above were read from fileName itself, not from this path.
        xml_path = Path.Combine(Path.GetDirectoryName(fileName), Path.GetFileNameWithoutExtension(fileName) & ".XML")
        ' New format, Save the Windows Data with a DataSet:
        o_xml = New DataSet
        ' WriteXml uses this name as the root element, so a reader of the file finds DataWindow at
        ' the top.
        o_xml.DataSetName = "DataWindow"
        '
        '... VERSION_INFORMATION ...
        '
        o_xml.Tables.Add(New DataTable("Version"))
        ' The four Version columns come from a shared field helper called with the same arguments
        ' except the name. The table then gets exactly one row.
        o_xml.Tables("Version").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Major", 4, Nothing))
        o_xml.Tables("Version").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Minor", 4, Nothing))
        o_xml.Tables("Version").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Build", 4, Nothing))
        o_xml.Tables("Version").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Revision", 4, Nothing))
        '
        o_xml.Tables("Version").Rows.Add()
        '
        o_xml.Tables("Version").Rows(0).Item("Major") = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Major
        o_xml.Tables("Version").Rows(0).Item("Minor") = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Minor
        o_xml.Tables("Version").Rows(0).Item("Build") = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Build
        o_xml.Tables("Version").Rows(0).Item("Revision") = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Revision
        '
        '... WINDOW_INFORMATION ...
        '
        o_xml.Tables.Add(New DataTable("Main"))
        '
        o_xml.Tables("Main").Columns.Add(New DataColumn("WindowState", Type.GetType("System.Int32")))
        '
        o_xml.Tables("Main").Columns.Add(New DataColumn("Top", Type.GetType("System.Int32")))
        o_xml.Tables("Main").Columns.Add(New DataColumn("Left", Type.GetType("System.Int32")))
        o_xml.Tables("Main").Columns.Add(New DataColumn("Width", Type.GetType("System.Int32")))
        o_xml.Tables("Main").Columns.Add(New DataColumn("Height", Type.GetType("System.Int32")))
        ' Holds the same LogEnable value that was compared with the stored flag at the start.
        o_xml.Tables("Main").Columns.Add(New DataColumn("Loggable", Type.GetType("System.Boolean")))
        ' The strip-chart columns exist only in the two display modes. Their defaults fill any
        ' cell not set below. StripChartDisplayMode is never assigned in this method, so it is
        ' always saved as 1.
        Select Case ApplicationState.LastCreatedDisplay(windowIndex).Sottomodalita_comunicazione
            ' Any other mode, calibration included, leaves these five columns out of the Main
            ' table.
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY,
                 DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART
                loc_DataColumn = New DataColumn("StripChartVisible", Type.GetType("System.Boolean"))
                loc_DataColumn.DefaultValue = False
                o_xml.Tables("Main").Columns.Add(loc_DataColumn)
                loc_DataColumn = New DataColumn("StripChartDisplayMode", Type.GetType("System.Int32"))
                loc_DataColumn.DefaultValue = 1
                o_xml.Tables("Main").Columns.Add(loc_DataColumn)
                loc_DataColumn = New DataColumn("StripChartSingleTrack", Type.GetType("System.Boolean"))
                loc_DataColumn.DefaultValue = True
                o_xml.Tables("Main").Columns.Add(loc_DataColumn)
                loc_DataColumn = New DataColumn("StripChartSecondsInterval", Type.GetType("System.Double"))
                loc_DataColumn.DefaultValue = 8
                o_xml.Tables("Main").Columns.Add(loc_DataColumn)
                loc_DataColumn = New DataColumn("StripChartLegendDockMode", Type.GetType("System.Int32"))
                ' The dock-mode value is stored as its integer in an Int32 column.
                loc_DataColumn.DefaultValue = CType(5, Nevron.Chart.PanelDockMode)
                o_xml.Tables("Main").Columns.Add(loc_DataColumn)
        End Select

        ' Added after the optional strip-chart columns, so its position in Main depends on the
        ' mode. It is present and written in every mode.
        o_xml.Tables("Main").Columns.Add(New DataColumn("SmoothingLevel", Type.GetType("System.Int32")))
        '
        loc_DataRow = o_xml.Tables("Main").NewRow
        '
        loc_DataRow.Item("Top") = CStr(ApplicationState.DisplayWindows(windowIndex).GetTop())
        loc_DataRow.Item("Left") = CStr(ApplicationState.DisplayWindows(windowIndex).GetLeft())
        loc_DataRow.Item("Width") = CStr(ApplicationState.DisplayWindows(windowIndex).GetWidth())
        loc_DataRow.Item("Height") = CStr(ApplicationState.DisplayWindows(windowIndex).GetHeight())
        loc_DataRow.Item("Loggable") = ApplicationState.LastCreatedDisplay(windowIndex).LogEnable
        ' Gets the same constant on every save rather than a value read from the window.
        loc_DataRow.Item("WindowState") = FileAttribute.Normal
        Select Case ApplicationState.LastCreatedDisplay(windowIndex).Sottomodalita_comunicazione
            ' Calibration mode has no strip-chart columns, so there is nothing to set here.
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY,
                 DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART
                ' The visibility cell is written in both display modes, before the cells that only
                ' strip-chart mode sets.
                loc_DataRow.Item("StripChartVisible") = ApplicationState.LastCreatedDisplay(windowIndex).Sottomodalita_comunicazione
                ' Only strip-chart mode writes these three cells. In plain display mode they keep
                ' the column defaults True, 8 and 5.
                If ApplicationState.LastCreatedDisplay(windowIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
                    ' True only when the track count is exactly 1. A count of 3 saves False.
                    loc_DataRow.Item("StripChartSingleTrack") = ApplicationState.LastCreatedDisplay(windowIndex).Multiple_Track_Count = 1
                    ' Stored in the Double column as the window holds it, with no scaling.
                    loc_DataRow.Item("StripChartSecondsInterval") = ApplicationState.LastCreatedDisplay(windowIndex).ChartSecondInterval
                    loc_DataRow.Item("StripChartLegendDockMode") = ApplicationState.LastCreatedDisplay(windowIndex).ChartLegendDockMode
                End If
        End Select
        ' Written in every mode, after the mode-specific cells.
        loc_DataRow.Item("SmoothingLevel") = ApplicationState.LastCreatedDisplay(windowIndex).SmoothingLevel
        '
        o_xml.Tables("Main").Rows.Add(loc_DataRow)
        '
        '... CONTROLS_INFORMATION ...
        '
        Select Case ApplicationState.LastCreatedDisplay(windowIndex).Sottomodalita_comunicazione
            ' Display and strip-chart windows share one set of tables and one control loop. Only
            ' the Main columns above differ between the two modes.
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY,
                 DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART

                ' Used first as the name of each table being built, and later, inside the loop, as
                ' the table chosen for each control.
                Dim nametable As String = ""
                '...TEXT ID=0x1
                nametable = "Texts"

                ' Tables are written in the order they are added, so this order fixes the table
                ' order in the file.
                o_xml.Tables.Add(New DataTable(nametable))

                ' Each helper receives the DataSet and the table name, so the table must already
                ' be added when the helper runs. Texts gets only placement and value-color
                ' columns, matching the few cells the text case writes.
                AddPlacementColumns(o_xml, nametable)
                AddValueColorColumns(o_xml, nametable)

                ' Texts skips the custom-text helper, so this column is added by hand. Without it,
                ' the generic CustomTitle assignment would throw for text controls.
                o_xml.Tables(nametable).Columns.Add("CustomTitle", Type.GetType("System.String"))
                '...VALUE ID=0x2
                nametable = "Values"

                ' Values carries the widest set of column groups, because its case in the loop
                ' writes colors, font, title layout, alignment, scaling, command and strip-chart
                ' cells.
                o_xml.Tables.Add(New DataTable(nametable))

                AddPlacementColumns(o_xml, nametable)
                AddDeviceColumns(o_xml, nametable)
                AddAlignToDbColumn(o_xml, nametable)
                AddCustomTextColumns(o_xml, nametable)
                ' Command and strip-chart groups appear only on Values and MemoryAddresses, the
                ' two cases that write CommandEnable and the StripChart cells.
                AddCommandColumns(o_xml, nametable)
                AddStripChartColumns(o_xml, nametable)
                AddValueColorColumns(o_xml, nametable)
                AddTitleColorColumns(o_xml, nametable)
                AddTextLayoutColumns(o_xml, nametable)


                ' Same groups as Values except the alignment column, since the memory-address case
                ' writes no AlignToDB.
                nametable = "MemoryAddresses"
                o_xml.Tables.Add(New DataTable(nametable))
                AddPlacementColumns(o_xml, nametable)
                AddDeviceColumns(o_xml, nametable)
                AddCustomTextColumns(o_xml, nametable)
                AddCommandColumns(o_xml, nametable)
                AddStripChartColumns(o_xml, nametable)
                AddValueColorColumns(o_xml, nametable)
                AddTitleColorColumns(o_xml, nametable)
                AddTextLayoutColumns(o_xml, nametable)

                ' Memory views take no custom-text, command or strip-chart groups. CustomTitle is
                ' added by hand for the generic step, and their own group goes last.
                nametable = "MemoryViews"
                o_xml.Tables.Add(New DataTable(nametable))
                AddPlacementColumns(o_xml, nametable)
                AddDeviceColumns(o_xml, nametable)
                o_xml.Tables(nametable).Columns.Add("CustomTitle", Type.GetType("System.String"))
                AddValueColorColumns(o_xml, nametable)
                AddTitleColorColumns(o_xml, nametable)
                AddMemoryViewColumns(o_xml, nametable)

                ' LEDs share placement, device, alignment and custom-text groups with gauges and
                ' sliders, then add one group of their own. No color columns are added, and the
                ' LED case writes no colors or font.
                nametable = "Leds"
                o_xml.Tables.Add(New DataTable(nametable))
                AddPlacementColumns(o_xml, nametable)
                AddDeviceColumns(o_xml, nametable)
                AddAlignToDbColumn(o_xml, nametable)
                AddCustomTextColumns(o_xml, nametable)

                AddLedColumns(o_xml, nametable)

                ' Built the same way as Leds, with the gauge group in place of the LED group,
                ' matching a gauge case that also writes no colors.
                nametable = "Gauges"
                o_xml.Tables.Add(New DataTable(nametable))
                AddPlacementColumns(o_xml, nametable)
                AddDeviceColumns(o_xml, nametable)
                AddAlignToDbColumn(o_xml, nametable)
                AddCustomTextColumns(o_xml, nametable)

                AddGaugeColumns(o_xml, nametable)

                ' Sliders add value and title color groups after their own group, because the
                ' slider case writes the font and both color pairs.
                nametable = "Sliders"
                o_xml.Tables.Add(New DataTable(nametable))
                AddPlacementColumns(o_xml, nametable)
                AddDeviceColumns(o_xml, nametable)
                AddAlignToDbColumn(o_xml, nametable)
                AddCustomTextColumns(o_xml, nametable)

                AddSliderColumns(o_xml, nametable)
                AddValueColorColumns(o_xml, nametable)
                AddTitleColorColumns(o_xml, nametable)


                ' Restarts the count for this save before the loop begins.
                progressCount = 0
                ' Only updatable controls that belong to this window are saved, and only those
                ' advance the progress count.
                For Each loc_ctrl As CtrlWinClass In ApplicationState.WindowControls
                    If loc_ctrl.windowindex = windowIndex Then
                        If loc_ctrl.CtrlAggiornabile Then
                            progressCount = progressCount + 1
                            ' The progress value counts saved controls from 1 upward and restarts
                            ' at 0 on each save.
                            MainForm.WaitForm.pazienza.Value = progressCount
                            ' Read once per control. The three Select blocks below all test this
                            ' copy.
                            ctrlType = loc_ctrl.tipo

                            ' nametable is reset for each control. A type not listed below leaves
                            ' it empty. The Tables indexer returns Nothing for a name it does not
                            ' hold, so NewRow then fails.
                            nametable = ""
                            ' These names must match the tables created above, so renaming a table
                            ' means changing both places.
                            Select Case ctrlType
                                ' Each case pairs a control type with one of the seven tables
                                ' created above.
                                Case CalneZa.ECTConst.Informations.INFO_TEXT
                                    nametable = "Texts"
                                Case CalneZa.ECTConst.Informations.INFO_VALUE
                                    nametable = "Values"
                                Case CalneZa.ECTConst.Informations.INFO_MEMORY_ADDRESS
                                    nametable = "MemoryAddresses"
                                Case CalneZa.ECTConst.Informations.INFO_LED
                                    nametable = "Leds"
                                Case CalneZa.ECTConst.Informations.INFO_GAUGE_CIRCULAR
                                    nametable = "Gauges"
                                Case CalneZa.ECTConst.Informations.INFO_SLIDER
                                    nametable = "Sliders"
                                Case CalneZa.ECTConst.Informations.INFO_MEMORY_mdV
                                    nametable = "MemoryViews"
                            End Select

                            '
                            ' GENERIC:
                            '
                            loc_DataRow = o_xml.Tables(nametable).NewRow
                            '
                            loc_DataRow.Item("Order") = loc_ctrl.OrdineScritturaPerLogStoreEChart
                            ' Positions are divided by the form scale factor and rounded by CInt,
                            ' which rounds .5 to even. For example, posx 150 with ScaleX 1.5 is
                            ' saved as 100.
                            loc_DataRow.Item("LocationX") = CInt(loc_ctrl.posx / MainForm.ScaleX)
                            ' Vertical positions use ScaleY in the same way, so posy 75 with
                            ' ScaleY 1.25 is saved as 60.
                            loc_DataRow.Item("LocationY") = CInt(loc_ctrl.posy / MainForm.ScaleY)
                            ' CustomTitle, Order, LocationX and LocationY are written for every
                            ' control type. Each display table created above must therefore hold
                            ' these columns, or the assignment throws. Texts and MemoryViews add
                            ' CustomTitle directly.
                            loc_DataRow.Item("CustomTitle") = loc_ctrl.CustomTitle


                            ' Text and memory-view controls carry no alert ranges. Every other
                            ' type writes its three range strings.
                            Select Case ctrlType
                                Case CalneZa.ECTConst.Informations.INFO_TEXT,
                                     CalneZa.ECTConst.Informations.INFO_MEMORY_mdV
                                Case Else
                                    '
                                    'colori della src dati
                                    Dim red_alert_ranges As String = ""
                                    ' Each string starts empty, so any string that
                                    ' GetRangeValuesStrings leaves unassigned is saved as an empty
                                    ' string rather than DBNull.
                                    Dim yellow_alert_ranges As String = ""
                                    Dim ok_ranges As String = ""
                                    loc_ctrl.GetRangeValuesStrings(red_alert_ranges,
                                                                   yellow_alert_ranges,
                                                                   ok_ranges)
                                    ' Every table that receives these five control types must hold
                                    ' the three range columns, or the assignment throws.
                                    loc_DataRow.Item("RedAlertRanges") = red_alert_ranges
                                    loc_DataRow.Item("YellowAlertRanges") = yellow_alert_ranges
                                    loc_DataRow.Item("OkRanges") = ok_ranges
                            End Select

                            Select Case ctrlType
                                ' Beyond the generic cells, the text case writes only the value
                                ' colors and the font, then adds its row.
                                Case CalneZa.ECTConst.Informations.INFO_TEXT
                                    '
                                    'colori DEL DISPLAY
                                    Dim value_back_color As String = ""
                                    Dim value_fore_color As String = ""
                                    Dim unused_color As String = ""
                                    loc_ctrl.DbMis_set(value_back_color,
                                                       value_fore_color,
                                                       unused_color)
                                    ' The text colors saved here come from the control's
                                    ' CustomValue properties.
                                    loc_DataRow.Item("ValueForeColor") = loc_ctrl.CustomValueForecolor
                                    loc_DataRow.Item("ValueBackColor") = loc_ctrl.CustomValueBackcolor
                                    '
                                    loc_DataRow.Item("Font") = SerializeFont(loc_ctrl.Fonte)
                                    '
                                    o_xml.Tables(nametable).Rows.Add(loc_DataRow)
                                    '
                                Case CalneZa.ECTConst.Informations.INFO_VALUE,
                                     CalneZa.ECTConst.Informations.INFO_LED,
                                     CalneZa.ECTConst.Informations.INFO_GAUGE_CIRCULAR,
                                     CalneZa.ECTConst.Informations.INFO_SLIDER,
                                     CalneZa.ECTConst.Informations.INFO_MEMORY_ADDRESS,
                                     CalneZa.ECTConst.Informations.INFO_MEMORY_mdV


                                    ' From here to the inner Select, every device-bound type,
                                    ' memory views included, writes the same device, factory,
                                    ' variable-type, ID, address and sampling cells.
                                    loc_DataRow.Item("DeviceName") = loc_ctrl.DbMisBasePuro_get
                                    '
                                    If loc_ctrl.VarAddressAndSize.VarSource.Type = AddressType.INFO_ADDRESS_FACTORY Then
                                        ' Only factory addresses carry a factory name. All other
                                        ' types save an empty string rather than leaving the cell
                                        ' null.
                                        loc_DataRow.Item("FactoryName") = loc_ctrl.VarAddressAndSize.VarSource.FactoryName
                                    Else
                                        loc_DataRow.Item("FactoryName") = ""
                                    End If
                                    loc_DataRow.Item("SourceVarType") = loc_ctrl.DtbELFVarType
                                    ' The ID is always looked up on communication channel 0,
                                    ' whatever device the window uses.
                                    loc_DataRow.Item("EFIID") = MainForm.CommChannels(0).ECTCommObj.DevIDVAR(loc_ctrl.DbMisBasePuro_get).AskBaseCANId_Application_IDEFI
                                    Select Case loc_ctrl.VarAddressAndSize.VarSource.Type
                                        Case AddressType.INFO_ADDRESS_DIRECT,
                                             AddressType.INFO_ADDRESS_FACTORY
                                            ' Direct and factory addresses are written in
                                            ' hexadecimal with a "0x" prefix. Static ones are
                                            ' written as "*" followed by the table index, so index
                                            ' 7 gives "*7". Any other address type leaves the
                                            ' Address cell as DBNull.
                                            loc_DataRow.Item("Address") = "0x" + CalneZa.StringModule.HEX_From_Dec(loc_ctrl.VarAddressAndSize.VarSource.FullAddressProperty(ApplicationState.ActiveDevice).ReadOnlyAddressValue)
                                        Case AddressType.INFO_ADDRESS_STATIC
                                            loc_DataRow.Item("Address") = "*" + Trim(CStr(loc_ctrl.VarAddressAndSize.VarSource.StaticTableIndex))
                                    End Select
                                    ' Sampling settings are saved for all six device-bound types,
                                    ' before the type-specific cells.
                                    loc_DataRow.Item("MinimumSamplingInterval") = loc_ctrl.MinimumSamplingIntervalInSeconds
                                    loc_DataRow.Item("SamplingType") = loc_ctrl.SamplingType
                                    ' Each inner case adds its own row, so a row reaches its table
                                    ' only through one of these cases.
                                    Select Case ctrlType
                                        Case CalneZa.ECTConst.Informations.INFO_VALUE
                                            '
                                            'colori DEL DISPLAY
                                            loc_DataRow.Item("ValueForeColor") = loc_ctrl.CustomValueForecolor
                                            loc_DataRow.Item("ValueBackColor") = loc_ctrl.CustomValueBackcolor
                                            '
                                            loc_DataRow.Item("Font") = SerializeFont(loc_ctrl.Fonte)
                                            '
                                            'colori DEL TESTO
                                            loc_DataRow.Item("TitleForeColor") = loc_ctrl.CustomTitleForeColor
                                            loc_DataRow.Item("TitleBackColor") = loc_ctrl.CustomTitleBackColor
                                            '
                                            loc_DataRow.Item("TitlePosition") = loc_ctrl.CustomTitlePosition
                                            ' Title and unit positions are saved as the control
                                            ' holds them. Only the widths below are rescaled.
                                            loc_DataRow.Item("UnitPosition") = loc_ctrl.CustomAuxiliaryTextPosition
                                            '
                                            loc_DataRow.Item("TitleWidth") = CInt(loc_ctrl.LarghezzaTesto1 / MainForm.ScaleX)
                                            ' All three widths divide by ScaleX because they are
                                            ' horizontal. For example, width 120 at ScaleX 1.5 is
                                            ' saved as 80.
                                            loc_DataRow.Item("UnitWidth") = CInt(loc_ctrl.LarghezzaTesto2 / MainForm.ScaleX)
                                            loc_DataRow.Item("ValueWidth") = CInt(loc_ctrl.LarghezzaTestoV / MainForm.ScaleX)
                                            '
                                            loc_DataRow.Item("AlignToDB") = loc_ctrl.AlignToDB
                                            loc_DataRow.Item("MemorySize") = loc_ctrl.VarAddressAndSize.VarSource.CustomSize(ApplicationState.ActiveDevice)
                                            '
                                            loc_DataRow.Item("CustomDescription") = loc_ctrl.CustomDescription
                                            loc_DataRow.Item("CustomUnit") = loc_ctrl.CustomAuxiliaryText

                                            '
                                            loc_DataRow.Item("CustomNumeratorGain") = loc_ctrl.CustomG1
                                            ' The two gain and offset pairs are saved as the
                                            ' control holds them, with no check of their values,
                                            ' so a zero denominator gain is stored like any other.
                                            loc_DataRow.Item("CustomNumeratorOffset") = loc_ctrl.CustomO1
                                            loc_DataRow.Item("CustomDenominatorGain") = loc_ctrl.CustomG2
                                            loc_DataRow.Item("CustomDenominatorOffset") = loc_ctrl.CustomO2
                                            '
                                            loc_DataRow.Item("CustomDataRepresentationType") = loc_ctrl.CustomConversionANDType
                                            ' Engineering limits are saved unchanged. No check
                                            ' that the maximum exceeds the minimum is made here.
                                            loc_DataRow.Item("CustomMaximumValue") = loc_ctrl.CustomLimMaximumIng
                                            loc_DataRow.Item("CustomMinimumValue") = loc_ctrl.CustomLimMinimumIng
                                            If loc_ctrl.CustomFormat <> "" Then
                                                loc_DataRow.Item("CustomFormat") = loc_ctrl.CustomFormat
                                            Else
                                                ' An empty format is saved as "#", so the file never
                                                ' holds an empty CustomFormat for these control
                                                ' types.
                                                loc_DataRow.Item("CustomFormat") = "#"
                                            End If

                                            '
                                            loc_DataRow.Item("BitSequence") = loc_ctrl.BitSequence
                                            ' Saved as is, without the Trim(Str()) text conversion
                                            ' used for the memory-address, LED, gauge and slider
                                            ' types.
                                            loc_DataRow.Item("BitIndex") = loc_ctrl.BitIndex
                                            '
                                            loc_DataRow.Item("UnitEnable") = (loc_ctrl.UMisEn = 1)
                                            '
                                            loc_DataRow.Item("CommandEnable") = loc_ctrl.CommandEnabled
                                            ' Command settings are saved only for values and
                                            ' memory addresses. The other types write no command
                                            ' cells.
                                            loc_DataRow.Item("CommandValueON") = loc_ctrl.CommandValue_ON
                                            loc_DataRow.Item("CommandValueOFF") = loc_ctrl.CommandValue_OFF
                                            loc_DataRow.Item("CommandImageType") = loc_ctrl.CommandImage_Type
                                            loc_DataRow.Item("CommandShortCut") = loc_ctrl.CommandShortCutIndex
                                            loc_DataRow.Item("CommandSize") = loc_ctrl.CommandSize

                                            ' Per-control strip-chart settings are written in both
                                            ' display modes, even though the Main table's
                                            ' strip-chart cells beyond the visibility flag are set
                                            ' only in strip-chart mode.
                                            loc_DataRow.Item("StripChartRightAxisIsVisible") = loc_ctrl.RightAxisIsVisible

                                            loc_DataRow.Item("StripChartLeftAxisIsVisible") = loc_ctrl.LeftAxisIsVisible

                                            loc_DataRow.Item("StripChartAutomaticMinimum") = loc_ctrl.GraphAutomaticMinimum
                                            loc_DataRow.Item("StripChartAutomaticMaximum") = loc_ctrl.GraphAutomaticMaximum
                                            loc_DataRow.Item("StripChartColor") = loc_ctrl.GraphColor
                                            '
                                            o_xml.Tables(nametable).Rows.Add(loc_DataRow)
                                            '
                                        Case CalneZa.ECTConst.Informations.INFO_MEMORY_ADDRESS
                                            '
                                            'colori DEL DISPLAY
                                            loc_DataRow.Item("ValueForeColor") = loc_ctrl.CustomValueForecolor
                                            ' The memory-address case matches the value case cell
                                            ' for cell, except that it writes no AlignToDB and
                                            ' stores BitIndex as trimmed text.
                                            loc_DataRow.Item("ValueBackColor") = loc_ctrl.CustomValueBackcolor
                                            '
                                            loc_DataRow.Item("Font") = SerializeFont(loc_ctrl.Fonte)
                                            '
                                            'colori DEL TESTO
                                            loc_DataRow.Item("TitleForeColor") = loc_ctrl.CustomTitleForeColor
                                            loc_DataRow.Item("TitleBackColor") = loc_ctrl.CustomTitleBackColor
                                            '
                                            loc_DataRow.Item("TitlePosition") = loc_ctrl.CustomTitlePosition
                                            loc_DataRow.Item("UnitPosition") = loc_ctrl.CustomAuxiliaryTextPosition
                                            '
                                            loc_DataRow.Item("TitleWidth") = CInt(loc_ctrl.LarghezzaTesto1 / MainForm.ScaleX)
                                            loc_DataRow.Item("UnitWidth") = CInt(loc_ctrl.LarghezzaTesto2 / MainForm.ScaleX)
                                            loc_DataRow.Item("ValueWidth") = CInt(loc_ctrl.LarghezzaTestoV / MainForm.ScaleX)
                                            '
                                            loc_DataRow.Item("MemorySize") = loc_ctrl.VarAddressAndSize.VarSource.CustomSize(ApplicationState.ActiveDevice)
                                            '
                                            loc_DataRow.Item("CustomDescription") = loc_ctrl.CustomDescription
                                            loc_DataRow.Item("CustomUnit") = loc_ctrl.CustomAuxiliaryText

                                            '
                                            loc_DataRow.Item("CustomNumeratorGain") = loc_ctrl.CustomG1
                                            loc_DataRow.Item("CustomNumeratorOffset") = loc_ctrl.CustomO1
                                            loc_DataRow.Item("CustomDenominatorGain") = loc_ctrl.CustomG2
                                            loc_DataRow.Item("CustomDenominatorOffset") = loc_ctrl.CustomO2
                                            '
                                            loc_DataRow.Item("CustomDataRepresentationType") = loc_ctrl.CustomConversionANDType
                                            loc_DataRow.Item("CustomMaximumValue") = loc_ctrl.CustomLimMaximumIng
                                            loc_DataRow.Item("CustomMinimumValue") = loc_ctrl.CustomLimMinimumIng
                                            If loc_ctrl.CustomFormat <> "" Then
                                                loc_DataRow.Item("CustomFormat") = loc_ctrl.CustomFormat
                                            Else
                                                loc_DataRow.Item("CustomFormat") = "#"
                                            End If

                                            '
                                            loc_DataRow.Item("BitSequence") = loc_ctrl.BitSequence
                                            ' Str puts a leading space before a non-negative
                                            ' number and Trim removes it, so BitIndex 5 becomes "
                                            ' 5" and then "5".
                                            loc_DataRow.Item("BitIndex") = Trim(Str(loc_ctrl.BitIndex))
                                            '
                                            loc_DataRow.Item("UnitEnable") = (loc_ctrl.UMisEn = 1)
                                            '
                                            loc_DataRow.Item("CommandEnable") = loc_ctrl.CommandEnabled
                                            loc_DataRow.Item("CommandValueON") = loc_ctrl.CommandValue_ON
                                            loc_DataRow.Item("CommandValueOFF") = loc_ctrl.CommandValue_OFF
                                            loc_DataRow.Item("CommandImageType") = loc_ctrl.CommandImage_Type
                                            loc_DataRow.Item("CommandShortCut") = loc_ctrl.CommandShortCutIndex
                                            loc_DataRow.Item("CommandSize") = loc_ctrl.CommandSize

                                            loc_DataRow.Item("StripChartRightAxisIsVisible") = loc_ctrl.RightAxisIsVisible

                                            loc_DataRow.Item("StripChartLeftAxisIsVisible") = loc_ctrl.LeftAxisIsVisible

                                            loc_DataRow.Item("StripChartAutomaticMinimum") = loc_ctrl.GraphAutomaticMinimum
                                            loc_DataRow.Item("StripChartAutomaticMaximum") = loc_ctrl.GraphAutomaticMaximum
                                            loc_DataRow.Item("StripChartColor") = loc_ctrl.GraphColor

                                            '
                                            o_xml.Tables(nametable).Rows.Add(loc_DataRow)

                                        Case CalneZa.ECTConst.Informations.INFO_LED

                                            ' LEDs save no colors, font, title layout or command
                                            ' settings. They save only alignment, scaling, bit
                                            ' selection, and their own thresholds, size and color
                                            ' ID.
                                            loc_DataRow.Item("AlignToDB") = loc_ctrl.AlignToDB
                                            loc_DataRow.Item("MemorySize") = loc_ctrl.VarAddressAndSize.VarSource.CustomSize(ApplicationState.ActiveDevice)
                                            '
                                            loc_DataRow.Item("CustomDescription") = loc_ctrl.CustomDescription
                                            loc_DataRow.Item("CustomUnit") = loc_ctrl.CustomAuxiliaryText

                                            '
                                            loc_DataRow.Item("CustomNumeratorGain") = loc_ctrl.CustomG1
                                            loc_DataRow.Item("CustomNumeratorOffset") = loc_ctrl.CustomO1
                                            loc_DataRow.Item("CustomDenominatorGain") = loc_ctrl.CustomG2
                                            loc_DataRow.Item("CustomDenominatorOffset") = loc_ctrl.CustomO2
                                            '
                                            loc_DataRow.Item("CustomDataRepresentationType") = loc_ctrl.CustomConversionANDType
                                            loc_DataRow.Item("CustomMaximumValue") = loc_ctrl.CustomLimMaximumIng
                                            loc_DataRow.Item("CustomMinimumValue") = loc_ctrl.CustomLimMinimumIng
                                            If loc_ctrl.CustomFormat <> "" Then
                                                loc_DataRow.Item("CustomFormat") = loc_ctrl.CustomFormat
                                            Else
                                                loc_DataRow.Item("CustomFormat") = "#"
                                            End If

                                            '
                                            loc_DataRow.Item("BitSequence") = loc_ctrl.BitSequence
                                            loc_DataRow.Item("BitIndex") = Trim(Str(loc_ctrl.BitIndex))
                                            '
                                            loc_DataRow.Item("UnitEnable") = (loc_ctrl.UMisEn = 1)
                                            '
                                            loc_DataRow.Item("ThresholdMinimumValue") = loc_ctrl.LedLimMinIng
                                            ' The four threshold cells are independent: the pair
                                            ' of limits and the pair of extremes are each saved as
                                            ' the control holds them.
                                            loc_DataRow.Item("ThresholdMaximumValue") = loc_ctrl.LedLimMaxIng
                                            loc_DataRow.Item("ThresholdLowerExtreme") = loc_ctrl.LowerBound
                                            loc_DataRow.Item("ThresholdUpperExtreme") = loc_ctrl.UpperBound
                                            '
                                            loc_DataRow.Item("LedSize") = loc_ctrl.LedOrGaugeSize
                                            '
                                            loc_DataRow.Item("LedColorID") = loc_ctrl.LedColorID
                                            '
                                            o_xml.Tables(nametable).Rows.Add(loc_DataRow)
                                        Case CalneZa.ECTConst.Informations.INFO_GAUGE_CIRCULAR
                                            '
                                            loc_DataRow.Item("AlignToDB") = loc_ctrl.AlignToDB
                                            ' Gauges repeat the LED scaling and bit cells, then
                                            ' store their own size, divider, delay and major
                                            ' setting instead of thresholds.
                                            loc_DataRow.Item("MemorySize") = loc_ctrl.VarAddressAndSize.VarSource.CustomSize(ApplicationState.ActiveDevice)
                                            '
                                            loc_DataRow.Item("CustomDescription") = loc_ctrl.CustomDescription
                                            loc_DataRow.Item("CustomUnit") = loc_ctrl.CustomAuxiliaryText

                                            '
                                            loc_DataRow.Item("CustomNumeratorGain") = loc_ctrl.CustomG1
                                            loc_DataRow.Item("CustomNumeratorOffset") = loc_ctrl.CustomO1
                                            loc_DataRow.Item("CustomDenominatorGain") = loc_ctrl.CustomG2
                                            loc_DataRow.Item("CustomDenominatorOffset") = loc_ctrl.CustomO2
                                            '
                                            loc_DataRow.Item("CustomDataRepresentationType") = loc_ctrl.CustomConversionANDType
                                            loc_DataRow.Item("CustomMaximumValue") = loc_ctrl.CustomLimMaximumIng
                                            loc_DataRow.Item("CustomMinimumValue") = loc_ctrl.CustomLimMinimumIng
                                            If loc_ctrl.CustomFormat <> "" Then
                                                loc_DataRow.Item("CustomFormat") = loc_ctrl.CustomFormat
                                            Else
                                                loc_DataRow.Item("CustomFormat") = "#"
                                            End If

                                            '
                                            loc_DataRow.Item("BitSequence") = loc_ctrl.BitSequence
                                            loc_DataRow.Item("BitIndex") = Trim(Str(loc_ctrl.BitIndex))
                                            '
                                            loc_DataRow.Item("UnitEnable") = (loc_ctrl.UMisEn = 1)
                                            '
                                            loc_DataRow.Item("GaugeSize") = loc_ctrl.LedOrGaugeSize
                                            ' The gauge size above comes from the same
                                            ' LedOrGaugeSize property that the LED case saves as
                                            ' LedSize.
                                            loc_DataRow.Item("GaugeDivider") = loc_ctrl.GaugeRequestedDivider
                                            loc_DataRow.Item("GaugeDelay") = loc_ctrl.GaugeDelay
                                            loc_DataRow.Item("GaugeMajor") = loc_ctrl.GaugeMajor
                                            '
                                            o_xml.Tables(nametable).Rows.Add(loc_DataRow)
                                        Case CalneZa.ECTConst.Informations.INFO_SLIDER
                                            '
                                            'colori DEL DISPLAY
                                            loc_DataRow.Item("ValueForeColor") = loc_ctrl.CustomValueForecolor
                                            ' Sliders save the font and both color pairs like
                                            ' values do, but no title or unit positions, no widths
                                            ' and no command settings.
                                            loc_DataRow.Item("ValueBackColor") = loc_ctrl.CustomValueBackcolor
                                            '
                                            loc_DataRow.Item("Font") = SerializeFont(loc_ctrl.Fonte)
                                            '
                                            'colori DEL TESTO
                                            loc_DataRow.Item("TitleForeColor") = loc_ctrl.CustomTitleForeColor
                                            loc_DataRow.Item("TitleBackColor") = loc_ctrl.CustomTitleBackColor
                                            '
                                            loc_DataRow.Item("AlignToDB") = loc_ctrl.AlignToDB
                                            loc_DataRow.Item("MemorySize") = loc_ctrl.VarAddressAndSize.VarSource.CustomSize(ApplicationState.ActiveDevice)
                                            '
                                            loc_DataRow.Item("CustomDescription") = loc_ctrl.CustomDescription
                                            loc_DataRow.Item("CustomUnit") = loc_ctrl.CustomAuxiliaryText

                                            '
                                            loc_DataRow.Item("CustomNumeratorGain") = loc_ctrl.CustomG1
                                            loc_DataRow.Item("CustomNumeratorOffset") = loc_ctrl.CustomO1
                                            loc_DataRow.Item("CustomDenominatorGain") = loc_ctrl.CustomG2
                                            loc_DataRow.Item("CustomDenominatorOffset") = loc_ctrl.CustomO2
                                            '
                                            loc_DataRow.Item("CustomDataRepresentationType") = loc_ctrl.CustomConversionANDType
                                            loc_DataRow.Item("CustomMaximumValue") = loc_ctrl.CustomLimMaximumIng
                                            loc_DataRow.Item("CustomMinimumValue") = loc_ctrl.CustomLimMinimumIng
                                            If loc_ctrl.CustomFormat <> "" Then
                                                loc_DataRow.Item("CustomFormat") = loc_ctrl.CustomFormat
                                            Else
                                                loc_DataRow.Item("CustomFormat") = "#"
                                            End If

                                            '
                                            loc_DataRow.Item("BitSequence") = loc_ctrl.BitSequence
                                            loc_DataRow.Item("BitIndex") = Trim(Str(loc_ctrl.BitIndex))
                                            '
                                            loc_DataRow.Item("UnitEnable") = (loc_ctrl.UMisEn = 1)
                                            '
                                            loc_DataRow.Item("BinaryMaximumValue") = loc_ctrl.PotLimMaxBinario_positivo
                                            loc_DataRow.Item("BinaryMinimumValue") = loc_ctrl.PotLimMinBinario_positivo
                                            '
                                            loc_DataRow.Item("SliderID") = CStr(loc_ctrl.SliderID)
                                            loc_DataRow.Item("DefaultBinaryValue") = loc_ctrl.CustomDatoDefaultInBinario_positivo
                                            ' True only when CustomSpedDefaultSeDisab is exactly
                                            ' 1.
                                            loc_DataRow.Item("SendDefaultValueWhenSliderIsDisabled") = (loc_ctrl.CustomSpedDefaultSeDisab = 1)
                                            '
                                            loc_DataRow.Item("Orientation") = loc_ctrl.SliderOrientation

                                            ' Encrypting clears the slider's store settings on the
                                            ' live control itself, not only in this row. They stay
                                            ' cleared after the save returns.
                                            If encrypt Then
                                                loc_ctrl.StoreToCalibration1Enable = False
                                                loc_ctrl.StoreDescriptorName = ""
                                                loc_ctrl.StoreMapVisibility = False
                                            End If

                                            ' These three cells are written after the optional
                                            ' clearing, so an encrypted save stores the cleared
                                            ' values.
                                            loc_DataRow.Item("StoreToCalibration1Enable") = loc_ctrl.StoreToCalibration1Enable
                                            ' The descriptor name passes through the same
                                            ' PULISCI_STRINGA helper that is applied to the cipher
                                            ' key.
                                            loc_DataRow.Item("MapDescriptorName") = PULISCI_STRINGA(loc_ctrl.StoreDescriptorName)
                                            loc_DataRow.Item("MapVisibility") = loc_ctrl.StoreMapVisibility
                                            '
                                            o_xml.Tables(nametable).Rows.Add(loc_DataRow)

                                        Case CalneZa.ECTConst.Informations.INFO_MEMORY_mdV
                                            'colori DEL DISPLAY
                                            loc_DataRow.Item("ValueForeColor") = loc_ctrl.CustomValueForecolor
                                            ' Memory views save the font, both color pairs, the
                                            ' size and the row grouping. They save no scaling,
                                            ' limits or bit cells.
                                            loc_DataRow.Item("ValueBackColor") = loc_ctrl.CustomValueBackcolor
                                            '
                                            loc_DataRow.Item("Font") = SerializeFont(loc_ctrl.Fonte)
                                            '
                                            'colori DEL TESTO
                                            loc_DataRow.Item("TitleForeColor") = loc_ctrl.CustomTitleForeColor
                                            loc_DataRow.Item("TitleBackColor") = loc_ctrl.CustomTitleBackColor
                                            loc_DataRow.Item("MemorySize") = loc_ctrl.VarAddressAndSize.VarSource.CustomSize(ApplicationState.ActiveDevice)
                                            ' Saves 2 raised to the control's exponent, as a
                                            ' Double from the ^ operator. For example, exponent 4
                                            ' saves 16.
                                            loc_DataRow.Item("RowGroupByteCount") = 2 ^ loc_ctrl.EsponenteBase2NByteMemDumpRiga
                                            o_xml.Tables(nametable).Rows.Add(loc_DataRow)
                                    End Select
                            End Select
                        End If
                    End If
                Next

            ' Calibration mode builds three tables that share the placement, device and descriptor
            ' columns. Curves add a grid flag and 2D chart settings, and maps add 3D chart
            ' settings on top of those.
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                ' Calibration mode writes its own three tables and none of the display tables.
                Dim nametable As String = ""
                ' These table names must match the names chosen in the loop below.
                nametable = "CalibrationValues"
                o_xml.Tables.Add(New DataTable(nametable))
                AddPlacementColumns(o_xml, nametable)
                AddDeviceColumns(o_xml, nametable)
                AddDescriptorColumns(o_xml, nametable)

                nametable = "CalibrationCurves"
                o_xml.Tables.Add(New DataTable(nametable))
                AddPlacementColumns(o_xml, nametable)
                AddDeviceColumns(o_xml, nametable)
                AddDescriptorColumns(o_xml, nametable)
                ' GridIsVisible is added by hand to curves and maps, the two cases that write it.
                o_xml.Tables(nametable).Columns.Add("GridIsVisible", Type.GetType("System.Boolean"))
                AddTwoDChartColumns(o_xml, nametable)

                nametable = "CalibrationMaps"
                o_xml.Tables.Add(New DataTable(nametable))
                AddPlacementColumns(o_xml, nametable)
                AddDeviceColumns(o_xml, nametable)
                AddDescriptorColumns(o_xml, nametable)
                o_xml.Tables(nametable).Columns.Add("GridIsVisible", Type.GetType("System.Boolean"))
                AddTwoDChartColumns(o_xml, nametable)
                ' Maps get the 2D chart group as well as the 3D one, because the map case writes
                ' TwoDChartType and TwoDChartSingleCurve too.
                AddThreeDChartColumns(o_xml, nametable)


                ' Restarts the count for the calibration loop.
                progressCount = 0
                ' Uses the same filtering as the display loop, so only this window's updatable
                ' controls are saved.
                For Each loc_ctrl As CtrlWinClass In ApplicationState.WindowControls
                    If loc_ctrl.windowindex = windowIndex Then
                        If loc_ctrl.CtrlAggiornabile Then
                            progressCount = progressCount + 1
                            MainForm.WaitForm.pazienza.Value = progressCount
                            ' Unlike the display loop, nametable is not reset here. An unlisted
                            ' type keeps the previous table name, and its row is filled but never
                            ' added, because the Select at the end has no case for that type.
                            Select Case loc_ctrl.tipo
                                Case CalneZa.ECTConst.Informations.INFO_CALIBRATION_VALUE
                                    nametable = "CalibrationValues"
                                Case CalneZa.ECTConst.Informations.INFO_CALIBRATION_TWODCURVE
                                    nametable = "CalibrationCurves"
                                Case CalneZa.ECTConst.Informations.INFO_CALIBRATION_MAPS
                                    nametable = "CalibrationMaps"
                            End Select


                            '
                            ' GENERIC:
                            '
                            loc_DataRow = o_xml.Tables(nametable).NewRow
                            '
                            loc_DataRow.Item("DeviceName") = loc_ctrl.DbMisBasePuro_get
                            '
                            If loc_ctrl.VarAddressAndSize.VarSource.Type = AddressType.INFO_ADDRESS_FACTORY Then
                                loc_DataRow.Item("FactoryName") = loc_ctrl.VarAddressAndSize.VarSource.FactoryName
                            Else
                                loc_DataRow.Item("FactoryName") = ""
                            End If
                            loc_DataRow.Item("SourceVarType") = loc_ctrl.DtbELFVarType
                            loc_DataRow.Item("EFIID") = MainForm.CommChannels(0).ECTCommObj.DevIDVAR(loc_ctrl.DbMisBasePuro_get).AskBaseCANId_Application_IDEFI
                            Select Case loc_ctrl.VarAddressAndSize.VarSource.Type
                                Case AddressType.INFO_ADDRESS_DIRECT,
                                        AddressType.INFO_ADDRESS_FACTORY
                                    ' Uses the same address encoding as the display branch: "0x"
                                    ' plus hexadecimal, or "*" plus the static table index.
                                    loc_DataRow.Item("Address") = "0x" + CalneZa.StringModule.HEX_From_Dec(loc_ctrl.VarAddressAndSize.VarSource.FullAddressProperty(ApplicationState.ActiveDevice).ReadOnlyAddressValue)
                                Case AddressType.INFO_ADDRESS_STATIC
                                    loc_DataRow.Item("Address") = "*" + Trim(CStr(loc_ctrl.VarAddressAndSize.VarSource.StaticTableIndex))
                            End Select

                            ' Calibration rows save VariableDesignedSize, while display rows save
                            ' CustomSize.
                            loc_DataRow.Item("MemorySize") = loc_ctrl.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationState.ActiveDevice)
                            '
                            loc_DataRow.Item("Descriptor") = ApplicationState.LastCreatedDisplay(windowIndex).Base.Descriptor
                            ' The window keeps a 1-based calibration index and the file stores it
                            ' 0-based, so index 1 is saved as 0.
                            loc_DataRow.Item("CalibrationNumber") = ApplicationState.LastCreatedDisplay(windowIndex).Base.Calibration1BasedIndex - 1
                            ' Descriptor, CalibrationNumber and Category come from the window, not
                            ' the control, so every row in one save carries the same three values.
                            loc_DataRow.Item("Category") = ApplicationState.LastCreatedDisplay(windowIndex).Base.DescriptorCategory
                            ' The control's offset inside the calibration area is saved alongside
                            ' its Address cell.
                            loc_DataRow.Item("OffsetFromCalibrationStartAddress") = loc_ctrl.VarAddressAndSize.VarSource.CalibrationOffset
                            ' Sampling cells are saved for every calibration type, as in the
                            ' display loop.
                            loc_DataRow.Item("MinimumSamplingInterval") = loc_ctrl.MinimumSamplingIntervalInSeconds
                            loc_DataRow.Item("SamplingType") = loc_ctrl.SamplingType
                            '
                            loc_DataRow.Item("LocationX") = loc_ctrl.posx
                            ' Calibration positions are saved raw. For example, posx 150 stays 150
                            ' at any ScaleX, whereas a display row would store 100 at ScaleX 1.5.
                            loc_DataRow.Item("LocationY") = loc_ctrl.posy
                            loc_DataRow.Item("Order") = loc_ctrl.OrdineScritturaPerLogStoreEChart

                            Select Case loc_ctrl.tipo
                                ' Calibration values need only the shared cells, so their row is
                                ' added as it stands.
                                Case CalneZa.ECTConst.Informations.INFO_CALIBRATION_VALUE
                                    '
                                    '
                                    o_xml.Tables(nametable).Rows.Add(loc_DataRow)
                                    '
                                Case CalneZa.ECTConst.Informations.INFO_CALIBRATION_TWODCURVE
                                    '
                                    loc_DataRow.Item("TwoDChartType") = loc_ctrl.TwoDChartType
                                    ' Curve rows add the chart type, the single-curve flag and
                                    ' grid visibility to the shared cells.
                                    loc_DataRow.Item("TwoDChartSingleCurve") = loc_ctrl.TwoDChartSingleCurve
                                    loc_DataRow.Item("GridIsVisible") = loc_ctrl.GridIsVisible
                                    '
                                    o_xml.Tables(nametable).Rows.Add(loc_DataRow)

                                ' Maps repeat the three curve cells and then add 3D visibility,
                                ' elevation and rotation.
                                Case CalneZa.ECTConst.Informations.INFO_CALIBRATION_MAPS
                                    loc_DataRow.Item("TwoDChartType") = loc_ctrl.TwoDChartType
                                    loc_DataRow.Item("TwoDChartSingleCurve") = loc_ctrl.TwoDChartSingleCurve
                                    loc_DataRow.Item("GridIsVisible") = loc_ctrl.GridIsVisible
                                    loc_DataRow.Item("ThreeDChartIsVisible") = loc_ctrl.ThreeDChartIsVisible
                                    loc_DataRow.Item("ThreeDChartElevation") = loc_ctrl.ThreeDChartElevation
                                    loc_DataRow.Item("ThreeDChartRotation") = loc_ctrl.ThreeDChartRotation
                                    '
                                    o_xml.Tables(nametable).Rows.Add(loc_DataRow)
                            End Select
                        End If
                    End If
                Next
        End Select

        ' WriteSchema embeds the column types in the file, so the typed columns keep their types
        ' when the DataSet is read back.
        o_xml.WriteXml(xml_path, XmlWriteMode.WriteSchema)

        ' The file is first written as plain XML. It is overwritten with cipher text only after
        ' Encrypt returns, and that text is built from the file just written.
        If encrypt Then
            ' Reads back the text just written, so the cipher covers the complete XML, schema
            ' included.
            Dim pla As String = File.ReadAllText(xml_path)
            ' Encrypts with the key built at the start of the method.
            Dim cipher As String = ECTSCLibrary.StringCipher.Encrypt(pla, cipherKey)
            ' Overwrites the XML at the same path. From then on the file holds only the cipher
            ' text, and a reader has to decrypt it before ReadXml can load it.
            File.WriteAllText(xml_path, cipher)
        End If
    End Sub
End Module
End Namespace
