' Lays out one display control inside the editor's content panel. It sets the control's position,
' the sizes of its child parts and its colours from its type code and from the panel's current
' kind. In the quad aggregator kind, controls become full-width rows stacked in the order of
' _selectedIndexes, rotated by the vertical scroll bar, and the title and auxiliary column widths
' are measured across all of those rows. In other kinds, each control keeps its own scaled
' position, snapped through CalibrationTools. Measured widths are written back into the control
' record scaled by ScaleX, so the next call can reuse them.
Imports TalvaLor
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports MelriZa
Imports App.DeviceStatus
Imports App.KnobControl
Imports PotentiometerCalibration
Imports ApplicationRuntime
Imports MelriZaCommon
Imports AppContext.AppContext

Namespace DisplayEditor
    Partial Friend Class DisplayController

        ''' <summary>
        ''' b forces the value text of potentiometer and measure controls back to the
        ''' PassThroughText result for an empty string. i equal to 1 or 11 only makes the control
        ''' visible and skips every sizing step. j is passed by reference to the array refresh, k
        ''' requests LoadChannelFromDatabase before sizing, and m is forwarded to RefreshMemoryDump.
        ''' e is updated in place: its position, stored text widths, format, font, colours,
        ''' description and read time may all be rewritten.
        ''' </summary>
        Public Sub LayoutDisplayControl(ByVal b As Boolean, ByRef e As CtrlWinClass, Optional ByVal i As Integer = -1, Optional ByRef j As Boolean = False, Optional ByVal k As Boolean = True, Optional ByVal m As Boolean = True)
            ' yu receives the found flag from TryGetControl and is then reused as the flag
            ' argument of the later typed lookups by key.
            Dim yu As Boolean
            Dim found As Boolean
            Dim w As Integer
            Dim y As Integer
            ' Width available to one full row in the quad kind: the panel client width minus the
            ' vertical scroll bar and a 10 pixel margin. It stays 0 in other kinds, and it is read
            ' only inside quad branches.
            Dim movingHorizontalEntireRowWidth As Integer = 0
            ' Widest title and widest auxiliary text across the rows visited by the quad loop.
            ' Every quad row then uses these same widths, so titles, values and aux texts line up
            ' in columns; they stay 0 outside the quad kind.
            Dim MaxTItleWidth As Integer = 0
            Dim MaxAuxTitleWidth As Integer = 0
            Dim MeasuredWidth As Integer
            Dim FontHeight As Integer
            Dim tmp As String = ""
            Dim RigaScelta As Integer
            Dim PositionOnClientAreaObj As Control
            Dim kypress As Control
            Dim auxTextPosition As Short
            Dim titlePosition As Short

            ' Quad kind: position comes from the row order, not from the stored coordinates. The
            ' loop walks all selected rows, adding up the heights of the rows placed above e. It
            ' measures the titles and aux texts of every row, including those below e, so the
            ' column widths do not depend on which row is being laid out.
            If ResolveKind() = CalibrationTools.LoadStatus.AggregatoreControlliMisurePotenziometriQuad Then
                ' Example: a client width of 420 and a scroll bar width of 17 give a row width of
                ' 393.
                movingHorizontalEntireRowWidth = ContentPanel.ClientSize.Width - ContentPanel.Controls("VScrollBarO").Width - 10
                Dim mustRedraw As Boolean = True
                ' Rows start 5 pixels in from the panel's top-left corner.
                w = 5
                y = 5
                For am = 0 To _selectedIndexes.Count - 1
                    ' The scroll bar value chooses which selected row is drawn first; a value of 0
                    ' is treated as 1, so values 0 and 1 both start at the first row.
                    Dim am_i = DirectCast(ContentPanel.Controls("VScrollBarO"), VScrollBar).Value
                    If am_i = 0 Then
                        am_i = 1
                    End If
                    ' Rotated index with one wrap. Example: with 5 selected rows and scroll value
                    ' 3, am from 0 to 4 maps to indexes 2, 3, 4, 0, 1 of _selectedIndexes.
                    Dim amm = am + (am_i) - 1
                    If (amm >= _selectedIndexes.Count) Then
                        amm -= _selectedIndexes.Count
                    End If
                    Dim kkk = _selectedIndexes(amm)
                    ' All cached controls of this form are scanned for each selected row. Only
                    ' updatable controls whose write order equals the selected value take part, so
                    ' a selected value matching no cached control adds neither height nor width.
                    For Each pippo As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
                        If pippo.CtrlAggiornabile Then
                            If pippo.OrdineScritturaPerLogStoreEChart = kkk Then
                                ' Reaching e's own row clears mustRedraw, so only rows before e in
                                ' the rotated order add their height to y. Rows after e are still
                                ' measured for the shared widths.
                                If pippo.OrdineScritturaPerLogStoreEChart = e.OrdineScritturaPerLogStoreEChart Then
                                    mustRedraw = False
                                Else
                                    If mustRedraw Then
                                        kypress = New Control
                                        ' A row's height is counted only when its control is found
                                        ' by key; a row with no control adds no height, which
                                        ' moves e up.
                                        TryGetControl(pippo.MyKeyInCollection, found, kypress)
                                        If found Then
                                            y += kypress.Size.Height
                                        End If
                                    End If
                                End If
                                ' The text measured for the title column is the description for
                                ' type 4 and the BuildDisplayLabel result for every other type.
                                tmp = ""
                                Select Case pippo.tipo
                                    Case 4 'label
                                        tmp = (pippo.CustomDescription)
                                    Case Else
                                        tmp = BuildDisplayLabel(pippo, pippo.CustomTitle)
                                End Select
                                ' Blank titles are skipped, so they cannot change the shared title
                                ' width.
                                If Len(Trim(tmp)) > 0 Then
                                    MeasureText(pippo.Fonte, tmp, MeasuredWidth, FontHeight)
                                    If MeasuredWidth > MaxTItleWidth Then
                                        MaxTItleWidth = MeasuredWidth
                                    End If
                                End If
                                ' Aux text counts toward the shared aux width only when UMisEn is
                                ' 1 and the text is not blank.
                                If pippo.UMisEn = 1 And Trim(pippo.CustomAuxiliaryText) <> "" Then
                                    MeasureText(pippo.Fonte, pippo.CustomAuxiliaryText, MeasuredWidth, FontHeight)
                                    If MeasuredWidth > MaxAuxTitleWidth Then
                                        MaxAuxTitleWidth = MeasuredWidth
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

                RigaScelta = e.OrdineScritturaPerLogStoreEChart

            Else
                ' Outside the quad kind the stored position is in scaled units, and dividing by
                ' ScaleX gives panel pixels. The Double quotient is rounded when assigned to
                ' Integer; for example, posx 201 with ScaleX 2 gives 100.5, which rounds to 100
                ' because ties go to even.
                w = e.posx / AppContext.AppContext.ScaleX
                y = e.posy / AppContext.AppContext.ScaleY
                'se io sono ancorato devo andare su una posizione discreta
                Dim w2 As Integer = CalibrationTools.SnapToNearestEightMultiple(w)
                Dim y2 As Integer = CalibrationTools.SnapToNearestEightValue(y)
                ' The stored coordinate is rewritten only when snapping moved it, converting back
                ' with the same scale so the stored value matches the snapped pixel position. An
                ' unchanged position leaves e untouched.
                If Not w = w2 Then
                    w = w2
                    e.posx = w * AppContext.AppContext.ScaleX
                End If
                If Not y = y2 Then
                    y = y2
                    e.posy = y * AppContext.AppContext.ScaleY
                End If
            End If

            PositionOnClientAreaObj = New Control
            ' The control must already exist in the panel under e's key. If it does not, the
            ' method stops here: any snapped position has already been written into e, but no
            ' child is sized or shown.
            TryGetControl(e.MyKeyInCollection, yu, PositionOnClientAreaObj)
            If Not yu Then Exit Sub

            ' Left and Top are compared before being set, the pattern used throughout this method,
            ' so properties that already hold the target value are not reassigned.
            If DirectCast(ControlsByKey(e.MyKeyInCollection), Control).Left <> w Then DirectCast(ControlsByKey(e.MyKeyInCollection), Control).Left = w
            If DirectCast(ControlsByKey(e.MyKeyInCollection), Control).Top <> y Then DirectCast(ControlsByKey(e.MyKeyInCollection), Control).Top = y

            ' Controls that are not updatable get their new position but no font, size, colour or
            ' content changes.
            If e.CtrlAggiornabile Then
                If k Then
                    LoadChannelFromDatabase(e)
                End If

                ' i of 1 or 11 cuts the layout short: the control is only made visible, and font,
                ' sizing, colours and error reporting are all skipped.
                If i = 1 Or i = 11 Then
                    If Not DirectCast(ControlsByKey(e.MyKeyInCollection), Control).Visible Then DirectCast(ControlsByKey(e.MyKeyInCollection), Control).Visible = True
                Else
                    ' A font with a positive size and a non-empty name is kept. Any other font is
                    ' replaced by one built from the default virtual-control font's name and size,
                    ' and the Modified flag is set because e itself changed.
                    If e.Fonte.Size > 0 And e.Fonte.Name <> "" Then
                    Else
                        e.Fonte = New Font(MelriZaCommonModule.FontControlliVirtuali.Name, MelriZaCommonModule.FontControlliVirtuali.Size)
                        Modified = True
                    End If

                    ApplyControlFont(e)

                    ' In the quad kind both positions are forced to 1, whatever e stores. The quad
                    ' branches below place the parts in a single row and do not read these values.
                    auxTextPosition = e.CustomAuxiliaryTextPosition
                    If ResolveKind() = CalibrationTools.LoadStatus.AggregatoreControlliMisurePotenziometriQuad Then
                        auxTextPosition = 1
                    End If

                    titlePosition = e.CustomTitlePosition
                    If ResolveKind() = CalibrationTools.LoadStatus.AggregatoreControlliMisurePotenziometriQuad Then
                        titlePosition = 1
                    End If

                    ' The first type switch builds and sizes the type-specific child parts. A
                    ' second switch, after error reporting, finishes types 6, 4 and 5, and a third
                    ' handles the array types.
                    Select Case e.tipo
                        Case 6
                            ' Type 6 is laid out through its potentiometer control; its title is
                            ' set to the BuildDisplayLabel text on every call.
                            Dim lohSxz As Controllo_tipo_potenziometro = FindPotentiometer(e.MyKeyInCollection, yu)
                            lohSxz.MyPotTitle.Text = BuildDisplayLabel(e, e.CustomTitle)
                            ' With b set, the value text is reset even when it already holds text.
                            ' Otherwise it is filled only while still Nothing, so an existing
                            ' reading survives the relayout.
                            If b Then
                                SetPotentiometerValueText(lohSxz, PassThroughText(""))
                            Else
                                If lohSxz.MyPotValue.Text Is Nothing Then
                                    SetPotentiometerValueText(lohSxz, PassThroughText(""))
                                End If
                            End If
                            SetOrientation(e, e.PotSliderOrientation)
                            ' Text widths are stored scaled by AppContext.AppContext.ScaleX, the same units used when
                            ' they are read back.
                            e.LarghezzaTesto1 = lohSxz.MyPotTitle.Width * AppContext.AppContext.ScaleX
                            e.LarghezzaTestoV = lohSxz.MyPotValue.Width * AppContext.AppContext.ScaleX
                            ' Slider ids below 7 get a gold-to-orange cursor frame; ids of 7 and
                            ' above get a light-yellow-to-yellow one.
                            If e.PotSliderID < 7 Then
                                lohSxz.MyCursor.Frame.BackColor.Color1 = Color.Gold
                                lohSxz.MyCursor.Frame.BackColor.Color2 = Color.Orange
                            Else
                                lohSxz.MyCursor.Frame.BackColor.Color1 = Color.LightYellow
                                lohSxz.MyCursor.Frame.BackColor.Color2 = Color.Yellow
                            End If
                            HandlePotentiometerControl(e, lohSxz)
                        ' Types 11, 2 and 103 share a three-part layout: title, value (or a
                        ' command picture when CommandEnabled is set) and auxiliary text. Each
                        ' part's width and height are first computed into the W* locals. The parts
                        ' are then placed according to the kind and the title and aux positions,
                        ' and the resulting widths are stored back into e.
                        Case 11, 2, 103
                            'due label
                            Dim kkk1 As Controllo_tipo_misura
                            Dim DimmiIlControlloValoreCasellaDiTesto As Control
                            Dim GrigloAssenzaUnit As Boolean
                            Dim formatoDefault As String
                            Dim WTitleLeft, WTitleTop, WTitleWidth, WTitleHeight As Integer
                            Dim WValueLeft, WValueTop, WValueWidth, WValueHeight As Integer
                            Dim WAuxiliaryTextLeft, WAuxiliaryTextTop, WAuxiliaryTextWidth, WAuxiliaryTextHeight As Integer
                            Dim x2, hw, titolo_values_height, titolo_values_width As Integer
                            ' The measure control is fetched by the same key. The label text is
                            ' pushed into it before the title is sized, so MeasureText below
                            ' measures the text the title actually holds.
                            kkk1 = GetMeasureControl(e.MyKeyInCollection, yu)
                            Dim mustFillTitle As Boolean = True
                            Dim AuxFieldRequired As Boolean = True
                            Dim kkkgs = BuildDisplayLabel(e, e.CustomTitle)
                            kkk1.MyTitleText(kkkgs)

                            ' A blank label turns the title part off and its W* sizes stay 0. The
                            ' non-quad branches rely on this when they add the title width and
                            ' height into offsets.
                            If Len(Trim(kkkgs)) = 0 Then
                                mustFillTitle = False
                            Else
                                WTitleLeft = 0
                                WTitleTop = 0
                                ' A stored title width takes priority over the measured text
                                ' width. Example: LarghezzaTesto1 240 with ScaleX 2 gives a title
                                ' 120 pixels wide whatever the text measures. The height is the
                                ' measured font height in both cases.
                                If e.LarghezzaTesto1 > 0 Then
                                    WTitleWidth = CInt(e.LarghezzaTesto1 / AppContext.AppContext.ScaleX) + 0
                                    MeasureText(e.Fonte, kkk1.MyTitle.Text, MeasuredWidth, FontHeight)
                                    WTitleHeight = FontHeight + 0
                                Else
                                    MeasureText(e.Fonte, kkk1.MyTitle.Text, MeasuredWidth, FontHeight)
                                    WTitleWidth = (MeasuredWidth) + 0
                                    WTitleHeight = FontHeight + 0
                                End If
                            End If

                            ' The aux part is required only when UMisEn is nonzero and the aux
                            ' text is not blank. Its width follows the same stored-or-measured
                            ' rule as the title, using LarghezzaTesto2.
                            If e.UMisEn = 0 Or Trim(e.CustomAuxiliaryText) = "" Then
                                AuxFieldRequired = False
                            Else
                                kkk1.MyAuxiliaryTextText(e.CustomAuxiliaryText)
                                If e.LarghezzaTesto2 > 0 Then
                                    WAuxiliaryTextWidth = (e.LarghezzaTesto2 / AppContext.AppContext.ScaleX) + 0
                                    MeasureText(e.Fonte, (e.CustomAuxiliaryText), MeasuredWidth, FontHeight)
                                    WAuxiliaryTextHeight = FontHeight + 0
                                Else
                                    MeasureText(e.Fonte, (e.CustomAuxiliaryText), MeasuredWidth, FontHeight)
                                    WAuxiliaryTextWidth = (MeasuredWidth) + 0
                                    WAuxiliaryTextHeight = FontHeight + 0
                                End If
                            End If

                            ' Same reset rule as for type 6: b clears the value text; otherwise
                            ' only a value text that is still Nothing is initialised.
                            If b Then
                                SetMeasureValueText(kkk1, PassThroughText(""))
                            Else
                                If kkk1.MyValue.Text Is Nothing Then SetMeasureValueText(kkk1, PassThroughText(""))
                            End If

                            ' Only conversion codes 8, 12, 16 and 20 shifted left by 6 bits, that
                            ' is 512, 768, 1024 and 1280, get a default format.
                            Select Case e.CustomConversionANDType
                                Case 8 << 6, 12 << 6, 16 << 6, 20 << 6
                                    ' The byte count passed is the larger of the source's custom
                                    ' size and DtbNByte, capped at 8. Example: custom size 2 and
                                    ' DtbNByte 4 give 4, while custom size 12 gives 8.
                                    formatoDefault = EvneZa.DeterminaFormatDefaultCanale(e.DtbELFVarType, e.CustomConversionANDType, MathModule.MinOfInt(MathModule.MaxOfInt(e.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), e.DtbNByte), 8))
                                    ' The default fills only an empty CustomFormat, so a format
                                    ' already set is kept.
                                    If e.CustomFormat = "" Then e.CustomFormat = formatoDefault
                            End Select

                            ' With CommandEnabled, the value slot is taken by the command picture
                            ' box. The text value is hidden and the command state is re-evaluated
                            ' into LastAssignedSwitchStatus. The slot's size starts from the
                            ' picture box, with its height raised to the font height when the text
                            ' is taller. GrigloAssenzaUnit then makes the placement steps centre
                            ' the box instead of stretching it.
                            If e.CommandEnabled Then
                                'uso command enabled come flag per dire se io ho il tasto 3 stati o meno
                                'vado a prendere la larghezza effettiva in pixels del controllo che avra questo comando
                                DimmiIlControlloValoreCasellaDiTesto = CreateCommandPictureBox(kkk1, e)
                                kkk1.MyValueVisible(False)
                                e.LastAssignedSwitchStatus = EvaluateCommandState(e, "", False)
                                WValueWidth = DimmiIlControlloValoreCasellaDiTesto.Width
                                WValueHeight = DimmiIlControlloValoreCasellaDiTesto.Height
                                MeasureText(e.Fonte, BuildDisplayText(e), MeasuredWidth, FontHeight)
                                If FontHeight + 0 > DimmiIlControlloValoreCasellaDiTesto.Height Then WValueHeight = FontHeight + 0
                                GrigloAssenzaUnit = True
                            Else
                                ' The stored value width is reused only in the Standard kind, plus
                                ' 2 pixels of padding, and it grows to fit wider text. Example:
                                ' LarghezzaTestoV 100 with ScaleX 1 gives 102, and a measured text
                                ' of 110 widens it to 112. In other kinds, or with no stored
                                ' width, the measured width plus 2 is used.
                                If e.LarghezzaTestoV > 0 And ResolveKind() = CalibrationTools.LoadStatus.Standard Then
                                    WValueWidth = (e.LarghezzaTestoV / AppContext.AppContext.ScaleX) + 2
                                    MeasureText(e.Fonte, BuildDisplayText(e), MeasuredWidth, FontHeight)
                                    If MeasuredWidth > WValueWidth Then WValueWidth = MeasuredWidth + 2
                                    WValueHeight = FontHeight + 0
                                Else
                                    MeasureText(e.Fonte, BuildDisplayText(e), MeasuredWidth, FontHeight)
                                    WValueWidth = (MeasuredWidth) + 2
                                    WValueHeight = FontHeight + 0
                                End If

                                ' Without a command, the value text box itself is the slot that
                                ' gets positioned and stretched.
                                DimmiIlControlloValoreCasellaDiTesto = kkk1.MyValue
                                GrigloAssenzaUnit = False
                            End If

                            UpdateCommandVisibility(e)

                            ' Quad row layout: title at the left edge, aux text flush right, value
                            ' filling the gap. Every row uses the shared maximum widths so the
                            ' columns align.
                            If ResolveKind() = CalibrationTools.LoadStatus.AggregatoreControlliMisurePotenziometriQuad Then
                                If DimmiIlControlloValoreCasellaDiTesto.Top <> 0 Then DimmiIlControlloValoreCasellaDiTesto.Top = 0
                                WTitleWidth = MaxTItleWidth
                                WAuxiliaryTextWidth = MaxAuxTitleWidth
                                ' AuxFieldRequired is forced on, so the shared aux column is
                                ' reserved and shown in this row even when its own aux text is
                                ' blank or disabled.
                                AuxFieldRequired = True
                                ' hw is the value width left after the title and aux columns.
                                ' Example: row 393, title 120 and aux 60 give hw 213, with the
                                ' value starting at 120 and the aux text at 333.
                                x2 = movingHorizontalEntireRowWidth
                                hw = x2
                                If mustFillTitle Then
                                    hw -= WTitleWidth
                                    If Not DimmiIlControlloValoreCasellaDiTesto.Left = WTitleWidth Then DimmiIlControlloValoreCasellaDiTesto.Left = WTitleWidth
                                Else
                                    If DimmiIlControlloValoreCasellaDiTesto.Left <> 0 Then DimmiIlControlloValoreCasellaDiTesto.Left = 0
                                End If
                                If AuxFieldRequired Then
                                    hw -= WAuxiliaryTextWidth
                                End If
                                kkk1.ControlWidth(x2)
                                titolo_values_height = 0
                                'variabile temporanea che raccoglie l'altezza massima della riga
                                If mustFillTitle Then
                                    kkk1.MyTitleLeft(WTitleLeft)
                                    kkk1.MyTitleTop(WTitleTop)
                                    kkk1.MyTitleWidth(WTitleWidth)
                                    kkk1.MyTitleHeight(WTitleHeight)
                                    kkk1.MyTitleVisible(True)
                                    If titolo_values_height < WTitleHeight Then titolo_values_height = WTitleHeight
                                Else
                                    kkk1.MyTitleVisible(False)
                                End If
                                If AuxFieldRequired Then
                                    WAuxiliaryTextLeft = x2 - WAuxiliaryTextWidth
                                    kkk1.MyAuxiliaryTextLeft(WAuxiliaryTextLeft)
                                    kkk1.MyAuxiliaryTextTop(WAuxiliaryTextTop)
                                    kkk1.MyAuxiliaryTextWidth(WAuxiliaryTextWidth)
                                    kkk1.MyAuxiliaryTextHeight(WAuxiliaryTextHeight)
                                    kkk1.MyAuxiliaryTextVisible(True)
                                    If titolo_values_height < WAuxiliaryTextHeight Then titolo_values_height = WAuxiliaryTextHeight
                                Else
                                    kkk1.MyAuxiliaryTextVisible(False)
                                End If

                                ' When title and aux leave no room (hw 0 or less), the value slot
                                ' is hidden rather than given a zero or negative width. A command
                                ' picture keeps its own width; only a text value is stretched to
                                ' hw.
                                If hw > 0 Then
                                    If mustFillTitle Then
                                        If Not DimmiIlControlloValoreCasellaDiTesto.Left = WTitleWidth Then DimmiIlControlloValoreCasellaDiTesto.Left = WTitleWidth
                                    End If
                                    If Not e.CommandEnabled Then
                                        If Not DimmiIlControlloValoreCasellaDiTesto.Width = hw Then DimmiIlControlloValoreCasellaDiTesto.Width = hw
                                    End If
                                    If Not DimmiIlControlloValoreCasellaDiTesto.Visible Then DimmiIlControlloValoreCasellaDiTesto.Visible = True
                                    If titolo_values_height < WValueHeight Then titolo_values_height = WValueHeight
                                    If Not DimmiIlControlloValoreCasellaDiTesto.Height = WValueHeight Then DimmiIlControlloValoreCasellaDiTesto.Height = WValueHeight
                                Else
                                    If DimmiIlControlloValoreCasellaDiTesto.Visible Then DimmiIlControlloValoreCasellaDiTesto.Visible = False
                                End If
                                ' Row height is the tallest visible part plus 2 pixels.
                                kkk1.ControlHeight(titolo_values_height + 2)
                                If DimmiIlControlloValoreCasellaDiTesto.Top <> 0 Then DimmiIlControlloValoreCasellaDiTesto.Top = 0
                                ' comando_image_index and Anchor are set to the same fixed values
                                ' in both the quad branch and the other layout branches.
                                If kkk1.comando_image_index <> 255 Then kkk1.comando_image_index = 255
                                If kkk1.Anchor <> (AnchorStyles.Top Or AnchorStyles.Left) Then kkk1.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                                If Not kkk1.Visible Then kkk1.Visible = True

                            Else

                                ' titlePosition 0 stacks the title above the value, and any other
                                ' value puts it on the left. Within each, auxTextPosition 0 puts
                                ' the aux text below the value and any other value puts it on the
                                ' right, giving four arrangements.
                                If titlePosition = 0 Then
                                    'titolo sopra il valore
                                    WTitleLeft = 0
                                    WTitleTop = 0
                                    If Not mustFillTitle Then
                                        WTitleWidth = 0
                                        WTitleHeight = 0
                                    End If

                                    WValueLeft = 0
                                    ' With no title, WTitleHeight is 0, so the value starts at the
                                    ' top.
                                    WValueTop = WTitleTop + WTitleHeight
                                    If auxTextPosition = 0 Then
                                        'testo aux sotto il valore
                                        If mustFillTitle Then
                                            ' Stacked parts share one column as wide as the widest
                                            ' of title, value and aux text. Example: title 80,
                                            ' value 50 and aux 30 give 80 for all three and a
                                            ' control 82 wide.
                                            titolo_values_width = MathModule.MaxOfInt(WTitleWidth, WAuxiliaryTextWidth)
                                            titolo_values_width = MathModule.MaxOfInt(titolo_values_width, WValueWidth)
                                        Else
                                            titolo_values_width = WValueWidth
                                            titolo_values_width = MathModule.MaxOfInt(titolo_values_width, WAuxiliaryTextWidth)
                                        End If

                                        If mustFillTitle Then
                                            If Not WTitleWidth = titolo_values_width Then WTitleWidth = titolo_values_width
                                        End If

                                        If Not WValueWidth = titolo_values_width Then WValueWidth = titolo_values_width
                                        WAuxiliaryTextLeft = 0
                                        WAuxiliaryTextTop = WValueTop + WValueHeight
                                        WAuxiliaryTextWidth = titolo_values_width

                                        ' Without aux text its size is zeroed, so it adds nothing
                                        ' to the control height.
                                        If AuxFieldRequired Then
                                            WAuxiliaryTextWidth = titolo_values_width
                                        Else
                                            WAuxiliaryTextWidth = 0
                                            WAuxiliaryTextHeight = 0
                                        End If

                                        kkk1.ControlWidth(titolo_values_width + 2)
                                        ' Control height stacks the three parts plus 2; a missing
                                        ' title or aux part contributes 0.
                                        kkk1.ControlHeight(WTitleTop + WTitleHeight + WValueHeight + WAuxiliaryTextHeight + 2)

                                        If mustFillTitle Then
                                            kkk1.MyTitleLeft(WTitleLeft)
                                            kkk1.MyTitleTop(WTitleTop)
                                            kkk1.MyTitleWidth(WTitleWidth)
                                            kkk1.MyTitleHeight(WTitleHeight)
                                            kkk1.MyTitleVisible(True)
                                        Else
                                            kkk1.MyTitleVisible(False)
                                        End If
                                        If Not DimmiIlControlloValoreCasellaDiTesto.Top = WValueTop Then DimmiIlControlloValoreCasellaDiTesto.Top = WValueTop
                                        If Not GrigloAssenzaUnit Then
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft Then DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Width = WValueWidth Then DimmiIlControlloValoreCasellaDiTesto.Width = WValueWidth
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Height = WValueHeight Then DimmiIlControlloValoreCasellaDiTesto.Height = WValueHeight
                                        Else
                                            ' A command picture is not stretched; it is centred in
                                            ' the value column. Example: a column of 80 and a
                                            ' picture of 24 give Left 40 - 12 = 28. The division
                                            ' yields a Double, which is rounded when assigned to
                                            ' Left.
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft + (WValueWidth / 2) - (DimmiIlControlloValoreCasellaDiTesto.Width / 2) Then DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft + (WValueWidth / 2) - (DimmiIlControlloValoreCasellaDiTesto.Width / 2)
                                        End If
                                        If Not DimmiIlControlloValoreCasellaDiTesto.Visible Then DimmiIlControlloValoreCasellaDiTesto.Visible = True

                                        If AuxFieldRequired Then
                                            kkk1.MyAuxiliaryTextLeft(WAuxiliaryTextLeft)
                                            kkk1.MyAuxiliaryTextTop(WAuxiliaryTextTop)
                                            kkk1.MyAuxiliaryTextWidth(WAuxiliaryTextWidth)
                                            kkk1.MyAuxiliaryTextHeight(WAuxiliaryTextHeight)
                                            kkk1.MyAuxiliaryTextVisible(True)
                                        Else
                                            kkk1.MyAuxiliaryTextVisible(False)
                                        End If
                                    Else
                                        'testo aux a destra del valore
                                        If mustFillTitle Then
                                            ' Aux to the right: the title spans value plus aux.
                                            ' Example: title 100, value 50 and aux 30 give a width
                                            ' of 100, with the value widened to 70 and the aux
                                            ' text starting at 70. Without a title, the width is
                                            ' just value plus aux.
                                            titolo_values_width = MathModule.MaxOfInt(WTitleWidth, WValueWidth + WAuxiliaryTextWidth)
                                            If Not WTitleWidth = titolo_values_width Then WTitleWidth = titolo_values_width
                                        Else
                                            titolo_values_width = WValueWidth + WAuxiliaryTextWidth
                                        End If

                                        If Not WValueWidth = titolo_values_width - WAuxiliaryTextWidth Then WValueWidth = titolo_values_width - WAuxiliaryTextWidth

                                        If AuxFieldRequired Then
                                            ' The aux text shares the value's row, taking its top
                                            ' and height, so the control height below counts only
                                            ' title and value.
                                            WAuxiliaryTextLeft = WValueWidth
                                            WAuxiliaryTextTop = WValueTop
                                            WAuxiliaryTextHeight = WValueHeight
                                        Else
                                            WAuxiliaryTextWidth = 0
                                            WAuxiliaryTextHeight = 0
                                        End If

                                        kkk1.ControlWidth(titolo_values_width + 2)
                                        kkk1.ControlHeight(WTitleTop + WTitleHeight + WValueHeight + 2)

                                        If mustFillTitle Then
                                            kkk1.MyTitleLeft(WTitleLeft)
                                            kkk1.MyTitleTop(WTitleTop)
                                            kkk1.MyTitleWidth(WTitleWidth)
                                            kkk1.MyTitleHeight(WTitleHeight)
                                            kkk1.MyTitleVisible(True)
                                        Else
                                            kkk1.MyTitleVisible(False)
                                        End If
                                        If Not DimmiIlControlloValoreCasellaDiTesto.Top = WValueTop Then DimmiIlControlloValoreCasellaDiTesto.Top = WValueTop
                                        If Not GrigloAssenzaUnit Then
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft Then DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Width = WValueWidth Then DimmiIlControlloValoreCasellaDiTesto.Width = WValueWidth
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Height = WValueHeight Then DimmiIlControlloValoreCasellaDiTesto.Height = WValueHeight
                                        Else
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft + (WValueWidth / 2) - (DimmiIlControlloValoreCasellaDiTesto.Width / 2) Then DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft + (WValueWidth / 2) - (DimmiIlControlloValoreCasellaDiTesto.Width / 2)
                                        End If
                                        If Not DimmiIlControlloValoreCasellaDiTesto.Visible Then DimmiIlControlloValoreCasellaDiTesto.Visible = True

                                        If AuxFieldRequired Then
                                            kkk1.MyAuxiliaryTextLeft(WAuxiliaryTextLeft)
                                            kkk1.MyAuxiliaryTextTop(WAuxiliaryTextTop)
                                            kkk1.MyAuxiliaryTextWidth(WAuxiliaryTextWidth)
                                            kkk1.MyAuxiliaryTextHeight(WAuxiliaryTextHeight)
                                            kkk1.MyAuxiliaryTextVisible(True)
                                        Else
                                            kkk1.MyAuxiliaryTextVisible(False)
                                        End If
                                    End If
                                Else
                                    'titolo a sinistra del valore
                                    WTitleLeft = 0
                                    WTitleTop = 0
                                    If Not mustFillTitle Then
                                        WTitleWidth = 0
                                        WTitleHeight = 0
                                    End If

                                    ' Title on the left: the value starts at the title width,
                                    ' which is 0 when there is no title, and both start at the
                                    ' top.
                                    WValueLeft = WTitleWidth
                                    WValueTop = 0
                                    If auxTextPosition = 0 Then
                                        'testo aux sotto il valore
                                        WAuxiliaryTextTop = WValueTop + WValueHeight
                                        WAuxiliaryTextLeft = WValueLeft
                                        If AuxFieldRequired Then
                                            ' The value and the aux text below it are equalised to
                                            ' the wider of the two. The control is title plus that
                                            ' width wide and value plus aux tall, plus 2 each way;
                                            ' the title height is not added because the title sits
                                            ' beside them.
                                            titolo_values_width = MathModule.MaxOfInt(WAuxiliaryTextWidth, WValueWidth)
                                            If Not WAuxiliaryTextWidth = titolo_values_width Then WAuxiliaryTextWidth = titolo_values_width
                                            If Not WValueWidth = titolo_values_width Then WValueWidth = titolo_values_width
                                        Else
                                            WAuxiliaryTextWidth = 0
                                            WAuxiliaryTextHeight = 0
                                        End If

                                        kkk1.ControlWidth(WTitleWidth + WValueWidth + 2)
                                        kkk1.ControlHeight(WValueTop + WValueHeight + WAuxiliaryTextHeight + 2)

                                        If mustFillTitle Then
                                            kkk1.MyTitleLeft(WTitleLeft)
                                            kkk1.MyTitleTop(WTitleTop)
                                            kkk1.MyTitleWidth(WTitleWidth)
                                            kkk1.MyTitleHeight(WTitleHeight)
                                            kkk1.MyTitleVisible(True)
                                        Else
                                            kkk1.MyTitleVisible(False)
                                        End If

                                        If Not DimmiIlControlloValoreCasellaDiTesto.Top = WValueTop Then DimmiIlControlloValoreCasellaDiTesto.Top = WValueTop
                                        If Not GrigloAssenzaUnit Then
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft Then DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Width = WValueWidth Then DimmiIlControlloValoreCasellaDiTesto.Width = WValueWidth
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Height = WValueHeight Then DimmiIlControlloValoreCasellaDiTesto.Height = WValueHeight
                                        Else
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft + (WValueWidth / 2) - (DimmiIlControlloValoreCasellaDiTesto.Width / 2) Then DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft + (WValueWidth / 2) - (DimmiIlControlloValoreCasellaDiTesto.Width / 2)
                                        End If
                                        If Not DimmiIlControlloValoreCasellaDiTesto.Visible Then DimmiIlControlloValoreCasellaDiTesto.Visible = True

                                        If AuxFieldRequired Then
                                            kkk1.MyAuxiliaryTextLeft(WAuxiliaryTextLeft)
                                            kkk1.MyAuxiliaryTextTop(WAuxiliaryTextTop)
                                            kkk1.MyAuxiliaryTextWidth(WAuxiliaryTextWidth)
                                            kkk1.MyAuxiliaryTextHeight(WAuxiliaryTextHeight)
                                            kkk1.MyAuxiliaryTextVisible(True)
                                        Else
                                            kkk1.MyAuxiliaryTextVisible(False)
                                        End If
                                    Else
                                        'testo aux a destra del valore
                                        WAuxiliaryTextTop = 0
                                        ' All three parts sit in one line, with the aux text after
                                        ' the value. The control width is the sum of the three
                                        ' widths plus 2, and its height is the value height plus
                                        ' 2.
                                        WAuxiliaryTextLeft = WValueLeft + WValueWidth
                                        If Not AuxFieldRequired Then
                                            WAuxiliaryTextWidth = 0
                                            WAuxiliaryTextHeight = 0
                                        End If

                                        kkk1.ControlWidth(WTitleWidth + WValueWidth + WAuxiliaryTextWidth + 2)
                                        kkk1.ControlHeight(WValueTop + WValueHeight + 2)

                                        If mustFillTitle Then
                                            kkk1.MyTitleLeft(WTitleLeft)
                                            kkk1.MyTitleTop(WTitleTop)
                                            kkk1.MyTitleWidth(WTitleWidth)
                                            kkk1.MyTitleHeight(WTitleHeight)
                                            kkk1.MyTitleVisible(True)
                                        Else
                                            kkk1.MyTitleVisible(False)
                                        End If

                                        If Not DimmiIlControlloValoreCasellaDiTesto.Top = WValueTop Then DimmiIlControlloValoreCasellaDiTesto.Top = WValueTop
                                        If Not GrigloAssenzaUnit Then
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft Then DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Width = WValueWidth Then DimmiIlControlloValoreCasellaDiTesto.Width = WValueWidth
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Height = WValueHeight Then DimmiIlControlloValoreCasellaDiTesto.Height = WValueHeight
                                        Else
                                            If Not DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft + (WValueWidth / 2) - (DimmiIlControlloValoreCasellaDiTesto.Width / 2) Then DimmiIlControlloValoreCasellaDiTesto.Left = WValueLeft + (WValueWidth / 2) - (DimmiIlControlloValoreCasellaDiTesto.Width / 2)
                                        End If
                                        If Not DimmiIlControlloValoreCasellaDiTesto.Visible Then DimmiIlControlloValoreCasellaDiTesto.Visible = True

                                        If AuxFieldRequired Then
                                            kkk1.MyAuxiliaryTextLeft(WAuxiliaryTextLeft)
                                            kkk1.MyAuxiliaryTextTop(WAuxiliaryTextTop)
                                            kkk1.MyAuxiliaryTextWidth(WAuxiliaryTextWidth)
                                            kkk1.MyAuxiliaryTextHeight(WAuxiliaryTextHeight)
                                            kkk1.MyAuxiliaryTextVisible(True)
                                        Else
                                            kkk1.MyAuxiliaryTextVisible(False)
                                        End If
                                    End If
                                End If

                                ' Widths are stored scaled by AppContext.AppContext.ScaleX and divided by AppContext.AppContext.ScaleX when
                                ' read back. This happens only in grid layout, so compact layout
                                ' leaves the stored widths unchanged.
                                e.LarghezzaTesto1 = (kkk1.MyTitle.Width - 0) * AppContext.AppContext.ScaleX
                                e.LarghezzaTesto2 = (kkk1.MyAuxiliaryText.Width - 0) * AppContext.AppContext.ScaleX
                                ' The 2 subtracted here cancels the 2 pixels of padding added when
                                ' the value width was computed from LarghezzaTestoV, so repeated
                                ' layouts keep the same stored width. Example: a 102 pixel value
                                ' with ScaleX 1 stores 100, which the next call turns back into
                                ' 102.
                                e.LarghezzaTestoV = (kkk1.MyValue.Width - 2) * AppContext.AppContext.ScaleX

                                If kkk1.Anchor <> (AnchorStyles.Top Or AnchorStyles.Left) Then kkk1.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                                If kkk1.comando_image_index <> 255 Then kkk1.comando_image_index = 255

                                If Not kkk1.Visible Then kkk1.Visible = True
                            End If

                            ' HandleMeasureControl runs after all placement, for the quad and the
                            ' other layouts alike.
                            HandleMeasureControl(e, kkk1)

                        Case 1, 110
                            'gauge standard
                            Dim kk33 As Controllo_tipo_misura
                            ' Types 1 and 110 show only a centred title. They use the raw
                            ' CustomTitle rather than the BuildDisplayLabel text, and the control
                            ' wraps it with 2 pixels of margin.
                            kk33 = GetMeasureControl(e.MyKeyInCollection, yu)

                            kk33.MyTitle.Text = e.CustomTitle
                            kk33.MyTitle.TextAlign = HorizontalAlignment.Center
                            ' As with the value width, a stored title width is reused only in the
                            ' Standard kind; otherwise the measured width is used.
                            If e.LarghezzaTesto1 > 0 And ResolveKind() = CalibrationTools.LoadStatus.Standard Then
                                kk33.MyTitle.Width = (e.LarghezzaTesto1 / AppContext.AppContext.ScaleX)
                                MeasureText(e.Fonte, e.CustomTitle, MeasuredWidth, FontHeight)
                                kk33.MyTitle.Height = FontHeight + 0
                            Else
                                MeasureText(e.Fonte, e.CustomTitle, MeasuredWidth, FontHeight)
                                kk33.MyTitle.Width = (MeasuredWidth) + 0
                                kk33.MyTitle.Height = FontHeight + 0
                            End If
                            kk33.Width = kk33.MyTitle.Width + 2
                            kk33.Height = kk33.MyTitle.Height + 2
                            kk33.MyTitle.Left = 0
                            kk33.MyTitle.Top = 0
                            If Not kk33.MyTitle.Visible Then kk33.MyTitle.Visible = True
                            If ResolveKind() = CalibrationTools.LoadStatus.AggregatoreControlliMisurePotenziometriQuad Then
                                ' In the quad kind a narrower control is widened to the full row,
                                ' with the extra width given to the title; for example, a 150
                                ' pixel control in a 393 pixel row grows by 243. The stored width
                                ' is not updated in this branch, so a quad relayout leaves
                                ' LarghezzaTesto1 as it was.
                                If kk33.Width < movingHorizontalEntireRowWidth Then
                                    Dim dltdsa As Integer = movingHorizontalEntireRowWidth - kk33.Width
                                    kk33.MyTitle.Width += dltdsa
                                    kk33.Width += dltdsa
                                End If
                                kk33.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            Else
                                e.LarghezzaTesto1 = kk33.MyTitle.Width * AppContext.AppContext.ScaleX
                                kk33.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            End If
                            ' The description is cleared for these types, as it is for type 13.
                            e.CustomDescription = ""
                            If Not kk33.Visible Then kk33.Visible = True
                        Case 13 'memory dump
                            ' Type 13: the title label and the first row of its layout are both
                            ' sized to the measured font height. In the quad kind the same
                            ' measurement is repeated after the width is set to the row width.
                            Dim kkkk1 As Controllo_tipo_memorydump = GetMemoryDump(e.MyKeyInCollection, yu)
                            kkkk1.MyMemoryDumpTitle.Text = e.CustomTitle
                            MeasureText(e.Fonte, e.CustomTitle, MeasuredWidth, FontHeight)
                            CType(kkkk1.MyMemoryDumpTitle, Control).Height = FontHeight + 0
                            kkkk1.MyLayout.RowStyles(0).Height = FontHeight + 0
                            If ResolveKind() = CalibrationTools.LoadStatus.AggregatoreControlliMisurePotenziometriQuad Then
                                If Not kkkk1.Width = movingHorizontalEntireRowWidth Then kkkk1.Width = movingHorizontalEntireRowWidth
                                kkkk1.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                                MeasureText(e.Fonte, e.CustomTitle, MeasuredWidth, FontHeight)
                                CType(kkkk1.MyMemoryDumpTitle, Control).Height = FontHeight + 0
                                kkkk1.MyLayout.RowStyles(0).Height = FontHeight + 0
                            Else
                                ' Outside the quad kind the title width is stored scaled by
                                ' ScaleX, as for the other types.
                                e.LarghezzaTesto1 = CType(kkkk1.MyMemoryDumpTitle, Control).Width * AppContext.AppContext.ScaleX
                                kkkk1.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            End If
                            e.CustomDescription = ""
                            ' m is passed through to the memory dump refresh before the control is
                            ' shown.
                            RefreshMemoryDump(e, m)
                            If Not kkkk1.Visible Then kkkk1.Visible = True
                            HandleMemoryDumpControl(e, kkkk1)

                        Case 5
                            'gauge tipo 2
                            Dim kkk3 As Controllo_tipo_Gauge
                            kkk3 = GetGaugeControl(e.MyKeyInCollection, yu)

                            ' Type 5 is only handed to HandleGaugeControl here; its sizing happens
                            ' in the second switch below.
                            HandleGaugeControl(e, kkk3)
                    End Select

                    ' Error reporting runs for every type except 1, including types with no case
                    ' in these switches.
                    If e.tipo <> 1 Then
                        ReportErrorReason(e)
                    End If

                    Select Case e.tipo
                        Case 6
                            Dim kkk2 As Controllo_tipo_potenziometro
                            kkk2 = FindPotentiometer(e.MyKeyInCollection, yu)
                            ' Calibration table work is done only when the control has a
                            ' calibration password. The breakpoint index is refreshed on every
                            ' call. The table load is retried only until it first succeeds,
                            ' because its result is kept in tabellaCollegatacaricataCorrettamente.
                            If KnobController.HasCalibrationPassword(e) Then
                                kkk2.bp_3d_corrente = CalibrationTableTools.FindBreakPoint3Index(e)
                                If Not kkk2.tabellaCollegatacaricataCorrettamente Then
                                    kkk2.tabellaCollegatacaricataCorrettamente = CalibrationTableTools.LoadTableForBreakPoint(e.windowindex, e, kkk2, kkk2.MySideGrid)
                                End If
                                ' When the store map is visible, the side grid is given at least
                                ' one column. The last-edit trackers are reset to empty values and
                                ' to row and column 0.
                                If e.StoreMapVisibility Then
                                    If kkk2.MySideGrid.Columns.Count = 0 Then
                                        kkk2.MySideGrid.Columns.Add("0", "")
                                    End If
                                    kkk2.lastdato1 = ""
                                    kkk2.lastdato2 = ""
                                    kkk2.ultimaRigaModificata = 0
                                    kkk2.ultimaColonnaModificata = 0
                                End If
                            End If
                            ' The side grid layout is updated on every call, whether or not the
                            ' control has a calibration password.
                            UpdateSideGridLayout(e, kkk2)
                            If ResolveKind() = CalibrationTools.LoadStatus.AggregatoreControlliMisurePotenziometriQuad Then
                                kkk2.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                            Else
                                kkk2.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                            End If
                            If Not kkk2.Visible Then kkk2.Visible = True
                        Case 4
                            'led normale
                            SetLedColor(e, e.LedColorID)
                            ' LED colour and size are applied through their helpers first; the
                            ' control below is then sized from the same
                            ' LedOrGaugeOrCustomControlSize.
                            SetLedSize(e, e.LedOrGaugeOrCustomControlSize)

                            Dim kkk4 As Controllo_tipo_led
                            Dim ledHeight As Integer
                            Dim ledTitleSpace As Integer
                            kkk4 = GetLedControl(e.MyKeyInCollection, yu)

                            If ResolveKind() = CalibrationTools.LoadStatus.AggregatoreControlliMisurePotenziometriQuad Then
                                ' Quad LED row: the description sits on the left at the shared
                                ' title width and the LED is flush right. The row height is the
                                ' larger of the LED size and the font height. Example: row 393 and
                                ' size 16 put the LED at 377, and a 20 pixel font makes the row 20
                                ' tall.
                                ledHeight = e.LedOrGaugeOrCustomControlSize
                                kkk4.MyTitle.Text = e.CustomDescription
                                kkk4.MyTitle.TextAlign = HorizontalAlignment.Left
                                If Not kkk4.Width = movingHorizontalEntireRowWidth Then kkk4.Width = movingHorizontalEntireRowWidth
                                ledTitleSpace = kkk4.Width - e.LedOrGaugeOrCustomControlSize
                                MeasureText(e.Fonte, e.CustomDescription, MeasuredWidth, FontHeight)
                                kkk4.MyTitle.Width = MaxTItleWidth
                                If ledHeight < FontHeight + 0 Then ledHeight = FontHeight + 0
                                kkk4.Height = ledHeight
                                kkk4.MyTitle.Left = 0
                                kkk4.MyTitle.Top = 0
                                kkk4.MyTitle.Height = ledHeight
                                kkk4.MyLed.Left = (kkk4.Width - e.LedOrGaugeOrCustomControlSize)
                                If Not kkk4.MyTitle.Visible Then kkk4.MyTitle.Visible = True
                            Else
                                ' Outside the quad kind the LED is a square of the configured size
                                ' at the origin, with its title hidden.
                                kkk4.Width = e.LedOrGaugeOrCustomControlSize
                                kkk4.Height = e.LedOrGaugeOrCustomControlSize
                                kkk4.MyLed.Left = 0
                                kkk4.MyLed.Top = 0
                                If kkk4.MyTitle.Visible Then kkk4.MyTitle.Visible = False
                                kkk4.Refresh()
                            End If
                            If ResolveKind() = CalibrationTools.LoadStatus.AggregatoreControlliMisurePotenziometriQuad Then
                                kkk4.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            Else
                                kkk4.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            End If
                            If Not kkk4.Visible Then kkk4.Visible = True
                        Case 5
                            'gauge tipo 2
                            SetGaugeSize(e, e.LedOrGaugeOrCustomControlSize)
                            Dim what As Controllo_tipo_Gauge = GetGaugeControl(e.MyKeyInCollection, yu)
                            Dim gaugeHeight As Integer
                            ' The gauge scale is recomputed on every layout, before sizing, in
                            ' both kinds.
                            PollingModule.ComputeGaugeScale(e.windowindex, e)
                            If ResolveKind() = CalibrationTools.LoadStatus.AggregatoreControlliMisurePotenziometriQuad Then
                                gaugeHeight = e.LedOrGaugeOrCustomControlSize
                                MeasureText(e.Fonte, BuildDisplayLabel(e, e.CustomTitle), MeasuredWidth, FontHeight)
                                If Not what.Width = movingHorizontalEntireRowWidth Then what.Width = movingHorizontalEntireRowWidth
                                ' In the quad kind the gauge row follows the LED rule: full row
                                ' width, gauge flush right, and a height of at least the font
                                ' height of its label.
                                If gaugeHeight < FontHeight + 0 Then gaugeHeight = FontHeight + 0
                                what.Height = gaugeHeight
                                what.MyGauge_Left = (what.Width - e.LedOrGaugeOrCustomControlSize)
                            Else
                                ' Outside the quad kind the gauge is a square of the configured
                                ' size, with the gauge at the top-left.
                                what.Width = e.LedOrGaugeOrCustomControlSize
                                what.Height = e.LedOrGaugeOrCustomControlSize
                                'mettilo sempre a sinistra
                                what.MyGauge_Left = 0
                                what.MyGauge_Top = 0
                                what.Refresh()
                            End If

                            If ResolveKind() = CalibrationTools.LoadStatus.AggregatoreControlliMisurePotenziometriQuad Then
                                what.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            Else
                                what.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            End If
                            If Not what.Visible Then what.Visible = True
                    End Select

                    ' Equal value fore and back colours would make the value text invisible
                    ' against its background, so both are reset together to the module defaults
                    ' before being applied.
                    If e.CustomValueForecolor = e.CustomValueBackcolor Then
                        e.CustomValueForecolor = MelriZaCommonModule.DefaultValueTextColor
                        e.CustomValueBackcolor = MelriZaCommonModule.DefaultValueBackColor
                    End If
                    SetForeColor(e, e.CustomValueForecolor)
                    SetBackColor(e, e.CustomValueBackcolor)

                    SetTitleForeColor(e, e.CustomTitleForeColor)
                    SetTitleBackColor(e, e.CustomTitleBackColor)

                    Select Case e.tipo
                        Case 104, 105
                            'array
                            Dim kkk8i As Controllo_tipo_CalibrationArray
                            kkk8i = GetCalibrationArray(e.MyKeyInCollection, yu)
                            ' Array types 104 and 105 refresh using the window title returned by
                            ' CalibrationTools, with j passed by reference to that refresh.
                            Dim coregge72 = CalibrationTools.GetWindowTitle(e)
                            kkk8i.refreshdacentralina(coregge72, j)
                            ' LatestReadTime is stamped with Environment.TickCount, the
                            ' milliseconds since system start, only when the array reports the
                            ' Stable level.
                            If kkk8i.Stability = ECTConst.ArrayStabilitylevels.Stable Then
                                e.LatestReadTime = Environment.TickCount
                            End If
                            If Not kkk8i.Visible Then kkk8i.Visible = True
                    End Select
                End If
            End If
        End Sub

    End Class
End Namespace
