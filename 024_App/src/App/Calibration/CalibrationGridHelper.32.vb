' Loads a two-dimensional calibration table into the shared vector grid, taking its row and column
' breakpoints from two separate axis objects. LoadCalibrationTable2 first loads the descriptors of
' the table and of both axis objects, then reads packed raw values through ReadPackedValue and
' scales them with ConvertRawValue. Each raw value goes into ContentArray and each scaled value
' into the grid. Row 0 holds the first axis, column 0 holds the second axis, and cells from (1,1)
' hold the table values. It then colours and captions the grid, sets toolbar visibility, and
' decides from the axis names whether animation can be enabled.
Imports CalneZa
Imports CalneZa.ECTConst
Imports AppState
Imports CalibrationEditor
Imports CalibrationEditor2
Imports ToolbarHelpers
Imports CalibrationGridEditor

Namespace App.Calibration
Partial Module CalibrationGridHelper


    ''' <summary>
    ''' IndiceOggetto indexes OGGETTI_ARRAY for the chosen calibration.
    ''' CANALI_ANIMAZIONE_CONFIGURATI defaults to False, and only then does the procedure end by
    ''' resetting the pre-confirm memo and refreshing the toolbar state.
    ''' </summary>
    Sub LoadCalibrationTable2(ByVal ArrayIndex As Integer, ByVal IndiceOggetto As Integer, Optional ByVal CANALI_ANIMAZIONE_CONFIGURATI As Boolean = False)
        'setta gli assi x e y e la matrice della tabella

        Dim IndirizzoWord As Int32
        Dim ii, kk As Integer

        Dim valore_asse As Double
        Dim indirizzo_assoluto As UInt64
        Dim indirizzo_assoluto2 As UInt64
        Dim bMudeFromGoHiend As Boolean

        Dim cb As Boolean
        Dim StartIndex As Integer
        Dim LastKeyCanale2 As UInt64




        ' This flag is set once and passed by the same variable to every ReadPackedValue call
        ' below.
        bMudeFromGoHiend = True
        ' The grid stores whether ColumnCount is exactly 1. Further down, this decides the order
        ' of the two axis names in the corner caption.
        CalibrationGlobals.CalibrationMenus(ArrayIndex).Grid_Filter.ProtonicReversal = CalibrationGlobals.ColumnCount = 1
        HideFilterGrid(ArrayIndex)

        SetBp3dPanel(ArrayIndex, False, "", "")
        CalibrationGlobals.CalibrationMenus(ArrayIndex).LayOutVettore.RowStyles(0).Height = 25
        CalibrationGlobals.CalibrationMenus(ArrayIndex).LayOutVettore.Refresh()


        ' The second axis descriptor is loaded only if the first axis descriptor loaded. A failure
        ' here does not stop the procedure; only the index check below does.
        If LoadObjectDescriptor(ArrayIndex, IndiceOggetto) Then

            If CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto).Bp1SharedAxes_Index > -1 Then
                If LoadObjectDescriptor(ArrayIndex, CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto).Bp1SharedAxes_Index) Then
                    If CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto).Bp2SharedAxes_Index > -1 Then LoadObjectDescriptor(ArrayIndex, CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto).Bp2SharedAxes_Index)
                End If
            End If

        End If

        ' If either axis index is negative, the procedure exits here. The filter grid is left
        ' hidden and the panel and row-height changes above stay applied.
        If CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto).Bp1SharedAxes_Index < 0 OrElse CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto).Bp2SharedAxes_Index < 0 Then
            Exit Sub
        End If

        Dim MyTab1asse As OggettoDescrittoreClass
        Dim MyTab2asse As OggettoDescrittoreClass

        Dim MyTab As OggettoDescrittoreClass

        ' Both axis objects are fetched from the same OGGETTI_ARRAY as the table, using the
        ' table's stored axis indexes.
        MyTab1asse = CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto).Bp1SharedAxes_Index)
        MyTab2asse = CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto).Bp2SharedAxes_Index)

        MyTab = CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto)

        ' The counts are passed with Bp2Count first, matching the rows-then-columns order used for
        ' the grid below.
        SetBreakpointCount(ArrayIndex, MyTab.Bp2Count, MyTab.Bp1Count, MyTab.riga(2).Format)

        ' The True and False calls bracket every grid write up to the matching call with False. No
        ' exit path lies between them.
        PlaceholderHookB(ArrayIndex, True)
        ResetFilterHeaderHeight(ArrayIndex)

        ' The display arrays are sized from the table's own Bp2Count (rows) and Bp1Count
        ' (columns), not from the axis objects' counts.
        ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(MyTab.Bp2Count, MyTab.Bp1Count, CalibrationGlobals.Calibrations(ArrayIndex).GridTotRows, CalibrationGlobals.Calibrations(ArrayIndex).GridTotCols)

        ResetVectors(ArrayIndex)

        ColorTableHeaders(ArrayIndex, IndiceOggetto)

        CalibrationGlobals.CalibrationMenus(ArrayIndex).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(ArrayIndex).ToolStripVettore.Items("BUTTON04"), False)
        ToolbarItemHelper.RefreshToolbarItem(CalibrationGlobals.CalibrationMenus(ArrayIndex).ToolStripVettore.Items("BUTTON04"))

        ' Breakpoints are marked as not editable in this view.
        CalibrationGlobals.Calibrations(ArrayIndex).BPModificabileNelVettoreCorrente = False
        'indirizzo base bp1 della prima byte table
        IndirizzoWord = 0

        'riga x= bp1 prima tabella byte base
        For ii = 0 To MyTab1asse.Bp1Count - 1
            ' Element ii of the first axis is read at byte_inizio.QByte + ii × BytesSingolaVar.
            ' With 2-byte entries, ii = 3 reads at offset 6.
            If Not ReadPackedValue(ArrayIndex, MyTab1asse, MyTab1asse.byte_inizio.QByte + (ii * MyTab1asse.BytesSingolaVar), CalibrationGlobals.Calibrations(ArrayIndex).BasicCalibrationInfo.Devicename _
            , CalibrationGlobals.Calibrations(ArrayIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), indirizzo_assoluto, bMudeFromGoHiend) Then
                ' If the read fails, the cell gets 0. The loop still stores and displays it, so
                ' the grid never has gaps.
                indirizzo_assoluto = 0
            End If
            ' The raw value goes into both Vettore_visualizzato and Vettore_default, so a freshly
            ' loaded cell never counts as modified. The low 32 bits of the raw value are kept.
            valore_asse = ConvertRawValue(indirizzo_assoluto, MyTab1asse.riga(3), MyTab1asse.BytesSingolaVar, MyTab1asse.Signed)
            'salva il valore del parametro nella matrice dei valori
            ApplicationModule.ContentArray.Vettore_visualizzato(ArrayIndex, 0, ii + 1) = BitConverter.ToInt32(BitConverter.GetBytes(indirizzo_assoluto), 0)
            'salva il valore del parametro nella matrice dei valori di default (quelli usati per il controllo modifiche)
            ApplicationModule.ContentArray.Vettore_default(ArrayIndex, 0, ii + 1) = BitConverter.ToInt32(BitConverter.GetBytes(indirizzo_assoluto), 0)
            'salva il valore modificato nella matrice
            SetCellDisplayValue(ArrayIndex, 0, ii + 1, valore_asse, IndiceOggetto, 3)
        Next


        'indirizzo_bp2 della seconda byte table
        IndirizzoWord = 0

        'colonne (bp2) della tabella byte base
        For kk = 0 To MyTab2asse.Bp1Count - 1
            ' The second axis is laid out like the first. Its own Bp1Count is its length, and its
            ' values fill column 0 from row 1 down.
            If Not ReadPackedValue(ArrayIndex, MyTab2asse, MyTab2asse.byte_inizio.QByte + (kk * MyTab2asse.BytesSingolaVar), CalibrationGlobals.Calibrations(ArrayIndex).BasicCalibrationInfo.Devicename _
            , CalibrationGlobals.Calibrations(ArrayIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), indirizzo_assoluto2, bMudeFromGoHiend) Then
                ' A failed read stores and shows 0, as for the first axis.
                indirizzo_assoluto2 = 0
            End If

            ' Both axes are scaled with their own riga(3) format. The last argument of
            ' SetCellDisplayValue is 3 for row 0, 4 for column 0 and 2 for table cells.
            valore_asse = ConvertRawValue(indirizzo_assoluto2, MyTab2asse.riga(3), MyTab2asse.BytesSingolaVar, MyTab2asse.Signed)
            'salva il valore del parametro nella matrice dei valori
            ApplicationModule.ContentArray.Vettore_visualizzato(ArrayIndex, kk + 1, 0) = BitConverter.ToInt32(BitConverter.GetBytes(indirizzo_assoluto2), 0)
            'salva il valore del parametro nella matrice dei valori di default (quelli usati per il controllo modifiche)
            ApplicationModule.ContentArray.Vettore_default(ArrayIndex, kk + 1, 0) = BitConverter.ToInt32(BitConverter.GetBytes(indirizzo_assoluto2), 0)
            'salva il valore modificato nella matrice
            SetCellDisplayValue(ArrayIndex, kk + 1, 0, valore_asse, IndiceOggetto, 4)

        Next

        ' IndirizzoWord stays 0 here, so StartIndex below is just the row-major element number.
        IndirizzoWord = 0

        'colonne (bp1) della tabella word base
        For kk = 1 To MyTab.Bp2Count
            ' Grid indexes are 1-based so that row 0 and column 0 stay free for the axes.
            For ii = 1 To MyTab.Bp1Count

                ' Each cell rebuilds StartIndex from IndirizzoWord, so no offset carries over from
                ' the previous cell.
                StartIndex = IndirizzoWord

                ' Values are read row by row, each element BytesSingolaVar bytes wide. With Bp1Count =
                ' 8, cell (kk=2, ii=3) is element (2-1)*8 + (3-1) = 10, read at byte_inizio.QByte
                ' + 20 for 2-byte entries.
                StartIndex = StartIndex + ((kk - 1) * MyTab.Bp1Count)
                StartIndex = StartIndex + (ii - 1)
                ' This reads through the OGGETTI_ARRAY entry itself, which is the same object as
                ' MyTab.
                If Not ReadPackedValue(ArrayIndex, CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto), MyTab.byte_inizio.QByte + StartIndex * MyTab.BytesSingolaVar, CalibrationGlobals.Calibrations(ArrayIndex).BasicCalibrationInfo.Devicename _
              , CalibrationGlobals.Calibrations(ArrayIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), LastKeyCanale2, bMudeFromGoHiend) Then
                    ' A failed read shows 0 in that cell.
                    LastKeyCanale2 = 0
                End If

                ' Table values are scaled with riga(2), the format also passed to
                ' SetBreakpointCount.
                valore_asse = ConvertRawValue(LastKeyCanale2, MyTab.riga(2), MyTab.BytesSingolaVar, MyTab.Signed)

                ' On little-endian platforms, a raw value of &HFFFFFFFF is stored as -1 in both
                ' arrays. Displayed and default values start equal, so the cell does not count as
                ' modified.
                ApplicationModule.ContentArray.Vettore_visualizzato(ArrayIndex, kk, ii) = BitConverter.ToInt32(BitConverter.GetBytes(LastKeyCanale2), 0)
                ApplicationModule.ContentArray.Vettore_default(ArrayIndex, kk, ii) = BitConverter.ToInt32(BitConverter.GetBytes(LastKeyCanale2), 0)
                'valore assunto della variabile
                SetCellDisplayValue(ArrayIndex, kk, ii, valore_asse, IndiceOggetto, 2)
            Next
        Next

        ' The corner cell is coloured as a value cell and then receives the caption text instead
        ' of a number.
        CalibrationGlobals.CalibrationMenus(ArrayIndex).Grid_Filter.SetFilteredCellBackColor(0, 0, COLORE_VALORI)

        Dim capt As String

        ' The caption reads riga(3) and riga(4) before the animation branch below may replace them
        ' with the axis rows.
        If CalibrationGlobals.CalibrationMenus(ArrayIndex).Grid_Filter.ProtonicReversal Then
            capt = " " & Trim(MyTab.riga(3).VarName) & " \ " & Trim(MyTab.riga(4).VarName) & " "
        Else
            capt = " " & Trim(MyTab.riga(4).VarName) & " \ " & Trim(MyTab.riga(3).VarName) & " "
        End If
        CalibrationGlobals.CalibrationMenus(ArrayIndex).Grid_Filter.SetCelltext(0, 0, capt, "")


        'colorazione intestazione cc
        For ii = 1 To MyTab.Bp1Count
            ' Column headers cover row 0 from column 1 to Bp1Count, and row headers cover column 0
            ' from row 1 to Bp2Count.
            CalibrationGlobals.CalibrationMenus(ArrayIndex).Grid_Filter.SetFilteredCellBackColor(0, ii, COLORE_INTESTAZIONI)
        Next
        For ii = 1 To MyTab.Bp2Count
            CalibrationGlobals.CalibrationMenus(ArrayIndex).Grid_Filter.SetFilteredCellBackColor(ii, 0, COLORE_INTESTAZIONI)
        Next

        ' Value cells span the same Bp2Count × Bp1Count area that ContentArray was sized to.
        For kk = 1 To CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto).Bp2Count
            For ii = 1 To CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto).Bp1Count

                CalibrationGlobals.CalibrationMenus(ArrayIndex).Grid_Filter.SetFilteredCellBackColor(kk, ii, COLORE_VALORI)
            Next
        Next

        ' GiaLetto marks the table as read. Setting MyTab to Nothing clears only the local
        ' reference, so later lines go back through OGGETTI_ARRAY.
        MyTab.GiaLetto = True
        MyTab = Nothing


        PlaceholderHookB(ArrayIndex, False)

        ' The layout mode is forced only when the vector flag is not already set.
        If Not IsVectorFlagSet(ArrayIndex) Then SetLayoutMode(ArrayIndex, True)
        UpdateChartVisibility(ArrayIndex, IndiceOggetto)
        UpdateGroupBoxText(ArrayIndex, IndiceOggetto)

        ' The label shows each axis variable name joined to the display identifier of its axis
        ' object. The identifier is picked by LanguageId + 1.
        CalibrationGlobals.CalibrationMenus(ArrayIndex).InfoAssiCondivisi.Text = Trim(CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto).riga(3).VarName) & "=" & MyTab1asse.DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1) & " ; " & Trim(CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto).riga(4).VarName) & "=" & MyTab2asse.DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1)
        ' The grid is scrolled so that the first breakpoint row is the first one shown.
        CalibrationGlobals.CalibrationMenus(ArrayIndex).Grid_Filter.SetFirstDisplayedBp2(1)
        BreakpointGridEditor.UpdateBreakpointVisibility(ArrayIndex, IndiceOggetto, True, False)


        ' Resetting this to 0 clears the memo of which object was last modified.
        CalibrationGlobals.Calibrations(ArrayIndex).MEMO_indice_oggetto_modificato = 0
        UpdateToolbarAvailability(ArrayIndex, IndiceOggetto)
        CalibrationGlobals.CalibrationMenus(ArrayIndex).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(ArrayIndex).ToolStripVettore.Items("BUTTON11"), False)
        CalibrationGlobals.CalibrationMenus(ArrayIndex).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(ArrayIndex).ToolStripVettore.Items("BUTTON12"), True)
        CalibrationGlobals.CalibrationMenus(ArrayIndex).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(ArrayIndex).ToolStripVettore.Items("BUTTON13"), True)
        CalibrationGlobals.CalibrationMenus(ArrayIndex).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(ArrayIndex).ToolStripVettore.Items("BUTTON14"), True)
        CalibrationGlobals.CalibrationMenus(ArrayIndex).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(ArrayIndex).ToolStripVettore.Items("BUTTON21"), False)
        ' BUTTON03 is hidden for read-only calibrations. When visible, it still starts disabled.
        CalibrationGlobals.CalibrationMenus(ArrayIndex).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(ArrayIndex).ToolStripVettore.Items("BUTTON03"), Not (CalibrationGlobals.Calibrations(ArrayIndex).BasicCalibrationInfo.ReadOnlyFlag))
        CalibrationGlobals.CalibrationMenus(ArrayIndex).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(ArrayIndex).ToolStripVettore.Items("BUTTON03"), False)
        ' The first row and column of Grid_layout are collapsed to zero size.
        CalibrationGlobals.CalibrationMenus(ArrayIndex).Grid_layout.RowStyles(0).Height = 0
        CalibrationGlobals.CalibrationMenus(ArrayIndex).Grid_layout.ColumnStyles(0).Width = 0


        CalibrationGlobals.CalibrationMenus(ArrayIndex).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(ArrayIndex).ToolStripVettore.Items("BUTTON26"), False)
        CalibrationGlobals.CalibrationMenus(ArrayIndex).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(ArrayIndex).ToolStripVettore.Items("BUTTON40"), False)


        Dim AssVertName As String
        Dim AssOrizzName As String

        ' The axis lookup names come from riga(3) of each axis object. They are checked against
        ' the animation database only when TabelType is 1.
        AssVertName = MyTab1asse.riga(3).StatTabOFactoryName
        AssOrizzName = MyTab2asse.riga(3).StatTabOFactoryName


        ' VB Or and And evaluate both sides, so StoElfNameValidoRigido runs even when TabelType is
        ' 0, and CanaliAnimazioni(1) must exist. TabelType 0 always enables animation.
        ' TabelType 1 enables it only when both axis names are found.
        If CalibrationGlobals.Calibrations(ArrayIndex).BasicCalibrationInfo.TabelType = 0 Or (CalibrationGlobals.Calibrations(ArrayIndex).BasicCalibrationInfo.TabelType = 1 And CalibrationGlobals.Calibrations(ArrayIndex).ECTCommObj.StoElfNameValidoRigido(CalibrationGlobals.Calibrations(ArrayIndex).CanaliAnimazioni(1).DbMisBasePuro_get(), AssVertName) And CalibrationGlobals.Calibrations(ArrayIndex).ECTCommObj.StoElfNameValidoRigido(CalibrationGlobals.Calibrations(ArrayIndex).CanaliAnimazioni(1).DbMisBasePuro_get(), AssOrizzName)) Then
            'provengo da os oppure
            'nel caso di provenienza da elf.permette di far funzionare l'animazione solo se nel database esistono i nomi dei parametri assiale asse
            CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto).riga(3) = MyTab1asse.riga(3)
            ' The table's riga(3) and riga(4) are replaced by the axis objects' riga(3), so later
            ' animation code uses the axis rows.
            CalibrationGlobals.Calibrations(ArrayIndex).OGGETTI_ARRAY(IndiceOggetto).riga(4) = MyTab2asse.riga(3)

            ' The reference flag, the active and requested states, and the toolbar button all
            ' change together. They are set to True here and to False in the other branch.
            CalibrationGlobals.Calibrations(ArrayIndex).extern_animation_referenceOK = True
            SetAnimationActive(ArrayIndex, True)
            SetAnimationRequested(ArrayIndex, True)

            CalibrationFormHelper.UpdateToolbarButton(ArrayIndex)


        Else
            ' In this branch all three flags go False before the toolbar button refreshes, so it
            ' never shows a stale animation state.
            CalibrationGlobals.Calibrations(ArrayIndex).extern_animation_referenceOK = False
            SetAnimationActive(ArrayIndex, False)
            SetAnimationRequested(ArrayIndex, False)
            CalibrationFormHelper.UpdateToolbarButton(ArrayIndex)
        End If

        ' The last found breakpoint positions restart at 0 for the new table.
        CalibrationGlobals.Calibrations(ArrayIndex).LastBp2_trovato = 0
        CalibrationGlobals.Calibrations(ArrayIndex).LastBp1_trovato = 0


        ' Both animation channels' sources are re-initialised, whichever branch was taken above.
        CalibrationGlobals.Calibrations(ArrayIndex).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        CalibrationGlobals.Calibrations(ArrayIndex).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()


        ' Chart visibility is updated again, now that the animation flags have been decided.
        UpdateChartVisibility(ArrayIndex, IndiceOggetto)
        ' cb has not been assigned in this procedure, so the value passed here is False.
        ApplyComparisonHighlight(ArrayIndex, True, cb, False)


        ' The last X data strings for both channels are cleared for the new table.
        CalibrationGlobals.Calibrations(ArrayIndex).LastDatoX_Grid(1) = ""
        CalibrationGlobals.Calibrations(ArrayIndex).LastDatoX_Grid(2) = ""


        ' The stored colour of the corner cell matches the colour given to the grid's corner cell
        ' earlier.
        ApplicationModule.ContentArray.Vettore_colori(ArrayIndex, 0, 0) = CalneZa.ECTConst.COLORE_VALORI

        ' Callers that pass True skip the memo reset and toolbar-state refresh.
        If CANALI_ANIMAZIONE_CONFIGURATI = False Then

            ResetPreConfirmMemo(ArrayIndex)
            UpdateToolbarState(ArrayIndex, IndiceOggetto)
        End If


    End Sub


End Module
End Namespace
