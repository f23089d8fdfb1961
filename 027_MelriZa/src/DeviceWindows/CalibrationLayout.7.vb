' Places and lays out one window control described by a CtrlWinClass record, either stacked in a
' scrolling compact list or at its stored grid position. In list mode a first pass walks the
' window's controls in the order held in _orderIndexes, shifted by the vertical scrollbar value.
' That pass finds how far down the arranged control sits and the widest title and auxiliary text,
' so every row can share the same column widths. The method then moves the live control, may sync
' it with the database and, unless only a move is asked for, rebuilds its font, texts, sizes,
' colours and tooltip for its type. Pixel widths are written back to the record multiplied by the
' DPI scale, and the next call divides by that scale to reuse them.
Imports TalvaLor, DorroLio
Imports CalneZa.EvneZa
Imports MelriZa

Namespace DeviceWindows
Partial Friend Class CalibrationLayout

    ''' <summary>
    ''' b set to True makes the value label be rewritten with PassThrough(""). Otherwise it is
    ''' rewritten only when its text is Nothing. An i of 1 or 11 limits the work to moving and
    ''' showing the control. k False skips SyncControlWithDatabase. j is handed ByRef to the
    ''' calibration array refresh, and m is passed on to RefreshMemoryDump. If no live control
    ''' exists under e.MyKeyInCollection, the method only computes the position, which in grid mode
    ''' can still rewrite e.posx and e.posy.
    ''' </summary>
    Public Sub ArrangeControl(ByVal b As Boolean, ByRef e As TalvaLor.CtrlWinClass, Optional ByVal i As Integer = -1, Optional ByRef j As Boolean = False, Optional ByVal k As Boolean = True, Optional ByVal m As Boolean = True)
        Dim TempControlPresente As Boolean
        Dim TextHt As Integer
        Dim vTextWd As Integer
        Dim loopControlPresente As Boolean
        ' Margins values serve as plain left/top/width/height boxes for the title, value and
        ' auxiliary text. They start at zero, so any part that is never measured keeps a zero size
        ' in the sums below.
        Dim titleposition As Margins
        Dim ValuePosition As Margins
        Dim auxiliarytextposition As Margins
        Dim vwidth As Integer
        Dim posx As Integer
        Dim posy As Integer
        ' Stays 0 outside list mode. Every use of it below is inside a list-mode branch, so the
        ' zero is never used as a real width.
        Dim MaxVarLabelsWidth As Integer = 0
        ' TextWd and cTextWd end the list-mode pass as the largest title width and the largest
        ' auxiliary text width among the listed controls. The list layout uses them so that titles
        ' and auxiliary texts line up in columns.
        Dim TextWd As Integer = 0
        Dim cTextWd As Integer = 0
        Dim lastOrder As Integer
        Dim f As Control
        ' aot picks the auxiliary text side: 0 puts it below the value, anything else to its
        ' right. tt picks the title side the same way: 0 puts it above the value, anything else to
        ' its left.
        Dim aot As Short
        Dim tt As Short
        ' List mode. The usable row width is the client width minus the scrollbar width minus 10.
        ' For example, a 400-pixel client with a 17-pixel scrollbar gives 373.
        If GetDisplayMode() = Common.WindowManager.Compact.GestioneVariabili Then
            ' determino la MaxLavelsWidth
            MaxVarLabelsWidth = Screen.ClientSize.Width - Screen.Controls("VScrollBarO").Width - 10
            ' determino la massima posizione x e y e per ogni visualizzata anche le max lunghezze dei testi
            Dim FirstCtrl As Boolean = True

            ' Every row starts 5 pixels from the left edge. posy also starts at 5 and then grows
            ' by the height of each control that comes before the arranged one.
            posx = 5
            '----------------------------------------------------------------------------------
            ' to introduce a valid offset  and avoid position shift due to storing variations
            '----------------------------------------------------------------------------------
            posy = 5

            ' Position in _orderIndexes after the scroll offset is applied and the index is
            ' wrapped.
            Dim IdxCorrettoVS As Integer
            ' Each entry of _orderIndexes is visited once. Each visit selects one write order, and
            ' all matching controls are measured.
            For j1 As Integer = 0 To _orderIndexes.Count - 1
                '----------------------------------------------------------------------------------
                ' to validate scroll index
                '----------------------------------------------------------------------------------
                Dim idxOffParmVS As Integer = CType(Screen.Controls("VScrollBarO"), VScrollBar).Value
                ' A scrollbar value of 0 is treated like 1, so an unscrolled list maps j1 = 0 to
                ' index 0.
                If idxOffParmVS = 0 Then
                    idxOffParmVS = 1
                End If


                ' With 5 entries and a scroll value of 3, j1 = 0 maps to 2, j1 = 3 maps to 5 and
                ' wraps to 0, and j1 = 4 maps to 6 and wraps to 1. The visit order therefore
                ' starts at the scrolled entry and wraps round to the start.
                IdxCorrettoVS = j1 + idxOffParmVS - 1
                If IdxCorrettoVS >= _orderIndexes.Count Then
                    '----------------------------------------------------------------------------------
                    ' index is out of bound
                    ' index correction on exit from the list
                    '----------------------------------------------------------------------------------
                    IdxCorrettoVS -= _orderIndexes.Count
                End If
                ' The write order value stored at the wrapped position. Controls are matched on
                ' this value, not on their place in the collection.
                Dim selectedordineElaborazionePerLogStoreEChart As Integer = _orderIndexes(IdxCorrettoVS)

                ' Only controls that belong to this window, are updatable and carry the selected
                ' write order take part in the measuring below.
                For Each e1 As CtrlWinClass In AppContext.AppState.AllControls
                    If e1.windowindex = WindowIndex Then
                        If e1.CtrlAggiornabile Then

                            If e1.OrdineScritturaPerLogStoreEChart = selectedordineElaborazionePerLogStoreEChart Then
                                ' Reaching the arranged control itself stops the height sum. From
                                ' then on posy no longer grows, but widths are still measured for
                                ' the rest of the list.
                                If e1.OrdineScritturaPerLogStoreEChart = e.OrdineScritturaPerLogStoreEChart Then
                                    ' stiamo riprogettando un controllo appena aggiunto o spostato, lo metto all'inizio
                                    FirstCtrl = False
                                Else
                                    ' While the arranged control has not been met, each earlier
                                    ' control's live height is added to posy. Example: two earlier
                                    ' rows 20 and 24 pixels high give posy = 5 + 20 + 24 = 49.
                                    If FirstCtrl Then
                                        ' stiamo assegnando la posizione a tutti i controlli meno uno, in teoria la posizione disponibile è 0 per
                                        ' l'elemento che dovrà essere appena aggiunto.
                                        ' in pratica prendiamo l'ordine dal'elemento aggiunto anche se non ancora riposizionato
                                        ' se la correzione lo deve portare sotto il title bar degli altri lo sistemiamo con la posy
                                        Dim tmpControlli As New Control
                                        ' A control with no live instance adds no height.
                                        TryGetControl(e1.MyKeyInCollection, loopControlPresente, tmpControlli)
                                        If loopControlPresente Then
                                            posy += tmpControlli.Size.Height
                                        End If
                                    End If
                                End If

                                ' The text measured here matches what the layout pass shows as the
                                ' title. It is the description for type 4 and the built display
                                ' text for every other type.
                                Dim etitletoshow As String = ""
                                ' determine title width 
                                Select Case e1.tipo
                                    Case 4 ' led
                                        etitletoshow = e1.CustomDescription
                                    Case Else
                                        etitletoshow = BuildDisplayText(e1, e1.CustomTitle)
                                End Select
                                ' determine CustomTitle width 
                                If Len(Trim(etitletoshow)) > 0 Then
                                    ' TextWd keeps only the widest title seen so far. TextHt is
                                    ' overwritten by every measurement.
                                    MeasureText(e1.Fonte, etitletoshow, vTextWd, TextHt)
                                    If vTextWd > TextWd Then
                                        TextWd = vTextWd
                                    End If

                                End If
                                ' determine auxiliary text width
                                If e1.UMisEn = 1 And (Trim(e1.CustomAuxiliaryText) <> "") Then
                                    ' Auxiliary texts count toward cTextWd only when UMisEn is 1
                                    ' and the text is not blank.
                                    MeasureText(e1.Fonte, e1.CustomAuxiliaryText, vTextWd, TextHt)
                                    If vTextWd > cTextWd Then
                                        cTextWd = vTextWd
                                    End If
                                End If
                            End If


                        End If
                    End If

                Next

            Next
            lastOrder = e.OrdineScritturaPerLogStoreEChart ' try set the new Visualizzato last following the previous
        Else
            ' store the values in row and col numbers
            posx = CInt(e.posx / AppContext2.AppContext.DpiScaleX)
            ' Grid mode. The stored coordinates are kept in DPI-scaled units, so they are divided
            ' by the scale factors to get pixels.
            posy = CInt(e.posy / AppContext2.AppContext.DpiScale)
            ' The pixel position is passed through the window manager's recalculation. For
            ' example, e.posx 150 at DpiScaleX 1.5 gives 100. If that comes back as 96, e.posx is
            ' rewritten as 144 so the record matches the adjusted position.
            Dim posx1 As Integer = Common.WindowManager.RiCalcolaLarghezzaX(posx)
            Dim posy1 As Integer = Common.WindowManager.RiCalcolaAltezzaY(posy)
            ' if needed batch the result
            If posx <> posx1 Then
                posx = posx1
                e.posx = posx * AppContext2.AppContext.DpiScaleX
            End If
            If posy <> posy1 Then
                posy = posy1
                e.posy = posy * AppContext2.AppContext.DpiScale
            End If
        End If


        f = New Control
        ' TempControlPresente stays False when the key has no live control, and then the rest of
        ' the method does nothing.
        TryGetControl(e.MyKeyInCollection, TempControlPresente, f)
        If TempControlPresente Then
            ' Left and Top are assigned only when they differ from the computed position, so a
            ' control already in place is not reassigned.
            If CType(Me.ControlsByKey(e.MyKeyInCollection), Control).Left <> posx Then CType(Me.ControlsByKey(e.MyKeyInCollection), Control).Left = posx
            If CType(Me.ControlsByKey(e.MyKeyInCollection), Control).Top <> posy Then CType(Me.ControlsByKey(e.MyKeyInCollection), Control).Top = posy
            ' Non-updatable controls are only moved. Syncing, styling and resizing all happen
            ' inside this block.
            If e.CtrlAggiornabile Then
                ' Skipped when k is False, so readings that are not yet complete during setup are
                ' not pushed into the control.
                If k Then
                    ' in case of initialization we don't update all the reading not yet complated
                    SyncControlWithDatabase(e)
                End If
                ' For these two i values the control keeps its current look and size and is only
                ' made visible at its new place.
                If i = 1 Or i = 11 Then
                    ' only move the control
                    If CType(Me.ControlsByKey(e.MyKeyInCollection), Control).Visible = False Then CType(Me.ControlsByKey(e.MyKeyInCollection), Control).Visible = True
                Else ' if font not defined set to default 
                    ' A font with no size or no name is replaced by the application default. The
                    ' window is then flagged as having modified data, so the replacement is kept
                    ' with the window state.
                    If e.Fonte.Size <= 0 Or e.Fonte.Name = "" Then
                        e.Fonte = New Font(AppContext.AppState.DefaultFont.Name, AppContext.AppState.DefaultFont.Size)
                        AppContext.AppState.WindowStates(WindowIndex).StatoDatiModificati = True
                    End If
                    ' The font is applied before any MeasureText call below, so measured sizes
                    ' match the font the control actually draws with.
                    ApplyFont(e)
                    aot = e.CustomAuxiliaryTextPosition
                    ' In list mode every control is forced to the title-left, auxiliary-text-right
                    ' arrangement, whatever its stored positions say.
                    If GetDisplayMode() = Common.WindowManager.Compact.GestioneVariabili Then aot = 1
                    tt = e.CustomTitlePosition
                    If GetDisplayMode() = Common.WindowManager.Compact.GestioneVariabili Then tt = 1
                    ' draw the control based on control type 
                    Select Case e.tipo
                        ' Potentiometer, per the case label. Its texts, orientation and cursor
                        ' colours are set here, and its linked table and width layout are handled
                        ' in the second Select Case further down.
                        Case 6 ' potentiometer

                            Dim potCtrl As Controllo_tipo_potenziometro
                            potCtrl = GetPotentiometer(e.MyKeyInCollection, TempControlPresente)
                            CType(potCtrl.MyPotTitle, Label).Text = BuildDisplayText(e, e.CustomTitle)

                            ' With b True the value text is always reset. Otherwise it is reset
                            ' only when it has never been set, which keeps a value that is already
                            ' shown.
                            If b Then
                                SetPotentiometerValueText(potCtrl, PassThrough(""))
                            Else
                                If CType(potCtrl.MyPotValue, Label).Text Is Nothing Then SetPotentiometerValueText(potCtrl, PassThrough(""))
                            End If
                            SetOrientation(e, e.SliderOrientation)
                            ' save label widths in the control class so we are driven by the CTPolitics database
                            e.LarghezzaTesto1 = potCtrl.MyPotTitle.Width * AppContext2.AppContext.DpiScaleX
                            ' The label widths are stored multiplied by DpiScaleX, the same units
                            ' that the measure branch divides by when it reads LarghezzaTesto1 and
                            ' LarghezzaTestoV back.
                            e.LarghezzaTestoV = potCtrl.MyPotValue.Width * AppContext2.AppContext.DpiScaleX
                            ' SliderID below 7 gets the gold-to-orange cursor gradient. Any higher
                            ' ID gets the light-yellow-to-yellow gradient.
                            If e.SliderID < 7 Then
                                potCtrl.MyCursor.Frame.BackColor.Color1 = Color.Gold
                                potCtrl.MyCursor.Frame.BackColor.Color2 = Color.Orange
                            Else
                                potCtrl.MyCursor.Frame.BackColor.Color1 = Color.LightYellow
                                potCtrl.MyCursor.Frame.BackColor.Color2 = Color.Yellow
                            End If


                        ' Measure-style controls (types 2, 11 and 103 per the label) share one
                        ' layout made of a title, a value or command box, and auxiliary text, all
                        ' placed inside MyCtrl.
                        Case 2, 11, 103 ' measure, io counter, chart
                            Dim MyCtrl As Controllo_tipo_misura
                            MyCtrl = GetMeasure(e.MyKeyInCollection, TempControlPresente)
                            Dim showTitle As Boolean = True
                            Dim showAuxiliartext As Boolean = True
                            ' A blank title hides the title part, and its box keeps a zero size.
                            Dim titletoshow As String = BuildDisplayText(e, e.CustomTitle)
                            MyCtrl.MyTitleText(titletoshow)
                            If Len(Trim(titletoshow)) = 0 Then
                                showTitle = False
                            Else
                                titleposition.Left = 0
                                titleposition.Top = 0
                                ' A stored width takes priority over the measured one, so a width
                                ' chosen earlier survives a later text change. The height is
                                ' always measured from the font.
                                If e.LarghezzaTesto1 > 0 Then
                                    titleposition.Width = CInt(e.LarghezzaTesto1 / AppContext2.AppContext.DpiScaleX)
                                    MeasureText(e.Fonte, MyCtrl.MyTitle.Text, vTextWd, TextHt)
                                    titleposition.Height = TextHt
                                Else
                                    MeasureText(e.Fonte, MyCtrl.MyTitle.Text, vTextWd, TextHt)
                                    titleposition.Width = vTextWd
                                    titleposition.Height = TextHt
                                End If
                            End If
                            ' The auxiliary text is shown only when UMisEn is non-zero and the
                            ' text is not blank. Its box follows the same rule as the title:
                            ' stored width if set, otherwise measured width, and always the
                            ' measured height.
                            If e.UMisEn = 0 Or (Trim(e.CustomAuxiliaryText) = "") Then
                                showAuxiliartext = False
                            Else
                                MyCtrl.MyAuxiliaryTextText(e.CustomAuxiliaryText)
                                If e.LarghezzaTesto2 > 0 Then
                                    auxiliarytextposition.Width = CInt(e.LarghezzaTesto2 / AppContext2.AppContext.DpiScaleX)
                                    MeasureText(e.Fonte, e.CustomAuxiliaryText, vTextWd, TextHt)
                                    auxiliarytextposition.Height = TextHt
                                Else
                                    MeasureText(e.Fonte, e.CustomAuxiliaryText, vTextWd, TextHt)
                                    auxiliarytextposition.Width = vTextWd
                                    auxiliarytextposition.Height = TextHt
                                End If
                            End If

                            ' Same rule as for the potentiometer: b forces a reset, and otherwise
                            ' only a value text that has never been set is reset.
                            If b Then
                                SetMeasureValueText(MyCtrl, PassThrough(""))
                            Else
                                If MyCtrl.MyValue.Text Is Nothing Then SetMeasureValueText(MyCtrl, PassThrough(""))
                            End If
                            ' For the four numeric conversion codes a default display format is
                            ' worked out. It is stored only when the record has no format yet, so
                            ' a user-set format is never overwritten.
                            Select Case e.CustomConversionANDType
                                Case &H200, &H300, &H400, &H500 ' numeric
                                    ' The size passed on is the larger of the variable's custom
                                    ' size and DtbNByte, capped at 8. For example, 2 and 4 give 4,
                                    ' and 2 and 12 give 8.
                                    Dim s As String = DeterminaFormatDefaultCanale(e.DtbELFVarType, e.CustomConversionANDType, CalneZa.MathModule.MinOfInt(CalneZa.MathModule.MaxOfInt(e.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable), e.DtbNByte), 8))
                                    If e.CustomFormat = "" Then e.CustomFormat = s
                            End Select
                            Dim vcomable As Control
                            Dim mod3 As Boolean
                            ' aaa b b b b 2 b c c c c 2 c ddd
                            ' aaa = title width      
                            ' bbb = auxiliaryText width
                            ' cccc = buttons placement
                            ' ddd = value txt field
                            ' (a: title;  b: auxiliaryText ; c: value ; d = buttons ; e= total    )
                            If e.CommandEnabled Then
                                ' When commands are enabled, the command control replaces the
                                ' value label as the box being laid out. The value label is
                                ' hidden, and mod3 marks that the box is centred rather than
                                ' stretched.
                                vcomable = InitAllCommandControls(MyCtrl, e)
                                MyCtrl.MyValueVisible(False)
                                ' The switch state is recomputed and stored as a byte, so the
                                ' command control starts from the current state.
                                e.LastAssignedSwitchStatus = CByte(CheckSwitchStatus(e, "", False)) ' reset the switch control status
                                ValuePosition.Width = vcomable.Width ' set the value box width as command actual box width
                                ValuePosition.Height = vcomable.Height ' set the value box height as command actual box height
                                MeasureText(e.Fonte, BuildDisplayFormat(e), vTextWd, TextHt)
                                ' The box is made at least as tall as the formatted value text, so
                                ' the row height also fits the text in the chosen font.
                                If TextHt > vcomable.Height Then ValuePosition.Height = TextHt
                                mod3 = True
                            Else
                                ' A stored value width is honoured only in the Schedatura mode. It
                                ' is converted back to pixels and padded by 2, and it still grows
                                ' if the formatted text is wider.
                                If e.LarghezzaTestoV > 0 And GetDisplayMode() = Common.WindowManager.Compact.Schedatura Then
                                    ' value width is predefined
                                    ValuePosition.Width = CInt(e.LarghezzaTestoV / AppContext2.AppContext.DpiScaleX + 2)
                                    MeasureText(e.Fonte, BuildDisplayFormat(e), vTextWd, TextHt)
                                    If vTextWd > ValuePosition.Width Then
                                        ValuePosition.Width = vTextWd + 2
                                    End If
                                    ValuePosition.Height = TextHt
                                Else
                                    ' value width is calculated
                                    MeasureText(e.Fonte, BuildDisplayFormat(e), vTextWd, TextHt)
                                    ' The 2-pixel pad is removed again when LarghezzaTestoV is
                                    ' saved, so the stored width and this padded width stay in
                                    ' step.
                                    ValuePosition.Width = vTextWd + 2
                                    ValuePosition.Height = TextHt
                                End If
                                vcomable = MyCtrl.MyValue
                                mod3 = False
                            End If
                            ' Button placement is worked out before the layout below reads the
                            ' command box size and position.
                            ArrangeCommandButtons(e)
                            ' List layout: one full-width row with the title column on the left,
                            ' the auxiliary column at the right edge and the value filling the
                            ' gap.
                            If GetDisplayMode() = Common.WindowManager.Compact.GestioneVariabili Then
                                ' not drawing buttons and set width to max available width semplify the height determination


                                If vcomable.Top <> 0 Then vcomable.Top = 0
                                ' Column widths come from the first pass, not from this control's
                                ' own text, so all rows line up. The auxiliary column is reserved
                                ' even when this control has no auxiliary text.
                                titleposition.Width = TextWd
                                auxiliarytextposition.Width = cTextWd
                                showAuxiliartext = True

                                ' With a 373-pixel row, TextWd 120 and cTextWd 40, the value gets
                                ' 373 - 120 - 40 = 213 pixels and starts at x = 120.
                                Dim myControlWidth As Integer = MaxVarLabelsWidth
                                Dim myctrlavailablewidth As Integer = myControlWidth
                                If showTitle Then
                                    myctrlavailablewidth -= titleposition.Width
                                    If vcomable.Left <> titleposition.Width Then vcomable.Left = titleposition.Width
                                Else
                                    If vcomable.Left <> 0 Then vcomable.Left = 0
                                End If
                                If showAuxiliartext Then
                                    myctrlavailablewidth -= auxiliarytextposition.Width
                                End If
                                MyCtrl.ControlWidth(myControlWidth)
                                Dim myctrlavailableheight As Integer = 0
                                If showTitle Then
                                    MyCtrl.MyTitleLeft(titleposition.Left)
                                    MyCtrl.MyTitleTop(titleposition.Top)
                                    MyCtrl.MyTitleWidth(titleposition.Width)
                                    MyCtrl.MyTitleHeight(titleposition.Height)
                                    MyCtrl.MyTitleVisible(True)
                                    If myctrlavailableheight < titleposition.Height Then myctrlavailableheight = titleposition.Height
                                Else
                                    MyCtrl.MyTitleVisible(False)
                                End If
                                If showAuxiliartext Then
                                    ' The auxiliary text is pinned to the right edge. In the
                                    ' example above its left is 373 - 40 = 333.
                                    auxiliarytextposition.Left = myControlWidth - auxiliarytextposition.Width
                                    MyCtrl.MyAuxiliaryTextLeft(auxiliarytextposition.Left)
                                    MyCtrl.MyAuxiliaryTextTop(auxiliarytextposition.Top)
                                    MyCtrl.MyAuxiliaryTextWidth(auxiliarytextposition.Width)
                                    MyCtrl.MyAuxiliaryTextHeight(auxiliarytextposition.Height)
                                    MyCtrl.MyAuxiliaryTextVisible(True)
                                    If myctrlavailableheight < auxiliarytextposition.Height Then myctrlavailableheight = auxiliarytextposition.Height
                                Else
                                    MyCtrl.MyAuxiliaryTextVisible(False)
                                End If
                                ' If the title and auxiliary columns use up the whole row, the
                                ' value box is hidden instead of being given a width of zero or
                                ' less.
                                If myctrlavailablewidth > 0 Then
                                    If showTitle Then If vcomable.Left <> titleposition.Width Then vcomable.Left = titleposition.Width ' move to the let, value box at title right edge
                                    ' Only the value label is stretched. A command box keeps its
                                    ' own width.
                                    If e.CommandEnabled = False Then If vcomable.Width <> myctrlavailablewidth Then vcomable.Width = myctrlavailablewidth ' expand the value box to the control left boundary as when button are visible 
                                    If vcomable.Visible = False Then vcomable.Visible = True
                                    If myctrlavailableheight < ValuePosition.Height Then myctrlavailableheight = ValuePosition.Height
                                    If vcomable.Height <> ValuePosition.Height Then vcomable.Height = ValuePosition.Height
                                Else
                                    If vcomable.Visible Then vcomable.Visible = False
                                End If
                                ' The row height is the tallest of title, auxiliary text and
                                ' value, plus 2.
                                MyCtrl.ControlHeight(myctrlavailableheight + 2)

                                If vcomable.Top <> 0 Then vcomable.Top = 0 ' value normalization

                                If MyCtrl.comando_image_index <> 255 Then MyCtrl.comando_image_index = 255
                                If MyCtrl.Anchor <> (AnchorStyles.Left Or AnchorStyles.Top) Then MyCtrl.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                                If MyCtrl.Visible = False Then MyCtrl.Visible = True
                            Else
                                ' Title above the value: the value starts just below the title.
                                ' With no title shown, the title box is zero-sized and the value
                                ' starts at the top.
                                If tt = 0 Then
                                    ' title above the value
                                    titleposition.Left = 0
                                    titleposition.Top = 0
                                    If showTitle = False Then
                                        titleposition.Width = 0
                                        titleposition.Height = 0
                                    End If
                                    ValuePosition.Left = 0
                                    ValuePosition.Top = titleposition.Top + titleposition.Height
                                    If aot = 0 Then
                                        ' auxiliary text below the value
                                        If showTitle Then
                                            ' Title, value and auxiliary text are stacked in one
                                            ' column as wide as the widest part. For example,
                                            ' widths 80, 50 and 30 give vwidth 80.
                                            vwidth = CalneZa.MathModule.MaxOfInt(titleposition.Width, auxiliarytextposition.Width)
                                            vwidth = CalneZa.MathModule.MaxOfInt(vwidth, ValuePosition.Width)
                                        Else
                                            vwidth = ValuePosition.Width
                                            vwidth = CalneZa.MathModule.MaxOfInt(vwidth, auxiliarytextposition.Width)
                                        End If
                                        If showTitle Then If titleposition.Width <> vwidth Then titleposition.Width = vwidth
                                        If ValuePosition.Width <> vwidth Then ValuePosition.Width = vwidth

                                        auxiliarytextposition.Left = 0
                                        auxiliarytextposition.Top = ValuePosition.Top + ValuePosition.Height
                                        auxiliarytextposition.Width = vwidth
                                        If showAuxiliartext Then ' position auxiliartext
                                            auxiliarytextposition.Width = vwidth
                                        Else
                                            auxiliarytextposition.Width = 0
                                            auxiliarytextposition.Height = 0
                                        End If
                                        ' Continuing the example with heights 15, 18 and 15, the
                                        ' control becomes 82 wide and 0 + 15 + 18 + 15 + 2 = 50
                                        ' high.
                                        MyCtrl.ControlWidth(vwidth + 2)
                                        MyCtrl.ControlHeight(titleposition.Top + _
                                                             titleposition.Height + _
                                                             ValuePosition.Height + _
                                                             auxiliarytextposition.Height + 2)
                                        If showTitle Then
                                            MyCtrl.MyTitleLeft(titleposition.Left)
                                            MyCtrl.MyTitleTop(titleposition.Top)
                                            MyCtrl.MyTitleWidth(titleposition.Width)
                                            MyCtrl.MyTitleHeight(titleposition.Height)
                                            MyCtrl.MyTitleVisible(True)
                                        Else
                                            MyCtrl.MyTitleVisible(False)
                                        End If
                                        If vcomable.Top <> ValuePosition.Top Then vcomable.Top = ValuePosition.Top
                                        ' A value label is stretched to fill its box. A command
                                        ' box keeps its size and is centred instead. For example,
                                        ' a box at left 0 with width 80 and a 40-wide command
                                        ' gives left 80/2 - 40/2 = 20.
                                        If mod3 = False Then
                                            ' set the value box under the title and above the right buttons 
                                            If vcomable.Left <> ValuePosition.Left Then vcomable.Left = ValuePosition.Left
                                            If vcomable.Width <> ValuePosition.Width Then vcomable.Width = ValuePosition.Width
                                            If vcomable.Height <> ValuePosition.Height Then vcomable.Height = ValuePosition.Height
                                        Else
                                            ' center the value into the value box below the title
                                            If vcomable.Left <> ValuePosition.Left + ValuePosition.Width / 2 - vcomable.Width / 2 Then _
                                                    vcomable.Left = CInt(ValuePosition.Left + ValuePosition.Width / 2 - vcomable.Width / 2)
                                        End If
                                        If vcomable.Visible = False Then vcomable.Visible = True
                                        If showAuxiliartext Then
                                            MyCtrl.MyAuxiliaryTextLeft(auxiliarytextposition.Left)
                                            MyCtrl.MyAuxiliaryTextTop(auxiliarytextposition.Top)
                                            MyCtrl.MyAuxiliaryTextWidth(auxiliarytextposition.Width)
                                            MyCtrl.MyAuxiliaryTextHeight(auxiliarytextposition.Height)
                                            MyCtrl.MyAuxiliaryTextVisible(True)
                                        Else
                                            MyCtrl.MyAuxiliaryTextVisible(False)
                                        End If
                                    Else
                                        ' auxiliary text at the right of the value
                                        If showTitle Then
                                            ' Value and auxiliary text sit side by side under the
                                            ' title, and the row is widened to the title if the
                                            ' title is wider. For example, title 100, value 50 and
                                            ' auxiliary 30 give vwidth 100. The value then grows
                                            ' to 70 and the auxiliary text starts at x = 70.
                                            vwidth = CalneZa.MathModule.MaxOfInt(titleposition.Width, ValuePosition.Width + auxiliarytextposition.Width)
                                            If titleposition.Width <> vwidth Then titleposition.Width = vwidth
                                        Else
                                            vwidth = ValuePosition.Width + auxiliarytextposition.Width
                                        End If
                                        If ValuePosition.Width <> vwidth - auxiliarytextposition.Width Then ValuePosition.Width = vwidth - auxiliarytextposition.Width
                                        If showAuxiliartext Then
                                            auxiliarytextposition.Left = ValuePosition.Width
                                            auxiliarytextposition.Top = ValuePosition.Top
                                            auxiliarytextposition.Height = ValuePosition.Height
                                        Else
                                            auxiliarytextposition.Width = 0
                                            auxiliarytextposition.Height = 0
                                        End If
                                        MyCtrl.ControlWidth(vwidth + 2)
                                        ' The auxiliary text shares the value's row, so it adds
                                        ' nothing to the height.
                                        MyCtrl.ControlHeight(titleposition.Top + titleposition.Height + ValuePosition.Height + 2)
                                        If showTitle Then
                                            MyCtrl.MyTitleLeft(titleposition.Left)
                                            MyCtrl.MyTitleTop(titleposition.Top)
                                            MyCtrl.MyTitleWidth(titleposition.Width)
                                            MyCtrl.MyTitleHeight(titleposition.Height)
                                            MyCtrl.MyTitleVisible(True)
                                        Else
                                            MyCtrl.MyTitleVisible(False)
                                        End If
                                        If vcomable.Top <> ValuePosition.Top Then vcomable.Top = ValuePosition.Top
                                        If mod3 = False Then
                                            If vcomable.Left <> ValuePosition.Left Then vcomable.Left = ValuePosition.Left
                                            If vcomable.Width <> ValuePosition.Width Then vcomable.Width = ValuePosition.Width
                                            If vcomable.Height <> ValuePosition.Height Then vcomable.Height = ValuePosition.Height
                                        Else
                                            If vcomable.Left <> ValuePosition.Left + ValuePosition.Width / 2 - vcomable.Width / 2 Then _
                                                vcomable.Left = CInt(ValuePosition.Left + ValuePosition.Width / 2 - vcomable.Width / 2)
                                        End If
                                        If vcomable.Visible = False Then vcomable.Visible = True
                                        ' position auxiliartext
                                        If showAuxiliartext Then
                                            MyCtrl.MyAuxiliaryTextLeft(auxiliarytextposition.Left)
                                            MyCtrl.MyAuxiliaryTextTop(auxiliarytextposition.Top)
                                            MyCtrl.MyAuxiliaryTextWidth(auxiliarytextposition.Width)
                                            MyCtrl.MyAuxiliaryTextHeight(auxiliarytextposition.Height)
                                            MyCtrl.MyAuxiliaryTextVisible(True)
                                        Else
                                            MyCtrl.MyAuxiliaryTextVisible(False)
                                        End If
                                    End If
                                Else
                                    ' title at the left of the value
                                    titleposition.Left = 0
                                    ' Title to the left of the value: the value starts at the
                                    ' title's right edge, and the title width is zero when the
                                    ' title is hidden.
                                    titleposition.Top = 0
                                    If showTitle = False Then
                                        titleposition.Width = 0
                                        titleposition.Height = 0
                                    End If
                                    ValuePosition.Left = titleposition.Width
                                    ValuePosition.Top = 0
                                    If aot = 0 Then
                                        ' auxiliary text below the value
                                        auxiliarytextposition.Top = ValuePosition.Top + ValuePosition.Height
                                        auxiliarytextposition.Left = ValuePosition.Left
                                        If showAuxiliartext Then
                                            ' The value and the auxiliary text below it share one
                                            ' column as wide as the wider of the two. Without
                                            ' auxiliary text the value keeps its own width.
                                            vwidth = CalneZa.MathModule.MaxOfInt(auxiliarytextposition.Width, ValuePosition.Width)
                                            If auxiliarytextposition.Width <> vwidth Then auxiliarytextposition.Width = vwidth
                                            If ValuePosition.Width <> vwidth Then ValuePosition.Width = vwidth
                                        Else
                                            auxiliarytextposition.Width = 0
                                            auxiliarytextposition.Height = 0
                                        End If
                                        ' Width is title plus value column plus 2. Height is value
                                        ' plus auxiliary text plus 2.
                                        MyCtrl.ControlWidth(titleposition.Width + ValuePosition.Width + 2)
                                        MyCtrl.ControlHeight(ValuePosition.Top + ValuePosition.Height + auxiliarytextposition.Height + 2)
                                        If showTitle Then
                                            MyCtrl.MyTitleLeft(titleposition.Left)
                                            MyCtrl.MyTitleTop(titleposition.Top)
                                            MyCtrl.MyTitleWidth(titleposition.Width)
                                            MyCtrl.MyTitleHeight(titleposition.Height)
                                            MyCtrl.MyTitleVisible(True)
                                        Else
                                            MyCtrl.MyTitleVisible(False)
                                        End If
                                        If vcomable.Top <> ValuePosition.Top Then vcomable.Top = ValuePosition.Top
                                        If mod3 = False Then
                                            If vcomable.Left <> ValuePosition.Left Then vcomable.Left = ValuePosition.Left
                                            If vcomable.Width <> ValuePosition.Width Then vcomable.Width = ValuePosition.Width
                                            If vcomable.Height <> ValuePosition.Height Then vcomable.Height = ValuePosition.Height
                                        Else
                                            If vcomable.Left <> ValuePosition.Left + ValuePosition.Width / 2 - vcomable.Width / 2 Then _
                                                vcomable.Left = CInt(ValuePosition.Left + ValuePosition.Width / 2 - vcomable.Width / 2)
                                        End If
                                        If vcomable.Visible = False Then vcomable.Visible = True
                                        ' position auxiliartext
                                        If showAuxiliartext Then
                                            MyCtrl.MyAuxiliaryTextLeft(auxiliarytextposition.Left)
                                            MyCtrl.MyAuxiliaryTextTop(auxiliarytextposition.Top)
                                            MyCtrl.MyAuxiliaryTextWidth(auxiliarytextposition.Width)
                                            MyCtrl.MyAuxiliaryTextHeight(auxiliarytextposition.Height)
                                            MyCtrl.MyAuxiliaryTextVisible(True)
                                        Else
                                            MyCtrl.MyAuxiliaryTextVisible(False)
                                        End If
                                    Else
                                        ' auxiliary text at the right of the value
                                        auxiliarytextposition.Top = 0
                                        ' All three parts sit on one line: title, then value, then
                                        ' auxiliary text directly after the value's right edge.
                                        auxiliarytextposition.Left = ValuePosition.Left + ValuePosition.Width
                                        If showAuxiliartext = False Then
                                            auxiliarytextposition.Width = 0
                                            auxiliarytextposition.Height = 0
                                        End If
                                        ' For example, widths 60, 50 and 30 give a control 142
                                        ' wide, and its height is the value height plus 2.
                                        MyCtrl.ControlWidth(titleposition.Width + ValuePosition.Width + auxiliarytextposition.Width + 2)
                                        MyCtrl.ControlHeight(ValuePosition.Top + ValuePosition.Height + 2)
                                        If showTitle Then
                                            MyCtrl.MyTitleLeft(titleposition.Left)
                                            MyCtrl.MyTitleTop(titleposition.Top)
                                            MyCtrl.MyTitleWidth(titleposition.Width)
                                            MyCtrl.MyTitleHeight(titleposition.Height)
                                            MyCtrl.MyTitleVisible(True)
                                        Else
                                            MyCtrl.MyTitleVisible(False)
                                        End If
                                        If vcomable.Top <> ValuePosition.Top Then vcomable.Top = ValuePosition.Top
                                        If mod3 = False Then
                                            If vcomable.Left <> ValuePosition.Left Then vcomable.Left = ValuePosition.Left
                                            If vcomable.Width <> ValuePosition.Width Then vcomable.Width = ValuePosition.Width
                                            If vcomable.Height <> ValuePosition.Height Then vcomable.Height = ValuePosition.Height
                                        Else
                                            If vcomable.Left <> ValuePosition.Left + ValuePosition.Width / 2 - vcomable.Width / 2 Then _
                                                vcomable.Left = CInt(ValuePosition.Left + ValuePosition.Width / 2 - vcomable.Width / 2)
                                        End If
                                        If vcomable.Visible = False Then vcomable.Visible = True
                                        ' position auxiliartext
                                        If showAuxiliartext Then
                                            MyCtrl.MyAuxiliaryTextLeft(auxiliarytextposition.Left)
                                            MyCtrl.MyAuxiliaryTextTop(auxiliarytextposition.Top)
                                            MyCtrl.MyAuxiliaryTextWidth(auxiliarytextposition.Width)
                                            MyCtrl.MyAuxiliaryTextHeight(auxiliarytextposition.Height)
                                            MyCtrl.MyAuxiliaryTextVisible(True)
                                        Else
                                            MyCtrl.MyAuxiliaryTextVisible(False)
                                        End If
                                    End If
                                End If
                                ' save label widths in the control class so we are driven by the CTPolitics database
                                e.LarghezzaTesto1 = MyCtrl.MyTitle.Width * AppContext2.AppContext.DpiScaleX
                                ' The final widths are stored in DPI-scaled units. For the value,
                                ' the 2-pixel pad is removed first, so with DpiScaleX 2 a 52-pixel
                                ' value box stores 100, which reads back next time as 100/2 + 2 =
                                ' 52. These saves are inside the non-list branch, so list-mode
                                ' column widths are never stored.
                                e.LarghezzaTesto2 = MyCtrl.MyAuxiliaryText.Width * AppContext2.AppContext.DpiScaleX
                                e.LarghezzaTestoV = (MyCtrl.MyValue.Width - 2) * AppContext2.AppContext.DpiScaleX
                                If MyCtrl.Anchor <> (AnchorStyles.Left Or AnchorStyles.Top) Then MyCtrl.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                                If MyCtrl.comando_image_index <> 255 Then MyCtrl.comando_image_index = 255
                                If MyCtrl.Visible = False Then MyCtrl.Visible = True

                            End If

                        ' Plain text controls (types 1 and 110 per the label) show only the title,
                        ' centred, and are sized to it with a 1-pixel margin on each side.
                        Case 1, 110 ' label, pasted variable
                            Dim tb As Controllo_tipo_misura
                            tb = GetMeasure(e.MyKeyInCollection, TempControlPresente)
                            tb.MyTitle.Text = e.CustomTitle
                            tb.MyTitle.TextAlign = HorizontalAlignment.Center
                            ' As for the value, a stored title width is used only in the
                            ' Schedatura mode. Otherwise the width is measured.
                            If e.LarghezzaTesto1 > 0 And GetDisplayMode() = Common.WindowManager.Compact.Schedatura Then
                                tb.MyTitle.Width = CInt(e.LarghezzaTesto1 / AppContext2.AppContext.DpiScaleX)
                                MeasureText(e.Fonte, e.CustomTitle, vTextWd, TextHt)
                                tb.MyTitle.Height = TextHt
                            Else
                                MeasureText(e.Fonte, e.CustomTitle, vTextWd, TextHt)
                                tb.MyTitle.Width = vTextWd
                                tb.MyTitle.Height = TextHt
                            End If
                            ' The control is 2 pixels larger than its title in each direction. The
                            ' title sits at 0,0.
                            tb.Width = tb.MyTitle.Width + 2
                            tb.Height = tb.MyTitle.Height + 2
                            tb.MyTitle.Left = 0
                            tb.MyTitle.Top = 0
                            If tb.MyTitle.Visible = False Then tb.MyTitle.Visible = True
                            If GetDisplayMode() = Common.WindowManager.Compact.GestioneVariabili Then
                                ' if control is narrower of available width expand 
                                ' title and control width to full available
                                If tb.Width < MaxVarLabelsWidth Then
                                    ' In list mode the title and control are widened to the full
                                    ' row. For example, a 102-wide control in a 373 row grows by
                                    ' 271, so the title becomes 371 wide.
                                    Dim diffwidth As Integer = MaxVarLabelsWidth - tb.Width
                                    tb.MyTitle.Width += diffwidth
                                    tb.Width += diffwidth
                                End If
                                tb.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            Else
                                e.LarghezzaTesto1 = tb.MyTitle.Width * AppContext2.AppContext.DpiScaleX
                                tb.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            End If
                            ' The description is cleared, so the tooltip set after this Select
                            ' Case is set from an empty text for this type.
                            e.CustomDescription = ""
                            If tb.Visible = False Then tb.Visible = True



                        ' Memory dump control (type 13 per the label): only the title text and the
                        ' height of the first layout row follow the font. The body is filled by
                        ' RefreshMemoryDump.
                        Case 13 ' memory dump
                            Dim tb As Controllo_tipo_memorydump
                            tb = GetMemoryDump(e.MyKeyInCollection, TempControlPresente)
                            CType(tb.MyMemoryDumpTitle, Label).Text = e.CustomTitle
                            MeasureText(e.Fonte, e.CustomTitle, vTextWd, TextHt)
                            tb.MyMemoryDumpTitle.Height = TextHt
                            ' The first row of the control's layout is sized to the title height,
                            ' so the title row follows the font.
                            tb.MyLayout.RowStyles(0).Height = TextHt
                            If GetDisplayMode() = Common.WindowManager.Compact.GestioneVariabili Then
                                ' In list mode only the width changes, to the full row. The height
                                ' is left as the control already has it.
                                If tb.Width <> MaxVarLabelsWidth Then tb.Width = MaxVarLabelsWidth
                                tb.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                                MeasureText(e.Fonte, e.CustomTitle, vTextWd, TextHt)
                                tb.MyMemoryDumpTitle.Height = TextHt
                                tb.MyLayout.RowStyles(0).Height = TextHt
                            Else
                                e.LarghezzaTesto1 = tb.MyMemoryDumpTitle.Width * AppContext2.AppContext.DpiScaleX
                                tb.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            End If
                            e.CustomDescription = ""
                            ' Called after the sizes are set, with m passed through unchanged.
                            RefreshMemoryDump(e, m)
                            If tb.Visible = False Then tb.Visible = True


                    End Select

                    ' Every updatable, non-move-only control gets its tooltip from
                    ' CustomDescription. Types that cleared it above get an empty tooltip.
                    SetToolTipText(e, e.CustomDescription)

                    ' Second per-type pass, run after the tooltip is set: the potentiometer's
                    ' linked table and width, and the size and placement of LEDs and gauges.
                    Select Case e.tipo
                        Case 6 ' potentiometer
                            '    ' etichette campo testo numerico

                            Dim tb As Controllo_tipo_potenziometro
                            tb = GetPotentiometer(e.MyKeyInCollection, TempControlPresente)

                            ' Only potentiometers with a linked table track the current breakpoint
                            ' and load that table into their side grid.
                            If ControlValidation.BitMaskHelper.HasLinkedTable(e) Then
                                tb.bp_3d_corrente = ControlTypes.DataBinder.GetCurrentBreakpoint(e)
                                ' The table is loaded only while the success flag is False. Once a
                                ' load succeeds, later calls reuse it, and a failed load is tried
                                ' again on the next call.
                                If tb.tabellaCollegatacaricataCorrettamente = False Then tb.tabellaCollegatacaricataCorrettamente = ControlTypes.DataBinder.LoadLinkedTable(e.windowindex, e, tb, tb.MySideGrid)
                                If e.StoreMapVisibility Then
                                    ' The side grid gets a single column if it has none. The last
                                    ' edited values and cell indexes are then cleared so that no
                                    ' earlier edit carries over.
                                    If tb.MySideGrid.Columns.Count = 0 Then tb.MySideGrid.Columns.Add("0", "")

                                    tb.lastdato1 = ""
                                    tb.lastdato2 = ""

                                    tb.ultimaRigaModificata = 0
                                    tb.ultimaColonnaModificata = 0

                                End If
                            End If
                            ' The potentiometer's width layout is applied after the table load,
                            ' since that load can fill the side grid.
                            ApplyWidthLayout(e, tb)
                            If GetDisplayMode() = Common.WindowManager.Compact.GestioneVariabili Then
                                tb.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            Else
                                tb.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            End If
                            If tb.Visible = False Then tb.Visible = True


                        ' LED (type 4 per the label): its colour and size are applied before the
                        ' control is fetched and laid out.
                        Case 4 ' led
                            ' custom image color
                            SetLedColor(e, e.LedColorID)

                            ' led dimensions
                            SetLedSize(e, e.LedOrGaugeSize)

                            Dim tb As Controllo_tipo_led
                            tb = GetLed(e.MyKeyInCollection, TempControlPresente)

                            If GetDisplayMode() = Common.WindowManager.Compact.GestioneVariabili Then
                                Dim ctrlHeight As Integer = e.LedOrGaugeSize
                                tb.MyTitle.Text = e.CustomDescription
                                tb.MyTitle.TextAlign = HorizontalAlignment.Left
                                If tb.Width <> MaxVarLabelsWidth Then tb.Width = MaxVarLabelsWidth
                                ' titlewidth is the row width left after the LED.
                                Dim titlewidth As Integer = tb.Width - e.LedOrGaugeSize
                                MeasureText(e.Fonte, e.CustomDescription, vTextWd, TextHt)
                                ' The title width is set to TextWd, the widest title from the
                                ' first pass. That pass measured LED descriptions too, so LED
                                ' titles line up with the titles of the other rows.
                                tb.MyTitle.Width = TextWd
                                ' The row is as tall as the LED or the description text, whichever
                                ' is taller.
                                If ctrlHeight < TextHt Then ctrlHeight = TextHt
                                tb.Height = ctrlHeight
                                tb.MyTitle.Left = 0
                                tb.MyTitle.Top = 0
                                tb.MyTitle.Height = ctrlHeight
                                ' The LED is pinned to the right edge of the full-width row.
                                tb.MyLed.Left = tb.Width - e.LedOrGaugeSize

                                If tb.MyTitle.Visible = False Then tb.MyTitle.Visible = True
                            Else
                                ' Outside list mode the control is just the square LED at 0,0 with
                                ' its title hidden, and it is repainted at once.
                                tb.Width = e.LedOrGaugeSize
                                tb.Height = e.LedOrGaugeSize
                                tb.MyLed.Left = 0
                                tb.MyLed.Top = 0
                                If tb.MyTitle.Visible Then tb.MyTitle.Visible = False

                                tb.Refresh()

                            End If

                            If GetDisplayMode() = Common.WindowManager.Compact.GestioneVariabili Then
                                ' not drawing buttons and set width to max available width semplify the height determination
                                tb.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            Else
                                tb.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            End If

                            If tb.Visible = False Then tb.Visible = True

                        ' Gauge (type 5 per the label): its size is applied and its address
                        ' resolved before layout. It has no title of its own.
                        Case 5 ' gauge
                            ' gauge dimensions
                            SetGaugeSize(e, e.LedOrGaugeSize)

                            Dim tb As Controllo_tipo_Gauge
                            tb = GetGauge(e.MyKeyInCollection, TempControlPresente)
                            AddressResolver.AddressResolver.ResolveAddress(e.windowindex, e)
                            If GetDisplayMode() = Common.WindowManager.Compact.GestioneVariabili Then
                                Dim ctrlHeight As Integer = e.LedOrGaugeSize
                                If tb.Width <> MaxVarLabelsWidth Then tb.Width = MaxVarLabelsWidth
                                ' TextHt holds whatever the most recent MeasureText call in this
                                ' method left in it, and it is used here as the minimum row
                                ' height.
                                If ctrlHeight < TextHt Then ctrlHeight = TextHt
                                tb.Height = ctrlHeight
                                ' As with the LED, the gauge is pinned to the right edge in list
                                ' mode and placed at 0,0 in a square control otherwise.
                                CType(tb.MyGauge, Control).Left = tb.Width - e.LedOrGaugeSize
                            Else
                                tb.Width = e.LedOrGaugeSize
                                tb.Height = e.LedOrGaugeSize
                                CType(tb.MyGauge, Control).Left = 0
                                CType(tb.MyGauge, Control).Top = 0
                                tb.Refresh()
                            End If
                            If GetDisplayMode() = Common.WindowManager.Compact.GestioneVariabili Then
                                tb.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            Else
                                tb.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                            End If
                            If tb.Visible = False Then tb.Visible = True

                    End Select
                    ' Matching fore and back colours would make the value unreadable, so both are
                    ' reset to the application defaults. The reset values stay in the record.
                    If e.CustomValueForecolor = e.CustomValueBackcolor Then
                        e.CustomValueForecolor = AppContext.AppState.DefaultValueForeColor
                        e.CustomValueBackcolor = AppContext.AppState.DefaultValueBackColor
                    End If
                    ' Colours are applied for every updatable control that gets past the move-only
                    ' check, including types that have no layout case above.
                    SetValueForeColor(e, e.CustomValueForecolor)
                    SetBackColor(e, e.CustomValueBackcolor)
                    SetTitleForeColor(e, e.CustomTitleForeColor)
                    SetTitleBackColor(e, e.CustomTitleBackColor)


                    ' Calibration arrays (types 104 and 105 per the label) get no size layout
                    ' here. They are refreshed from the id that the window manager builds for
                    ' their row type.
                    Select Case e.tipo
                        Case 104, 105 ' calibration array, mapped calibration array

                            Dim tb As Controllo_tipo_CalibrationArray
                            tb = GetCalibrationArray(e.MyKeyInCollection, TempControlPresente)
                            Dim idx As String = Common.WindowManager.Un_Id_che_Identifica_la_TipologiaRiga(e)
                            ' j is passed ByRef, so the refresh can report back to the caller
                            ' through it.
                            tb.refreshdacentralina(idx, j)
                            If j Then
                                ' configurazione modificata
                            End If

                            ' For an array whose stability is Statica, the record's last read time
                            ' is set to the current Environment.TickCount.
                            If tb.Stability = CalneZa.ECTConst.ArrayStabilitylevels.Statica Then e.LastReadTime = Environment.TickCount

                            If tb.Visible = False Then tb.Visible = True
                    End Select


                End If


            End If
        End If

    End Sub
End Class
End Namespace
