' Loads one calibration object, chosen by index m within calibration e, into the filter grid as a
' two-axis table with breakpoint headers. Raw values come from the calibration's flat table. Each
' one is scaled by ConvertRawValue and written both to the shared VectorView arrays and to the
' visible cells. Row 0 and column 0 of those arrays hold breakpoints, and rows and columns from 1
' hold table values. After the grid is filled, the routine resets toolbar buttons, search and
' animation state, chart visibility and comparison highlighting for the newly shown object.
Imports DorroLio
Imports TalvaLor
Imports CalneZa
Imports AppState
Imports CalibrationEditor
Imports CalibrationEditor2
Imports CalibrationGridEditor
Imports ToolbarHelpers

Namespace App.Calibration
Partial Module CalibrationGridHelper

    Public Sub SetupObjectView(ByVal e As Integer, ByVal m As Integer, Optional ByVal o As Boolean = False)
        Dim maximum As Double
        Dim txtSupbar As String = ""
        Dim rowIndex As Integer
        ' The flag is true only when the calibration has a single column; it later decides which
        ' axis name comes first in the corner cell label.
        CalibrationGlobals.CalibrationMenus(e).Grid_Filter.ProtonicReversal = (CalibrationGlobals.ColumnCount = 1)
        HideFilterGrid(e)
        SetBp3dPanel(e, False, "", "")
        ' Collapses the first layout row so no selector panel shows; the 3D branch fills that
        ' panel and collapses the row again.
        CalibrationGlobals.CalibrationMenus(e).LayOutVettore.RowStyles.Item(0).Height = 0
        CalibrationGlobals.CalibrationMenus(e).LayOutVettore.Refresh()
        LoadObjectDescriptor(e, m)
        ClearAnimationChannelTitles(e)
        Dim objDesc As OggettoDescrittoreClass = CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m)
        ' Breakpoint counts are passed with the Bp2 (row) count first, together with the display
        ' format of the value row riga(2).
        SetBreakpointCount(e, objDesc.Bp2Count, objDesc.Bp1Count, objDesc.riga(2).Format)
        PlaceholderHookB(e, True)
        ResetFilterHeaderHeight(e)
        ' Sizes the displayed vector to Bp2Count rows by Bp1Count columns. Index 0 on each axis is
        ' kept for the breakpoint headers, so valid indices run 0..Bp2Count and 0..Bp1Count.
        ApplicationModule.VectorView.Dimensioni_vettore_visualizzato(objDesc.Bp2Count, objDesc.Bp1Count, CalibrationGlobals.Calibrations(e).GridTotRows, CalibrationGlobals.Calibrations(e).GridTotCols)
        ResetVectors(e)
        ColorTableHeaders(e, m)
        ' Three layouts are handled: stored breakpoints (2D), stored breakpoints preceded by one
        ' selector value (3D), and equispaced axes whose breakpoints are computed rather than
        ' read. rowIndex ends as the offset from byte_inizio.QByte to the first table value.
        If objDesc.Equispaziato = False Then
            If objDesc.ThreeD_type = False Then
                CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items.Item("BUTTON04"), Not CalibrationGlobals.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag)
                ToolbarItemHelper.RefreshToolbarItem(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items.Item("BUTTON04"))
                CalibrationGlobals.Calibrations(e).BPModificabileNelVettoreCorrente = True
                ' In the 2D layout the column breakpoints start right at QByte. Example:
                ' QByte=100, Bp1Count=3, Bp2Count=2 puts column breakpoints at 100..102 and row
                ' breakpoints at 103..104, and rowIndex ends at 5.
                rowIndex = 0
                Dim binValue As UInt64
                Dim Ing_value As Double
                For i As Integer = 0 To objDesc.Bp1Count - 1
                    Try
                        ' An out-of-range read is logged and treated as raw 0, so the grid still
                        ' fills instead of stopping partway.
                        binValue = CalibrationGlobals.Calibrations(e).Tabella_array_0based((objDesc.byte_inizio.QByte + i + rowIndex))
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                        binValue = CType(0, UInt64)
                    End Try
                    Ing_value = ConvertRawValue(binValue, objDesc.riga(3), objDesc.BytesSingolaVar, objDesc.Signed)
                    ' The displayed and default arrays both start from the same raw stored value
                    ' for each header cell.
                    ApplicationModule.VectorView.Vettore_visualizzato(e, 0, (i + 1)) = CInt(binValue)
                    ApplicationModule.VectorView.Vettore_default(e, 0, (i + 1)) = CInt(binValue)
                    ' The final argument chooses the riga row whose format applies: 3 for column
                    ' breakpoints, 4 for row breakpoints, 2 for table values.
                    SetCellDisplayValue(e, 0, (i + 1), Ing_value, m, 3)
                Next
                rowIndex += objDesc.Bp1Count
                For i As Integer = 0 To objDesc.Bp2Count - 1
                    Try
                        binValue = CalibrationGlobals.Calibrations(e).Tabella_array_0based((objDesc.byte_inizio.QByte + i + rowIndex))
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                        binValue = CType(0, UInt64)
                    End Try
                    Ing_value = ConvertRawValue(binValue, objDesc.riga(4), objDesc.BytesSingolaVar, objDesc.Signed)
                    ApplicationModule.VectorView.Vettore_visualizzato(e, (i + 1), 0) = CInt(binValue)
                    ApplicationModule.VectorView.Vettore_default(e, (i + 1), 0) = CInt(binValue)
                    SetCellDisplayValue(e, (i + 1), 0, Ing_value, m, 4)
                Next
                rowIndex += objDesc.Bp2Count
            Else
                CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items.Item("BUTTON04"), Not CalibrationGlobals.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag)
                ToolbarItemHelper.RefreshToolbarItem(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items.Item("BUTTON04"))
                CalibrationGlobals.Calibrations(e).BPModificabileNelVettoreCorrente = True
                ' The 3D layout stores one selector value at QByte, so breakpoints start one slot
                ' later. With QByte=100, Bp1Count=3 and Bp2Count=2, the selector is at 100, column
                ' breakpoints at 101..103 and row breakpoints at 104..105, and rowIndex ends at 6.
                rowIndex = 1
                Dim binValue As UInt64
                Dim Ing_value As Double
                Try
                    binValue = CalibrationGlobals.Calibrations(e).Tabella_array_0based((objDesc.byte_inizio.QByte))
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                    binValue = CType(0, UInt64)
                End Try
                ' The selector is scaled with riga(1), shown in the upper panel and appended to
                ' the group description below.
                Ing_value = ConvertRawValue(binValue, objDesc.riga(1), objDesc.BytesSingolaVar, objDesc.Signed)
                ' Moves the grid to the stored panel top, converted from twips to pixels for this
                ' form.
                CalibrationGlobals.CalibrationMenus(e).Grid_Filter.Top = FormAndControlModule.TwipsToPixelsY(CalibrationGlobals.CalibrationMenus(e), CalibrationGlobals.Calibrations(e).GPaneltop)
                txtSupbar = objDesc.riga(1).VarName + " :"
                SetBp3dPanel(e, True, txtSupbar, StringModule.FORMATTA_VALORE(Ing_value, objDesc.riga(1).Format))
                ' The description text is chosen by LanguageId + 1, so the language index is
                ' offset by one.
                UpdateGroupCells(e, m, "cdesc", objDesc.DescrizioneOggetto((CalibrationGlobals.LanguageId + 1)) + " - " + objDesc.riga(1).VarName & " :" & StringModule.FORMATTA_VALORE(Ing_value, objDesc.riga(1).Format), Nothing)
                CalibrationGlobals.CalibrationMenus(e).LayOutVettore.RowStyles.Item(0).Height = 0
                CalibrationGlobals.CalibrationMenus(e).LayOutVettore.Refresh()
                For i As Integer = 0 To objDesc.Bp1Count - 1
                    Try
                        binValue = CalibrationGlobals.Calibrations(e).Tabella_array_0based((objDesc.byte_inizio.QByte + i + rowIndex))
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                        binValue = CType(0, UInt64)
                    End Try
                    Ing_value = ConvertRawValue(binValue, objDesc.riga(3), objDesc.BytesSingolaVar, objDesc.Signed)
                    ApplicationModule.VectorView.Vettore_visualizzato(e, 0, (i + 1)) = CInt(binValue)
                    ApplicationModule.VectorView.Vettore_default(e, 0, (i + 1)) = CInt(binValue)
                    SetCellDisplayValue(e, 0, (i + 1), Ing_value, m, 3)
                Next
                rowIndex += objDesc.Bp1Count
                For i As Integer = 0 To objDesc.Bp2Count - 1
                    Try
                        binValue = CalibrationGlobals.Calibrations(e).Tabella_array_0based((objDesc.byte_inizio.QByte + i + rowIndex))
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                        binValue = CType(0, UInt64)
                    End Try
                    Ing_value = ConvertRawValue(binValue, objDesc.riga(4), objDesc.BytesSingolaVar, objDesc.Signed)
                    ApplicationModule.VectorView.Vettore_visualizzato(e, (i + 1), 0) = CInt(binValue)
                    ApplicationModule.VectorView.Vettore_default(e, (i + 1), 0) = CInt(binValue)
                    SetCellDisplayValue(e, (i + 1), 0, Ing_value, m, 4)
                Next
                rowIndex += objDesc.Bp2Count
            End If
        Else
            ' Equispaced axes are not read from the table, so editing breakpoints is turned off
            ' and the breakpoint button is hidden whatever the read-only flag says.
            CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items.Item("BUTTON04"), False)
            ToolbarItemHelper.RefreshToolbarItem(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items.Item("BUTTON04"))
            CalibrationGlobals.Calibrations(e).BPModificabileNelVettoreCorrente = False
            ' rowIndex stays 0 because no breakpoints are stored, so table values start right at
            ' QByte.
            rowIndex = 0
            maximum = objDesc.riga(3).Scaling.Bintoing_X(255, objDesc.BytesSingolaVar, objDesc.Signed)
            Dim range As Double
            ' The span between the scaled values of raw 255 and raw 0 is split evenly across the
            ' breakpoints. Example: if the span is 50 and Bp1Count=6, then gap=10 and the headers
            ' read start, start+10, … start+50.
            range = objDesc.riga(3).Scaling.Bintoing_X(255, 1, False) - objDesc.riga(3).Scaling.Bintoing_X(0, 1, False)
            Dim gap As Double
            gap = range / (objDesc.Bp1Count - 1)
            Dim Ing_value As Double
            Ing_value = objDesc.riga(3).Scaling.Bintoing_X(0, 1, False)
            For i As Integer = 0 To objDesc.Bp1Count - 1
                ' Each computed header is capped at maximum, the raw-255 value scaled with the
                ' object's own byte size and sign.
                If Ing_value > maximum Then Ing_value = maximum
                SetCellDisplayValue(e, 0, (i + 1), Ing_value, m, 3)
                Ing_value += gap
            Next
            ' The row axis repeats the same spacing with riga(4) and Bp2Count.
            maximum = objDesc.riga(4).Scaling.Bintoing_X(255, objDesc.BytesSingolaVar, objDesc.Signed)
            range = objDesc.riga(4).Scaling.Bintoing_X(255, 1, False) - objDesc.riga(4).Scaling.Bintoing_X(0, 1, False)
            gap = range / (objDesc.Bp2Count - 1)
            Ing_value = objDesc.riga(4).Scaling.Bintoing_X(0, 1, False)
            For i As Integer = 0 To objDesc.Bp2Count - 1
                If Ing_value > maximum Then Ing_value = maximum
                SetCellDisplayValue(e, (i + 1), 0, Ing_value, m, 4)
                Ing_value += gap
            Next
        End If
        For t As Integer = 1 To objDesc.Bp2Count
            For i As Integer = 1 To objDesc.Bp1Count
                Dim binValue As UInt64
                Dim Ing_value As Double
                Dim ind As Integer
                ' Table values are stored row by row after the breakpoints. Example in 2D: with
                ' QByte=100, rowIndex=5 and Bp1Count=3, the cell t=2, i=3 reads index
                ' 100+5+1*3+2=110.
                ind = objDesc.byte_inizio.QByte + rowIndex + (t - 1) * objDesc.Bp1Count + (i - 1)
                Try
                    binValue = CalibrationGlobals.Calibrations(e).Tabella_array_0based(ind)
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                    binValue = CType(0, UInt64)
                End Try
                Ing_value = ConvertRawValue(binValue, objDesc.riga(2), objDesc.BytesSingolaVar, objDesc.Signed)
                ' Value cells use 1-based t and i, so they fill the block below and to the right
                ' of the header row and column.
                ApplicationModule.VectorView.Vettore_visualizzato(e, t, i) = CInt(binValue)
                ApplicationModule.VectorView.Vettore_default(e, t, i) = CInt(binValue)
                SetCellDisplayValue(e, t, i, Ing_value, m, 2)
            Next
        Next
        CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetFilteredCellBackColor(0, 0, ECTConst.COLORE_VALORI)
        Dim celltext As String
        If CalibrationGlobals.CalibrationMenus(e).Grid_Filter.ProtonicReversal = True Then
            ' The corner label names both axes, with their order taken from the flag set at the
            ' start.
            celltext = " " & Trim(objDesc.riga(3).VarName) & " \ " & Trim(objDesc.riga(4).VarName) & " "
        Else
            celltext = " " & Trim(objDesc.riga(4).VarName) & " \ " & Trim(objDesc.riga(3).VarName) & " "
        End If
        CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetCelltext(0, 0, celltext, "")
        For i As Integer = 1 To objDesc.Bp1Count
            CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetFilteredCellBackColor(0, i, ECTConst.COLORE_INTESTAZIONI)
        Next
        For t As Integer = 1 To objDesc.Bp2Count
            CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetFilteredCellBackColor(t, 0, ECTConst.COLORE_INTESTAZIONI)
        Next
        For t As Integer = 1 To objDesc.Bp2Count
            For i As Integer = 1 To objDesc.Bp1Count
                CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetFilteredCellBackColor(t, i, ECTConst.COLORE_VALORI)
            Next
        Next
        ' The object is marked as read before the local reference is dropped; later lines read
        ' OGGETTI_ARRAY(m) again directly.
        objDesc.GiaLetto = True
        objDesc = Nothing
        PlaceholderHookB(e, False)
        ' The layout mode is switched only when the vector flag is not already set.
        If IsVectorFlagSet(e) = False Then
            SetLayoutMode(e, True)
        End If
        UpdateGroupBoxText(e, m)
        CalibrationGlobals.CalibrationMenus(e).InfoAssiCondivisi.Text = ""
        ' Scrolls the grid back to the first row breakpoint so each object opens at the top.
        CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetFirstDisplayedBp2(1)
        BreakpointGridEditor.UpdateBreakpointVisibility(e, m, True, False)
        ' Clears the remembered modified-object index for the newly loaded object.
        CalibrationGlobals.Calibrations(e).MEMO_indice_oggetto_modificato = 0
        UpdateToolbarAvailability(e, m)
        CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items.Item("BUTTON11"), False)
        CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items.Item("BUTTON12"), True)
        CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items.Item("BUTTON13"), True)
        CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items.Item("BUTTON14"), True)
        CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items.Item("BUTTON21"), False)
        ' The breakpoint-edit button is shown unless the calibration is read-only, but it stays
        ' disabled.
        CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items.Item("BUTTON03"), Not CalibrationGlobals.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag)
        CalibrationGlobals.CalibrationMenus(e).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items.Item("BUTTON03"), False)
        Dim testoFattoreOX As String = CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).riga(3).StatTabOFactoryName
        Dim testoFattoreOY As String = CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).riga(4).StatTabOFactoryName
        ' Animation is enabled for table type 0. For table type 1 it is enabled only when both
        ' axis factor names are valid for the base of animation channel 1 and the object is not
        ' 3D. VB's And and Or evaluate every operand, so both name checks run even when the table
        ' type is 0.
        If CalibrationGlobals.Calibrations(e).BasicCalibrationInfo.TabelType = 0 Or (CalibrationGlobals.Calibrations(e).BasicCalibrationInfo.TabelType = 1 And CalibrationGlobals.Calibrations(e).ECTCommObj.StoElfNameValidoRigido(CalibrationGlobals.Calibrations(e).CanaliAnimazioni(1).DbMisBasePuro_get(), testoFattoreOX) And CalibrationGlobals.Calibrations(e).ECTCommObj.StoElfNameValidoRigido(CalibrationGlobals.Calibrations(e).CanaliAnimazioni(1).DbMisBasePuro_get(), testoFattoreOY) And CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).ThreeD_type = False) Then
            CalibrationGlobals.Calibrations(e).extern_animation_referenceOK = True
            SetAnimationActive(e, True)
            SetAnimationRequested(e, True)
            CalibrationFormHelper.UpdateToolbarButton(e)
        Else
            CalibrationGlobals.Calibrations(e).extern_animation_referenceOK = False
            SetAnimationActive(e, False)
            SetAnimationRequested(e, False)
            CalibrationFormHelper.UpdateToolbarButton(e)
        End If
        UpdateChartVisibility(e, m)
        ' Resets the last found breakpoint indices so the next lookup does not reuse a position
        ' from the previous object.
        CalibrationGlobals.Calibrations(e).LastBp2_trovato = 0
        CalibrationGlobals.Calibrations(e).LastBp1_trovato = 0
        ' Re-initialises the variable sources of animation channels 1 and 2 after the reference
        ' flag has been decided.
        CalibrationGlobals.Calibrations(e).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        CalibrationGlobals.Calibrations(e).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()
        UpdateChartVisibility(e, m)
        Dim change_flag_temp As Boolean
        ' The change flag returned by the comparison pass is not used here; only the highlighting
        ' matters.
        ApplyComparisonHighlight(e, True, change_flag_temp, False)
        ' Clears the last X data remembered for both grid channels, so the next update is not
        ' compared against values from the previous object.
        CalibrationGlobals.Calibrations(e).LastDatoX_Grid(1) = ""
        CalibrationGlobals.Calibrations(e).LastDatoX_Grid(2) = ""
        ' Colours the corner entry of the shared colour array the same as the value cells.
        ApplicationModule.VectorView.Vettore_colori(e, 0, 0) = ECTConst.COLORE_VALORI
        ' When o is True, the pre-confirm memo and toolbar state are left as they are, so a caller
        ' can skip this final refresh.
        If o = False Then
            ResetPreConfirmMemo(e)
            UpdateToolbarState(e, m)
        End If
    End Sub

End Module
End Namespace
