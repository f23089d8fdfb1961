' Loads a two-breakpoint calibration table into the grid editor chosen by pForm, using the
' descriptor that CalibrationParams returns for pContesto. It first resets the layout, the headers
' and the grid sizing. It then reads raw values from VarArray starting at the descriptor's
' byte_inizio.QByte: first the Bp1 axis, then the Bp2 axis, then the Bp2Count×Bp1Count body. Each
' raw value is stored in vettore_visualizzato and vettore_default, converted, and written to its
' cell. Afterwards it colours the cells, labels the corner, sets the toolbar, decides whether
' animation is allowed and resets per-form state; Silent skips the final memo and toolbar refresh.
Imports CalneZa.CommonModuleAC
Imports CalneZa.FormAndControlModule
Imports CalneZa.ECTConst
Imports AppContext.AppState

Namespace Calibration
Partial Module CalibrationLoader

    ''' <summary>
    ''' pForm indexes CalibEditors, GridStates and the display arrays, so all of them must already
    ''' hold an entry for that form; pContesto selects which descriptor CalibrationParams returns.
    ''' </summary>
    Public Sub PrepareTableView(ByVal pForm As Integer, ByVal pContesto As Integer, Optional ByVal Silent As Boolean = False)

        'we need to re-evaluate the view direction, because the Tab status may be coherent with the application status...
        CalibEditors(pForm).Grid_Filter.ProtonicReversal = gECTDisplayMode = 1
        HideDataViews(pForm)
        SetBp3dLabelAndText(pForm, False, "", "")

        ' Setting row 0 of LayOutVettore to zero height collapses the top row of the layout, and
        ' Refresh repaints it straight away.
        CalibEditors(pForm).LayOutVettore.RowStyles.Item(0).Height = 0
        CalibEditors(pForm).LayOutVettore.Refresh()

        InizializzaLabelBackgroundFiltro(pForm, pContesto)

        ClearAnimationChannelTitles(pForm)

        'attenzione dispersione globale usare descrittore locale
        Dim lOggetto As CalneZa.OggettoDescrittoreClass
        ' The descriptor is read once into a local variable here; it is released at the end of
        ' loading, so the later checks fetch it again through CalibrationParams.
        lOggetto = CalibrationParams(pForm, pContesto)

        ' The body format riga(2).Format goes with both breakpoint counts.
        UpdateBpCountWithoutEvents(pForm, lOggetto.Bp2Count, lOggetto.Bp1Count, lOggetto.riga(2).Format)
        ReservedFlagHandlerTwo(pForm, True)
        ResetGridHeaderHeight(pForm)
        ' The display arrays are sized from Bp2Count rows and Bp1Count columns before any values
        ' are stored in them; row 0 and column 0 hold the axes.
        AppConstants.VectorDisplayHost.VectorDisplayService.dimensioni_vettore_visualizzato(pForm, lOggetto.Bp2Count, lOggetto.Bp1Count, GridStates(pForm).GridTotRows, GridStates(pForm).GridTotCols)
        ResetCellValues(pForm)
        ApplyHeaderColors(pForm, pContesto)

        AppContext.AppState.CalibEditors(pForm).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(pForm).ToolStripVettore.Items("BUTTON04"), Not AppContext.AppState.GridStates(pForm).Base.ReadOnlyFlag)

        ToolStripHelper.ToolbarItemHelper.GestoreModificaTSMIEnableAC(AppContext.AppState.CalibEditors(pForm).ToolStripVettore.Items("BUTTON04"))

        GridStates(pForm).BPModificabileNelVettoreCorrente = True

        Dim VarOffset As Integer

        ' VarOffset counts how many elements past QByte have already been consumed, so each of the
        ' three sections reads its own contiguous block.
        VarOffset = 0
        '
        SetBp3dLabelAndText(pForm, False, "", "")
        '
        CalibEditors(pForm).LayOutVettore.RowStyles.Item(0).Height = 0
        CalibEditors(pForm).LayOutVettore.Refresh()

        ' GPaneltop is held in twips and converted to pixels for the control's Top.
        CalibEditors(pForm).Grid_Filter.Top = TwipsToPixelsY(CalibEditors(pForm), GridStates(pForm).GPaneltop)

        '*********************************************************************************
        'AGGIORNAMENTO DEL VETTORE
        '*********************************************************************************
        '
        Dim lIdCella As UInt64 'singola variabile letta
        Dim lValoreGrandezza As Double 'valore formattato da visualizzare sulla singola cella
        Dim i As Integer, j As Integer, Temp As Integer

        ' The Bp1 axis fills row 0, columns 1..Bp1Count. For example, Bp1Count=3 and QByte=100
        ' read indices 100, 101 and 102 into cells (0,1), (0,2) and (0,3).
        For i = 0 To lOggetto.Bp1Count - 1
            Try
                ' If the read throws, the message goes to SuperDebugPrint and the cell gets 0, so
                ' loading continues instead of aborting.
                lIdCella = VarArray(pForm, lOggetto.byte_inizio.QByte + i + VarOffset)
            Catch exp As Exception
                SuperDebugPrint(exp.Message)
                lIdCella = 0
            End Try

            ' Axis values are converted with descriptor row 3, matching the trailing 3 passed to
            ' WriteRangeCell below.
            lValoreGrandezza = ConvertRawToValue(lIdCella, lOggetto.riga(3), lOggetto.BytesSingolaVar, lOggetto.Signed)

            'aggiorno i vettori in memoria
            AppConstants.VectorDisplayHost.VectorDisplayService.vettore_visualizzato(pForm, 0, i + 1) = CInt(lIdCella)

            ' Both arrays hold the raw id, not the converted value, so the default copy starts out
            ' equal to what is displayed.
            AppConstants.VectorDisplayHost.VectorDisplayService.vettore_default(pForm, 0, i + 1) = CInt(lIdCella)

            WriteRangeCell(pForm, 0, i + 1, lValoreGrandezza, pContesto, 3)
        Next
        ' After the Bp1 axis, the Bp2 axis starts Bp1Count elements past QByte.
        VarOffset = VarOffset + lOggetto.Bp1Count

        ' The Bp2 axis fills column 0, rows 1..Bp2Count, and is converted with descriptor row 4.
        For i = 0 To lOggetto.Bp2Count - 1
            Try
                lIdCella = VarArray(pForm, lOggetto.byte_inizio.QByte + i + VarOffset)
            Catch exp As Exception
                SuperDebugPrint(exp.Message)
                lIdCella = 0
            End Try

            lValoreGrandezza = ConvertRawToValue(lIdCella, lOggetto.riga(4), lOggetto.BytesSingolaVar, lOggetto.Signed)

            'aggiorno i vettori in memoria
            AppConstants.VectorDisplayHost.VectorDisplayService.vettore_visualizzato(pForm, i + 1, 0) = CInt(lIdCella)

            AppConstants.VectorDisplayHost.VectorDisplayService.vettore_default(pForm, i + 1, 0) = CInt(lIdCella)

            WriteRangeCell(pForm, i + 1, 0, lValoreGrandezza, pContesto, 4)
        Next
        ' The body starts Bp1Count+Bp2Count elements past QByte.
        VarOffset = VarOffset + lOggetto.Bp2Count


        For j = 1 To lOggetto.Bp2Count

            For i = 1 To lOggetto.Bp1Count
                ' The body is stored row by row along Bp1. With QByte=100, Bp1Count=3 and
                ' Bp2Count=2, the offset is 5, so cell (j=2, i=3) reads 100+5+3+2=110, the last
                ' element of the table.
                Temp = lOggetto.byte_inizio.QByte + VarOffset
                Temp = Temp + (j - 1) * lOggetto.Bp1Count
                Temp = Temp + (i - 1)
                Try
                    lIdCella = VarArray(pForm, Temp)
                Catch exp As Exception
                    SuperDebugPrint(exp.Message)
                    lIdCella = 0
                End Try

                lValoreGrandezza = ConvertRawToValue(lIdCella, lOggetto.riga(2), lOggetto.BytesSingolaVar, lOggetto.Signed)

                'aggiorno i vettori in memoria
                AppConstants.VectorDisplayHost.VectorDisplayService.vettore_visualizzato(pForm, j, i) = CInt(lIdCella)
                AppConstants.VectorDisplayHost.VectorDisplayService.vettore_default(pForm, j, i) = CInt(lIdCella)


                WriteRangeCell(pForm, j, i, lValoreGrandezza, pContesto, 2)
            Next

        Next
        ' The corner cell takes the values colour and shows both axis names; their order follows
        ' ProtonicReversal, which was set at the start from gECTDisplayMode.
        CalibEditors(pForm).Grid_Filter.SetFilteredCellBackColor(0, 0, COLORE_VALORI)
        Dim stringa As String
        If CalibEditors(pForm).Grid_Filter.ProtonicReversal = True Then
            stringa = " " & Trim(lOggetto.riga(3).VarName) & " \ " & Trim(lOggetto.riga(4).VarName) & " "
        Else
            stringa = " " & Trim(lOggetto.riga(4).VarName) & " \ " & Trim(lOggetto.riga(3).VarName) & " "
        End If
        CalibEditors(pForm).Grid_Filter.SetCelltext(0, 0, stringa, "")

        ' The header row and header column get the header colour, and every body cell below gets
        ' the values colour.
        For i = 1 To lOggetto.Bp1Count
            CalibEditors(pForm).Grid_Filter.SetFilteredCellBackColor(0, i, COLORE_INTESTAZIONI)
        Next

        For i = 1 To lOggetto.Bp2Count
            CalibEditors(pForm).Grid_Filter.SetFilteredCellBackColor(i, 0, COLORE_INTESTAZIONI)
        Next
        For j = 1 To lOggetto.Bp2Count
            For i = 1 To lOggetto.Bp1Count
                CalibEditors(pForm).Grid_Filter.SetFilteredCellBackColor(j, i, COLORE_VALORI)
            Next
        Next
        ' GiaLetto marks the descriptor as already read; only the local reference is cleared.
        lOggetto.GiaLetto = True
        lOggetto = Nothing
        'disabilito i comandi di modifica
        SetBpEditPhase(pForm, False)
        ' The array calibration view is switched on only when the vector flag is not set for this
        ' form.
        If Not IsVectorFlagSet(pForm) Then
            SetArrayCalibrationView(pForm, True)
        End If

        SetGroupBoxText(pForm, pContesto)

        CalibEditors(pForm).InfoAssiCondivisi.Text = ""

        ' Scrolls the grid back to the first Bp2 row.
        CalibEditors(pForm).Grid_Filter.SetFirstDisplayedBp2(1)

        CalibrationViewService.CalibrationTreeBuilder.RefreshCalibrationTree(pForm, pContesto, True, False)


        GridStates(pForm).MEMO_indice_oggetto_modificato = 0
        UpdateToolbarVisibility(pForm, pContesto)

        CalibEditors(pForm).SetToolbarItemVisibility(CalibEditors(pForm).ToolStripVettore.Items("BUTTON11"), False)
        CalibEditors(pForm).SetToolbarItemVisibility(CalibEditors(pForm).ToolStripVettore.Items("BUTTON12"), False)
        CalibEditors(pForm).SetToolbarItemVisibility(CalibEditors(pForm).ToolStripVettore.Items("BUTTON13"), False)
        CalibEditors(pForm).SetToolbarItemVisibility(CalibEditors(pForm).ToolStripVettore.Items("BUTTON14"), False)
        CalibEditors(pForm).SetToolbarItemVisibility(CalibEditors(pForm).ToolStripVettore.Items("BUTTON21"), False)
        ' BUTTON03 is shown only for editable tables, but the next step disables it
        ' unconditionally.
        CalibEditors(pForm).SetToolbarItemVisibility(CalibEditors(pForm).ToolStripVettore.Items("BUTTON03"), Not GridStates(pForm).Base.ReadOnlyFlag)


        'MODVERS4.12 --> Disabilitazione incondizionata del pulsante nuovo in fase di attivazione del vettore dell'oggetto caratteristica
        CalibEditors(pForm).SetToolbarItemEnable(CalibEditors(pForm).ToolStripVettore.Items("BUTTON03"), False)


        Dim lstat1 As String
        Dim lstat2 As String
        ' Both axis descriptors' StatTabOFactoryName values feed the animation check below.
        lstat1 = (CalibrationParams(pForm, pContesto).riga(3).StatTabOFactoryName)
        lstat2 = (CalibrationParams(pForm, pContesto).riga(4).StatTabOFactoryName)

        ' Animation is allowed for TabelType 0. For TabelType 1 it is allowed only when both axis
        ' names pass StoElfNameValidoRigido against channel 1's base and the table is not
        ' ThreeD_type. Every other case disables it.
        If (GridStates(pForm).Base.TabelType = 0) Or _
           ((GridStates(pForm).Base.TabelType = 1) And _
            (CalibEditors(pForm).servernodeslist(0).ECTCommObj.StoElfNameValidoRigido(GridStates(pForm).CanaliAnimazioni(1).DbMisBasePuro_get(), lstat1)) And _
            (CalibEditors(pForm).servernodeslist(0).ECTCommObj.StoElfNameValidoRigido(GridStates(pForm).CanaliAnimazioni(1).DbMisBasePuro_get(), lstat2)) And _
            (Not (CalibrationParams(pForm, pContesto).ThreeD_type))) Then
            'Abilito
            AnimationEnabled(pForm) = True
            ' MODIFICA_CELLA_GRAFICO_ABILITATA runs in both branches after AnimationEnabled is
            ' set, so it sees the new state.
            SetButton20Visibility(pForm, True)
            ApplyButton20State(pForm, True)
            CalibrationGrid.CalibrationGridCommands.MODIFICA_CELLA_GRAFICO_ABILITATA(pForm)
        Else
            'Disabilito
            AnimationEnabled(pForm) = False
            SetButton20Visibility(pForm, False)
            ApplyButton20State(pForm, False)
            CalibrationGrid.CalibrationGridCommands.MODIFICA_CELLA_GRAFICO_ABILITATA(pForm)
        End If
        '
        ApplyViewVisibility(pForm, pContesto)

        ' Alla fine del caricamento del dettaglio
        ' vengono caricate le prime due righe di bp2 e bp1
        ' settiamo pertanto   gli ultimi trovati:

        GridStates(pForm).LastBp2_trovato = 0
        GridStates(pForm).LastBp1_trovato = 0

        'aggiorno il descrittore delle variabili da animare..
        'nel  canale
        GridStates(pForm).CanaliAnimazioni(1).VarAddressAndSize.VarSource.initialize()
        ' Both animation channels' variable sources are reinitialised, so values captured from a
        ' previously loaded table do not carry over.
        GridStates(pForm).CanaliAnimazioni(2).VarAddressAndSize.VarSource.initialize()

        ApplyViewVisibility(pForm, pContesto)
        Dim lAggiornato As Boolean
        ' Comparison colours are applied once the grid has been filled.
        ApplyComparisonColors(pForm, True, lAggiornato, False)

        ' The last X data is cleared for both grids.
        GridStates(pForm).LastDatoX_Grid(1) = ""
        GridStates(pForm).LastDatoX_Grid(2) = ""
        ' The corner entry of vettore_colori is kept in step with the corner cell's colour set
        ' earlier.
        AppConstants.VectorDisplayHost.VectorDisplayService.vettore_colori(pForm, 0, 0) = COLORE_VALORI
        ' With Silent set to True, the memo data is kept and the toolbar buttons are not
        ' refreshed.
        If Silent = False Then
            ClearMemoData(pForm)
            UpdateToolbarButtons(pForm, pContesto)
        End If
    End Sub

End Module
End Namespace
