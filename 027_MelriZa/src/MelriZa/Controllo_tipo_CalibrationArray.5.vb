' Handles the toolbar and navigation buttons of a calibration array control, with one handler for
' each group; each takes the button's tag string and branches on it. Both share the IsResizing
' flag as a reentrancy guard. Each reads the current grid cell and looks up this control's
' CtrlWinClass entry before branching on the tag. The three edit buttons all follow the same
' sequence: check that edit data is ready, build a 0-based byte table, load it into
' GridFilterService, run Grid_key_filter with a per-button code, and on success pull the results
' back and rebuild the grid. The other tags toggle chart modes and animation, write or undo
' changes, or move the current cell in a direction that depends on TwoDChartType.
Imports CalneZa.EvneZa
Imports TalvaLor

Imports DevComponents.DotNetBar.SuperGrid
Imports System.Drawing.Drawing2D

Imports Nevron.Chart
Imports Nevron.Chart.WinForm

Imports MelriZaCommon

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits UserControl

    Private myOwnDeviceDescriptor As CalneZa.OggettoDescrittoreClass



    ''' <summary>
    ''' Runs the action for a toolbar tag. Unrecognised tags fall through to Case Else and only set
    ''' and clear the guard.
    ''' </summary>
    Private Sub HandleToolbarButton(ByVal NomeTag As String)

        Dim row_start As Integer
        Dim col_start As Integer


        ' A click that arrives while either handler is running is dropped, because both handlers
        ' test and set this same flag.
        If (IsResizing) Then Exit Sub

        IsResizing = True

        ' Reads the current cell into row_start and col_start by position. Here they only mirror
        ' the navigation handler, since no toolbar case reads them.
        GetCurrentCell(row_start, col_start)

        Dim win_class As CtrlWinClass

        ' win_class is needed by BUTTON23 and BUTTON20. If the lookup throws, the message is
        ' logged and the guard is cleared before exiting, so later clicks are not blocked.
        Try
            win_class = App.DeviceStatus.CalibrationTools.FindControlByKey(Me.CtrlWinKey, False)
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            IsResizing = False
            Exit Sub
        End Try

        Select Case NomeTag

            ' BUTTON01 runs the shared edit sequence with filter code 5. BUTTON02 and
            ' BUTTON03/BUTTON303 differ from it only in the code passed to Grid_key_filter.
            Case "BUTTON01"

                ' These locals start empty and are filled by Grid_Key_Filter_Edit_Data_ready. They
                ' are then passed unchanged into Grid_key_filter, so both calls must keep the same
                ' argument order.
                Dim y As Integer
                Dim z As Integer

                Dim s__taccia_1 As New GallaNor.ScaleConverter
                Dim val_BP01_1 As Double
                Dim val_BP01_2 As Double
                Dim s_BP01_taccia_1 As String = ""
                Dim s_BP01_taccia_2 As String = ""
                Dim s_BP01_taccia_3 As String = ""
                Dim ind_BP01_taccia As New List(Of GridBPsIndexes)

                Dim val_BP02_1 As Double
                Dim val_BP02_2 As Double
                Dim s__taccia_BP02_1 As String = ""
                Dim s__taccia_BP02_2 As String = ""
                Dim s__taccia_BP02_3 As String = ""
                Dim eur_unit_per_msvv_BP02_array() As Double = {}

                Dim s__taccia_BP03_1 As String = ""
                Dim s__taccia_BP03_2 As String = ""
                Dim s__taccia_BP03_3 As String = ""
                Dim dblVal_BP03_array() As Double = {}

                ' The pre-edit hook runs before the readiness check, so it runs even when the
                ' check fails. DopoModificaSu_Grid_New runs only when the filter succeeds.
                PrimaDiModificaSu_Grid_New()

                Dim starting_array_0based() As Byte
                Dim modified_byte_list_array() As ModifiedByteInfo
                Dim local_data_modified As Boolean

                ' The whole edit is skipped unless this returns True. The two -1 arguments are
                ' passed as they stand.
                If Grid_Key_Filter_Edit_Data_ready(_currentIndex, -1, -1, y, z, s__taccia_1, val_BP01_1, val_BP01_2, s_BP01_taccia_1, s_BP01_taccia_2, s_BP01_taccia_3, ind_BP01_taccia, val_BP02_1, val_BP02_2, s__taccia_BP02_1, s__taccia_BP02_2, s__taccia_BP02_3, eur_unit_per_msvv_BP02_array, s__taccia_BP03_1, s__taccia_BP03_2, s__taccia_BP03_3, dblVal_BP03_array) Then

                    ' Blocks selection-change handling for this form state while the table is
                    ' rebuilt. The flag is reset below whether or not Grid_key_filter accepts the
                    ' edit.
                    MelriZaCommonModule.FormStates(_currentIndex).selchange_proibito = True

                    ' The table is handed to CreaTabella0Based as an empty array along with
                    ' num_bytes_tabella, so it starts from zero length.
                    ReDim starting_array_0based(-1)

                    Call CreaTabella0Based(starting_array_0based, MelriZaCommonModule.FormStates(_currentIndex).Base.num_bytes_tabella)

                    ' An empty list of modified-byte records, which the service fills and
                    ' RecuperaDatiModificati returns.
                    ReDim modified_byte_list_array(-1)

                    ' The service works on a local copy of the modified flag. The field is
                    ' overwritten only on success, so a rejected filter leaves _dataModified as it
                    ' was.
                    local_data_modified = _dataModified

                    ' Loads the service with the form state, device 0's communication object, the
                    ' descriptor, the displayed vector, the byte table, grid sizes and breakpoint
                    ' counts (Bp2Count is passed before Bp1Count). This must precede
                    ' Grid_key_filter, which acts on the data loaded here.
                    AppContext.AppContext.GridFilterService.InizializzaDati(0, MelriZaCommonModule.FormStates(_currentIndex).Base, modified_byte_list_array, AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.DeviceCatalog, Me, tipo_oggetto_descrittore, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, CInt(MelriZaCommonModule.ThresholdLevel), VETTORE_VISUALIZZATO, starting_array_0based, local_data_modified, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(MelriZaCommonModule.FormStates(_currentIndex).Base.Devicename).LSBMSB, PendingCount, HeaderHeight, GetRowCount2(), GetColumnCount2(), tipo_oggetto_descrittore.Bp2Count, tipo_oggetto_descrittore.Bp1Count, IsRefreshing, MelriZaCommonModule.NextIndex, MelriZaCommonModule.FormStates(_currentIndex).CalibrazionePassaggio)

                    ' Code 5 selects this button's edit. The correction values and direct input
                    ' value are passed as they stand.
                    If AppContext.AppContext.GridFilterService.Grid_key_filter(AppContext.AppContext.MainForm, IsDirty, 5, y, z, s__taccia_1, val_BP01_1, val_BP01_2, s_BP01_taccia_1, s_BP01_taccia_2, s_BP01_taccia_3, ind_BP01_taccia, val_BP02_1, val_BP02_2, s__taccia_BP02_1, s__taccia_BP02_2, s__taccia_BP02_3, eur_unit_per_msvv_BP02_array, s__taccia_BP03_1, s__taccia_BP03_2, s__taccia_BP03_3, dblVal_BP03_array, correzione_assoluta_valore, correzione_percentuale_valore, Valore_input_diretto) Then

                        ' Copies the edited vector, byte table, modified flag and changed-byte
                        ' list back out of the service.
                        AppContext.AppContext.GridFilterService.RecuperaDatiModificati(VETTORE_VISUALIZZATO, starting_array_0based, local_data_modified, modified_byte_list_array)

                        ' The grid is rebuilt from the byte table the service returned, not from
                        ' the copy built above.
                        RiCreaTabellaValori(starting_array_0based)
                        _dataModified = local_data_modified

                        DopoModificaSu_Grid_New()

                    End If


                    MelriZaCommonModule.FormStates(_currentIndex).selchange_proibito = False

                End If

            ' Same sequence as BUTTON01 but with filter code 6.
            Case "BUTTON02"

                Dim y As Integer
                Dim z As Integer

                Dim s__taccia_1 As New GallaNor.ScaleConverter
                Dim val_BP01_1 As Double
                Dim val_BP01_2 As Double
                Dim s_BP01_taccia_1 As String = ""
                Dim s_BP01_taccia_2 As String = ""
                Dim s_BP01_taccia_3 As String = ""
                Dim ind_BP01_taccia As New List(Of GridBPsIndexes)

                Dim val_BP02_1 As Double
                Dim val_BP02_2 As Double
                Dim s__taccia_BP02_1 As String = ""
                Dim s__taccia_BP02_2 As String = ""
                Dim s__taccia_BP02_3 As String = ""
                Dim eur_unit_per_msvv_BP02_array() As Double = {}

                Dim s__taccia_BP03_1 As String = ""
                Dim s__taccia_BP03_2 As String = ""
                Dim s__taccia_BP03_3 As String = ""
                Dim dblVal_BP03_array() As Double = {}

                PrimaDiModificaSu_Grid_New()

                Dim starting_array_0based() As Byte
                Dim modified_byte_list_array() As ModifiedByteInfo
                Dim local_data_modified As Boolean

                If Grid_Key_Filter_Edit_Data_ready(_currentIndex, -1, -1, y, z, s__taccia_1, val_BP01_1, val_BP01_2, s_BP01_taccia_1, s_BP01_taccia_2, s_BP01_taccia_3, ind_BP01_taccia, val_BP02_1, val_BP02_2, s__taccia_BP02_1, s__taccia_BP02_2, s__taccia_BP02_3, eur_unit_per_msvv_BP02_array, s__taccia_BP03_1, s__taccia_BP03_2, s__taccia_BP03_3, dblVal_BP03_array) Then

                    MelriZaCommonModule.FormStates(_currentIndex).selchange_proibito = True

                    ReDim starting_array_0based(-1)

                    Call CreaTabella0Based(starting_array_0based, MelriZaCommonModule.FormStates(_currentIndex).Base.num_bytes_tabella)

                    ReDim modified_byte_list_array(-1)

                    local_data_modified = _dataModified

                    AppContext.AppContext.GridFilterService.InizializzaDati(0, MelriZaCommonModule.FormStates(_currentIndex).Base, modified_byte_list_array, AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.DeviceCatalog, Me, tipo_oggetto_descrittore, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, CInt(MelriZaCommonModule.ThresholdLevel), VETTORE_VISUALIZZATO, starting_array_0based, local_data_modified, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(MelriZaCommonModule.FormStates(_currentIndex).Base.Devicename).LSBMSB, PendingCount, HeaderHeight, GetRowCount2(), GetColumnCount2(), tipo_oggetto_descrittore.Bp2Count, tipo_oggetto_descrittore.Bp1Count, IsRefreshing, MelriZaCommonModule.NextIndex, MelriZaCommonModule.FormStates(_currentIndex).CalibrazionePassaggio)

                    If AppContext.AppContext.GridFilterService.Grid_key_filter(AppContext.AppContext.MainForm, IsDirty, 6, y, z, s__taccia_1, val_BP01_1, val_BP01_2, s_BP01_taccia_1, s_BP01_taccia_2, s_BP01_taccia_3, ind_BP01_taccia, val_BP02_1, val_BP02_2, s__taccia_BP02_1, s__taccia_BP02_2, s__taccia_BP02_3, eur_unit_per_msvv_BP02_array, s__taccia_BP03_1, s__taccia_BP03_2, s__taccia_BP03_3, dblVal_BP03_array, correzione_assoluta_valore, correzione_percentuale_valore, Valore_input_diretto) Then

                        AppContext.AppContext.GridFilterService.RecuperaDatiModificati(VETTORE_VISUALIZZATO, starting_array_0based, local_data_modified, modified_byte_list_array)

                        RiCreaTabellaValori(starting_array_0based)
                        _dataModified = local_data_modified

                        DopoModificaSu_Grid_New()

                    End If


                    MelriZaCommonModule.FormStates(_currentIndex).selchange_proibito = False

                End If

            ' BUTTON03 and BUTTON303 share one branch and differ only in key_manip.
            Case "BUTTON03", "BUTTON303"

                Dim y As Integer
                Dim z As Integer

                Dim s__taccia_1 As New GallaNor.ScaleConverter
                Dim val_BP01_1 As Double
                Dim val_BP01_2 As Double
                Dim s_BP01_taccia_1 As String = ""
                Dim s_BP01_taccia_2 As String = ""
                Dim s_BP01_taccia_3 As String = ""
                Dim ind_BP01_taccia As New List(Of GridBPsIndexes)

                Dim val_BP02_1 As Double
                Dim val_BP02_2 As Double
                Dim s__taccia_BP02_1 As String = ""
                Dim s__taccia_BP02_2 As String = ""
                Dim s__taccia_BP02_3 As String = ""
                Dim eur_unit_per_msvv_BP02_array() As Double = {}

                Dim s__taccia_BP03_1 As String = ""
                Dim s__taccia_BP03_2 As String = ""
                Dim s__taccia_BP03_3 As String = ""
                Dim dblVal_BP03_array() As Double = {}

                PrimaDiModificaSu_Grid_New()

                Dim starting_array_0based() As Byte
                Dim modified_byte_list_array() As ModifiedByteInfo
                Dim local_data_modified As Boolean
                ' Holds the filter code, chosen from the tag after the service is loaded.
                Dim key_manip As Integer

                If Grid_Key_Filter_Edit_Data_ready(_currentIndex, -1, -1, y, z, s__taccia_1, val_BP01_1, val_BP01_2, s_BP01_taccia_1, s_BP01_taccia_2, s_BP01_taccia_3, ind_BP01_taccia, val_BP02_1, val_BP02_2, s__taccia_BP02_1, s__taccia_BP02_2, s__taccia_BP02_3, eur_unit_per_msvv_BP02_array, s__taccia_BP03_1, s__taccia_BP03_2, s__taccia_BP03_3, dblVal_BP03_array) Then

                    MelriZaCommonModule.FormStates(_currentIndex).selchange_proibito = True

                    ReDim starting_array_0based(-1)

                    Call CreaTabella0Based(starting_array_0based, MelriZaCommonModule.FormStates(_currentIndex).Base.num_bytes_tabella)

                    ReDim modified_byte_list_array(-1)

                    local_data_modified = _dataModified

                    AppContext.AppContext.GridFilterService.InizializzaDati(0, MelriZaCommonModule.FormStates(_currentIndex).Base, modified_byte_list_array, AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.DeviceCatalog, Me, tipo_oggetto_descrittore, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, CInt(MelriZaCommonModule.ThresholdLevel), VETTORE_VISUALIZZATO, starting_array_0based, local_data_modified, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(MelriZaCommonModule.FormStates(_currentIndex).Base.Devicename).LSBMSB, PendingCount, HeaderHeight, GetRowCount2(), GetColumnCount2(), tipo_oggetto_descrittore.Bp2Count, tipo_oggetto_descrittore.Bp1Count, IsRefreshing, MelriZaCommonModule.NextIndex, MelriZaCommonModule.FormStates(_currentIndex).CalibrazionePassaggio)

                    ' For example, BUTTON303 gives key_manip 8 and BUTTON03 gives 1. Both then
                    ' reach the same Grid_key_filter call.
                    If NomeTag = "BUTTON303" Then
                        key_manip = 8
                    Else
                        key_manip = 1
                    End If

                    If AppContext.AppContext.GridFilterService.Grid_key_filter(AppContext.AppContext.MainForm, IsDirty, key_manip, y, z, s__taccia_1, val_BP01_1, val_BP01_2, s_BP01_taccia_1, s_BP01_taccia_2, s_BP01_taccia_3, ind_BP01_taccia, val_BP02_1, val_BP02_2, s__taccia_BP02_1, s__taccia_BP02_2, s__taccia_BP02_3, eur_unit_per_msvv_BP02_array, s__taccia_BP03_1, s__taccia_BP03_2, s__taccia_BP03_3, dblVal_BP03_array, correzione_assoluta_valore, correzione_percentuale_valore, Valore_input_diretto) Then

                        AppContext.AppContext.GridFilterService.RecuperaDatiModificati(VETTORE_VISUALIZZATO, starting_array_0based, local_data_modified, modified_byte_list_array)

                        RiCreaTabellaValori(starting_array_0based)
                        _dataModified = local_data_modified

                        DopoModificaSu_Grid_New()

                    End If


                    MelriZaCommonModule.FormStates(_currentIndex).selchange_proibito = False

                End If

            ' Clears the chart marker and restores the breakpoint colour only while the BUTTON20
            ' item is visible and animation is on. The stability step after it runs regardless of
            ' either condition.
            Case "BUTTON23"

                If GetToolbarItemVisibility(ToolStripVettore.Items("BUTTON20")) Then

                    If animation_requested Then

                        ' Chart clearing applies only when TwoDChartType is above zero.
                        If (win_class.TwoDChartType > 0) Then


                            ' SymbolClearingStatus makes the clearing happen once: it runs only
                            ' while the flag is False and then sets it True. Repeated presses skip
                            ' it until something resets the flag.
                            If (MelriZaCommonModule.FormStates(_currentIndex).SymbolClearingStatus = False) Then

                                MelriZaCommonModule.FormStates(_currentIndex).SymbolClearingStatus = True
                                MelriZaCommonModule.FormStates(_currentIndex).LastDato_Graph = "no"

                                ' This branch hides label 0, whereas BUTTON20 hides label 1.
                                StripGrafico.Labels.Item(0).Text = ""
                                StripGrafico.Labels.Item(0).Visible = False

                                Try

                                    ' Moves the first constant line of axis 2 to AssexGraficoMin
                                    ' minus 1000; for example, a minimum of 0 puts it at -1000.
                                    ' Chart exceptions are logged and swallowed, so the Refresh
                                    ' below still runs.
                                    If (StripGrafico.Charts(0).Axis(CType(2, StandardAxis)).ConstLines.Count > 0) Then

                                        CType(StripGrafico.Charts(0).Axis(CType(2, StandardAxis)).ConstLines(0), Nevron.Chart.NAxisConstLine).Value = MelriZaCommonModule.FormStates(_currentIndex).AssexGraficoMin - 1000

                                    End If

                                Catch ex As Exception
                                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try

                                Me.StripGrafico.Refresh()

                            End If

                        End If

                        ' Runs whenever animation is on, even when TwoDChartType is zero.
                        ripristina_colore_ex_breakpoint_attivo_in_Grid()

                    End If

                End If

                ' Only the Disordered level is changed: it becomes Corrupted and the split grid is
                ' hidden. Other levels leave the grid as it is.
                If (Stability = CalneZa.ECTConst.ArrayStabilitylevels.Disordered) Then

                    Stability = CalneZa.ECTConst.ArrayStabilitylevels.Corrupted

                    SplitGridE2D.Visible = False

                End If

            ' BUTTON11 to BUTTON14 and BUTTON10 each delegate to a single method and change no
            ' state here.
            Case "BUTTON11"

                ToggleFirstChartMode()

            Case "BUTTON12"

                ToggleSecondChartMode()

            Case "BUTTON13"

                ToggleThirdChartMode()

            Case "BUTTON14"

                Toggle3dVisualization()

            Case "BUTTON10"

                UpdateGridVisibility()

            ' Toggles animation_requested. Turning it off repeats BUTTON23's chart clearing and
            ' also resets the stored grid values and found row and column. Turning it on resets
            ' only those grid fields and marks the button selected.
            Case "BUTTON20"

                If animation_requested Then

                    animation_requested = False

                    If (win_class.TwoDChartType > 0) Then

                        If (MelriZaCommonModule.FormStates(_currentIndex).SymbolClearingStatus = False) Then

                            MelriZaCommonModule.FormStates(_currentIndex).SymbolClearingStatus = True
                            MelriZaCommonModule.FormStates(_currentIndex).LastDato_Graph = "no"
                            ' These extra resets mean a later animation run starts with no stored
                            ' position (row and column 0).
                            MelriZaCommonModule.FormStates(_currentIndex).LastDato1_Grid = ""
                            MelriZaCommonModule.FormStates(_currentIndex).LastDato2_Grid = ""
                            MelriZaCommonModule.FormStates(_currentIndex).Lastr_trovato = 0
                            MelriZaCommonModule.FormStates(_currentIndex).Lastc_trovato = 0

                            StripGrafico.Labels.Item(1).Text = ""
                            StripGrafico.Labels.Item(1).Visible = False

                            Try

                                If (StripGrafico.Charts(0).Axis(CType(2, StandardAxis)).ConstLines.Count > 0) Then

                                    CType(StripGrafico.Charts(0).Axis(CType(2, StandardAxis)).ConstLines(0), Nevron.Chart.NAxisConstLine).Value = MelriZaCommonModule.FormStates(_currentIndex).AssexGraficoMin - 1000

                                End If

                            Catch ex As Exception
                                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                            End Try

                            Me.StripGrafico.Refresh()

                        End If

                    End If

                    ' Restores the breakpoint colour for any TwoDChartType before the button is
                    ' shown deselected.
                    ripristina_colore_ex_breakpoint_attivo_in_Grid()

                    DSCM_Module.desel01(ToolStripVettore.Items("BUTTON20"))

                Else

                    ' The else branch does not touch SymbolClearingStatus or the chart; it only
                    ' clears the remembered values.
                    animation_requested = True

                    MelriZaCommonModule.FormStates(_currentIndex).LastDato1_Grid = ""
                    MelriZaCommonModule.FormStates(_currentIndex).LastDato2_Grid = ""
                    MelriZaCommonModule.FormStates(_currentIndex).Lastr_trovato = 0
                    MelriZaCommonModule.FormStates(_currentIndex).Lastc_trovato = 0

                    DSCM_Module.sel01(ToolStripVettore.Items("BUTTON20"))

                End If

            ' Undo runs only while the BUTTON09 item is enabled.
            Case "BUTTON09"

                If GetToolbarItemEnable(ToolStripVettore.Items(NomeTag)) Then
                    Annulla_modifiche_ARRAY_MACRO()
                End If

            ' Writing needs both the enabled BUTTON08 item and _dataModified, so an enabled button
            ' with no changes does nothing.
            Case "BUTTON08"

                If GetToolbarItemEnable(ToolStripVettore.Items(NomeTag)) Then
                    If _dataModified Then
                        scrivi_ARRAY_MACRO()
                    End If
                End If

            Case "BUTTON201"

                AlternaFollowsWorkingPoint()

            ' Restoring the pre-confirmation state is likewise gated on the item being enabled.
            Case "BUTTON24"

                If GetToolbarItemEnable(ToolStripVettore.Items(NomeTag)) Then
                    RiprendoSituazionePrimaDellaConferma()
                End If

            Case Else

        End Select


        ' Clearing the guard here re-enables both handlers. It is cleared when the Select
        ' finishes normally or the control lookup above fails.
        IsResizing = False


    End Sub

    ''' <summary>
    ''' Moves the current cell one step, or toggles 2D chart options. When TwoDChartType is 2,
    ''' BUTTON16/17 move between rows and BUTTON18/19 between columns; for any other type the axes
    ''' swap. Moves stop at index 1 and at GetRowCount or GetColumnCount.
    ''' </summary>
    Private Sub HandleNavigationButton(ByVal NomeTag As String)

        Dim row_start As Integer
        Dim col_start As Integer


        ' Shares the guard with HandleToolbarButton, so neither handler can start while the other
        ' is running.
        If (IsResizing) Then Exit Sub

        'evita cambiamenti casuali derivanti da items in edit
        IsResizing = True

        ' row_start and col_start hold the position before the move. They are used both for the
        ' bounds test and for the visibility check after SetCurrentCell.
        GetCurrentCell(row_start, col_start)

        Dim win_class As CtrlWinClass

        Try
            ' A failed lookup clears the guard and exits, as in the toolbar handler.
            win_class = App.DeviceStatus.CalibrationTools.FindControlByKey(Me.CtrlWinKey, False)
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            IsResizing = False
            Exit Sub
        End Try

        Select Case NomeTag

            Case "BUTTON16"

                ' For example, with type 2 and row_start 5 the cell moves to row 4. With row_start
                ' 1 nothing moves. The visibility test uses the old row.
                If (win_class.TwoDChartType = 2) Then
                    If (row_start > 1) Then
                        SetCurrentCell(row_start - 1, col_start)
                        If Not GetGridRowIsDisplayed(row_start) Then SetGridTopRow(-1)
                    End If
                Else
                    If (col_start > 1) Then
                        SetCurrentCell(row_start, col_start - 1)
                        If Not GetGridColumnIsDisplayed(col_start) Then SetFirstDisplayedColumn(-1)
                    End If
                End If
                ' The strip and 3D chart are refreshed even when the cell was already at the edge
                ' and did not move.
                configura_strip(True)
                Call Chart3D_aggiorna_grafico3d(False)


            Case "BUTTON17"

                If (win_class.TwoDChartType = 2) Then
                    ' The upper bound is GetRowCount(), so with 10 rows a cell at row 10 stays
                    ' put.
                    If (row_start < GetRowCount()) Then
                        SetCurrentCell(row_start + 1, col_start)
                        If Not GetGridRowIsDisplayed(row_start) Then SetGridTopRow(-1)
                    End If
                Else
                    If (col_start < GetColumnCount()) Then
                        SetCurrentCell(row_start, col_start + 1)
                        If Not GetGridColumnIsDisplayed(col_start) Then SetFirstDisplayedColumn(-1)
                    End If
                End If
                configura_strip(True)
                Call Chart3D_aggiorna_grafico3d(False)

            Case "BUTTON15"

                ' Stores the menu item's new checked state in TwoDChartSingleCurve, then
                ' reconfigures the strip with False. Unlike the move buttons, it does not redraw
                ' the 3D chart.
                win_class.TwoDChartSingleCurve = DSCM_Module.ToggleItemCheck(MenuStrip2d.Items("BUTTON15"))
                configura_strip(False)

            Case "BUTTON18"

                ' With type 2 this button moves left by column. For other types it moves up by
                ' row, as BUTTON16 does with type 2.
                If (win_class.TwoDChartType = 2) Then
                    If (col_start > 1) Then
                        SetCurrentCell(row_start, col_start - 1)
                        If Not GetGridColumnIsDisplayed(col_start) Then SetFirstDisplayedColumn(-1)
                    End If
                Else
                    If (row_start > 1) Then
                        SetCurrentCell(row_start - 1, col_start)
                        If Not GetGridRowIsDisplayed(row_start) Then SetGridTopRow(-1)
                    End If
                End If
                configura_strip(True)
                Call Chart3D_aggiorna_grafico3d(False)

            Case "BUTTON19"

                ' Mirror of BUTTON18: a column step right with type 2, otherwise a row step down
                ' bounded by GetRowCount().
                If (win_class.TwoDChartType = 2) Then
                    If (col_start < GetColumnCount()) Then
                        SetCurrentCell(row_start, col_start + 1)
                        If Not GetGridColumnIsDisplayed(col_start) Then SetFirstDisplayedColumn(-1)
                    End If
                Else
                    If (row_start < GetRowCount()) Then
                        SetCurrentCell(row_start + 1, col_start)
                        If Not GetGridRowIsDisplayed(row_start) Then SetGridTopRow(-1)
                    End If
                End If
                configura_strip(True)
                Call Chart3D_aggiorna_grafico3d(False)

            ' Only recolours the 2D view; the cell position and charts are left as they are.
            Case "BUTTON32"

                colori2d()


            Case Else

        End Select

        ' Releases the guard once the Select has finished.
        IsResizing = False

    End Sub

End Class
End Namespace
