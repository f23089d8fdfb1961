' Fills one chart editor's grid with a two-dimensional calibration table: breakpoints of one axis
' along row 0, breakpoints of the other down column 0, and the table cells in the body.
' LoadTwoAxisView first resets the editor's layout, toolbar and grid sizes. It then reads the
' column axis through the Bp1 shared-axis descriptor, the row axis through the Bp2 descriptor, and
' the body from CalibrationMemory. Each value is stored in VectorDisplayService as a 32-bit raw
' value and written to the grid as a converted Double. Afterwards it colours and labels the grid,
' decides whether animation is allowed, clears the last-found breakpoints and resets the animation
' channel sources. All state is shared through AppContext.AppState, indexed by indice_chart.
Imports CalneZa

Namespace Calibration
Partial Module CalibrationLoader

    Public Sub LoadTwoAxisView(ByVal indice_chart As Integer, ByVal Bp2_selezionata As Integer, Optional ByVal fAxesSharing As Boolean = False)

        Dim oggetto_corrente As CalneZa.OggettoDescrittoreClass

        Dim key As String
        Dim vettoreLetto As ULong
        Dim valore_letto As Double
        Dim i As Integer, k As Integer, k1 As Integer
        Dim flag_grafico_default_azzerato As Boolean = False
        Dim flg_read_required As Boolean = True

        ' ProtonicReversal is True only when PAR_AppoggioProtonicReversal equals exactly 1. It
        ' must be set here, before the corner label further down reads it to choose the order of
        ' the two axis names.
        AppContext.AppState.CalibEditors(indice_chart).Grid_Filter.ProtonicReversal = (AppContext.AppState.PAR_AppoggioProtonicReversal = 1)

        HideDataViews(indice_chart)

        SetBp3dLabelAndText(indice_chart, False, "", "")

        'Imposta la dimensione della prima riga alla sua quantita' minima
        AppContext.AppState.CalibEditors(indice_chart).LayOutVettore.RowStyles(0).Height = 25
        AppContext.AppState.CalibEditors(indice_chart).LayOutVettore.Refresh()

        'Check se deve condividere l'oggetto del Bp1 e Bp2 di una eventuale chart condivisa (vettore)
        If VerificaSeVettoreCalibrabile(indice_chart, Bp2_selezionata) = True Then
            If AppContext.AppState.CalibrationParams(indice_chart, Bp2_selezionata).Bp1SharedAxes_Index > -1 Then
                If VerificaSeVettoreCalibrabile(indice_chart, AppContext.AppState.CalibrationParams(indice_chart, Bp2_selezionata).Bp1SharedAxes_Index) Then
                    If AppContext.AppState.CalibrationParams(indice_chart, Bp2_selezionata).Bp2SharedAxes_Index > -1 Then
                        If VerificaSeVettoreCalibrabile(indice_chart, AppContext.AppState.CalibrationParams(indice_chart, Bp2_selezionata).Bp2SharedAxes_Index) Then
                        End If
                    End If
                End If
            End If
        End If

        'Imposta un eventuale differente oggetto per asse Bp1 e Bp2: l'oggetto "condiviso"
        'prevale sul caso standard

        Dim ogg_bp1, ogg_bp2 As CalneZa.OggettoDescrittoreClass
        ' The axis descriptors are the CalibrationParams entries whose indices are stored in the
        ' selected entry's Bp1SharedAxes_Index and Bp2SharedAxes_Index. Breakpoint addresses and
        ' counts come from these descriptors, while value conversion uses rows 3 and 4 of the
        ' selected object.
        ogg_bp1 = AppContext.AppState.CalibrationParams(indice_chart, AppContext.AppState.CalibrationParams(indice_chart, Bp2_selezionata).Bp1SharedAxes_Index)
        ogg_bp2 = AppContext.AppState.CalibrationParams(indice_chart, AppContext.AppState.CalibrationParams(indice_chart, Bp2_selezionata).Bp2SharedAxes_Index)

        Dim factoryNameBp1, factoryNameBp2 As String

        oggetto_corrente = AppContext.AppState.CalibrationParams(indice_chart, Bp2_selezionata) 'PUNTATORE AL VETTORE ASSEGNATO ALLA TAB SELEZIONATA

        ' Grid rows follow Bp2Count and grid columns follow Bp1Count, so a 3x5 table has Bp2Count
        ' 3 and Bp1Count 5; the cell format is taken from row 2, the row that also converts the
        ' body values.
        UpdateBpCountWithoutEvents(indice_chart, oggetto_corrente.Bp2Count, oggetto_corrente.Bp1Count, oggetto_corrente.riga(2).Format)

        ReservedFlagHandlerTwo(indice_chart, True)

        ResetGridHeaderHeight(indice_chart)

        ' Sizes the displayed vector from the two breakpoint counts, together with the grid's
        ' total rows and columns held in GridStates.
        AppConstants.VectorDisplayHost.VectorDisplayService.dimensioni_vettore_visualizzato(indice_chart, oggetto_corrente.Bp2Count, oggetto_corrente.Bp1Count, AppContext.AppState.GridStates(indice_chart).GridTotRows, AppContext.AppState.GridStates(indice_chart).GridTotCols)

        ResetCellValues(indice_chart)

        ApplyHeaderColors(indice_chart, Bp2_selezionata)

        ' BUTTON04 is hidden first and then reset, so it starts from its default state in this
        ' view.
        AppContext.AppState.CalibEditors(indice_chart).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(indice_chart).ToolStripVettore.Items("BUTTON04"), False)
        Dim item As ToolStripItem = AppContext.AppState.CalibEditors(indice_chart).ToolStripVettore.Items("BUTTON04")
        ToolStripHelper.ToolbarItemHelper.ResetToolbarItem(item)

        AppContext.AppState.GridStates(indice_chart).BPModificabileNelVettoreCorrente = False

        SetBp3dLabelAndText(indice_chart, False, "", "")

        ' Row 0 is forced back to 25 after SetBp3dLabelAndText has run a second time.
        AppContext.AppState.CalibEditors(indice_chart).LayOutVettore.RowStyles(0).Height = 25
        AppContext.AppState.CalibEditors(indice_chart).LayOutVettore.Refresh()

        ' GPaneltop is held in twips and is converted to pixels for the filter grid's Top.
        AppContext.AppState.CalibEditors(indice_chart).Grid_Filter.Top = CalneZa.FormAndControlModule.TwipsToPixelsY(AppContext.AppState.CalibEditors(indice_chart), AppContext.AppState.GridStates(indice_chart).GPaneltop)

        ' lettura e riposizionamento -------------------------------------

        i = 0
        'Per tutte le colonne dell'oggetto corrente
        Dim vettoreLettoX As ULong
        ' Column axis: the address of breakpoint k is QByte plus k times the descriptor's variable
        ' size. For example, QByte 100 with 2-byte variables puts k = 3 at 106. A failed read
        ' stores 0, so the loop always fills every column.
        For k = 0 To ogg_bp1.Bp1Count - 1

            If Not ReadUnsignedValue(indice_chart, ogg_bp1, ogg_bp1.byte_inizio.QByte + k * ogg_bp1.BytesSingolaVar,
                                     AppContext.AppState.GridStates(indice_chart).Base.Devicename,
                                     AppContext.AppState.GridStates(indice_chart).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                     vettoreLettoX, flg_read_required) Then
                vettoreLettoX = 0
            End If

            ' Conversion uses row 3 of the selected object together with its own size and sign,
            ' not those of ogg_bp1.
            valore_letto = CDbl(ConvertRawToValue(vettoreLettoX,
                                oggetto_corrente.riga(3),
                                oggetto_corrente.BytesSingolaVar, oggetto_corrente.Signed))

            ' The displayed and default copies both start from the same raw value, its low 32 bits.
            AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(indice_chart, 0, k + 1, RawToInt32(vettoreLettoX))
            AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_default(indice_chart, 0, k + 1, RawToInt32(vettoreLettoX))

            ' The final argument 3 matches row 3, which was used for this conversion.
            WriteRangeCell(indice_chart, 0, k + 1, valore_letto, Bp2_selezionata, 3)

        Next

        'Per tutte le righe dell'oggetto
        i = 0
        Dim vettoreLettoY As ULong
        ' The row-axis length is ogg_bp2.Bp1Count, the breakpoint count held by the Bp2
        ' descriptor, not the selected object's Bp2Count.
        For k = 0 To ogg_bp2.Bp1Count - 1

            If Not ReadUnsignedValue(indice_chart, ogg_bp2, ogg_bp2.byte_inizio.QByte + k * ogg_bp2.BytesSingolaVar,
                                     AppContext.AppState.GridStates(indice_chart).Base.Devicename,
                                     AppContext.AppState.GridStates(indice_chart).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                     vettoreLettoY, flg_read_required) Then
                vettoreLettoY = 0
            End If

            valore_letto = CDbl(ConvertRawToValue(vettoreLettoY,
                                oggetto_corrente.riga(4),
                                oggetto_corrente.BytesSingolaVar, oggetto_corrente.Signed))

            ' Row-axis values go down column 0 at rows k+1, mirroring the column axis in row 0.
            AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(indice_chart, k + 1, 0, RawToInt32(vettoreLettoY))
            AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_default(indice_chart, k + 1, 0, RawToInt32(vettoreLettoY))

            ' The final argument 4 matches row 4, which was used for this conversion.
            WriteRangeCell(indice_chart, k + 1, 0, valore_letto, Bp2_selezionata, 4)

        Next

        'Inserimento del vettore  ---------------------------------------

        i = 0

        'Per tutte le Bp2 di oggetto corrente
        For k1 = 1 To oggetto_corrente.Bp2Count

            'per tutte le celle dell'oggetto corrente
            For k = 1 To oggetto_corrente.Bp1Count

                ' Body cells are laid out row by row, one CalibrationMemory element per cell:
                ' index = QByte + i + (k1-1)*Bp1Count + (k-1). i stays 0 here. For example, QByte
                ' 200, Bp1Count 4, k1 = 2, k = 3 gives 206.
                Dim indice_memoria As Integer = oggetto_corrente.byte_inizio.QByte + i
                indice_memoria = indice_memoria + (k1 - 1) * oggetto_corrente.Bp1Count
                indice_memoria = indice_memoria + (k - 1)

                ' Any exception from the memory lookup, such as an index beyond the array, is only
                ' printed, and the cell is loaded as 0 so the rest of the grid still fills.
                Try
                    vettoreLetto = AppContext.AppState.CalibrationMemory(indice_chart, indice_memoria)
                Catch ex As Exception
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                    vettoreLetto = 0
                End Try

                valore_letto = CDbl(ConvertRawToValue(vettoreLetto,
                                oggetto_corrente.riga(2),
                                oggetto_corrente.BytesSingolaVar, oggetto_corrente.Signed))

                ' Both copies receive the same low 32 bits, so straight after loading the
                ' displayed table equals its default.
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(indice_chart, k1, k, RawToInt32(vettoreLetto))
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_default(indice_chart, k1, k, RawToInt32(vettoreLetto))

                WriteRangeCell(indice_chart, k1, k, valore_letto, Bp2_selezionata, 2)

            Next k

        Next k1

        ' The corner cell is coloured like a value cell; its text is set below.
        AppContext.AppState.CalibEditors(indice_chart).Grid_Filter.SetFilteredCellBackColor(0, 0, ECTConst.COLORE_VALORI)

        'Nome riquadro superiore sinistro -----------------------------------------------------
        If AppContext.AppState.CalibEditors(indice_chart).Grid_Filter.ProtonicReversal Then
            ' With ProtonicReversal the label reads " row3 \ row4 ", otherwise " row4 \ row3 ",
            ' using the trimmed variable names.
            key = " " & Trim(oggetto_corrente.riga(3).VarName) & " \ " &
          Trim(oggetto_corrente.riga(4).VarName) & " "
        Else
            key = " " & Trim(oggetto_corrente.riga(4).VarName) & " \ " &
          Trim(oggetto_corrente.riga(3).VarName) & " "
        End If

        AppContext.AppState.CalibEditors(indice_chart).Grid_Filter.SetCelltext(0, 0, key, "")

        'Intestazione colonna --------------------------------------------------------
        For k = 1 To oggetto_corrente.Bp1Count
            ' Only header cells 1..Bp1Count of row 0 and 1..Bp2Count of column 0 receive the
            ' header colour; cell (0,0) keeps the value colour.
            AppContext.AppState.CalibEditors(indice_chart).Grid_Filter.SetFilteredCellBackColor(0, k, ECTConst.COLORE_INTESTAZIONI)
        Next

        'Intestazione di riga
        For k = 1 To oggetto_corrente.Bp2Count
            AppContext.AppState.CalibEditors(indice_chart).Grid_Filter.SetFilteredCellBackColor(k, 0, ECTConst.COLORE_INTESTAZIONI)
        Next

        'Centrale di default per tutte le invisibili
        For k = 1 To oggetto_corrente.Bp2Count
            For k1 = 1 To oggetto_corrente.Bp1Count
                AppContext.AppState.CalibEditors(indice_chart).Grid_Filter.SetFilteredCellBackColor(k, k1, ECTConst.COLORE_VALORI)
            Next
        Next

        ' Marks the selected entry as already read. Clearing the local reference afterwards leaves
        ' the entry in CalibrationParams untouched.
        oggetto_corrente.GiaLetto = True

        oggetto_corrente = Nothing

        SetBpEditPhase(indice_chart, False)

        ' The array calibration view is switched on only when the vector flag is not already set.
        If Not IsVectorFlagSet(indice_chart) Then
            SetArrayCalibrationView(indice_chart, True)
        End If

        SetGroupBoxText(indice_chart, Bp2_selezionata)

        ' Shows which descriptor supplies each axis, as "row3name=Bp1 identifier ; row4name=Bp2
        ' identifier". The identifier is picked with DisplayIdentifierIndex + 1.
        AppContext.AppState.CalibEditors(indice_chart).InfoAssiCondivisi.Text = Trim(AppContext.AppState.CalibrationParams(indice_chart, Bp2_selezionata).riga(3).VarName) & "=" &
            ogg_bp1.DisplayIdentifierOggetto(AppContext.AppState.DisplayIdentifierIndex + 1) & " ; " &
            Trim(AppContext.AppState.CalibrationParams(indice_chart, Bp2_selezionata).riga(4).VarName) & "=" &
            ogg_bp2.DisplayIdentifierOggetto(AppContext.AppState.DisplayIdentifierIndex + 1)

        ' Scrolls the grid back to the first Bp1 column.
        AppContext.AppState.CalibEditors(indice_chart).Grid_Filter.SetFirstDisplayedBp1(1)

        CalibrationViewService.CalibrationTreeBuilder.UpdateCalibrationTree(indice_chart, Bp2_selezionata, True, False)

        ' Resets the stored index of the modified object to 0 for the newly loaded table.
        AppContext.AppState.GridStates(indice_chart).MEMO_indice_oggetto_modificato = 0

        UpdateToolbarVisibility(indice_chart, Bp2_selezionata)

        AppContext.AppState.CalibEditors(indice_chart).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(indice_chart).ToolStripVettore.Items("BUTTON11"), False)
        AppContext.AppState.CalibEditors(indice_chart).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(indice_chart).ToolStripVettore.Items("BUTTON12"), False)
        AppContext.AppState.CalibEditors(indice_chart).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(indice_chart).ToolStripVettore.Items("BUTTON13"), False)
        AppContext.AppState.CalibEditors(indice_chart).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(indice_chart).ToolStripVettore.Items("BUTTON14"), False)
        AppContext.AppState.CalibEditors(indice_chart).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(indice_chart).ToolStripVettore.Items("BUTTON21"), False)
        ' BUTTON03 is visible only when the base is not read-only, and it always starts disabled.
        AppContext.AppState.CalibEditors(indice_chart).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(indice_chart).ToolStripVettore.Items("BUTTON03"), Not AppContext.AppState.GridStates(indice_chart).Base.ReadOnlyFlag)
        AppContext.AppState.CalibEditors(indice_chart).SetToolbarItemEnable(AppContext.AppState.CalibEditors(indice_chart).ToolStripVettore.Items("BUTTON03"), False)

        ' Collapses the first row and first column of Grid_layout to zero size.
        AppContext.AppState.CalibEditors(indice_chart).Grid_layout.RowStyles(0).Height = 0
        AppContext.AppState.CalibEditors(indice_chart).Grid_layout.ColumnStyles(0).Width = 0
        AppContext.AppState.CalibEditors(indice_chart).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(indice_chart).ToolStripVettore.Items("BUTTON26"), False)

        ' Both factory names come from row 3 of their own descriptor, the row that holds each axis
        ' variable.
        factoryNameBp1 = ogg_bp1.riga(3).StatTabOFactoryName
        factoryNameBp2 = ogg_bp2.riga(3).StatTabOFactoryName

        ' In Visual Basic, And binds tighter than Or. The test is therefore
        ' BypassDataAcquisitionTab Or (CalibrationTab And both names valid), and Or/And evaluate
        ' both sides, so both StoElfNameValidoRigido calls run even on a bypass tab.
        If (AppContext.AppState.GridStates(indice_chart).Base.TabelType = ClassType.BypassDataAcquisitionTab) Or
                (AppContext.AppState.GridStates(indice_chart).Base.TabelType = ClassType.CalibrationTab) And
                AppContext.AppState.CalibEditors(indice_chart).servernodeslist(0).ECTCommObj.StoElfNameValidoRigido(AppContext.AppState.GridStates(indice_chart).CanaliAnimazioni(1).DbMisBasePuro_get(), factoryNameBp1) And
                AppContext.AppState.CalibEditors(indice_chart).servernodeslist(0).ECTCommObj.StoElfNameValidoRigido(AppContext.AppState.GridStates(indice_chart).CanaliAnimazioni(1).DbMisBasePuro_get(), factoryNameBp2) Then

            ' When animation is allowed, rows 3 and 4 of the selected entry are assigned from the
            ' axis row of each descriptor.
            AppContext.AppState.CalibrationParams(indice_chart, Bp2_selezionata).riga(3) = ogg_bp1.riga(3)
            AppContext.AppState.CalibrationParams(indice_chart, Bp2_selezionata).riga(4) = ogg_bp2.riga(3)

            AnimationEnabled(indice_chart) = True
            SetButton20Visibility(indice_chart, True)
            ApplyButton20State(indice_chart, True)

            ' SIAC_UPDATE_FORM_VALUES runs in both branches, after the animation flag and Button20
            ' state have been set.
            CalibrationGrid.CalibrationGridCommands.SIAC_UPDATE_FORM_VALUES(indice_chart)

        Else
            AnimationEnabled(indice_chart) = False
            SetButton20Visibility(indice_chart, False)
            ApplyButton20State(indice_chart, False)

            CalibrationGrid.CalibrationGridCommands.SIAC_UPDATE_FORM_VALUES(indice_chart)

        End If

        ' ApplyViewVisibility runs once before and once after the last-found breakpoints and
        ' animation sources are reset.
        ApplyViewVisibility(indice_chart, Bp2_selezionata)

        'resetto il last bp2 trovato
        AppContext.AppState.GridStates(indice_chart).LastBp2_trovato = 0
        AppContext.AppState.GridStates(indice_chart).LastBp1_trovato = 0
        ' Both animation channels, 1 and 2, get their variable source initialised for the new
        ' table.
        AppContext.AppState.GridStates(indice_chart).CanaliAnimazioni(1).VarAddressAndSize.VarSource.initialize()
        AppContext.AppState.GridStates(indice_chart).CanaliAnimazioni(2).VarAddressAndSize.VarSource.initialize()

        ApplyViewVisibility(indice_chart, Bp2_selezionata)

        ' flag_grafico_default_azzerato is declared False and never changed in this method, so
        ' False is always passed here.
        ApplyComparisonColors(indice_chart, True, flag_grafico_default_azzerato, False)

        ' Clears the last X data remembered for both grid channels.
        AppContext.AppState.GridStates(indice_chart).LastDatoX_Grid(1) = ""
        AppContext.AppState.GridStates(indice_chart).LastDatoX_Grid(2) = ""

        ' Gives cell (0,0) of the colour vector the value colour, matching the grid's corner.
        AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_colori(indice_chart, 0, 0, ECTConst.COLORE_VALORI)

        ' When fAxesSharing is True, ClearMemoData and UpdateToolbarButtons are skipped; the
        ' default False runs both.
        If Not fAxesSharing Then
            ClearMemoData(indice_chart)
            UpdateToolbarButtons(indice_chart, Bp2_selezionata)
        End If

    End Sub

End Module
End Namespace
