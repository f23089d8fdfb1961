' Loads one calibrated two-axis table, object ind of calibration i, into the vector grid and
' prepares the editor around it. After resetting panels and sizing the grid from the object's two
' breakpoint counts, it reads raw entries from the calibration's flat table in a fixed order: Bp1
' axis, then Bp2 axis, then the Bp2 by Bp1 value block. Each raw entry goes into both the
' displayed and default vector arrays, and its converted value goes to the grid. It then colours
' the cells, configures toolbar buttons, decides whether external animation is allowed, and clears
' the tracking state left by the previous object.
Imports CalneZa

Namespace App.Calibration
    Partial Module CalibrationGridHelper

        Public Sub LoadObjectGrid2(ByVal i As Integer, ByVal ind As Integer, Optional ByVal KEEP_SETUP_VARS As Boolean = False)
            ' ProtonicReversal is True only for a single-column layout; it later decides which
            ' axis name comes first in the corner title.
            AppState.CalibrationGlobals.CalibrationMenus(i).Grid_Filter.ProtonicReversal = (AppState.CalibrationGlobals.ColumnCount = 1)
            HideFilterGrid(i)
            SetBp3dPanel(i, False, "", "")
            ' Row 0 of the layout is collapsed to zero height so the 3D breakpoint panel just
            ' disabled takes no space.
            AppState.CalibrationGlobals.CalibrationMenus(i).LayOutVettore.RowStyles(0).Height = 0.0F
            AppState.CalibrationGlobals.CalibrationMenus(i).LayOutVettore.Refresh()
            LoadObjectDescriptor(i, ind)
            ClearAnimationChannelTitles(i)

            Dim ListaTagStatTab As String
            Dim rgVal As ULong
            Dim fval As Double
            Dim Vettore_Values_pos0based As Integer
            Dim ind0 As Integer
            Dim funzAccNonAcc As Boolean = False
            Dim bp1DispStatName As String
            Dim bp2DispStatName As String

            '###################################################################
            'gestisce visualizzazione di una tabella tarata
            With AppState.CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(ind)
                '------------------------------------------------------------------------
                ' dimensiona griglia vettore
                SetBreakpointCount(i, .Bp2Count, .Bp1Count, .riga(2).Format)
                ' Called with True before the grid is filled and with False after it, so the two
                ' calls bracket the whole load.
                PlaceholderHookB(i, True)
                ResetFilterHeaderHeight(i)

                ' calcola numero di righe e colonne visualizzate e totali
                CalibrationEditor.ApplicationModule.VectorView.Dimensioni_vettore_visualizzato(.Bp2Count, .Bp1Count, AppState.CalibrationGlobals.Calibrations(i).GridTotRows, AppState.CalibrationGlobals.Calibrations(i).GridTotCols)
                ResetVectors(i)
                ColorTableHeaders(i, ind)

                'abilita/disabilita bottone per reset del singolo valore
                AppState.CalibrationGlobals.CalibrationMenus(i).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i).ToolStripVettore.Items("BUTTON04"), Not AppState.CalibrationGlobals.Calibrations(i).BasicCalibrationInfo.ReadOnlyFlag)
                ' The button is refreshed right after its visibility changes so the toolbar shows
                ' the new state.
                Dim button04Item As ToolStripItem = AppState.CalibrationGlobals.CalibrationMenus(i).ToolStripVettore.Items("BUTTON04")
                ToolbarHelpers.ToolbarItemHelper.RefreshItem(button04Item)

                AppState.CalibrationGlobals.Calibrations(i).BPModificabileNelVettoreCorrente = True

                ' Offset from the object's start into its block; it moves past each axis as that
                ' axis is read. Example: QByte=100, Bp1Count=4, Bp2Count=3 puts Bp1 at 100..103,
                ' Bp2 at 104..106 and the values from 107.
                Vettore_Values_pos0based = 0
                SetBp3dPanel(i, False, "", "")
                AppState.CalibrationGlobals.CalibrationMenus(i).LayOutVettore.RowStyles(0).Height = 0.0F
                AppState.CalibrationGlobals.CalibrationMenus(i).LayOutVettore.Refresh()
                ' GPaneltop is kept in twips, so it is converted to vertical pixels against the
                ' form before positioning the grid.
                AppState.CalibrationGlobals.CalibrationMenus(i).Grid_Filter.Top = CalneZa.FormAndControlModule.TwipsToPixelsY(AppState.CalibrationGlobals.CalibrationMenus(i), AppState.CalibrationGlobals.Calibrations(i).GPaneltop)

                '----------------------------------------------------------
                'Carica riga laterale con bp1
                Dim ind_bp1 As Integer
                For ind_bp1 = 0 To .Bp1Count - 1
                    ' < DATA READ >
                    Try
                        ' A failed read, such as an index past the end of the table, is logged and
                        ' treated as raw 0, so one bad entry does not stop the load.
                        rgVal = AppState.CalibrationGlobals.Calibrations(i).Tabella_array_0based(.byte_inizio.QByte + ind_bp1 + Vettore_Values_pos0based)
                    Catch ex As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                        rgVal = 0UL
                    End Try

                    ' The Bp1 axis is converted with the format of riga(3). All three sections
                    ' share the object's BytesSingolaVar and Signed settings.
                    fval = CDbl(ConvertRawValue(rgVal, .riga(3), .BytesSingolaVar, .Signed))

                    ' Row 0 and column 0 of the vector arrays hold the axis headers, so grid
                    ' indices are 1-based. The Bp1 axis fills row 0. Displayed and default copies
                    ' start equal.
                    CalibrationEditor.ApplicationModule.VectorView.Vettore_visualizzato(i, 0, ind_bp1 + 1) = CInt(rgVal)
                    CalibrationEditor.ApplicationModule.VectorView.Vettore_default(i, 0, ind_bp1 + 1) = CInt(rgVal)

                    ' The last argument matches the riga index used for the conversion: 3 for Bp1,
                    ' 4 for Bp2, 2 for values.
                    SetCellDisplayValue(i, 0, ind_bp1 + 1, fval, ind, 3)
                Next
                ' Moves the offset past the Bp1 axis so the Bp2 axis is read from the entries
                ' after it.
                Vettore_Values_pos0based = Vettore_Values_pos0based + .Bp1Count
                '----------------------------------------------------------
                'Carica riga laterale con bp2
                Dim ind_bp2 As Integer
                For ind_bp2 = 0 To .Bp2Count - 1
                    ' < DATA READ >
                    Try
                        ' Same read-and-fallback as the Bp1 axis, now shifted by Bp1Count.
                        rgVal = AppState.CalibrationGlobals.Calibrations(i).Tabella_array_0based(.byte_inizio.QByte + ind_bp2 + Vettore_Values_pos0based)
                    Catch ex As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                        rgVal = 0UL
                    End Try

                    fval = CDbl(ConvertRawValue(rgVal, .riga(4), .BytesSingolaVar, .Signed))

                    ' The Bp2 axis fills column 0, one row per breakpoint.
                    CalibrationEditor.ApplicationModule.VectorView.Vettore_visualizzato(i, ind_bp2 + 1, 0) = CInt(rgVal)
                    CalibrationEditor.ApplicationModule.VectorView.Vettore_default(i, ind_bp2 + 1, 0) = CInt(rgVal)

                    SetCellDisplayValue(i, ind_bp2 + 1, 0, fval, ind, 4)
                Next
                ' Moves past the Bp2 axis; the offset now points at the first table value.
                Vettore_Values_pos0based = Vettore_Values_pos0based + .Bp2Count
                '----------------------------------------------------------
                'Carica griglia valori
                Dim bp1, bp2 As Integer

                For bp2 = 1 To .Bp2Count
                    For bp1 = 1 To .Bp1Count
                        ' The index is row-major with Bp1 varying fastest. With the example above,
                        ' cell bp2=2, bp1=3 is 107 + 1*4 + 2 = 113.
                        ind0 = .byte_inizio.QByte + Vettore_Values_pos0based
                        ind0 = ind0 + (bp2 - 1) * .Bp1Count
                        ind0 = ind0 + (bp1 - 1)
                        ' < DATA READ >
                        Try
                            rgVal = AppState.CalibrationGlobals.Calibrations(i).Tabella_array_0based(ind0)
                        Catch ex As Exception
                            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                            rgVal = 0UL
                        End Try

                        fval = CDbl(ConvertRawValue(rgVal, .riga(2), .BytesSingolaVar, .Signed))

                        ' Value cells use the same 1-based (bp2, bp1) coordinates as the grid,
                        ' next to the header row and column.
                        CalibrationEditor.ApplicationModule.VectorView.Vettore_visualizzato(i, bp2, bp1) = CInt(rgVal)
                        CalibrationEditor.ApplicationModule.VectorView.Vettore_default(i, bp2, bp1) = CInt(rgVal)

                        SetCellDisplayValue(i, bp2, bp1, fval, ind, 2)
                    Next
                Next
                '----------------------------------------------------------
                'scrive i nomi degli assi come titolo nella prima casella
                AppState.CalibrationGlobals.CalibrationMenus(i).Grid_Filter.SetFilteredCellBackColor(0, 0, CalneZa.ECTConst.COLORE_VALORI)
                ' When ProtonicReversal is set, the Bp1 axis name (riga(3)) comes before the Bp2
                ' name in the corner title; otherwise the order is swapped.
                If AppState.CalibrationGlobals.CalibrationMenus(i).Grid_Filter.ProtonicReversal Then
                    ListaTagStatTab = " " & Trim(.riga(3).VarName) & " \ " & Trim(.riga(4).VarName) & " "
                Else
                    ListaTagStatTab = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
                End If
                AppState.CalibrationGlobals.CalibrationMenus(i).Grid_Filter.SetCelltext(0, 0, ListaTagStatTab, "")

                'Colori di sfondo intestazioni
                For bp1 = 1 To .Bp1Count
                    AppState.CalibrationGlobals.CalibrationMenus(i).Grid_Filter.SetFilteredCellBackColor(0, bp1, CalneZa.ECTConst.COLORE_INTESTAZIONI)
                Next
                For bp2 = 1 To .Bp2Count
                    AppState.CalibrationGlobals.CalibrationMenus(i).Grid_Filter.SetFilteredCellBackColor(bp2, 0, CalneZa.ECTConst.COLORE_INTESTAZIONI)
                Next
                ' colori celle valori
                For bp2 = 1 To .Bp2Count
                    For bp1 = 1 To .Bp1Count
                        AppState.CalibrationGlobals.CalibrationMenus(i).Grid_Filter.SetFilteredCellBackColor(bp2, bp1, CalneZa.ECTConst.COLORE_VALORI)
                    Next
                Next

                ' Marks the object as already read.
                .GiaLetto = True
            End With

            PlaceholderHookB(i, False)

            ' Layout mode is switched only when the vector flag is not already set for this
            ' calibration.
            If Not IsVectorFlagSet(i) Then
                SetLayoutMode(i, True)
            End If

            UpdateGroupBoxText(i, ind)
            AppState.CalibrationGlobals.CalibrationMenus(i).InfoAssiCondivisi.Text = ""
            ' Scrolls the grid back to the first Bp2 row, since the previous object may have left
            ' it scrolled.
            AppState.CalibrationGlobals.CalibrationMenus(i).Grid_Filter.SetFirstDisplayedBp2(1)
            CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(i, ind, True, False)
            ' Resets the modified-object index so no object is marked as edited after a fresh
            ' load.
            AppState.CalibrationGlobals.Calibrations(i).MEMO_indice_oggetto_modificato = 0
            UpdateToolbarAvailability(i, ind)

            ' Buttons 11, 12, 13, 14 and 21 are hidden for this table view.
            AppState.CalibrationGlobals.CalibrationMenus(i).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i).ToolStripVettore.Items("BUTTON11"), False)
            AppState.CalibrationGlobals.CalibrationMenus(i).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i).ToolStripVettore.Items("BUTTON12"), False)
            AppState.CalibrationGlobals.CalibrationMenus(i).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i).ToolStripVettore.Items("BUTTON13"), False)
            AppState.CalibrationGlobals.CalibrationMenus(i).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i).ToolStripVettore.Items("BUTTON14"), False)
            AppState.CalibrationGlobals.CalibrationMenus(i).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i).ToolStripVettore.Items("BUTTON21"), False)

            '_____________________________________________________________________________________________
            AppState.CalibrationGlobals.CalibrationMenus(i).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i).ToolStripVettore.Items("BUTTON03"), Not AppState.CalibrationGlobals.Calibrations(i).BasicCalibrationInfo.ReadOnlyFlag)
            AppState.CalibrationGlobals.CalibrationMenus(i).SetToolbarItemEnable(AppState.CalibrationGlobals.CalibrationMenus(i).ToolStripVettore.Items("BUTTON03"), False)
            '_____________________________________________________________________________________________
            bp1DispStatName = AppState.CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(ind).riga(3).StatTabOFactoryName
            bp2DispStatName = AppState.CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(ind).riga(4).StatTabOFactoryName

            'abilita animazione esterna solo se entrambi gli assi sono validi
            If (AppState.CalibrationGlobals.Calibrations(i).BasicCalibrationInfo.TabelType = TipoTabella.ECUTable _
                  Or AppState.CalibrationGlobals.Calibrations(i).BasicCalibrationInfo.TabelType = TipoTabella.UserCustomizedTable) _
                  And AppState.CalibrationGlobals.Calibrations(i).ECTCommObj.StoElfNameValidoRigido(AppState.CalibrationGlobals.Calibrations(i).CanaliAnimazioni(1).DbMisBasePuro_get(), bp1DispStatName) _
                  And AppState.CalibrationGlobals.Calibrations(i).ECTCommObj.StoElfNameValidoRigido(AppState.CalibrationGlobals.Calibrations(i).CanaliAnimazioni(1).DbMisBasePuro_get(), bp2DispStatName) _
                  And Not AppState.CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(ind).ThreeD_type Then
                ' Animation is enabled only for ECU or user-customized tables whose two axis names
                ' both pass StoElfNameValidoRigido and that are not ThreeD_type. VB's And/Or do
                ' not short-circuit, so both name checks always run.
                AppState.CalibrationGlobals.Calibrations(i).extern_animation_referenceOK = True
                SetAnimationActive(i, True)
                SetAnimationRequested(i, True)
                CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(i)
            Else
                ' Otherwise every animation flag is cleared. Both branches refresh the toolbar
                ' button so it matches the new state.
                AppState.CalibrationGlobals.Calibrations(i).extern_animation_referenceOK = False
                SetAnimationActive(i, False)
                SetAnimationRequested(i, False)
                CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(i)
            End If

            UpdateChartVisibility(i, ind)

            ' The last matched breakpoint indices are reset so animation tracking starts fresh for
            ' this table.
            AppState.CalibrationGlobals.Calibrations(i).LastBp2_trovato = 0
            AppState.CalibrationGlobals.Calibrations(i).LastBp1_trovato = 0

            ' Both animation channels' variable sources are re-initialized before chart visibility
            ' is evaluated again.
            AppState.CalibrationGlobals.Calibrations(i).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
            AppState.CalibrationGlobals.Calibrations(i).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

            UpdateChartVisibility(i, ind)
            ' funzAccNonAcc is never changed in this method, so it is always False here.
            ApplyComparisonHighlight(i, True, funzAccNonAcc, False)

            ' Clears the last X values remembered for both channels.
            AppState.CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) = ""
            AppState.CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) = ""

            ' The corner cell's stored colour matches the back colour given to the grid corner
            ' above.
            CalibrationEditor.ApplicationModule.VectorView.Vettore_colori(i, 0, 0) = CalneZa.ECTConst.COLORE_VALORI
            ' When KEEP_SETUP_VARS is True, the pre-confirm memo and toolbar state from before the
            ' reload are kept.
            If Not KEEP_SETUP_VARS Then
                ResetPreConfirmMemo(i)
                UpdateToolbarState(i, ind)
            End If
        End Sub

    End Module
End Namespace
