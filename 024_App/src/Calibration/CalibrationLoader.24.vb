' Loads one calibration table into its grid editor and sets up the editor's toolbar and animation
' state. The editor is chosen by indice and the table descriptor is CalibrationParams(indice,
' ntabella). LoadTable reads raw elements from VetXbytes and converts each one with the matching
' riga descriptor. It stores the raw values in the VectorDisplayService arrays and writes the
' converted values into Grid_Filter. Row 0 of the grid holds the Bp1 axis and column 0 holds the
' Bp2 axis. ApplyHeaderColors runs inside LoadTable before any cell is filled, and SplitIntToBytes
' is a standalone two-byte splitter.
Imports CalneZa.CommonModuleAC
Imports CalneZa.ECTConst
Imports CalneZa.EvneZa
Imports CalneZa.FormAndControlModule
Imports CalneZa.StringModule
Imports AppContext.AppState
Imports AppConstants.VectorDisplayHost
Imports ToolStripHelper
Imports CalibrationViewService
Imports CalibrationGrid

Namespace Calibration
Partial Module CalibrationLoader

    ''' <summary>
    ''' ass only controls the tail of the method: when True, ClearMemoData and UpdateToolbarButtons
    ''' are skipped. Element layout read from VetXbytes, starting at byte_inizio.QByte: an optional
    ''' single 3D value, then Bp1Count Bp1 axis points, then Bp2Count Bp2 axis points, then
    ''' Bp1Count*Bp2Count table values row by row. Equispaced tables have no stored axes.
    ''' </summary>
    Public Sub LoadTable(ByVal indice As Integer, ByVal ntabella As Integer, Optional ass As Boolean = False)
        Dim strmoltiplicatoreprotronico As String = ""

        'ricopio il flag di protonic reversal dentro la variabile della grafica
        CalibEditors(indice).Grid_Filter.ProtonicReversal = (VerFlagProtonicReversal = 1)

        HideDataViews(indice)
        ' The breakpoint label is cleared here so that only the 3D branch below shows it again.
        SetBp3dLabelAndText(indice, False, "", "")

        'accide il palefaccia dove verranno poi scritti info assi/plotta icon if exist
        CalibEditors(indice).LayOutVettore.RowStyles(0).Height = 0
        CalibEditors(indice).LayOutVettore.Refresh()

        'FILL VARIANTS COMBOS with TestoVer
        AggiornaTestoVers(indice, ntabella)
        ClearAnimationChannelTitles(indice)

        With CalibrationParams(indice, ntabella)
            ' Counts are applied before the grid is sized and its cells reset, so that the indices
            ' used below (0..Bp2Count rows, 0..Bp1Count columns) exist when cells are written.
            UpdateBpCountWithoutEvents(indice, .Bp2Count, .Bp1Count, .riga(2).Format)

            ReservedFlagHandlerTwo(indice, True)

            ResetGridHeaderHeight(indice)
            'MODIFICA DELLA DIMENSIONE DEL VETTORE DA VISUALIZZARE (NX ED RPM)
            VectorDisplayService.dimensioni_vettore_visualizzato(indice, .Bp2Count, .Bp1Count, GridStates(indice).GridTotRows, GridStates(indice).GridTotCols)

            ResetCellValues(indice)
            'SETTA I COLORI DEL VETTORE
            ApplyHeaderColors(indice, ntabella)
        End With

        ' After the branch below, this is the element offset from byte_inizio.QByte where table
        ' values begin: Bp1Count+Bp2Count for 2D, 1+Bp1Count+Bp2Count for 3D, and 0 for equispaced
        ' axes.
        Dim totale_precedente As Integer

        If Not CalibrationParams(indice, ntabella).Equispaziato Then

            If Not (CalibrationParams(indice, ntabella)).ThreeD_type Then

                ' BUTTON04 is shown only when the grid is not read-only, and the stored
                ' breakpoints are marked editable.
                CalibEditors(indice).SetToolbarItemVisibility(CalibEditors(indice).ToolStripVettore.Items.Item("BUTTON04"), Not GridStates(indice).Base.ReadOnlyFlag)
                Dim item = CalibEditors(indice).ToolStripVettore.Items.Item("BUTTON04")
                ToolbarItemHelper.SetButtonDefaultEnable(item)
                GridStates(indice).BPModificabileNelVettoreCorrente = True


                ' The Bp1 axis starts right at byte_inizio.QByte. The index grows by one per
                ' element whatever BytesSingolaVar is, so VetXbytes is addressed per element.
                totale_precedente = 0
                'compila prima i valori della prima dimensione
                For i As Integer = 0 To CalibrationParams(indice, ntabella).Bp1Count - 1
                    '(3) e ricava siV_bp2_filtratiento relativo
                    Dim val As ULong

                    ' If a read throws, it is logged and the element becomes 0, so a table
                    ' reaching past the buffer still loads with zeros instead of aborting.
                    Try
                        val = VetXbytes(indice, (CalibrationParams(indice, ntabella).byte_inizio.QByte + i) + totale_precedente)
                    Catch exc As Exception
                        SuperDebugPrint(exc.Message)
                        val = 0
                    End Try


                    ' riga(3) describes the Bp1 axis variable; the converted value goes only to
                    ' the grid, while the arrays keep the raw value.
                    Dim siV_filtrato As Double = ConvertRawToValue(val, (CalibrationParams(indice, ntabella).riga(3)), CalibrationParams(indice, ntabella).BytesSingolaVar, CalibrationParams(indice, ntabella).Signed)

                    'inserisce il valore nella grid e nella copia dentro .BP_struct
                    VectorDisplayService.vettore_visualizzato(indice, 0, i + 1) = val
                    ' The displayed array and the default array get the same raw value, so both
                    ' start equal after a load.
                    VectorDisplayService.vettore_default(indice, 0, i + 1) = val

                    'rappresenta
                    WriteRangeCell(indice, 0, i + 1, siV_filtrato, ntabella, 3)
                Next

                ' The Bp2 axis follows the Bp1 axis directly, converted with riga(4) and stored
                ' down column 0.
                totale_precedente += CalibrationParams(indice, ntabella).Bp1Count
                'compila prima i valori della seconda dimensione
                For i As Integer = 0 To CalibrationParams(indice, ntabella).Bp2Count - 1

                    '(3) e ricava siV_bp1_filtratiento relativo
                    Dim val As ULong
                    Try
                        val = VetXbytes(indice, (CalibrationParams(indice, ntabella).byte_inizio.QByte + i) + totale_precedente)
                    Catch exc As Exception
                        SuperDebugPrint(exc.Message)
                        val = 0
                    End Try
                    Dim siV_filtrato As Double = ConvertRawToValue(val, (CalibrationParams(indice, ntabella).riga(4)), CalibrationParams(indice, ntabella).BytesSingolaVar, CalibrationParams(indice, ntabella).Signed)

                    'inserisce il valore nella grid e nella copia dentro .BP_struct
                    VectorDisplayService.vettore_visualizzato(indice, i + 1, 0) = val
                    VectorDisplayService.vettore_default(indice, i + 1, 0) = val

                    'rappresenta
                    WriteRangeCell(indice, (i + 1), 0, siV_filtrato, ntabella, 4)
                Next

                ' Example: with Bp1Count=4 and Bp2Count=3, table values start 7 elements after
                ' byte_inizio.QByte.
                totale_precedente += CalibrationParams(indice, ntabella).Bp2Count

            Else 'tre dimensioni

                'imposta il pulsante toolbar buttonVettoreDefault 
                CalibEditors(indice).SetToolbarItemVisibility(CalibEditors(indice).ToolStripVettore.Items.Item("BUTTON04"), Not GridStates(indice).Base.ReadOnlyFlag)
                Dim item = CalibEditors(indice).ToolStripVettore.Items.Item("BUTTON04")
                ToolbarItemHelper.SetButtonDefaultEnable(item)
                GridStates(indice).BPModificabileNelVettoreCorrente = True


                ' In 3D tables the element at byte_inizio.QByte is the third-dimension value, so
                ' both axes start one element later.
                totale_precedente = 1

                Dim valore As ULong
                Try
                    valore = VetXbytes(indice, CalibrationParams(indice, ntabella).byte_inizio.QByte)
                Catch exc As Exception
                    SuperDebugPrint(exc.Message)
                    valore = 0
                End Try

                'determina il giusto valore reale analizzando anche i tipi > <= ---------------------
                Dim valreale As Double = ConvertRawToValue(valore, (CalibrationParams(indice, ntabella).riga(1)), CalibrationParams(indice, ntabella).BytesSingolaVar, CalibrationParams(indice, ntabella).Signed)
                '----------------------

                'stampa il voltaggio
                CalibEditors(indice).Grid_Filter.Top = TwipsToPixelsY(CalibEditors(indice), GridStates(indice).GPaneltop)

                Dim labtext As String = CalibrationParams(indice, ntabella).riga(1).VarName & " :"
                ' This is the only branch that makes the breakpoint label visible again after it
                ' was cleared at the start.
                SetBp3dLabelAndText(indice, True, labtext, FORMATTA_VALORE(valreale, CalibrationParams(indice, ntabella).riga(1).Format))

                'inserisce il campo descrizione
                SetNodeText(indice, ntabella, "cdesc", CalibrationParams(indice, ntabella).DescrizioneOggetto(IndiceLingua + 1) & " - " & CalibrationParams(indice, ntabella).riga(1).VarName & " :" & FORMATTA_VALORE(valreale, CalibrationParams(indice, ntabella).riga(1).Format), Nothing)

                'disabilita la chiusura e l'apertura della griglia di 2è dimensione in quanto non ce l'ho!
                CalibEditors(indice).LayOutVettore.RowStyles(0).Height = 0
                CalibEditors(indice).LayOutVettore.Refresh()


                'compila prima i valori della prima dimensione
                For i As Integer = 0 To CalibrationParams(indice, ntabella).Bp1Count - 1

                    '(3) e ricava siV_bp2_filtratiento relativo
                    Dim val As ULong
                    Try
                        val = VetXbytes(indice, (CalibrationParams(indice, ntabella).byte_inizio.QByte + i) + totale_precedente)
                    Catch exc As Exception
                        SuperDebugPrint(exc.Message)
                        val = 0
                    End Try


                    Dim siV_filtrato As Double = ConvertRawToValue(val, (CalibrationParams(indice, ntabella).riga(3)), CalibrationParams(indice, ntabella).BytesSingolaVar, CalibrationParams(indice, ntabella).Signed)

                    'inserisce il valore nella grid e nella copia dentro .BP_struct
                    VectorDisplayService.vettore_visualizzato(indice, 0, i + 1) = val
                    VectorDisplayService.vettore_default(indice, 0, i + 1) = val

                    'rappresenta
                    WriteRangeCell(indice, 0, i + 1, siV_filtrato, ntabella, 3)
                Next

                totale_precedente += CalibrationParams(indice, ntabella).Bp1Count

                'compila prima i valori della seconda dimensione
                For i As Integer = 0 To CalibrationParams(indice, ntabella).Bp2Count - 1

                    '(3) e ricava siV_bp1_filtratiento relativo
                    Dim val As ULong
                    Try
                        val = VetXbytes(indice, (CalibrationParams(indice, ntabella).byte_inizio.QByte + i) + totale_precedente)
                    Catch exc As Exception
                        SuperDebugPrint(exc.Message)
                        val = 0
                    End Try
                    Dim siV_filtrato As Double = ConvertRawToValue(val, (CalibrationParams(indice, ntabella).riga(4)), CalibrationParams(indice, ntabella).BytesSingolaVar, CalibrationParams(indice, ntabella).Signed)

                    'inserisce il valore nella grid e nella copia dentro .BP_struct
                    VectorDisplayService.vettore_visualizzato(indice, i + 1, 0) = val
                    VectorDisplayService.vettore_default(indice, i + 1, 0) = val

                    'rappresenta
                    WriteRangeCell(indice, (i + 1), 0, siV_filtrato, ntabella, 4)
                Next

                ' Example: with Bp1Count=4 and Bp2Count=3, values start at offset 1+4+3=8.
                totale_precedente += CalibrationParams(indice, ntabella).Bp2Count

            End If

        Else  'asse equispaziato

            'imposta il pulsante toolbar buttonVettoreDefault 
            CalibEditors(indice).SetToolbarItemVisibility(CalibEditors(indice).ToolStripVettore.Items.Item("BUTTON04"), False)
            Dim item = CalibEditors(indice).ToolStripVettore.Items.Item("BUTTON04")
            ToolbarItemHelper.SetButtonDefaultEnable(item)
            GridStates(indice).BPModificabileNelVettoreCorrente = False


            totale_precedente = 0

            ' siV_low is raw 255 converted with the table's width and sign, and it caps every axis
            ' point. siV_up is the span between raw 255 and raw 0 converted as one unsigned byte.
            ' Example: if these convert to 0 and 255 with Bp1Count=6, then the step is 51 and the
            ' axis is 0, 51, 102, 153, 204, 255.
            Dim siV_low = Bintoing_X(255, CalibrationParams(indice, ntabella).riga(3).ParaDes1, CalibrationParams(indice, ntabella).riga(3).ParaDes2, CalibrationParams(indice, ntabella).riga(3).ParaDes3, CalibrationParams(indice, ntabella).riga(3).ParaDes4, CalibrationParams(indice, ntabella).BytesSingolaVar, CalibrationParams(indice, ntabella).Signed)
            Dim siV_up = Bintoing_X(255, CalibrationParams(indice, ntabella).riga(3).ParaDes1, CalibrationParams(indice, ntabella).riga(3).ParaDes2, CalibrationParams(indice, ntabella).riga(3).ParaDes3, CalibrationParams(indice, ntabella).riga(3).ParaDes4, 1, False) - Bintoing_X(0, CalibrationParams(indice, ntabella).riga(3).ParaDes1, CalibrationParams(indice, ntabella).riga(3).ParaDes2, CalibrationParams(indice, ntabella).riga(3).ParaDes3, CalibrationParams(indice, ntabella).riga(3).ParaDes4, 1, False)
            Dim delta_siV_bp1 = siV_up / (CalibrationParams(indice, ntabella).Bp1Count - 1)

            'compila prima i valori della prima dimensione
            Dim siV_filtrato As Double = Bintoing_X(0, CalibrationParams(indice, ntabella).riga(3).ParaDes1, CalibrationParams(indice, ntabella).riga(3).ParaDes2, CalibrationParams(indice, ntabella).riga(3).ParaDes3, CalibrationParams(indice, ntabella).riga(3).ParaDes4, 1, False)
            For i As Integer = 0 To CalibrationParams(indice, ntabella).Bp1Count - 1
                ' Each generated point is clamped to siV_low before it is written, so accumulated
                ' steps cannot exceed it.
                If siV_filtrato > siV_low Then siV_filtrato = siV_low

                'rappresenta
                WriteRangeCell(indice, 0, (i + 1), siV_filtrato, ntabella, 3)

                siV_filtrato += delta_siV_bp1
            Next

            'compila prima i valori della seconda dimensione
            siV_low = Bintoing_X(255, CalibrationParams(indice, ntabella).riga(4).ParaDes1, CalibrationParams(indice, ntabella).riga(4).ParaDes2, CalibrationParams(indice, ntabella).riga(4).ParaDes3, CalibrationParams(indice, ntabella).riga(4).ParaDes4, CalibrationParams(indice, ntabella).BytesSingolaVar, CalibrationParams(indice, ntabella).Signed)
            siV_up = Bintoing_X(255, CalibrationParams(indice, ntabella).riga(4).ParaDes1, CalibrationParams(indice, ntabella).riga(4).ParaDes2, CalibrationParams(indice, ntabella).riga(4).ParaDes3, CalibrationParams(indice, ntabella).riga(4).ParaDes4, 1, False) - Bintoing_X(0, CalibrationParams(indice, ntabella).riga(4).ParaDes1, CalibrationParams(indice, ntabella).riga(4).ParaDes2, CalibrationParams(indice, ntabella).riga(4).ParaDes3, CalibrationParams(indice, ntabella).riga(4).ParaDes4, 1, False)
            Dim delta_siV_bp2 = siV_up / (CalibrationParams(indice, ntabella).Bp2Count - 1)


            siV_filtrato = Bintoing_X(0, CalibrationParams(indice, ntabella).riga(4).ParaDes1, CalibrationParams(indice, ntabella).riga(4).ParaDes2, CalibrationParams(indice, ntabella).riga(4).ParaDes3, CalibrationParams(indice, ntabella).riga(4).ParaDes4, 1, False)
            For i As Integer = 0 To CalibrationParams(indice, ntabella).Bp2Count - 1
                If siV_filtrato > siV_low Then siV_filtrato = siV_low

                'rappresenta
                WriteRangeCell(indice, 0 + (i + 1), 0, siV_filtrato, ntabella, 4)

                siV_filtrato += delta_siV_bp2
            Next

        End If

        'compila il vettore!
        Dim cont As Integer
        ' biasX walks grid rows (Bp2 points) and biasY walks columns (Bp1 points), so values are
        ' stored row-major with Bp1Count elements per row.
        For biasX As Integer = 1 To CalibrationParams(indice, ntabella).Bp2Count
            For biasY As Integer = 1 To CalibrationParams(indice, ntabella).Bp1Count

                cont = (CalibrationParams(indice, ntabella).byte_inizio.QByte) + totale_precedente

                'posizionamento su questa dimensione
                cont += (biasX - 1) * CalibrationParams(indice, ntabella).Bp1Count
                ' Example: QByte=100, 2D table with Bp1Count=4 and Bp2Count=3 gives
                ' totale_precedente=7; cell (biasX=2, biasY=3) reads element 100+7+4+2=113.
                cont += (biasY - 1)

                Dim val As ULong
                Try
                    val = VetXbytes(indice, cont)
                Catch exc As Exception
                    SuperDebugPrint(exc.Message)
                    val = 0
                End Try

                ' Table values are converted with riga(2), the same descriptor whose Format sized
                ' the grid at the start.
                Dim siV_filtrato As Double = ConvertRawToValue(val, (CalibrationParams(indice, ntabella).riga(2)), CalibrationParams(indice, ntabella).BytesSingolaVar, CalibrationParams(indice, ntabella).Signed)

                'inserisce il valore nella grid e nella copia dentro .BP_struct
                VectorDisplayService.vettore_visualizzato(indice, biasX, biasY) = val
                VectorDisplayService.vettore_default(indice, biasX, biasY) = val

                'rappresenta
                WriteRangeCell(indice, biasX, biasY, siV_filtrato, ntabella, 2)

            Next  'biasY
        Next  'biasX

        'imposta colore e valore della label sopra griglia
        CalibEditors(indice).Grid_Filter.SetFilteredCellBackColor(0, 0, COLORE_VALORI)

        ' The corner label names the row axis then the column axis (riga(4) \ riga(3));
        ' ProtonicReversal swaps the order.
        If CalibEditors(indice).Grid_Filter.ProtonicReversal Then
            strmoltiplicatoreprotronico = " " & Trim(CalibrationParams(indice, ntabella).riga(3).VarName) & " \ " & Trim(CalibrationParams(indice, ntabella).riga(4).VarName) & " "
        Else
            strmoltiplicatoreprotronico = " " & Trim(CalibrationParams(indice, ntabella).riga(4).VarName) & " \ " & Trim(CalibrationParams(indice, ntabella).riga(3).VarName) & " "
        End If
        CalibEditors(indice).Grid_Filter.SetCelltext(0, 0, strmoltiplicatoreprotronico, "")

        'imposta colore a sfondo asse x
        For i As Integer = 1 To CalibrationParams(indice, ntabella).Bp1Count
            CalibEditors(indice).Grid_Filter.SetFilteredCellBackColor(0, i, COLORE_INTESTAZIONI)
        Next

        'imposta colore a sfondo asse y
        For i As Integer = 1 To CalibrationParams(indice, ntabella).Bp2Count
            CalibEditors(indice).Grid_Filter.SetFilteredCellBackColor(i, 0, COLORE_INTESTAZIONI)
        Next

        'imposta colore a sfondo lato valore
        For j As Integer = 1 To CalibrationParams(indice, ntabella).Bp2Count
            For i As Integer = 1 To CalibrationParams(indice, ntabella).Bp1Count
                CalibEditors(indice).Grid_Filter.SetFilteredCellBackColor(j, i, COLORE_VALORI)
            Next
        Next
        ' Marks the descriptor as loaded.
        CalibrationParams(indice, ntabella).GiaLetto = True

        SetBpEditPhase(indice, False)
        ' The array calibration view is switched on only when the vector flag for this editor is
        ' not set.
        If Not IsVectorFlagSet(indice) Then SetArrayCalibrationView(indice, True)
        SetGroupBoxText(indice, ntabella)

        CalibEditors(indice).InfoAssiCondivisi.Text = ""
        'aggiornamento dei dati degli assi secondo la selezione del zoom---------------
        CalibEditors(indice).Grid_Filter.SetFirstDisplayedBp2(1)

        ' Shared-axis plot data is rebuilt after the grid holds its final values.
        CalibrationTreeBuilder.CompletaPlotXY_CONDIVISA(indice, ntabella, True, False)

        'setta il flag di modifica quando arriva una nuova descr tabella
        GridStates(indice).MEMO_indice_oggetto_modificato = 0

        UpdateToolbarVisibility(indice, ntabella)

        ' BUTTON11 and BUTTON21 are hidden and BUTTON12 to BUTTON14 are shown. BUTTON03 is shown
        ' unless read-only, but it starts disabled.
        CalibEditors(indice).SetToolbarItemVisibility(CalibEditors(indice).ToolStripVettore.Items.Item("BUTTON11"), False)
        CalibEditors(indice).SetToolbarItemVisibility(CalibEditors(indice).ToolStripVettore.Items.Item("BUTTON12"), True)
        CalibEditors(indice).SetToolbarItemVisibility(CalibEditors(indice).ToolStripVettore.Items.Item("BUTTON13"), True)
        CalibEditors(indice).SetToolbarItemVisibility(CalibEditors(indice).ToolStripVettore.Items.Item("BUTTON14"), True)
        CalibEditors(indice).SetToolbarItemVisibility(CalibEditors(indice).ToolStripVettore.Items.Item("BUTTON21"), False)
        CalibEditors(indice).SetToolbarItemVisibility(CalibEditors(indice).ToolStripVettore.Items.Item("BUTTON03"), Not GridStates(indice).Base.ReadOnlyFlag)
        CalibEditors(indice).SetToolbarItemEnable(CalibEditors(indice).ToolStripVettore.Items.Item("BUTTON03"), False)

        'IMPOSTA LE VARIABILI RAM READ/WRITE ecc ecc
        Dim varstatRiga3 As String = CalibrationParams(indice, ntabella).riga(3).StatTabOFactoryName
        Dim varstatRiga4 As String = CalibrationParams(indice, ntabella).riga(4).StatTabOFactoryName

        'se è una tabella caratteristica (standard con 2 assi read only allora mantengo read only)
        If GridStates(indice).Base.TabelType = 0 Or _
            (GridStates(indice).Base.TabelType = 1 And _
            (CalibEditors(indice).servernodeslist(0).ECTCommObj.StoElfNameValidoRigido(GridStates(indice).CanaliAnimazioni(1).DbMisBasePuro_get(), varstatRiga3) And _
            CalibEditors(indice).servernodeslist(0).ECTCommObj.StoElfNameValidoRigido(GridStates(indice).CanaliAnimazioni(1).DbMisBasePuro_get(), varstatRiga4)) And _
            Not (CalibrationParams(indice, ntabella).ThreeD_type)) Then

            AnimationEnabled(indice) = True


            SetButton20Visibility(indice, True)
            ApplyButton20State(indice, True)

            ' Both branches make the same call, so the column 3 scaling setup does not depend on
            ' the animation decision.
            CalibrationGridCommands.RendiColonna3AsseXScalatrice(indice)

        Else

            AnimationEnabled(indice) = False

            SetButton20Visibility(indice, False)
            ApplyButton20State(indice, False)

            CalibrationGridCommands.RendiColonna3AsseXScalatrice(indice)

        End If

        ApplyViewVisibility(indice, ntabella)

        ' Last found breakpoints and both channel sources are reset, then visibility is reapplied
        ' so the view reflects the cleared channels.
        GridStates(indice).LastBp2_trovato = 0
        GridStates(indice).LastBp1_trovato = 0
        GridStates(indice).CanaliAnimazioni(1).VarAddressAndSize.VarSource.initialize()
        GridStates(indice).CanaliAnimazioni(2).VarAddressAndSize.VarSource.initialize()
        ApplyViewVisibility(indice, ntabella)

        Dim actFocus As Boolean
        ApplyComparisonColors(indice, True, actFocus, False)

        'forza l'uscita in edit mode
        GridStates(indice).LastDatoX_Grid(1) = ""
        GridStates(indice).LastDatoX_Grid(2) = ""

        ' The corner color is set here because ApplyHeaderColors skips cell (0,0).
        VectorDisplayService.vettore_colori(indice, 0, 0) = COLORE_VALORI

        ' Callers passing ass=True keep the existing memo data and toolbar button state.
        If Not ass Then
            ClearMemoData(indice)
            UpdateToolbarButtons(indice, ntabella)
        End If

    End Sub

    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------
    Public Sub SplitIntToBytes(ByRef valore As Integer, ByRef vbyte() As Byte, ByVal bigendian As Boolean, ByRef abortit As Boolean)
        ' Splits valore into a low byte (valore Mod 256) and a high byte. Example: 4660 gives low
        ' 52 and high 18; with bigendian False, vbyte(0)=18 and vbyte(1)=52. vbyte needs at least
        ' two elements, and valore itself is not changed.
        abortit = False
        Dim vres, DDD As Byte
        Dim resto As Double
        Const DIV_SHIFTR = 256.0

        DDD = (valore Mod 256)
        resto = (valore - DDD) / DIV_SHIFTR
        ' Values above 65535 leave a high part over 255. For example, 65536 gives low 0 and high
        ' 256, so abortit is set and the method returns before vbyte is written.
        If resto > 255 Then abortit = True : Exit Sub

        vres = (valore - DDD) / DIV_SHIFTR

        ' With bigendian False the high byte goes first; with True the low byte goes first.
        If Not bigendian Then
            vbyte(0) = vres
            vbyte(1) = DDD
        Else
            vbyte(0) = DDD
            vbyte(1) = vres
        End If
    End Sub


    ''' <summary>
    ''' Records colors for every grid position except the corner in vettore_colori. Header positions
    ''' in row 0 and column 0 are also painted on Grid_Filter with black text. Value positions are
    ''' only recorded in the array; LoadTable paints them on the grid afterwards.
    ''' </summary>
    Public Sub ApplyHeaderColors(ByRef indice As Integer, ntabella As Integer)
        Dim iy, ix As Integer

        Dim indiceCorrente As Integer = indice
        Dim numRighe As Integer = CalibrationParams(indiceCorrente, ntabella).Bp2Count

        'colora griglia con colore storico dei valori
        For iy = 0 To numRighe
            Dim numColonne As Integer = CalibrationParams(indiceCorrente, ntabella).Bp1Count
            For ix = 0 To numColonne
                ' The corner is skipped; LoadTable sets its color separately.
                If Not ((iy = 0) And (ix = 0)) Then
                    If (iy = 0) Or (ix = 0) Then
                        VectorDisplayService.vettore_colori(indiceCorrente, iy, ix) = COLORE_INTESTAZIONI
                        CalibEditors(indice).Grid_Filter.SetFilteredCellForeColor(iy, ix, Color.Black)
                        CalibEditors(indice).Grid_Filter.SetFilteredCellBackColor(iy, ix, COLORE_INTESTAZIONI)
                    Else
                        ' Value positions get COLORE_VALORI in the array only; the grid cell is
                        ' not touched here.
                        VectorDisplayService.vettore_colori(indiceCorrente, iy, ix) = COLORE_VALORI
                    End If
                End If
            Next
        Next
    End Sub

End Module
End Namespace
