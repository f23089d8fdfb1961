' Two procedures fill the two-row vector grid of one calibration field (idx_campo) with one object
' (idx_oggetto). Row 0 holds the axis and row 1 holds the object's values, read one byte per
' element from the field's table array. LoadObjectIntoGrid takes its axis from the object at
' Bp1SharedAxes_Index, reads it with ReadPackedValue, and turns animation on or off by table type
' and channel name. LoadSequenceIntoGrid writes a running index as its axis and always turns
' animation off. Both run in the same order: load the descriptor, size the grid and the
' ContentArray vectors, reset them, fill both rows, color the headers, mark the object GiaLetto,
' then refresh the labels, breakpoints and toolbar. All state is shared per field through
' CalibrationGlobals.Calibrations, CalibrationGlobals.CalibrationMenus and
' ApplicationModule.ContentArray, each indexed by idx_campo.
Imports CalneZa
Imports AppState
Imports CalibrationEditor

Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' Loads object idx_oggetto of field idx_campo into the vector grid, using the linked
    ''' shared-axis object for row 0. When CalledAfterEnableChange is True, only the closing
    ''' pre-confirm memo reset and toolbar state update are skipped.
    ''' </summary>
    Public Sub LoadObjectIntoGrid(ByVal idx_campo As Integer, ByVal idx_oggetto As Integer, Optional ByVal CalledAfterEnableChange As Boolean = False)

        'Riseleziona un nuovo oggetto
        '----------------------------

        Dim tmp_string As String
        Dim lett_ok As Boolean
        Dim i As Integer
        Dim Bt1 As Byte
        Dim tmp_valore As Double
        Dim bp1 As Integer
        Dim tmp_long As ULong

        ' Passed as True to every ReadPackedValue call below; nothing in this method changes it.
        Dim UtilizzareValoriTemp As Boolean = True
        Dim oggetto_link As OggettoDescrittoreClass
        Dim oggetto_locale As OggettoDescrittoreClass
        Dim tmp_str As String

        ' ProtonicReversal is recomputed on every load and is True only when the global RowCount
        ' is exactly 1.
        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.ProtonicReversal = (CalibrationGlobals.RowCount = 1)



        ' The filter grid is hidden and the 3D breakpoint panel is cleared with empty captions
        ' before the vector grid is rebuilt.
        HideFilterGrid(idx_campo)

        SetBp3dPanel(idx_campo, False, "", "")

        'effettua il refresh affettivo del gird layout
        CalibrationGlobals.CalibrationMenus(idx_campo).LayOutVettore.RowStyles(0).Height = 25
        ' Row 0 of LayOutVettore is set to height 25 and refreshed at once, so the layout is
        ' updated before any grid cell is written.
        CalibrationGlobals.CalibrationMenus(idx_campo).LayOutVettore.Refresh()

        ' The parent descriptor at Bp1SharedAxes_Index is loaded only when this call returns True
        ' and that index is 0 or more. The parent call's own result is ignored.
        If LoadObjectDescriptor(idx_campo, idx_oggetto) Then

            If CalibrationGlobals.Calibrations(idx_campo).OGGETTI_ARRAY(idx_oggetto).Bp1SharedAxes_Index > -1 Then
                'sta cercando un'oggetto padre
                LoadObjectDescriptor(idx_campo, CalibrationGlobals.Calibrations(idx_campo).OGGETTI_ARRAY(idx_oggetto).Bp1SharedAxes_Index)
            End If

        End If


        ' The axis row reads from the descriptor at the object's Bp1SharedAxes_Index, not from the
        ' object itself. The value row reads from oggetto_locale.
        oggetto_link = CalibrationGlobals.Calibrations(idx_campo).OGGETTI_ARRAY(CalibrationGlobals.Calibrations(idx_campo).OGGETTI_ARRAY(idx_oggetto).Bp1SharedAxes_Index)
        oggetto_locale = CalibrationGlobals.Calibrations(idx_campo).OGGETTI_ARRAY(idx_oggetto)

        ' The grid column count comes from the local object's Bp1Count and the riga(2) format. The
        ' axis loop below runs over the linked object's Bp1Count.
        SetBreakpointCount(idx_campo, 1, oggetto_locale.Bp1Count, oggetto_locale.riga(2).Format)

        ' PlaceholderHookB is set True here and set back to False only after both rows and their
        ' colors are written, so it brackets the whole fill.
        PlaceholderHookA(idx_campo, True)
        PlaceholderHookB(idx_campo, True)

        ResetFilterHeaderHeight(idx_campo)


        '___________________________________________________________________
        'assegna i valori degli array della tabella al vettore visualizzato
        '___________________________________________________________________


        'definisce i colori delle intetstazioni che sono gia stati settati dalle routine di set dimensioni

        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.SetFilteredCellBackColor(0, 0, ECTConst.COLORE_VALORI)

        ' Column 0 holds the row headers: row 0 gets the trimmed riga(3) name, and row 1 gets the
        ' trimmed riga(2) name. Each is padded with one space on each side, so "RPM" becomes " RPM
        ' ".
        tmp_string = " " & Trim(oggetto_locale.riga(3).VarName) & " "
        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.SetCelltext(0, 0, tmp_string, "")

        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.SetFilteredCellBackColor(1, 0, ECTConst.COLORE_VALORI)

        tmp_string = " " & Trim(oggetto_locale.riga(2).VarName) & " "
        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.SetCelltext(1, 0, tmp_string, "")


        ' The displayed vectors must be sized here, before ResetVectors and before the loops write
        ' columns 1 to Bp1Count.
        ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(1, oggetto_locale.Bp1Count, CalibrationGlobals.Calibrations(idx_campo).GridTotRows, CalibrationGlobals.Calibrations(idx_campo).GridTotCols)

        ResetVectors(idx_campo)

        ColorTableHeaders(idx_campo, idx_oggetto)

        'tasto di aumento pagina
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON04"), False)
        ' BUTTON04 is hidden first, and then its state is refreshed through the shared toolbar
        ' helper so that the helper sees the new visibility.
        ToolbarHelpers.ToolbarItemHelper.UpdateItemState(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON04"))

        ' Cleared on every object load, so breakpoint editing never carries over from the object
        ' shown before.
        CalibrationGlobals.Calibrations(idx_campo).BPModificabileNelVettoreCorrente = False

        bp1 = 0

        For i = 0 To oggetto_link.Bp1Count - 1

            ' Each axis element sits at QByte + i * BytesSingolaVar; for example QByte 100, 2
            ' bytes, i = 3 gives 106. A failed read shows 0 for that element, as the value row
            ' does.
            If ReadPackedValue(idx_campo, oggetto_link, oggetto_link.byte_inizio.QByte + i * oggetto_link.BytesSingolaVar, CalibrationGlobals.Calibrations(idx_campo).BasicCalibrationInfo.Devicename, CalibrationGlobals.Calibrations(idx_campo).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), tmp_long, UtilizzareValoriTemp) = False Then
                tmp_long = 0
            End If

            ' The raw axis value is scaled with the linked object's riga(3) format, element width
            ' and sign. The value rows instead use the local riga(2).
            tmp_valore = ConvertRawValue(tmp_long, oggetto_link.riga(3), oggetto_link.BytesSingolaVar, oggetto_link.Signed)

            ' The raw ULong is stored as its low 32 bits: GetBytes gives 8 bytes and ToInt32 reads
            ' the first four. On a little-endian machine, &H100000005 stores 5 and &HFFFFFFFF
            ' stores -1. The column is i + 1 because column 0 holds the headers.
            ApplicationModule.ContentArray.Vettore_visualizzato(idx_campo, 0, i + 1) = BitConverter.ToInt32(BitConverter.GetBytes(tmp_long), 0)
            ' The default vector gets the same raw integer as the displayed vector, so at load the
            ' two rows match column by column.
            ApplicationModule.ContentArray.Vettore_default(idx_campo, 0, (i + 1)) = BitConverter.ToInt32(BitConverter.GetBytes(tmp_long), 0)

            'set del refrence value
            SetCellDisplayValue(idx_campo, 0, i + 1, tmp_valore, idx_oggetto, 3)
        Next

        bp1 = 0

        ' Each value element is one byte at index QByte + i, since bp1 stays 0; for example, QByte
        ' 200 and i = 4 read index 204. An index outside Tabella_array_0based is caught, logged
        ' through SuperDebugPrint, and shown as 0.
        For i = 0 To oggetto_locale.Bp1Count - 1
            Try
                Bt1 = CalibrationGlobals.Calibrations(idx_campo).Tabella_array_0based(oggetto_locale.byte_inizio.QByte + i + bp1)
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
                Bt1 = 0
            End Try

            ' The byte is scaled with the local object's riga(2) format, width and sign, and then
            ' written with row type 2 so that the grid formats it as a value.
            tmp_valore = ConvertRawValue(Bt1, oggetto_locale.riga(2), oggetto_locale.BytesSingolaVar, oggetto_locale.Signed)

            ' The raw byte is stored as CInt, so the vectors hold 0 to 255 for this row whatever
            ' the scaled value is.
            ApplicationModule.ContentArray.Vettore_visualizzato(idx_campo, 1, i + 1) = CInt(Bt1)
            ApplicationModule.ContentArray.Vettore_default(idx_campo, 1, (i + 1)) = CInt(Bt1)

            SetCellDisplayValue(idx_campo, 1, i + 1, tmp_valore, idx_oggetto, 2)


        Next

        'setta tutti i colori delle inteastazioni che sono gia stati settati dalla routine del set dimensioni
        For i = 1 To oggetto_locale.Bp1Count
            ' Columns 1 to Bp1Count get the header color in row 0 and the value color in row 1.
            ' Column 0 was colored before the fill.
            CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.SetFilteredCellBackColor(0, i, ECTConst.COLORE_INTESTAZIONI)
        Next

        For i = 1 To oggetto_locale.Bp1Count
            CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.SetFilteredCellBackColor(1, i, ECTConst.COLORE_VALORI)
        Next

        ' GiaLetto is set on the array element itself. Clearing oggetto_locale afterwards only
        ' drops the local reference, which is why later lines go back to
        ' OGGETTI_ARRAY(idx_oggetto).
        oggetto_locale.GiaLetto = True

        oggetto_locale = Nothing

        PlaceholderHookB(idx_campo, False)

        ' The layout mode is switched on only when IsVectorFlagSet returns False.
        If Not IsVectorFlagSet(idx_campo) Then
            SetLayoutMode(idx_campo, True)
        End If

        UpdateChartVisibility(idx_campo, idx_oggetto)

        UpdateGroupBoxText(idx_campo, idx_oggetto)

        ' The label text is "axisName=identifier". The identifier is picked at LanguageId + 1, so
        ' LanguageId 0 reads element 1.
        CalibrationGlobals.CalibrationMenus(idx_campo).InfoAssiCondivisi.Text = Trim(CalibrationGlobals.Calibrations(idx_campo).OGGETTI_ARRAY(idx_oggetto).riga(3).VarName) & "=" & oggetto_link.DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1)

        ' Scrolls the grid back to the first breakpoint column, which is column 1, because column
        ' 0 holds the headers.
        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.SetFirstDisplayedBp1(1)

        CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(idx_campo, idx_oggetto, True, False)

        ' Reset to 0 on every load, so no earlier object stays recorded as the one being modified.
        CalibrationGlobals.Calibrations(idx_campo).MEMO_indice_oggetto_modificato = 0

        UpdateToolbarAvailability(idx_campo, idx_oggetto)

        'adesso bisogna gestire l'abilitazione dei vari puslanti
        '---------------------------------------------------------

        'un BP della calibration deve essere abilitato solo in calibrationPage userMode e QCDO
        'queso bp lo si sa solo qua! la abilitazione del BP 3 viene controllata di conseguenza

        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON11"), True)
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON12"), False)
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON13"), False)
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON14"), False)
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON21"), False)
        ' BUTTON03 is shown only when ReadOnlyFlag is False, and the next line disables it
        ' whatever the flag is.
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON03"), False OrElse CalibrationGlobals.Calibrations(idx_campo).BasicCalibrationInfo.ReadOnlyFlag = False)
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON03"), False)

        'DESELEZIONA ANIMAZIONE
        '----------------------
        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_layout.RowStyles(0).Height = 0
        ' Zeroing both the row 0 height and the column 0 width of Grid_layout collapses that cell.
        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_layout.ColumnStyles(0).Width = 0
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON26"), False OrElse False)


        'METTI TUTTO INVISIBILE
        '----------------------
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON40"), False)


        'ANIMAZIONI
        '----------------------------
        'per fare andare le animazioni devo cercare di capire chi è la X! da automation voglio che mi porti via la

        tmp_str = oggetto_link.riga(3).StatTabOFactoryName

        ' VB's Or and And evaluate both operands, so StoElfNameValidoRigido runs even when
        ' TabelType is 0. The branch is taken for TabelType 0, or for TabelType 1 when channel 1's
        ' base name matches the linked axis's StatTabOFactoryName.
        If CalibrationGlobals.Calibrations(idx_campo).BasicCalibrationInfo.TabelType = 0 Or (CalibrationGlobals.Calibrations(idx_campo).BasicCalibrationInfo.TabelType = 1 And CalibrationGlobals.Calibrations(idx_campo).ECTCommObj.StoElfNameValidoRigido(CalibrationGlobals.Calibrations(idx_campo).CanaliAnimazioni(1).DbMisBasePuro_get(), tmp_str)) Then

            'qua aggiusta le X che sono cambiate private variable qua spostata abbonda solo aggiuste delle X utilizztae dall'automazione

            CalibrationGlobals.Calibrations(idx_campo).OGGETTI_ARRAY(idx_oggetto).riga(3) = oggetto_link.riga(3)

            ' Before the reference flag is set, the object's riga(3) has just been replaced with
            ' the linked object's riga(3).
            CalibrationGlobals.Calibrations(idx_campo).extern_animation_referenceOK = True

            SetAnimationActive(idx_campo, True)
            SetAnimationRequested(idx_campo, True)
            CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(idx_campo)

        Else
            ' Both branches set the reference flag, the active state and the requested state to
            ' the same value and then refresh the toolbar button, so these four always change
            ' together.
            CalibrationGlobals.Calibrations(idx_campo).extern_animation_referenceOK = False
            SetAnimationActive(idx_campo, False)
            SetAnimationRequested(idx_campo, False)
            CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(idx_campo)
        End If


        'ANIMAZIONI
        CalibrationGlobals.Calibrations(idx_campo).LastBp2_trovato = 0
        ' The last found breakpoint indices are reset to 0 so that no earlier object's position
        ' carries over.
        CalibrationGlobals.Calibrations(idx_campo).LastBp1_trovato = 0


        ' Both animation channels, 1 and 2, reinitialize their variable source on every load.
        CalibrationGlobals.Calibrations(idx_campo).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        CalibrationGlobals.Calibrations(idx_campo).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()


        UpdateChartVisibility(idx_campo, idx_oggetto)


        ApplyComparisonHighlight(idx_campo, True, lett_ok, False)

        ' Both cached X entries, 1 and 2, are cleared to empty strings.
        CalibrationGlobals.Calibrations(idx_campo).LastDatoX_Grid(1) = ""
        CalibrationGlobals.Calibrations(idx_campo).LastDatoX_Grid(2) = ""

        ' The corner cell (0, 0) of the color vector is set to the value color.
        ApplicationModule.ContentArray.Vettore_colori(idx_campo, 0, 0) = ECTConst.COLORE_VALORI

        ' Skipped when CalledAfterEnableChange is True, so a reload after an enable change keeps
        ' the pending memo and the current toolbar state.
        If CalledAfterEnableChange = False Then
            ResetPreConfirmMemo(idx_campo)
            UpdateToolbarState(idx_campo, idx_oggetto)
        End If

    End Sub

    ''' <summary>
    ''' Loads object idx_oggetto as a plain sequence. Row 0 is a running index and the linked and
    ''' local descriptor are the same element. Animation is always off, and CalledAfterEnableChange
    ''' works as in LoadObjectIntoGrid.
    ''' </summary>
    Public Sub LoadSequenceIntoGrid(ByVal idx_campo As Integer, ByVal idx_oggetto As Integer, Optional ByVal CalledAfterEnableChange As Boolean = False)

        'Riseleziona un nuovo oggetto
        '----------------------------

        Dim tmp_string As String
        Dim lett_ok As Boolean
        Dim i As Integer
        Dim Bt1 As Byte
        Dim tmp_valore As Double
        Dim bp1 As Integer
        Dim tmp_long As ULong

        Dim UtilizzareValoriTemp As Boolean = True

        Dim oggetto_link As OggettoDescrittoreClass
        Dim oggetto_locale As OggettoDescrittoreClass
        Dim tmp_str As String

        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.ProtonicReversal = (CalibrationGlobals.RowCount = 1)


        HideFilterGrid(idx_campo)

        SetBp3dPanel(idx_campo, False, "", "")


        'effettua il refresh affettivo del gird layout
        CalibrationGlobals.CalibrationMenus(idx_campo).LayOutVettore.RowStyles(0).Height = 25
        CalibrationGlobals.CalibrationMenus(idx_campo).LayOutVettore.Refresh()


        ' The result is not used, and no shared-axis parent descriptor is loaded here.
        If LoadObjectDescriptor(idx_campo, idx_oggetto) Then
        End If


        ' oggetto_link and oggetto_locale are the same element, so both loops run the same
        ' Bp1Count.
        oggetto_link = CalibrationGlobals.Calibrations(idx_campo).OGGETTI_ARRAY(idx_oggetto)
        oggetto_locale = CalibrationGlobals.Calibrations(idx_campo).OGGETTI_ARRAY(idx_oggetto)


        SetBreakpointCount(idx_campo, 1, oggetto_locale.Bp1Count, oggetto_locale.riga(2).Format)
        PlaceholderHookA(idx_campo, True)
        PlaceholderHookB(idx_campo, True)

        ResetFilterHeaderHeight(idx_campo)


        'assegna i valori degli array della tabella al vettore visualizzato

        'definisce i colori delle intetstazioni che sono gia stati settati dalle routine di set dimensioni
        i = 0
        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.SetFilteredCellBackColor(0, i, ECTConst.COLORE_VALORI)
        ' Row 0 is headed " #" because its cells hold index numbers and not an axis variable.
        tmp_string = " #"
        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.SetCelltext(0, i, tmp_string, "")
        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.SetFilteredCellBackColor(1, i, ECTConst.COLORE_VALORI)
        tmp_string = " " & Trim(oggetto_locale.riga(2).VarName) & " "
        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.SetCelltext(1, i, tmp_string, "")

        ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(1, oggetto_locale.Bp1Count, CalibrationGlobals.Calibrations(idx_campo).GridTotRows, CalibrationGlobals.Calibrations(idx_campo).GridTotCols)

        ResetVectors(idx_campo)

        ColorTableHeaders(idx_campo, idx_oggetto)

        'tasto di aumento pagina
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON04"), False)
        ToolbarHelpers.ToolbarItemHelper.UpdateItemState(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON04"))


        CalibrationGlobals.Calibrations(idx_campo).BPModificabileNelVettoreCorrente = False

        bp1 = 0

        For i = 0 To oggetto_link.Bp1Count - 1

            ' Each axis cell holds i + ZoomLevel: ZoomLevel 1 gives 1, 2, 3 and ZoomLevel 0 gives
            ' 0, 1, 2. CULng throws OverflowException if the sum is negative.
            tmp_long = CULng(i + CalibrationGlobals.ZoomLevel)
            tmp_valore = tmp_long

            ApplicationModule.ContentArray.Vettore_visualizzato(idx_campo, 0, i + 1) = CInt(tmp_long)
            ApplicationModule.ContentArray.Vettore_default(idx_campo, 0, (i + 1)) = CInt(tmp_long)

            SetCellDisplayValue(idx_campo, 0, i + 1, tmp_valore, idx_oggetto, 3)
        Next

        bp1 = 0

        For i = 0 To oggetto_locale.Bp1Count - 1

            Try
                ' Reads the same one-byte-per-element layout as the value loop in
                ' LoadObjectIntoGrid, with the same fallback to 0 when the index is out of range.
                Bt1 = CalibrationGlobals.Calibrations(idx_campo).Tabella_array_0based(oggetto_locale.byte_inizio.QByte + i + bp1)
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
                Bt1 = 0
            End Try

            tmp_valore = ConvertRawValue(Bt1, oggetto_locale.riga(2), oggetto_locale.BytesSingolaVar, oggetto_locale.Signed)

            ApplicationModule.ContentArray.Vettore_visualizzato(idx_campo, 1, i + 1) = CInt(Bt1)
            ApplicationModule.ContentArray.Vettore_default(idx_campo, 1, (i + 1)) = CInt(Bt1)

            SetCellDisplayValue(idx_campo, 1, i + 1, tmp_valore, idx_oggetto, 2)

        Next

        'setta tutti i colori delle inteastazioni che sono gia stati settati dalla routine del set dimensioni

        For i = 1 To oggetto_locale.Bp1Count
            CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.SetFilteredCellBackColor(0, i, ECTConst.COLORE_INTESTAZIONI)
        Next

        For i = 1 To oggetto_locale.Bp1Count
            CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.SetFilteredCellBackColor(1, i, ECTConst.COLORE_VALORI)
        Next

        oggetto_locale.GiaLetto = True
        oggetto_locale = Nothing

        PlaceholderHookB(idx_campo, False)

        If Not IsVectorFlagSet(idx_campo) Then
            SetLayoutMode(idx_campo, True)
        End If

        UpdateGroupBoxText(idx_campo, idx_oggetto)

        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_Filter.SetFirstDisplayedBp1(1)

        CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(idx_campo, idx_oggetto, True, False)

        CalibrationGlobals.Calibrations(idx_campo).MEMO_indice_oggetto_modificato = 0


        UpdateToolbarAvailability(idx_campo, idx_oggetto)

        'adesso bisogna gestire l'abilitazione dei vari puslanti
        '---------------------------------------------------------

        'un BP della calibration deve essere abilitato solo in calibrationPage userMode e QCDO
        'queso bp lo si sa solo qua! la abilitazione del BP 3 viene controllata di conseguenza

        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON11"), True)
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON12"), False)
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON13"), False)
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON14"), False)
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON21"), False)
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON03"), False OrElse CalibrationGlobals.Calibrations(idx_campo).BasicCalibrationInfo.ReadOnlyFlag = False)
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON03"), False)

        'DESELEZIONA ANIMAZIONE
        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_layout.RowStyles(0).Height = 0
        CalibrationGlobals.CalibrationMenus(idx_campo).Grid_layout.ColumnStyles(0).Width = 0
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON26"), False OrElse False)


        'METTI TUTTO INVISIBILE
        CalibrationGlobals.CalibrationMenus(idx_campo).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(idx_campo).ToolStripVettore.Items("BUTTON40"), False)

        'ANIMAZIONI
        'per fare andare le animazioni devo cercare di capire chi è la X! da automation voglio che mi porti via la
        tmp_str = oggetto_link.riga(3).StatTabOFactoryName

        ' Animation is cleared with no table-type or name check, so a sequence never drives
        ' animation.
        CalibrationGlobals.Calibrations(idx_campo).extern_animation_referenceOK = False
        SetAnimationActive(idx_campo, False)
        SetAnimationRequested(idx_campo, False)
        CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(idx_campo)


        'ANIMAZIONI
        UpdateChartVisibility(idx_campo, idx_oggetto)

        ' Unlike LoadObjectIntoGrid, this method does not reinitialize the animation channels'
        ' variable sources.
        CalibrationGlobals.Calibrations(idx_campo).LastBp2_trovato = 0
        CalibrationGlobals.Calibrations(idx_campo).LastBp1_trovato = 0

        UpdateChartVisibility(idx_campo, idx_oggetto)

        ApplyComparisonHighlight(idx_campo, True, lett_ok, False)

        CalibrationGlobals.Calibrations(idx_campo).LastDatoX_Grid(1) = ""
        CalibrationGlobals.Calibrations(idx_campo).LastDatoX_Grid(2) = ""

        ApplicationModule.ContentArray.Vettore_colori(idx_campo, 0, 0) = ECTConst.COLORE_VALORI

        ' As in LoadObjectIntoGrid, the memo reset and toolbar state update run only when the call
        ' did not follow an enable change.
        If CalledAfterEnableChange = False Then
            ResetPreConfirmMemo(idx_campo)
            UpdateToolbarState(idx_campo, idx_oggetto)
        End If

    End Sub
End Module
End Namespace
