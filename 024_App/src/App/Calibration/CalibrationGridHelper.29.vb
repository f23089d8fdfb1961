' Builds the grid for one calibration object in window NumFinestra. It loads the object's
' descriptor, sizes the shared content arrays, and writes a header row of Bp1 indices and a header
' column of Bp2 indices. It then fills each body cell from the calibration's flat table. Each raw
' value goes into both the displayed and the default array, and only the converted value reaches
' the screen. After filling, it colours the header and body cells and resets the toolbar buttons,
' the animation flags, the last-found positions and the comparison highlight. All of this state is
' read and written through AppState.CalibrationGlobals for that window.
Imports CalneZa
Imports TalvaLor
Imports DorroLio
Imports CalneZa.RigaClass
Imports CalneZa.OggettoDescrittoreClass

Namespace App.Calibration
Partial Module CalibrationGridHelper
    ''' <summary>
    ''' NumFinestra indexes both CalibrationMenus and Calibrations, and ind_ogg indexes that
    ''' calibration's OGGETTI_ARRAY; passing DA_barra_index as True skips only the final pre-confirm
    ''' and toolbar-state reset.
    ''' </summary>
    Sub InitializeTableView(ByVal NumFinestra As Integer, ByVal ind_ogg As Integer, Optional ByVal DA_barra_index As Boolean = False)
        Dim ValoreAttuale As String = ""
        Dim i As Integer
        Dim j As Integer
        Dim CELLA_valore As ULong
        Dim CELLA_valore_double As Double
        Dim array_index As Integer
        Dim curr_Bp2 As Integer
        Dim ogg As OggettoDescrittoreClass
        Dim FiltroModificati As Boolean
        Dim OldShowFiltered As Boolean

        OldShowFiltered = True

        ' ProtonicReversal is recomputed on every call and is True exactly when ColumnCount equals
        ' 1.
        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).Grid_Filter.ProtonicReversal = (AppState.CalibrationGlobals.ColumnCount = 1)

        HideFilterGrid(NumFinestra)

        SetBp3dPanel(NumFinestra, False, "", "")

        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).LayOutVettore.RowStyles(0).Height = 25
        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).LayOutVettore.Refresh()

        ' The descriptor is loaded before ogg is read on the next line; the Boolean result does
        ' not change the flow.
        If LoadObjectDescriptor(NumFinestra, ind_ogg) Then
        End If

        ogg = AppState.CalibrationGlobals.Calibrations(NumFinestra).OGGETTI_ARRAY(ind_ogg)

        ' riga(2) supplies the format here and is also the row passed to ConvertRawValue for every
        ' body cell.
        SetBreakpointCount(NumFinestra, ogg.Bp2Count, ogg.Bp1Count, ogg.riga(2).Format)

        ' This call takes True here and False after the grid is filled, so the two calls bracket
        ' all cell writes.
        PlaceholderHookB(NumFinestra, True)

        ResetFilterHeaderHeight(NumFinestra)

        'Dimensiona i vettori in base all'object type attuale
        CalibrationEditor.ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(ogg.Bp2Count, ogg.Bp1Count, AppState.CalibrationGlobals.Calibrations(NumFinestra).GridTotRows, AppState.CalibrationGlobals.Calibrations(NumFinestra).GridTotCols)

        ' The arrays are sized for this object's Bp2Count by Bp1Count just above, so this reset
        ' and the fills that follow work on the new dimensions.
        ResetVectors(NumFinestra)

        'risetto le intestazioni
        ColorTableHeaders(NumFinestra, ind_ogg)

        'Toglie il bottone per usare il filtro
        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).ToolStripVettore.Items("BUTTON04"), False)

        ToolbarHelpers.ToolbarItemHelper.ResetFilterIndicator(AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).ToolStripVettore.Items("BUTTON04"))

        'Resetto il flag che indica che ci sono bp 
        'modificabili per fare l'emulazione della reale modificabilita'
        AppState.CalibrationGlobals.Calibrations(NumFinestra).BPModificabileNelVettoreCorrente = False

        'Riempie i vettori (input dati su interfaccia 0-based (cioè l'interfaccia dell'utente!!!!))
        'Ciclo Orizzontale (Bp1) su tutti i Bp1 dell'oggetto attuale (da 1 al numero max di elementi)
        curr_Bp2 = 0

        'TABELLA ORIZZONTALE
        For i = 0 To ogg.Bp1Count - 1

            'LEGGE IL VALORE
            CELLA_valore = i + AppState.CalibrationGlobals.ZoomLevel
            'è la prima riga con la testa sempre a zero

            'formatta
            CELLA_valore_double = CELLA_valore

            ' Header cell (0, i+1) holds i + ZoomLevel; with ZoomLevel 1 and Bp1Count 3, columns 1
            ' to 3 show 1, 2, 3, and with ZoomLevel 0 they show 0, 1, 2.
            CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(NumFinestra, 0, i + 1) = CELLA_valore

            CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(NumFinestra, 0, i + 1) = CELLA_valore

            'METTE IL VALORE
            SetCellDisplayValue(NumFinestra, 0, i + 1, CELLA_valore_double, ind_ogg, 3)
        Next



        'Riempie i vettori (input dati su interfaccia 0-based (cioè l'interfaccia dell'utente!!!!))
        'CICLO Verticale (Bp2) su tutti i Bp2 dell'oggetto attuale (da 1 al numero max di elementi)
        curr_Bp2 = 0

        'TABELLA VERTICALE
        For i = 0 To ogg.Bp2Count - 1

            'LEGGE IL VALORE
            CELLA_valore = i + AppState.CalibrationGlobals.ZoomLevel
            'è la prima colonna con la testa sempre a zero

            'formatta
            CELLA_valore_double = CELLA_valore

            ' The header column uses the same offset, placed at (i+1, 0); the last argument to
            ' SetCellDisplayValue is 4 here, 3 for the header row and 2 for body cells.
            CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(NumFinestra, i + 1, 0) = CELLA_valore

            CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(NumFinestra, i + 1, 0) = CELLA_valore

            'METTE IL VALORE
            SetCellDisplayValue(NumFinestra, i + 1, 0, CELLA_valore_double, ind_ogg, 4)
        Next

        'TABELLA PRINCIPALE
        curr_Bp2 = 0

        ' Grid positions are 1-based because row 0 and column 0 hold the headers, while the table
        ' read below is 0-based.
        For i = 1 To ogg.Bp2Count
            For j = 1 To ogg.Bp1Count

                ' The index is row-major from the object's start; curr_Bp2 stays 0. With QByte 100
                ' and Bp1Count 4, cell (i=2, j=3) reads index 100 + 0 + 4 + 2 = 106.
                array_index = ogg.byte_inizio.QByte + curr_Bp2
                array_index = array_index + (i - 1) * ogg.Bp1Count
                array_index = array_index + (j - 1)

                'Test di sicurezza, il vettore puo' non contenere tutti i valori
                Try
                    ' An index past the end of the table raises an exception, which is caught: the
                    ' message is printed and the cell is filled with 0 instead of aborting the
                    ' whole grid.
                    CELLA_valore = AppState.CalibrationGlobals.Calibrations(NumFinestra).Tabella_array_0based(array_index)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    CELLA_valore = 0
                End Try

                ' The value is converted using the object's byte width and sign; the arrays keep
                ' the raw value and only the converted double is displayed.
                CELLA_valore_double = ConvertRawValue(CELLA_valore, ogg.riga(2), ogg.BytesSingolaVar, ogg.Signed)

                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(NumFinestra, i, j) = CELLA_valore
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(NumFinestra, i, j) = CELLA_valore

                SetCellDisplayValue(NumFinestra, i, j, CELLA_valore_double, ind_ogg, 2)

            Next
        Next

        ' The corner cell gets the value colour and fixed marker text, while the header cells
        ' below get the header colour.
        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).Grid_Filter.SetFilteredCellBackColor(0, 0, ECTConst.COLORE_VALORI)

        ValoreAttuale = " #\# "
        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).Grid_Filter.SetCelltext(0, 0, ValoreAttuale, "")

        'Setta la riga di intestazione (orizzontale)
        For i = 1 To ogg.Bp1Count
            AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).Grid_Filter.SetFilteredCellBackColor(0, i, ECTConst.COLORE_INTESTAZIONI)
        Next

        'Setta la colonna di intestazione (verticale)
        For i = 1 To ogg.Bp2Count
            AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).Grid_Filter.SetFilteredCellBackColor(i, 0, ECTConst.COLORE_INTESTAZIONI)
        Next

        'Setta tutti i BP
        For i = 1 To ogg.Bp2Count
            For j = 1 To ogg.Bp1Count
                AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).Grid_Filter.SetFilteredCellBackColor(i, j, ECTConst.COLORE_VALORI)
            Next
        Next

        ' The descriptor is marked as read before the local reference is released.
        ogg.GiaLetto = True

        ogg = Nothing

        PlaceholderHookB(NumFinestra, False)

        ' Layout mode is switched on only when the vector flag is not already set.
        If Not IsVectorFlagSet(NumFinestra) Then SetLayoutMode(NumFinestra, True)

        UpdateGroupBoxText(NumFinestra, ind_ogg)

        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).Grid_Filter.SetFirstDisplayedBp2(1)

        CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(NumFinestra, ind_ogg, True, False)

        AppState.CalibrationGlobals.Calibrations(NumFinestra).MEMO_indice_oggetto_modificato = 0

        UpdateToolbarAvailability(NumFinestra, ind_ogg)

        ' After the table is built, BUTTON11 and BUTTON21 are hidden and BUTTON12 to BUTTON14 are
        ' shown.
        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).ToolStripVettore.Items("BUTTON11"), False)
        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).ToolStripVettore.Items("BUTTON12"), True)
        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).ToolStripVettore.Items("BUTTON13"), True)
        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).ToolStripVettore.Items("BUTTON14"), True)
        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).ToolStripVettore.Items("BUTTON21"), False)

        ' BUTTON03 is visible only for a calibration that is not read-only, and it is disabled in
        ' every case at this point.
        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).ToolStripVettore.Items("BUTTON03"), Not AppState.CalibrationGlobals.Calibrations(NumFinestra).BasicCalibrationInfo.ReadOnlyFlag)
        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).SetToolbarItemEnable(AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).ToolStripVettore.Items("BUTTON03"), False)

        ' Setting the first row's height and first column's width to 0 collapses them in
        ' Grid_layout.
        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).Grid_layout.RowStyles(0).Height = 0
        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).Grid_layout.ColumnStyles(0).Width = 0

        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).ToolStripVettore.Items("BUTTON26"), False)

        AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(NumFinestra).ToolStripVettore.Items("BUTTON40"), False)

        ' The external animation reference is invalidated, and both the active and requested
        ' animation flags are cleared.
        AppState.CalibrationGlobals.Calibrations(NumFinestra).extern_animation_referenceOK = False

        SetAnimationActive(NumFinestra, False)

        SetAnimationRequested(NumFinestra, False)

        CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(NumFinestra)

        UpdateChartVisibility(NumFinestra, ind_ogg)

        ' The last-found Bp2 and Bp1 positions return to 0 for the newly shown object, and chart
        ' visibility is updated again after this reset.
        AppState.CalibrationGlobals.Calibrations(NumFinestra).LastBp2_trovato = 0
        AppState.CalibrationGlobals.Calibrations(NumFinestra).LastBp1_trovato = 0

        UpdateChartVisibility(NumFinestra, ind_ogg)


        ' FiltroModificati is never assigned in this method, so False is passed.
        ApplyComparisonHighlight(NumFinestra, True, FiltroModificati, False)

        ' Entries 1 and 2 of LastDatoX_Grid are blanked so that no previous object's data carries
        ' over.
        AppState.CalibrationGlobals.Calibrations(NumFinestra).LastDatoX_Grid(1) = ""
        AppState.CalibrationGlobals.Calibrations(NumFinestra).LastDatoX_Grid(2) = ""

        'Perchè solo la arancio è selected per default e non anche le altre
        CalibrationEditor.ApplicationModule.ContentArray.Vettore_colori(NumFinestra, 0, 0) = ECTConst.COLORE_VALORI


        ' The pre-confirm memo and the toolbar state are refreshed only when DA_barra_index is
        ' False.
        If DA_barra_index = False Then
            ResetPreConfirmMemo(NumFinestra)
            UpdateToolbarState(NumFinestra, ind_ogg)
        End If

    End Sub


End Module
End Namespace
