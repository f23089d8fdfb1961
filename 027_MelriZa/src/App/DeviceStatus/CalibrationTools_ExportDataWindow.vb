' Saves the layout of one open display or calibration window, picked by its queue index, to an XML
' file with the .WDBX extension, and can also encrypt it and save an image of it. The path is:
' build the password if encryption is asked for, and compare the cipher and log flags read from
' the file by ReadDeviceFlags. Then build a DataSet holding a Version table, a one-row Main table
' and a set of tables that depends on the window mode. Every updatable control in ControlCache for
' that index becomes one row, the set is written with its schema, and then the file may be
' encrypted and the bitmap saved. FormStates, ItemControllers and ControlCache are all read with
' the same queue index, so that index must be valid in each of them.
Imports MelriZaCommon

Imports CalneZa.ECTConst
Imports CalneZa.CommonModuleAC
Imports CalneZa.StringModule
Imports CalneZa.FontModule
Imports CalneZa.BriraLix

Imports MelriZa

Imports System.IO
Imports System.Text

Imports ECTSCLibrary.StringCipher

Namespace App.DeviceStatus
Partial Module CalibrationTools

#Region "Funzioni di Salvataggio della Visualizzazione"

    ''' <summary>
    ''' Writes the window at i_QueueindexInt to the path taken from i_FilenameStr, and encrypts the
    ''' text when i_CipherBoolean is True. io_BooleanToUpdate is only ever cleared here, never set,
    ''' so the caller's True survives only when both flags match. A Nothing bitmap skips the image
    ''' step. The progress value of the main form's pazienza control is changed during the export as
    ''' a side effect.
    ''' </summary>
    Private Sub ExportDataWindow(ByVal i_QueueindexInt As Integer, _
                                 ByVal i_FilenameStr As String, _
                                 ByVal i_CipherBoolean As Boolean, _
                                 ByVal i_BitMap As Bitmap, _
                                 ByRef io_BooleanToUpdate As Boolean)

        ' This starts as the name passed in, but it is replaced by the .WDBX path before anything
        ' is written, so every file operation below uses the changed extension.
        Dim l_XMLFilenameSTR As String = i_FilenameStr
        ' Holds the encryption password. It stays an empty string when no encryption is asked for,
        ' and it is passed to EncryptUTF8 only in that encrypted case.
        Dim l_OldPasswordSTR As String
        ' Both flags are filled by ReadDeviceFlags from the file given by name, and they are used
        ' only in the comparison that decides whether io_BooleanToUpdate is cleared.
        Dim l_OldCipherBOOL As Boolean
        Dim l_OldLogEnableBOOL As Boolean

        'impostazione Password
        If i_CipherBoolean = True Then
            ' The password comes from the bytes returned by cooler(). Only the first 100 bytes are
            ' decoded as ASCII, so that call must return at least 100 bytes, or Encoding.GetString
            ' throws ArgumentOutOfRangeException.
            Dim l_ApplicationDataByte() As Byte = cooler()
            ' The 100 decoded characters pass through PULISCI_STRINGA before they are used, and
            ' the result becomes the password later given to EncryptUTF8.
            l_OldPasswordSTR = PULISCI_STRINGA(Encoding.ASCII.GetString(l_ApplicationDataByte, 0, 100), False)
        Else
            ' With encryption off, the password stays empty and the encryption step near the end
            ' is skipped, so the empty value is never used as a key.
            l_OldPasswordSTR = ""
        End If

        'Impostazione LogEnable
        ReadDeviceFlags(i_FilenameStr, l_OldCipherBOOL, l_OldLogEnableBOOL)

        ' The flag is cleared when either setting differs: the requested cipher mode against the
        ' one read back, or the window's current LogEnable against the log flag read back. VB's
        ' non-short-circuit Or evaluates both sides, which is harmless here because both are plain
        ' comparisons.
        If i_CipherBoolean <> l_OldCipherBOOL Or FormStates(i_QueueindexInt).LogEnable <> l_OldLogEnableBOOL Then
            ' Only False is ever written, so a mismatch on any single call is enough to leave the
            ' caller's flag False.
            io_BooleanToUpdate = False
        End If

        ' Path.ChangeExtension replaces any existing extension, or appends one when there is none.
        ' For example "layout.dat" becomes "layout.WDBX" and "layout" becomes "layout.WDBX".
        l_XMLFilenameSTR = IO.Path.ChangeExtension(i_FilenameStr, ".WDBX")

        'Crea delle DataTable:
        'una Main contenente i parametri della maschera
        Dim dadaDS As DataSet

        'DataSet
        dadaDS = New DataSet With {.DataSetName = "DataWindow"}

        'Data Table Version
        dadaDS.Tables.Add(New DataTable("Version")) 'nella prima riga tutto ok
        ' The Version table gets four columns built by AggiungiCampo and exactly one row, which
        ' holds the running assembly's version parts. A reader can use it to tell which build
        ' wrote the file.
        dadaDS.Tables("Version").Columns.Add(AggiungiCampo("Major", 4, Nothing))
        dadaDS.Tables("Version").Columns.Add(AggiungiCampo("Minor", 4, Nothing))
        dadaDS.Tables("Version").Columns.Add(AggiungiCampo("Build", 4, Nothing))
        dadaDS.Tables("Version").Columns.Add(AggiungiCampo("Revision", 4, Nothing))
        ' Rows.Add() with no arguments appends an empty row first, so that Rows(0) exists before
        ' the four assignments below fill it.
        dadaDS.Tables("Version").Rows.Add()

        dadaDS.Tables("Version").Rows(0)("Major") = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major
        dadaDS.Tables("Version").Rows(0)("Minor") = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor
        dadaDS.Tables("Version").Rows(0)("Build") = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Build
        dadaDS.Tables("Version").Rows(0)("Revision") = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Revision

        'Data Table Main
        dadaDS.Tables.Add(New DataTable("Main"))
        ' The Main table describes the window itself and always gets exactly one row. Its columns
        ' are typed with Type.GetType, so WriteXmlSchema records Int32, Boolean and Double types,
        ' and a reader gets typed values back.
        dadaDS.Tables("Main").Columns.Add(New DataColumn("WindowState", Type.GetType("System.Int32")))
        dadaDS.Tables("Main").Columns.Add(New DataColumn("Top", Type.GetType("System.Int32")))
        dadaDS.Tables("Main").Columns.Add(New DataColumn("Left", Type.GetType("System.Int32")))
        dadaDS.Tables("Main").Columns.Add(New DataColumn("Width", Type.GetType("System.Int32")))
        dadaDS.Tables("Main").Columns.Add(New DataColumn("Height", Type.GetType("System.Int32")))
        ' Loggable records the window's LogEnable state. It is the same value that the earlier
        ' comparison checks against the file's stored log flag.
        dadaDS.Tables("Main").Columns.Add(New DataColumn("Loggable", Type.GetType("System.Boolean")))
        ' Which strip-chart columns Main has depends on the window mode. Display and strip-chart
        ' windows get five extra columns, while a calibration window gets none, so the file's
        ' schema differs by mode.
        Select Case FormStates(i_QueueindexInt).Sottomodalita_comunicazione
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY

                ' These columns exist only in display and strip chart modes. Their DefaultValue is
                ' what any unassigned field in the Main row ends up holding.
                Dim l_New_Column_DataColumn As DataColumn = New DataColumn("StripChartVisible", Type.GetType("System.Boolean")) With {.DefaultValue = False}
                dadaDS.Tables("Main").Columns.Add(l_New_Column_DataColumn)
                l_New_Column_DataColumn = New DataColumn("StripChartDisplayMode", Type.GetType("System.Int32")) With {.DefaultValue = 1}
                dadaDS.Tables("Main").Columns.Add(l_New_Column_DataColumn)
                l_New_Column_DataColumn = New DataColumn("StripChartSingleTrack", Type.GetType("System.Boolean")) With {.DefaultValue = True}
                dadaDS.Tables("Main").Columns.Add(l_New_Column_DataColumn)
                l_New_Column_DataColumn = New DataColumn("StripChartSecondsInterval", Type.GetType("System.Double")) With {.DefaultValue = 8}
                dadaDS.Tables("Main").Columns.Add(l_New_Column_DataColumn)
                ' The legend dock default comes from the Nevron charting enum, and it is stored in
                ' an Int32 column, so the enum's numeric value is what gets written.
                l_New_Column_DataColumn = New DataColumn("StripChartLegendDockMode", Type.GetType("System.Int32")) With {.DefaultValue = Nevron.Chart.PanelDockMode.Fill}
                dadaDS.Tables("Main").Columns.Add(l_New_Column_DataColumn)
        End Select
        ' SmoothingLevel is added after the mode-specific columns, so it is the last Main column
        ' in every mode.
        dadaDS.Tables("Main").Columns.Add(New DataColumn("SmoothingLevel", Type.GetType("System.Int32")))

        Dim l_MainDataRow As DataRow
        ' NewRow gives a detached row that already holds each column's DefaultValue. It joins the
        ' table only at Rows.Add, after all fields are set.
        l_MainDataRow = dadaDS.Tables("Main").NewRow
        ' The child window's bounds are converted to strings by CStr and assigned to Int32
        ' columns. The DataColumn converts them back to integers when they are stored, so a top of
        ' 120 is stored as the number 120.
        l_MainDataRow("Top") = CStr(ItemControllers(i_QueueindexInt).GetChildTop())
        l_MainDataRow("Left") = CStr(ItemControllers(i_QueueindexInt).GetChildLeft())
        l_MainDataRow("Width") = CStr(ItemControllers(i_QueueindexInt).GetChildWidth())
        l_MainDataRow("Height") = CStr(ItemControllers(i_QueueindexInt).GetChildHeight())
        l_MainDataRow("Loggable") = FormStates(i_QueueindexInt).LogEnable
        ' WindowState is filled from FileAttribute.Normal, so the stored number is that enum
        ' member's value, whatever the real state of the window is.
        l_MainDataRow("WindowState") = FileAttribute.Normal
        Select Case FormStates(i_QueueindexInt).Sottomodalita_comunicazione
            ' Only the two display modes touch strip-chart fields, because only those modes
            ' created the columns. Writing them in calibration mode would fail, since the columns
            ' do not exist.
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                ' StripChartVisible is a Boolean column, and here it receives the mode value
                ' itself. The DataColumn converts that enum value to Boolean when it is assigned.
                l_MainDataRow("StripChartVisible") = FormStates(i_QueueindexInt).Sottomodalita_comunicazione
                ' In plain DISPLAY mode only StripChartVisible is assigned. The other columns keep
                ' their defaults, so the row holds DisplayMode 1, SingleTrack True,
                ' SecondsInterval 8 and the Fill dock mode. StripChartDisplayMode is never
                ' assigned in either mode, so it is always written as 1.
                If FormStates(i_QueueindexInt).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
                    ' The comparison yields a Boolean. A track count of 1 stores True, while 2 or
                    ' any other count stores False.
                    l_MainDataRow("StripChartSingleTrack") = FormStates(i_QueueindexInt).Multiple_Track_Count = 1
                    l_MainDataRow("StripChartSecondsInterval") = FormStates(i_QueueindexInt).ChartSecondInterval
                    l_MainDataRow("StripChartLegendDockMode") = FormStates(i_QueueindexInt).ChartLegendDockMode
                End If
            ' Calibration mode adds nothing to Main beyond the shared columns, because it has no
            ' strip-chart columns.
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

        End Select
        l_MainDataRow("SmoothingLevel") = FormStates(i_QueueindexInt).SmoothingLevel
        ' Main ends up with exactly one row, appended only after every field has been set.
        dadaDS.Tables("Main").Rows.Add(l_MainDataRow)

        '*** PARAMETRI SPECIFICI PER TIPO CONTROLLO ***
        Select Case FormStates(i_QueueindexInt).Sottomodalita_comunicazione
            ' Display modes build seven control tables: Text, Value, MemoryAddress, MemoryView,
            ' Led, Gauge and Slider. All seven are created and written even when they hold no
            ' rows. Each table's columns are put together from the shared Create*Columns groups,
            ' and the row code below assumes that each column it writes exists in the table chosen
            ' for that control.
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY 'Display

                Dim l_tablenameSTR As String = ""

                'Text tabelle e colonne
                l_tablenameSTR = "Text" 'nome della tabella
                dadaDS.Tables.Add(New DataTable(l_tablenameSTR))
                CreatePositionColumns(dadaDS, l_tablenameSTR)
                CreateValueStyleColumns(dadaDS, l_tablenameSTR)
                ' CustomTitle is added directly for Text. The row code writes CustomTitle for
                ' every control type, so each table that can receive a row must have this column,
                ' either directly or through one of the helpers.
                dadaDS.Tables(l_tablenameSTR).Columns.Add("CustomTitle", Type.GetType("System.String"))

                'Value tabelle e colonne
                l_tablenameSTR = "Value" 'nome della tabella
                dadaDS.Tables.Add(New DataTable(l_tablenameSTR))
                CreatePositionColumns(dadaDS, l_tablenameSTR)
                CreateDeviceColumns(dadaDS, l_tablenameSTR)
                CreateAlignColumns(dadaDS, l_tablenameSTR)
                CreateCustomColumns(dadaDS, l_tablenameSTR)
                CreateCommandColumns(dadaDS, l_tablenameSTR)
                CreateStripChartColumns(dadaDS, l_tablenameSTR)
                CreateValueStyleColumns(dadaDS, l_tablenameSTR)
                CreateTitleColorColumns(dadaDS, l_tablenameSTR)
                CreateTitleLayoutColumns(dadaDS, l_tablenameSTR)
                ' Value has the widest schema of the seven tables, because the Value row case
                ' writes colors, font, title layout, scaling, command, slider and strip-chart
                ' fields.
                CreateSliderColumns(dadaDS, l_tablenameSTR)

                'MemoryAddress tabelle e colonne
                l_tablenameSTR = "MemoryAddress" 'nome della tabella
                dadaDS.Tables.Add(New DataTable(l_tablenameSTR))
                CreatePositionColumns(dadaDS, l_tablenameSTR)
                CreateDeviceColumns(dadaDS, l_tablenameSTR)
                CreateCustomColumns(dadaDS, l_tablenameSTR)
                CreateCommandColumns(dadaDS, l_tablenameSTR)
                CreateStripChartColumns(dadaDS, l_tablenameSTR)
                CreateValueStyleColumns(dadaDS, l_tablenameSTR)
                CreateTitleColorColumns(dadaDS, l_tablenameSTR)
                CreateTitleLayoutColumns(dadaDS, l_tablenameSTR)
                CreateSliderColumns(dadaDS, l_tablenameSTR)

                'MemoryView tabelle e colonne
                l_tablenameSTR = "MemoryView" 'nome della tabella
                dadaDS.Tables.Add(New DataTable(l_tablenameSTR))
                CreatePositionColumns(dadaDS, l_tablenameSTR)
                CreateDeviceColumns(dadaDS, l_tablenameSTR)
                ' MemoryView also adds CustomTitle directly, because the shared row step writes it
                ' for this type as well. It gets row-group columns instead of align and custom
                ' columns.
                dadaDS.Tables(l_tablenameSTR).Columns.Add("CustomTitle", Type.GetType("System.String"))
                CreateValueStyleColumns(dadaDS, l_tablenameSTR)
                CreateTitleColorColumns(dadaDS, l_tablenameSTR)
                CreateRowGroupColumns(dadaDS, l_tablenameSTR)

                'Led tabelle e colonne
                l_tablenameSTR = "Led" 'nome della tabella
                dadaDS.Tables.Add(New DataTable(l_tablenameSTR))
                CreatePositionColumns(dadaDS, l_tablenameSTR)
                CreateDeviceColumns(dadaDS, l_tablenameSTR)
                CreateAlignColumns(dadaDS, l_tablenameSTR)
                CreateCustomColumns(dadaDS, l_tablenameSTR)
                CreateLedColumns(dadaDS, l_tablenameSTR)

                'Gauge tabelle e colonne
                l_tablenameSTR = "Gauge" 'nome della tabella
                dadaDS.Tables.Add(New DataTable(l_tablenameSTR))
                CreatePositionColumns(dadaDS, l_tablenameSTR)
                CreateDeviceColumns(dadaDS, l_tablenameSTR)
                CreateAlignColumns(dadaDS, l_tablenameSTR)
                CreateCustomColumns(dadaDS, l_tablenameSTR)
                ' Gauge adds ControlHeight here. In Led it has to come from CreateLedColumns,
                ' because the Led row case writes ControlHeight too.
                dadaDS.Tables(l_tablenameSTR).Columns.Add("ControlHeight", Type.GetType("System.Int32"))
                CreateGaugeColumns(dadaDS, l_tablenameSTR)

                'Slider tabelle e colonne
                l_tablenameSTR = "Slider" 'nome della tabella
                dadaDS.Tables.Add(New DataTable(l_tablenameSTR))
                CreatePositionColumns(dadaDS, l_tablenameSTR)
                CreateDeviceColumns(dadaDS, l_tablenameSTR)
                CreateAlignColumns(dadaDS, l_tablenameSTR)
                CreateCustomColumns(dadaDS, l_tablenameSTR)
                CreatePotSliderColumns(dadaDS, l_tablenameSTR)
                CreateValueStyleColumns(dadaDS, l_tablenameSTR)
                CreateTitleColorColumns(dadaDS, l_tablenameSTR)

                ' Counts only the updatable controls that are actually exported, and it is shown
                ' as the progress value. Controls whose CtrlAggiornabile is False are neither
                ' counted nor written.
                Dim l_TrackCountInt As Integer = 0

                'aggiunge le righe
                If ControlCache.ContainsKey(i_QueueindexInt) Then
                    For Each l_CtrlWinClass In ControlCache(i_QueueindexInt).Values
                        If l_CtrlWinClass.CtrlAggiornabile Then
                            l_TrackCountInt += 1

                            ' The progress control receives the running count, for example 1, 2, 3
                            ' for three updatable controls. It is not reset here after the loop
                            ' ends.
                            AppContext.AppContext.MainForm.pazienza.Value = l_TrackCountInt

                            ' The control type code selects the target table: 1 Text, 2 Value, 11
                            ' MemoryAddress, 4 Led, 5 Gauge, 6 Slider, 13 MemoryView.
                            Dim l_ComboSelectionInt As Short = l_CtrlWinClass.tipo

                            l_tablenameSTR = "" 'nome della tabella
                            Select Case l_ComboSelectionInt
                                Case 1
                                    l_tablenameSTR = "Text"
                                Case 2
                                    l_tablenameSTR = "Value"
                                Case 11
                                    l_tablenameSTR = "MemoryAddress"
                                Case 4
                                    l_tablenameSTR = "Led"
                                Case 5
                                    l_tablenameSTR = "Gauge"
                                Case 6
                                    l_tablenameSTR = "Slider"
                                Case 13
                                    l_tablenameSTR = "MemoryView"
                            End Select

                            ' The row is created from the table matching the type code, so its
                            ' columns, and their defaults, are the ones defined for that control
                            ' kind.
                            Dim l_DataRowDataTable As DataRow = dadaDS.Tables(l_tablenameSTR).NewRow

                            l_DataRowDataTable("Order") = l_CtrlWinClass.OrdineScritturaPerLogStoreEChart
                            ' Positions are divided by the application's scale factors so that
                            ' they are stored unscaled. For example posx 300 with ScaleX 1.5 gives
                            ' 200. CInt rounds halves to the even number, so 200.5 becomes 200.
                            l_DataRowDataTable("LocationX") = CInt(l_CtrlWinClass.posx / AppContext.AppContext.ScaleX)
                            l_DataRowDataTable("LocationY") = CInt(l_CtrlWinClass.posy / AppContext.AppContext.ScaleY)

                            l_DataRowDataTable("CustomTitle") = l_CtrlWinClass.CustomTitle

                            ' Alert and ok ranges are written for every type except Text and
                            ' MemoryView. GetRangeValuesStrings fills three strings that are
                            ' stored as they come back.
                            Select Case l_ComboSelectionInt
                                Case 1, 13 'Text, MemoryView

                                Case Else
                                    Dim l_RedAlertRangesSTR As String = ""
                                    Dim l_YellowAlertSTR As String = ""
                                    Dim l_OkRangesSTR As String = ""
                                    l_CtrlWinClass.GetRangeValuesStrings(l_RedAlertRangesSTR, l_YellowAlertSTR, l_OkRangesSTR)
                                    l_DataRowDataTable("RedAlertRanges") = l_RedAlertRangesSTR
                                    l_DataRowDataTable("YellowAlertRanges") = l_YellowAlertSTR
                                    l_DataRowDataTable("OkRanges") = l_OkRangesSTR
                            End Select

                            Select Case l_ComboSelectionInt
                                Case 1 'Text
                                    Dim l_StrDeviceNameSTR As String = ""
                                    Dim l_StrVarNameSTR As String = ""
                                    Dim l_StrAlignToDBSTR As String = ""
                                    l_CtrlWinClass.DbMis_set(l_StrDeviceNameSTR, l_StrVarNameSTR, l_StrAlignToDBSTR)
                                    l_DataRowDataTable("ValueForeColor") = l_CtrlWinClass.CustomValueForecolor
                                    l_DataRowDataTable("ValueBackColor") = l_CtrlWinClass.CustomValueBackcolor
                                    l_DataRowDataTable("Font") = SerializeFont(l_CtrlWinClass.Fonte)
                                    dadaDS.Tables(l_tablenameSTR).Rows.Add(l_DataRowDataTable)
                                ' All types bound to a device variable share this block: device
                                ' name, factory name, source variable type, EFI id, address and
                                ' sampling settings.
                                Case 2, 4, 5, 6, 11, 13
                                    l_DataRowDataTable("DeviceName") = l_CtrlWinClass.DbMisBasePuro_get()
                                    ' FactoryName is filled only for FACTORY sources. Every other
                                    ' source type stores an empty string rather than leaving the
                                    ' field null.
                                    If l_CtrlWinClass.VarAddressAndSize.VarSource.Type = AddressType.FACTORY Then
                                        l_DataRowDataTable("FactoryName") = l_CtrlWinClass.VarAddressAndSize.VarSource.FactoryName
                                    Else
                                        l_DataRowDataTable("FactoryName") = ""
                                    End If
                                    l_DataRowDataTable("SourceVarType") = l_CtrlWinClass.DtbELFVarType
                                    ' The EFI id is always looked up on device 0's communication
                                    ' object, keyed by the control's base device name.
                                    l_DataRowDataTable("EFIID") = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(l_CtrlWinClass.DbMisBasePuro_get()).AskBaseCANId_Application_IDEFI

                                    ' CAN and FACTORY sources store the full address as "0x"
                                    ' followed by HEX_From_Dec's output. FLASH sources store "*"
                                    ' followed by the trimmed static table index, so index 7
                                    ' becomes "*7". Any other source type leaves Address at its
                                    ' default.
                                    Select Case l_CtrlWinClass.VarAddressAndSize.VarSource.Type
                                        Case AddressType.CAN, AddressType.FACTORY
                                            l_DataRowDataTable("Address") = "0x" & HEX_From_Dec(l_CtrlWinClass.VarAddressAndSize.VarSource.FullAddressProperty(IsGridVisible).ReadOnlyAddressValue())
                                        Case AddressType.FLASH
                                            l_DataRowDataTable("Address") = "*" & (CStr(l_CtrlWinClass.VarAddressAndSize.VarSource.StaticTableIndex)).Trim
                                    End Select

                                    l_DataRowDataTable("MinimumSamplingInterval") = l_CtrlWinClass.MinimumSamplingIntervalInSeconds
                                    l_DataRowDataTable("SamplingType") = l_CtrlWinClass.SamplingType

                                    ' The type-specific fields follow. Each case adds its own row
                                    ' to its table, so a type code without a case here is never
                                    ' added.
                                    Select Case l_ComboSelectionInt
                                        Case 2 'Value
                                            l_DataRowDataTable("ValueForeColor") = l_CtrlWinClass.CustomValueForecolor
                                            l_DataRowDataTable("ValueBackColor") = l_CtrlWinClass.CustomValueBackcolor
                                            l_DataRowDataTable("Font") = SerializeFont(l_CtrlWinClass.Fonte)
                                            l_DataRowDataTable("TitleForeColor") = l_CtrlWinClass.CustomTitleForeColor
                                            l_DataRowDataTable("TitleBackColor") = l_CtrlWinClass.CustomTitleBackColor
                                            l_DataRowDataTable("TitlePosition") = l_CtrlWinClass.CustomTitlePosition
                                            l_DataRowDataTable("UnitPosition") = l_CtrlWinClass.CustomAuxiliaryTextPosition
                                            ' Text widths are also divided by ScaleX, for example
                                            ' 90 pixels at ScaleX 1.5 is stored as 60. All three
                                            ' width columns use only the horizontal factor.
                                            l_DataRowDataTable("TitleWidth") = CInt(l_CtrlWinClass.LarghezzaTesto1 / AppContext.AppContext.ScaleX)
                                            l_DataRowDataTable("UnitWidth") = CInt(l_CtrlWinClass.LarghezzaTesto2 / AppContext.AppContext.ScaleX)
                                            l_DataRowDataTable("ValueWidth") = CInt(l_CtrlWinClass.LarghezzaTestoV / AppContext.AppContext.ScaleX)
                                            l_DataRowDataTable("AlignToDB") = l_CtrlWinClass.AlignToDB
                                            ' MemorySize comes from CustomSize, evaluated with the
                                            ' current IsGridVisible value. The calibration branch
                                            ' uses VariableDesignedSize instead.
                                            l_DataRowDataTable("MemorySize") = l_CtrlWinClass.VarAddressAndSize.VarSource.CustomSize(IsGridVisible)
                                            l_DataRowDataTable("CustomDescription") = l_CtrlWinClass.CustomDescription
                                            l_DataRowDataTable("CustomUnit") = l_CtrlWinClass.CustomAuxiliaryText
                                            l_DataRowDataTable("CustomNumeratorGain") = l_CtrlWinClass.CustomScaling.G1
                                            l_DataRowDataTable("CustomNumeratorOffset") = l_CtrlWinClass.CustomScaling.O1
                                            l_DataRowDataTable("CustomDenominatorGain") = l_CtrlWinClass.CustomScaling.G2
                                            l_DataRowDataTable("CustomDenominatorOffset") = l_CtrlWinClass.CustomScaling.O2
                                            l_DataRowDataTable("CustomAuxiliaryGain") = l_CtrlWinClass.CustomScaling.G3
                                            l_DataRowDataTable("CustomAuxiliaryOffset") = l_CtrlWinClass.CustomScaling.O3
                                            ' The scaling pairs G1/O1, G2/O2 and G3/O3 are stored
                                            ' under numerator, denominator and auxiliary names,
                                            ' together with the conversion type, so the reader
                                            ' gets all six coefficients back.
                                            l_DataRowDataTable("CustomDataRepresentationType") = l_CtrlWinClass.CustomConversionANDType
                                            l_DataRowDataTable("CustomMaximumValue") = l_CtrlWinClass.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                                            l_DataRowDataTable("CustomMinimumValue") = l_CtrlWinClass.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                                            ' An empty custom format is replaced by "#", so the
                                            ' stored CustomFormat is never empty. The same
                                            ' substitution is repeated for MemoryAddress, Led,
                                            ' Gauge and Slider.
                                            If l_CtrlWinClass.CustomFormat <> "" Then
                                                l_DataRowDataTable("CustomFormat") = l_CtrlWinClass.CustomFormat
                                            Else
                                                l_DataRowDataTable("CustomFormat") = "#"
                                            End If
                                            l_DataRowDataTable("BitSequence") = l_CtrlWinClass.BitSequence
                                            ' The Value case stores BitIndex as it is. The other
                                            ' cases convert it with Str and Trim first.
                                            l_DataRowDataTable("BitIndex") = l_CtrlWinClass.BitIndex
                                            ' UMisEn is compared with 1, so only the value 1
                                            ' stores True in UnitEnable, and 0 or any other value
                                            ' stores False.
                                            l_DataRowDataTable("UnitEnable") = l_CtrlWinClass.UMisEn = 1
                                            l_DataRowDataTable("CommandEnable") = l_CtrlWinClass.CommandEnabled
                                            l_DataRowDataTable("CommandValueON") = l_CtrlWinClass.CommandValue_ON
                                            l_DataRowDataTable("CommandValueOFF") = l_CtrlWinClass.CommandValue_OFF
                                            l_DataRowDataTable("CommandImageType") = l_CtrlWinClass.CommandImage_Type
                                            l_DataRowDataTable("CommandShortCut") = l_CtrlWinClass.CommandShortCutIndex
                                            l_DataRowDataTable("CommandSize") = l_CtrlWinClass.CommandSize
                                            l_DataRowDataTable("CommandHue") = l_CtrlWinClass.CommandHue
                                            l_DataRowDataTable("CustomSliderManagement") = l_CtrlWinClass.CustomSliderManagement
                                            l_DataRowDataTable("SliderEnabled") = l_CtrlWinClass.SliderEnabled
                                            l_DataRowDataTable("SliderManualDisabling") = l_CtrlWinClass.SliderNonAutomaticDisabling
                                            l_DataRowDataTable("SliderMaximumPercentageChange") = l_CtrlWinClass.SliderMaximumPercentageChange
                                            l_DataRowDataTable("SliderChangeImmediatelyApplied") = l_CtrlWinClass.SliderChangeInstantlyApplied
                                            l_DataRowDataTable("StripChartRightAxisIsVisible") = l_CtrlWinClass.RightAxisIsVisible
                                            l_DataRowDataTable("StripChartLeftAxisIsVisible") = l_CtrlWinClass.LeftAxisIsVisible
                                            l_DataRowDataTable("StripChartAutomaticMinimum") = l_CtrlWinClass.GraphAutomaticMinimum
                                            l_DataRowDataTable("StripChartAutomaticMaximum") = l_CtrlWinClass.GraphAutomaticMaximum
                                            l_DataRowDataTable("StripChartColor") = l_CtrlWinClass.GraphColor
                                            dadaDS.Tables(l_tablenameSTR).Rows.Add(l_DataRowDataTable)

                                        ' MemoryAddress stores the same fields as Value, except
                                        ' AlignToDB, and it writes BitIndex as trimmed text.
                                        Case 11 ' BOX IN FORMATO MemoryAddress
                                            l_DataRowDataTable("ValueForeColor") = l_CtrlWinClass.CustomValueForecolor
                                            l_DataRowDataTable("ValueBackColor") = l_CtrlWinClass.CustomValueBackcolor
                                            l_DataRowDataTable("Font") = SerializeFont(l_CtrlWinClass.Fonte)
                                            l_DataRowDataTable("TitleForeColor") = l_CtrlWinClass.CustomTitleForeColor
                                            l_DataRowDataTable("TitleBackColor") = l_CtrlWinClass.CustomTitleBackColor
                                            l_DataRowDataTable("TitlePosition") = l_CtrlWinClass.CustomTitlePosition
                                            l_DataRowDataTable("UnitPosition") = l_CtrlWinClass.CustomAuxiliaryTextPosition
                                            l_DataRowDataTable("TitleWidth") = CInt(l_CtrlWinClass.LarghezzaTesto1 / AppContext.AppContext.ScaleX)
                                            l_DataRowDataTable("UnitWidth") = CInt(l_CtrlWinClass.LarghezzaTesto2 / AppContext.AppContext.ScaleX)
                                            l_DataRowDataTable("ValueWidth") = CInt(l_CtrlWinClass.LarghezzaTestoV / AppContext.AppContext.ScaleX)
                                            l_DataRowDataTable("MemorySize") = l_CtrlWinClass.VarAddressAndSize.VarSource.CustomSize(IsGridVisible)
                                            l_DataRowDataTable("CustomDescription") = l_CtrlWinClass.CustomDescription
                                            l_DataRowDataTable("CustomUnit") = l_CtrlWinClass.CustomAuxiliaryText
                                            l_DataRowDataTable("CustomNumeratorGain") = l_CtrlWinClass.CustomScaling.G1
                                            l_DataRowDataTable("CustomNumeratorOffset") = l_CtrlWinClass.CustomScaling.O1
                                            l_DataRowDataTable("CustomDenominatorGain") = l_CtrlWinClass.CustomScaling.G2
                                            l_DataRowDataTable("CustomDenominatorOffset") = l_CtrlWinClass.CustomScaling.O2
                                            l_DataRowDataTable("CustomAuxiliaryGain") = l_CtrlWinClass.CustomScaling.G3
                                            l_DataRowDataTable("CustomAuxiliaryOffset") = l_CtrlWinClass.CustomScaling.O3
                                            l_DataRowDataTable("CustomDataRepresentationType") = l_CtrlWinClass.CustomConversionANDType
                                            l_DataRowDataTable("CustomMaximumValue") = l_CtrlWinClass.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                                            l_DataRowDataTable("CustomMinimumValue") = l_CtrlWinClass.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                                            If l_CtrlWinClass.CustomFormat <> "" Then
                                                l_DataRowDataTable("CustomFormat") = l_CtrlWinClass.CustomFormat
                                            Else
                                                l_DataRowDataTable("CustomFormat") = "#"
                                            End If
                                            l_DataRowDataTable("BitSequence") = l_CtrlWinClass.BitSequence
                                            ' Str puts a leading space before non-negative
                                            ' numbers, for example Str(3) is " 3", and Trim
                                            ' removes it, so "3" is stored.
                                            l_DataRowDataTable("BitIndex") = Trim(Str(l_CtrlWinClass.BitIndex))
                                            l_DataRowDataTable("UnitEnable") = l_CtrlWinClass.UMisEn = 1
                                            l_DataRowDataTable("CommandEnable") = l_CtrlWinClass.CommandEnabled
                                            l_DataRowDataTable("CommandValueON") = l_CtrlWinClass.CommandValue_ON
                                            l_DataRowDataTable("CommandValueOFF") = l_CtrlWinClass.CommandValue_OFF
                                            l_DataRowDataTable("CommandImageType") = l_CtrlWinClass.CommandImage_Type
                                            l_DataRowDataTable("CommandShortCut") = l_CtrlWinClass.CommandShortCutIndex
                                            l_DataRowDataTable("CommandSize") = l_CtrlWinClass.CommandSize
                                            l_DataRowDataTable("CommandHue") = l_CtrlWinClass.CommandHue
                                            l_DataRowDataTable("CustomSliderManagement") = l_CtrlWinClass.CustomSliderManagement
                                            l_DataRowDataTable("SliderEnabled") = l_CtrlWinClass.SliderEnabled
                                            l_DataRowDataTable("SliderManualDisabling") = l_CtrlWinClass.SliderNonAutomaticDisabling
                                            l_DataRowDataTable("SliderMaximumPercentageChange") = l_CtrlWinClass.SliderMaximumPercentageChange
                                            l_DataRowDataTable("SliderChangeImmediatelyApplied") = l_CtrlWinClass.SliderChangeInstantlyApplied
                                            l_DataRowDataTable("StripChartRightAxisIsVisible") = l_CtrlWinClass.RightAxisIsVisible
                                            l_DataRowDataTable("StripChartLeftAxisIsVisible") = l_CtrlWinClass.LeftAxisIsVisible
                                            l_DataRowDataTable("StripChartAutomaticMinimum") = l_CtrlWinClass.GraphAutomaticMinimum
                                            l_DataRowDataTable("StripChartAutomaticMaximum") = l_CtrlWinClass.GraphAutomaticMaximum
                                            l_DataRowDataTable("StripChartColor") = l_CtrlWinClass.GraphColor
                                            dadaDS.Tables(l_tablenameSTR).Rows.Add(l_DataRowDataTable)

                                        ' Led rows carry no colors or font. They add threshold
                                        ' limits, the lower and upper bounds, a control height and
                                        ' a LED color id on top of the shared scaling fields.
                                        Case 4 'Led
                                            l_DataRowDataTable("AlignToDB") = l_CtrlWinClass.AlignToDB
                                            l_DataRowDataTable("MemorySize") = l_CtrlWinClass.VarAddressAndSize.VarSource.CustomSize(IsGridVisible)
                                            l_DataRowDataTable("CustomDescription") = l_CtrlWinClass.CustomDescription
                                            l_DataRowDataTable("CustomUnit") = l_CtrlWinClass.CustomAuxiliaryText
                                            l_DataRowDataTable("CustomNumeratorGain") = l_CtrlWinClass.CustomScaling.G1
                                            l_DataRowDataTable("CustomNumeratorOffset") = l_CtrlWinClass.CustomScaling.O1
                                            l_DataRowDataTable("CustomDenominatorGain") = l_CtrlWinClass.CustomScaling.G2
                                            l_DataRowDataTable("CustomDenominatorOffset") = l_CtrlWinClass.CustomScaling.O2
                                            l_DataRowDataTable("CustomAuxiliaryGain") = l_CtrlWinClass.CustomScaling.G3
                                            l_DataRowDataTable("CustomAuxiliaryOffset") = l_CtrlWinClass.CustomScaling.O3
                                            l_DataRowDataTable("CustomDataRepresentationType") = l_CtrlWinClass.CustomConversionANDType
                                            l_DataRowDataTable("CustomMaximumValue") = l_CtrlWinClass.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                                            l_DataRowDataTable("CustomMinimumValue") = l_CtrlWinClass.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                                            If l_CtrlWinClass.CustomFormat <> "" Then
                                                l_DataRowDataTable("CustomFormat") = l_CtrlWinClass.CustomFormat
                                            Else
                                                l_DataRowDataTable("CustomFormat") = "#"
                                            End If
                                            l_DataRowDataTable("BitSequence") = l_CtrlWinClass.BitSequence
                                            l_DataRowDataTable("BitIndex") = Trim(Str(l_CtrlWinClass.BitIndex))
                                            l_DataRowDataTable("UnitEnable") = l_CtrlWinClass.UMisEn = 1
                                            l_DataRowDataTable("ThresholdMinimumValue") = l_CtrlWinClass.LedLimMinIng
                                            l_DataRowDataTable("ThresholdMaximumValue") = l_CtrlWinClass.LedLimMaxIng
                                            l_DataRowDataTable("ThresholdLowerExtreme") = l_CtrlWinClass.LowerBound
                                            l_DataRowDataTable("ThresholdUpperExtreme") = l_CtrlWinClass.UpperBound
                                            ' The same control size property fills ControlHeight
                                            ' for both Led and Gauge.
                                            l_DataRowDataTable("ControlHeight") = l_CtrlWinClass.LedOrGaugeOrCustomControlSize
                                            l_DataRowDataTable("LedColorID") = l_CtrlWinClass.LedColorID
                                            dadaDS.Tables(l_tablenameSTR).Rows.Add(l_DataRowDataTable)
                                        ' Gauge rows repeat the Led scaling fields and then add
                                        ' the divider, delay and major-step settings instead of
                                        ' thresholds.
                                        Case 5 'Gauge
                                            l_DataRowDataTable("AlignToDB") = l_CtrlWinClass.AlignToDB
                                            l_DataRowDataTable("MemorySize") = l_CtrlWinClass.VarAddressAndSize.VarSource.CustomSize(IsGridVisible)
                                            l_DataRowDataTable("CustomDescription") = l_CtrlWinClass.CustomDescription
                                            l_DataRowDataTable("CustomUnit") = l_CtrlWinClass.CustomAuxiliaryText
                                            l_DataRowDataTable("CustomNumeratorGain") = l_CtrlWinClass.CustomScaling.G1
                                            l_DataRowDataTable("CustomNumeratorOffset") = l_CtrlWinClass.CustomScaling.O1
                                            l_DataRowDataTable("CustomDenominatorGain") = l_CtrlWinClass.CustomScaling.G2
                                            l_DataRowDataTable("CustomDenominatorOffset") = l_CtrlWinClass.CustomScaling.O2
                                            l_DataRowDataTable("CustomAuxiliaryGain") = l_CtrlWinClass.CustomScaling.G3
                                            l_DataRowDataTable("CustomAuxiliaryOffset") = l_CtrlWinClass.CustomScaling.O3
                                            l_DataRowDataTable("CustomDataRepresentationType") = l_CtrlWinClass.CustomConversionANDType
                                            l_DataRowDataTable("CustomMaximumValue") = l_CtrlWinClass.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                                            l_DataRowDataTable("CustomMinimumValue") = l_CtrlWinClass.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                                            If l_CtrlWinClass.CustomFormat <> "" Then
                                                l_DataRowDataTable("CustomFormat") = l_CtrlWinClass.CustomFormat
                                            Else
                                                l_DataRowDataTable("CustomFormat") = "#"
                                            End If
                                            l_DataRowDataTable("BitSequence") = l_CtrlWinClass.BitSequence
                                            l_DataRowDataTable("BitIndex") = Trim(Str(l_CtrlWinClass.BitIndex))
                                            l_DataRowDataTable("UnitEnable") = l_CtrlWinClass.UMisEn = 1
                                            l_DataRowDataTable("ControlHeight") = l_CtrlWinClass.LedOrGaugeOrCustomControlSize
                                            l_DataRowDataTable("GaugeDivider") = l_CtrlWinClass.GaugeRequestedDivider
                                            l_DataRowDataTable("GaugeDelay") = l_CtrlWinClass.GaugeDelay
                                            l_DataRowDataTable("GaugeMajor") = l_CtrlWinClass.GaugeMajor
                                            dadaDS.Tables(l_tablenameSTR).Rows.Add(l_DataRowDataTable)
                                        ' Slider rows add the binary limits without scaling, a
                                        ' slider id stored as text, a binary default value and an
                                        ' orientation, besides colors and scaling.
                                        Case 6 'Slider
                                            l_DataRowDataTable("ValueForeColor") = l_CtrlWinClass.CustomValueForecolor
                                            l_DataRowDataTable("ValueBackColor") = l_CtrlWinClass.CustomValueBackcolor
                                            l_DataRowDataTable("Font") = SerializeFont(l_CtrlWinClass.Fonte)
                                            l_DataRowDataTable("TitleForeColor") = l_CtrlWinClass.CustomTitleForeColor
                                            l_DataRowDataTable("TitleBackColor") = l_CtrlWinClass.CustomTitleBackColor
                                            l_DataRowDataTable("AlignToDB") = l_CtrlWinClass.AlignToDB
                                            l_DataRowDataTable("MemorySize") = l_CtrlWinClass.VarAddressAndSize.VarSource.CustomSize(IsGridVisible)
                                            l_DataRowDataTable("CustomDescription") = l_CtrlWinClass.CustomDescription
                                            l_DataRowDataTable("CustomUnit") = l_CtrlWinClass.CustomAuxiliaryText
                                            l_DataRowDataTable("CustomNumeratorGain") = l_CtrlWinClass.CustomScaling.G1
                                            l_DataRowDataTable("CustomNumeratorOffset") = l_CtrlWinClass.CustomScaling.O1
                                            l_DataRowDataTable("CustomDenominatorGain") = l_CtrlWinClass.CustomScaling.G2
                                            l_DataRowDataTable("CustomDenominatorOffset") = l_CtrlWinClass.CustomScaling.O2
                                            l_DataRowDataTable("CustomAuxiliaryGain") = l_CtrlWinClass.CustomScaling.G3
                                            l_DataRowDataTable("CustomAuxiliaryOffset") = l_CtrlWinClass.CustomScaling.O3
                                            l_DataRowDataTable("CustomDataRepresentationType") = l_CtrlWinClass.CustomConversionANDType
                                            l_DataRowDataTable("CustomMaximumValue") = l_CtrlWinClass.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                                            l_DataRowDataTable("CustomMinimumValue") = l_CtrlWinClass.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                                            If l_CtrlWinClass.CustomFormat <> "" Then
                                                l_DataRowDataTable("CustomFormat") = l_CtrlWinClass.CustomFormat
                                            Else
                                                l_DataRowDataTable("CustomFormat") = "#"
                                            End If
                                            l_DataRowDataTable("BitSequence") = l_CtrlWinClass.BitSequence
                                            l_DataRowDataTable("BitIndex") = Trim(Str(l_CtrlWinClass.BitIndex))
                                            l_DataRowDataTable("UnitEnable") = l_CtrlWinClass.UMisEn = 1
                                            l_DataRowDataTable("BinaryMaximumValue") = l_CtrlWinClass.PotLimMaxCustom_NOT_scaled
                                            l_DataRowDataTable("BinaryMinimumValue") = l_CtrlWinClass.PotLimMinCustom_NOT_scaled
                                            l_DataRowDataTable("SliderID") = CStr(l_CtrlWinClass.PotSliderID)
                                            l_DataRowDataTable("DefaultBinaryValue") = l_CtrlWinClass.CustomDatoDefaultInBinario_positivo
                                            ' CustomPotSpedDefaultSeDisab is turned into a
                                            ' Boolean. Only 1 stores True.
                                            l_DataRowDataTable("SendDefaultValueWhenSliderIsDisabled") = (l_CtrlWinClass.CustomPotSpedDefaultSeDisab = 1)
                                            l_DataRowDataTable("Orientation") = l_CtrlWinClass.PotSliderOrientation
                                            ' For an encrypted export, the store-to-calibration
                                            ' flag, descriptor name and map visibility are cleared
                                            ' on the live control object itself, not just in the
                                            ' row. The window keeps those cleared values after the
                                            ' export returns.
                                            If i_CipherBoolean = True Then
                                                l_CtrlWinClass.StoreToCalibration1Enable = False
                                                l_CtrlWinClass.StoreDescriptorName = ""
                                                l_CtrlWinClass.StoreMapVisibility = False
                                            End If
                                            l_DataRowDataTable("StoreToCalibration1Enable") = l_CtrlWinClass.StoreToCalibration1Enable
                                            ' The descriptor name passes through PULISCI_STRINGA
                                            ' before it is stored. In an encrypted export it was
                                            ' just set to an empty string.
                                            l_DataRowDataTable("MapDescriptorName") = PULISCI_STRINGA(l_CtrlWinClass.StoreDescriptorName, False)
                                            l_DataRowDataTable("MapVisibility") = l_CtrlWinClass.StoreMapVisibility
                                            dadaDS.Tables(l_tablenameSTR).Rows.Add(l_DataRowDataTable)
                                        ' MemoryView rows store colors, font, memory size and the
                                        ' bytes per dump row, and they have no range or scaling
                                        ' fields.
                                        Case 13 'MemoryView
                                            l_DataRowDataTable("ValueForeColor") = l_CtrlWinClass.CustomValueForecolor
                                            l_DataRowDataTable("ValueBackColor") = l_CtrlWinClass.CustomValueBackcolor
                                            l_DataRowDataTable("Font") = SerializeFont(l_CtrlWinClass.Fonte)
                                            l_DataRowDataTable("TitleForeColor") = l_CtrlWinClass.CustomTitleForeColor
                                            l_DataRowDataTable("TitleBackColor") = l_CtrlWinClass.CustomTitleBackColor
                                            l_DataRowDataTable("MemorySize") = l_CtrlWinClass.VarAddressAndSize.VarSource.CustomSize(IsGridVisible)
                                            ' Bytes per row is 2 raised to the stored exponent, so
                                            ' an exponent of 4 gives 16. The ^ operator returns a
                                            ' Double, which the column then converts.
                                            l_DataRowDataTable("RowGroupByteCount") = 2 ^ (l_CtrlWinClass.EsponenteBase2NByteMemDumpRiga)
                                            dadaDS.Tables(l_tablenameSTR).Rows.Add(l_DataRowDataTable)
                                    End Select

                            End Select

                        End If
                    Next
                End If

            ' Calibration mode builds three tables: CalibrationValue, CalibrationCurve and
            ' CalibrationMap. Curve adds a grid flag and 2D chart columns, and Map adds 3D chart
            ' columns as well.
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

                Dim l_tablenameSTR As String = ""

                'CalibrationValue
                l_tablenameSTR = "CalibrationValue"
                dadaDS.Tables.Add(New DataTable(l_tablenameSTR))
                CreatePositionColumns(dadaDS, l_tablenameSTR)
                CreateDeviceColumns(dadaDS, l_tablenameSTR)
                CreateDescriptorColumns(dadaDS, l_tablenameSTR)

                'CalibrationCurve
                l_tablenameSTR = "CalibrationCurve"
                dadaDS.Tables.Add(New DataTable(l_tablenameSTR))
                CreatePositionColumns(dadaDS, l_tablenameSTR)
                CreateDeviceColumns(dadaDS, l_tablenameSTR)
                CreateDescriptorColumns(dadaDS, l_tablenameSTR)
                ' GridIsVisible is added directly to Curve and Map, because their row cases write
                ' it. CalibrationValue has no such column.
                dadaDS.Tables(l_tablenameSTR).Columns.Add("GridIsVisible", Type.GetType("System.Boolean"))
                Create2DChartColumns(dadaDS, l_tablenameSTR)
                'CalibrationMap
                l_tablenameSTR = "CalibrationMap"
                dadaDS.Tables.Add(New DataTable(l_tablenameSTR))
                CreatePositionColumns(dadaDS, l_tablenameSTR)
                CreateDeviceColumns(dadaDS, l_tablenameSTR)
                CreateDescriptorColumns(dadaDS, l_tablenameSTR)
                dadaDS.Tables(l_tablenameSTR).Columns.Add("GridIsVisible", Type.GetType("System.Boolean"))
                Create2DChartColumns(dadaDS, l_tablenameSTR)
                Create3DChartColumns(dadaDS, l_tablenameSTR)

                Dim l_TrackCountInt As Integer = 0

                ' This is the same walk over updatable controls as in display mode, with the same
                ' progress counter, but it uses type codes 103, 104 and 105.
                If ControlCache.ContainsKey(i_QueueindexInt) Then
                    For Each l_CtrlWinClass In ControlCache.Item(i_QueueindexInt).Values
                        If l_CtrlWinClass.CtrlAggiornabile Then
                            l_TrackCountInt += 1

                            AppContext.AppContext.MainForm.pazienza.Value = l_TrackCountInt

                            Select Case l_CtrlWinClass.tipo
                                Case 103
                                    l_tablenameSTR = "CalibrationValue"
                                Case 104
                                    l_tablenameSTR = "CalibrationCurve"
                                Case 105
                                    l_tablenameSTR = "CalibrationMap"
                            End Select

                            Dim l_DataRowDataTable As DataRow = dadaDS.Tables(l_tablenameSTR).NewRow

                            l_DataRowDataTable("DeviceName") = l_CtrlWinClass.DbMisBasePuro_get()
                            If l_CtrlWinClass.VarAddressAndSize.VarSource.Type = AddressType.FACTORY Then
                                l_DataRowDataTable("FactoryName") = l_CtrlWinClass.VarAddressAndSize.VarSource.FactoryName
                            Else
                                l_DataRowDataTable("FactoryName") = ""
                            End If
                            l_DataRowDataTable("SourceVarType") = l_CtrlWinClass.DtbELFVarType
                            l_DataRowDataTable("EFIID") = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(l_CtrlWinClass.DbMisBasePuro_get()).AskBaseCANId_Application_IDEFI

                            Select Case l_CtrlWinClass.VarAddressAndSize.VarSource.Type
                                Case AddressType.CAN, AddressType.FACTORY
                                    l_DataRowDataTable("Address") = "0x" & HEX_From_Dec(l_CtrlWinClass.VarAddressAndSize.VarSource.FullAddressProperty(IsGridVisible).ReadOnlyAddressValue())
                                Case AddressType.FLASH
                                    l_DataRowDataTable("Address") = "*" & (CStr(l_CtrlWinClass.VarAddressAndSize.VarSource.StaticTableIndex)).Trim
                            End Select
                            ' Calibration rows take MemorySize from VariableDesignedSize, not from
                            ' the CustomSize used in display rows.
                            l_DataRowDataTable("MemorySize") = l_CtrlWinClass.VarAddressAndSize.VarSource.VariableDesignedSize(IsGridVisible)

                            'AGGIUNGE QUI RIGA PER ELEMENTO DI CALIBRAZIONE:
                            l_DataRowDataTable("Descriptor") = FormStates(i_QueueindexInt).Base.Descriptor
                            ' The form keeps a 1-based calibration index, and the file stores it
                            ' 0-based. For example index 3 is written as 2.
                            l_DataRowDataTable("CalibrationNumber") = FormStates(i_QueueindexInt).Base.Calibration1BasedIndex - 1
                            l_DataRowDataTable("Category") = FormStates(i_QueueindexInt).Base.DescriptorCategory

                            ' The control's offset from the start of its calibration is stored
                            ' next to the absolute address, and Descriptor, CalibrationNumber and
                            ' Category are the same for every row, since they come from the form
                            ' state.
                            l_DataRowDataTable("OffsetFromCalibrationStartAddress") = l_CtrlWinClass.VarAddressAndSize.VarSource.CalibrationOffset
                            l_DataRowDataTable("MinimumSamplingInterval") = l_CtrlWinClass.MinimumSamplingIntervalInSeconds
                            l_DataRowDataTable("SamplingType") = l_CtrlWinClass.SamplingType
                            ' Unlike display rows, calibration positions are stored as raw posx
                            ' and posy, without dividing by ScaleX or ScaleY.
                            l_DataRowDataTable("LocationX") = l_CtrlWinClass.posx
                            l_DataRowDataTable("LocationY") = l_CtrlWinClass.posy
                            l_DataRowDataTable("Order") = l_CtrlWinClass.OrdineScritturaPerLogStoreEChart

                            ' CalibrationValue rows need nothing more. Curve rows add the 2D chart
                            ' type, the single-curve flag and grid visibility, and Map rows add
                            ' the 3D visibility, elevation and rotation on top.
                            Select Case l_CtrlWinClass.tipo
                                Case 103 'CalibrationValue
                                    dadaDS.Tables(l_tablenameSTR).Rows.Add(l_DataRowDataTable)

                                Case 104 'CalibrationCurve
                                    l_DataRowDataTable("TwoDChartType") = l_CtrlWinClass.TwoDChartType
                                    l_DataRowDataTable("TwoDChartSingleCurve") = l_CtrlWinClass.TwoDChartSingleCurve
                                    l_DataRowDataTable("GridIsVisible") = l_CtrlWinClass.GridIsVisible
                                    dadaDS.Tables(l_tablenameSTR).Rows.Add(l_DataRowDataTable)

                                Case 105 'CalibrationMap
                                    l_DataRowDataTable("TwoDChartType") = l_CtrlWinClass.TwoDChartType
                                    l_DataRowDataTable("TwoDChartSingleCurve") = l_CtrlWinClass.TwoDChartSingleCurve
                                    l_DataRowDataTable("GridIsVisible") = l_CtrlWinClass.GridIsVisible
                                    l_DataRowDataTable("ThreeDChartIsVisible") = l_CtrlWinClass.ThreeDChartIsVisible
                                    l_DataRowDataTable("ThreeDChartElevation") = l_CtrlWinClass.ThreeDChartElevation
                                    l_DataRowDataTable("ThreeDChartRotation") = l_CtrlWinClass.ThreeDChartRotation
                                    dadaDS.Tables(l_tablenameSTR).Rows.Add(l_DataRowDataTable)
                            End Select
                        End If
                    Next
                End If
        End Select

        ' XmlWriteMode.WriteSchema puts the table and column definitions, including types and
        ' default values, into the same file, so a reader can rebuild the typed tables without
        ' building the schema itself.
        dadaDS.WriteXml(l_XMLFilenameSTR, XmlWriteMode.WriteSchema)

        ' When encryption is on, the plain XML just written is read back in full, encrypted with
        ' the password built at the start, and written over the same .WDBX file. The file is only
        ' in its final form after this step.
        If i_CipherBoolean = True Then
            Dim l_FileContentsString As String = File.ReadAllText(l_XMLFilenameSTR)
            Dim l_EncryptedFileContentsString As String = EncryptUTF8(l_FileContentsString, l_OldPasswordSTR)
            File.WriteAllText(l_XMLFilenameSTR, l_EncryptedFileContentsString)
        End If

        ' The image is saved only when a bitmap was passed in. SaveJpegImage gets the .WDBX path
        ' and decides the image file's own name.
        If Not (i_BitMap Is Nothing) Then
            SaveJpegImage(i_BitMap, l_XMLFilenameSTR)
        End If
    End Sub

#End Region

End Module
End Namespace
