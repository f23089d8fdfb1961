' Builds an editing descriptor for the current calibration array from the data rows in
' FormStates(_currentIndex), refreshes the grid and the change labels after an edit, and undoes or
' writes the modified array through AppContext.AppContext.GridFilterService. Edits are bracketed
' by PrimaDiModificaSu_Grid_New and DopoModificaSu_Grid_New. The second redraws every cell,
' restores the selection and, in Connected mode, writes the array when it differs from the
' default. A device write clears OFFLINE and sets the skip-communication-check flag only for its
' duration. A snapshot kept in CellIndexGrid and flagged by IsMouseCaptured lets
' RiprendoSituazionePrimaDellaConferma restore the pre-write values. Position (0,0) of the value
' arrays is skipped by every comparison and copy.
Imports TALVALOR
Imports GallaNor
Imports CalneZa
Imports System.Threading
Imports MelriZaCommon

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

    Private oggettoInModifica As OggettoDescrittoreClass


    ''' <summary>
    ''' Fills a new OggettoDescrittoreClass from the current form state. Increment settings are
    ''' copied only when an increment row exists and its ID is non-empty, and then
    ''' IncrementiDefiniti becomes True. The scaling object, the edit limits and the format from the
    ''' values row go to CalcolaParametriBasePerModifiche before the subtype-specific counts are
    ''' set.
    ''' </summary>
    Public Function CreaOggettoInModifica() As OggettoDescrittoreClass
        Dim output As New OggettoDescrittoreClass
        output.AsseCondiviso = False

        output.tipo = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("Type")

        output.byte_inizio.QByte = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("OffsetByte")
        output.lunghezza_in_bytes.QByte = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("NByte")
        output.BytesSingolaVar = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("NByteSingleValue")
        output.Signed = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("Signed")

        If Not FormStates(_currentIndex).CalibrationArrayElementIncrementVDataRow Is Nothing Then
            Dim s As String = FormStates(_currentIndex).CalibrationArrayElementIncrementVDataRow.Item("ID")

            If s <> "" Then

                ' A Type value of 1 selects percentage change, and any other value leaves
                ' db_PercentChange False. Both the algebraic and the percentage increment pairs
                ' are copied either way.
                Dim db_PercentChange As Boolean = CInt(FormStates(_currentIndex).CalibrationArrayElementIncrementVDataRow.Item("Type")) = 1
                output.db_PercentChange = db_PercentChange

                output.db_IncrementoIngBase = FormStates(_currentIndex).CalibrationArrayElementIncrementVDataRow.Item("AlgebraicSmallIncrement")
                output.db_IncrementoIngShift = FormStates(_currentIndex).CalibrationArrayElementIncrementVDataRow.Item("AlgebraicLargeIncrement")

                output.db_IncrementoPercBase = FormStates(_currentIndex).CalibrationArrayElementIncrementVDataRow.Item("PercentageSmallIncrement")
                output.db_IncrementoPercShift = FormStates(_currentIndex).CalibrationArrayElementIncrementVDataRow.Item("PercentageLargeIncrement")

                output.IncrementiDefiniti = True
            End If


        End If

        output.CalcolaParametriBasePerModifiche(FormStates(_currentIndex).CalibrationArrayElementScalingVObject, FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("Var_MinEdit"), _
                                                FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("Var_MaxEdit"), _
                                                FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("Var_Format"))

        ' Column names carry the level number and the array slot is one higher. For example,
        ' ThresholdLevel 2 reads DescL2 and VarNameL2 and stores them at index 3.
        output.DescrizioneOggetto(ThresholdLevel + 1) = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("DescL" & CInt(ThresholdLevel).ToString.Trim)
        output.DisplayIdentifierOggetto(ThresholdLevel + 1) = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("VarNameL" & CInt(ThresholdLevel).ToString.Trim)

        ' Sets tipondim and the breakpoint counts. The single-breakpoint subtypes read the count
        ' from the values row and fix Bp2Count at 1. The matrix subtypes read from the separate
        ' Bp1 and Bp2 rows. The remaining listed cases, and any unlisted subtype, leave these
        ' fields as the new descriptor had them.
        Select Case output.tipo

            Case CalneZa.ClassCalibrationSubType.SingleBPFixedArray, _
            CalneZa.ClassCalibrationSubType.SingleBPFixedArrayMSB_LSB, _
            CalneZa.ClassCalibrationSubType.SingleBPVariableArray, _
            CalneZa.ClassCalibrationSubType.SingleBPVariableArrayMSB_LSB, _
            CalneZa.ClassCalibrationSubType.SingleBPFixedArrayByteValued

                output.tipondim = 1

                output.Bp1Count = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("BreakPoint1_Count")
                output.Bp2Count = 1

            ' The implicit matrix subtypes are treated as one-dimensional, but their count comes
            ' from the Bp1 row, not the values row.
            Case CalneZa.ClassCalibrationSubType.DoubleBPMatrixBp1ByteImplicit, _
        CalneZa.ClassCalibrationSubType.DoubleBPMatrixBp2ByteImplicit, _
         CalneZa.ClassCalibrationSubType.DoubleBPMatrixCore2ByteImplicit


                output.tipondim = 1

                output.Bp1Count = FormStates(_currentIndex).CalibrationArrayElementBp1DataRow.Item("BreakPoint1_Count")
                output.Bp2Count = 1
            Case CalneZa.ClassCalibrationSubType.DoubleBPFixedArray, _
            CalneZa.ClassCalibrationSubType.DoubleBPFixedArrayMSB_LSB, _
            CalneZa.ClassCalibrationSubType.DoubleBPVariableArray, _
            CalneZa.ClassCalibrationSubType.DoubleBPVariableArray1ByteAdressable, _
            CalneZa.ClassCalibrationSubType.DoubleBPVariableArrayMSB_LSB

                output.tipondim = 2

                output.Bp1Count = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("BreakPoint1_Count")
                output.Bp2Count = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("BreakPoint2_Count")

            Case CalneZa.ClassCalibrationSubType.DoubleBPMatrixBp1Byte, _
        CalneZa.ClassCalibrationSubType.DoubleBPMatrixBp2Byte, _
         CalneZa.ClassCalibrationSubType.DoubleBPMatrixCore2Byte

                output.tipondim = 2

                output.Bp1Count = FormStates(_currentIndex).CalibrationArrayElementBp1DataRow.Item("BreakPoint1_Count")
                ' The second count is read from the Bp2 row under the same BreakPoint1_Count
                ' column name used for the first row.
                output.Bp2Count = FormStates(_currentIndex).CalibrationArrayElementBp2DataRow.Item("BreakPoint1_Count")

            Case CalneZa.ClassCalibrationSubType.OneByOneBpArray

            Case CalneZa.ClassCalibrationSubType.DoubleBPMatrixBp1ByteImplicitShared
            Case CalneZa.ClassCalibrationSubType.DoubleBPMatrixBp2ByteImplicitShared
            Case CalneZa.ClassCalibrationSubType.DoubleMixedShift
            Case CalneZa.ClassCalibrationSubType.DoubleBPMatrixBp2Bp3
        End Select

        output.Equispaziato = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("EquiSpaced")

        ' True whenever the values table has a BreakPoint3_Label column, whatever the value in it.
        output.ThreeD_type = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Table.Columns.Contains("BreakPoint3_Label")
        ' The range correction mode is copied only for equispaced, non-virtual breakpoints, and
        ' NotDefined is replaced by ProgrammingSubFolder. In every other case the field keeps its
        ' initial value.
        If output.Equispaziato Then

            If Not FormStates(_currentIndex).VirtualBP Then
                output.RangeCorrectionModeForEquiSpacedBP = FormStates(_currentIndex).CalibrationArrayElementScaling1Object.RangeCorrectionModeForEquiSpacedBP

                If output.RangeCorrectionModeForEquiSpacedBP = ScalingCorrectionModeType.NotDefined Then
                    output.RangeCorrectionModeForEquiSpacedBP = ScalingCorrectionModeType.ProgrammingSubFolder
                End If

            End If

        End If


        Return output
    End Function

    ''' <summary>
    ''' Refreshes the grid after an edit. Every cell is redrawn with 1-based indices, then the
    ''' labels, strip, chart and toolbar are updated. The current cell is put back from
    ''' _calibrationArrayState and left as the only selected cell. Finally the saved breakpoint
    ''' selection is reapplied, and the array may be written to the device.
    ''' </summary>
    Public Sub DopoModificaSu_Grid_New()
        Dim righe_max, colonne_max As Integer

        righe_max = GetRowCount()

        For ii = 1 To righe_max
            ' The column count is read again for each row, so each row is redrawn up to the count
            ' returned at that point.
            colonne_max = GetColumnCount()

            For jj = 1 To colonne_max
                UpdateCellDisplay(ii, jj, False)
            Next
        Next

        ProcessSelectionChangeSilently()
        ColorGridHeaders()
        FormStates(_currentIndex).MandatoryGridRefresh = True

        FormStates(_currentIndex).LastDato1_Grid = ""
        FormStates(_currentIndex).LastDato2_Grid = ""

        Azzero_Percentuali_Di_Modifica()
        configura_strip(False)

        Chart3D_aggiorna_grafico3d(False)
        UpdateToolbarState()

        SetCurrentCell(_calibrationArrayState.Currow, _calibrationArrayState.CurCol)


        ' Keeps the current cell so it can be reselected as the only selected cell after the whole
        ' selection is cleared.
        Dim prev_cell = Grid_New.CurrentCell

        ' While this flag is True, HandleGridChanged returns at once, so the selection changes
        ' made here do not trigger toolbar updates. It is reset after the selection is rebuilt.
        IsSelectionChanged = True
        For Each cell As DataGridViewCell In Grid_New.SelectedCells
            cell.Selected = False
        Next
        If Not IsNothing(prev_cell) Then

            Grid_New.CurrentCell = prev_cell
            Grid_New.CurrentCell.Selected = True
        End If
        IsSelectionChanged = False
        ApplySelectedBreakpoints(_calibrationArrayState.Selezionati)
        ' Runs last, so any device write happens after the display and selection are refreshed.
        VerificaSeScrivereImmediatamenteLeModificheAlVettoreInCentralina()
    End Sub

    Public Sub VerificaSeScrivereImmediatamenteLeModificheAlVettoreInCentralina()

        ' The change is written here only when CalibrationArrayMode is Connected. It is written only when the
        ' displayed array differs from the default.
        If CalibrationArrayMode = OperationMode.Connected Then

            If Not vettore_immutato() Then

                scrivi_ARRAY_MACRO()

                ' After the write, selection handling and the toolbar are refreshed again so they
                ' reflect the new state.
                ProcessSelectionChangeSilently()

                UpdateToolbarState()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the change labels through Aggiorna_perc, whatever the number of selected cells.
    ''' </summary>
    Public Sub Azzero_Percentuali_Di_Modifica()
        If GetOnlyOneSelected() Then
            Aggiorna_perc()
        Else
            Aggiorna_perc()

        End If
    End Sub

    ''' <summary>
    ''' True only for exactly one selected cell. Zero or several selected cells give False.
    ''' </summary>
    Public Function GetOnlyOneSelected() As Boolean

        Return Grid_New.SelectedCells.Count = 1

    End Function

    ''' <summary>
    ''' Returns without changes while IsChartReady is True. Otherwise it converts the displayed and
    ''' default raw values at the current cell to engineering values with the cloned scaling object.
    ''' With one cell selected, it shows the percentage and absolute change. For example, default 50
    ''' and current 55 give 10 and 5, formatted with Var_Format. With several cells selected, both
    ''' texts are emptied but the labels stay visible.
    ''' </summary>
    Public Sub Aggiorna_perc()
        If IsChartReady = True Then Exit Sub


        Dim valore_attuale As Double
        Dim valore_default As Double

        Dim value_Vis As Byte

        Dim value_def As Byte

        Dim value_Vis_2 As UInt64

        Dim value_def_2 As UInt64

        Dim percentuale As Double

        Dim assoluto As Double

        Dim c1, c2 As Integer

        GetCurrentCell(c1, c2)

        Dim convertitore As New ScaleConverter

        convertitore = CType(FormStates(_currentIndex).CalibrationArrayElementScalingVObject.Clone, ScaleConverter)

        Dim Formato As String = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("Var_Format")
        Dim NByte As Byte = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("NByteSingleValue")
        Dim Signed As Boolean = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("Signed")

        ' One-byte values pass through a Byte variable and wider values through a UInt64, so
        ' Bintoing_X receives the raw value in that type together with NByte and Signed.
        If NByte = 1 Then
            value_Vis = VETTORE_VISUALIZZATO.Vettore_visualizzato(0, c1, c2)
            valore_attuale = convertitore.Bintoing_X(value_Vis, NByte, Signed)

            value_def = VETTORE_VISUALIZZATO.Vettore_default(0, c1, c2)
            valore_default = convertitore.Bintoing_X(value_def, NByte, Signed)
        Else
            value_Vis_2 = VETTORE_VISUALIZZATO.Vettore_visualizzato(0, c1, c2)
            valore_attuale = convertitore.Bintoing_X(value_Vis_2, NByte, Signed)

            value_def_2 = VETTORE_VISUALIZZATO.Vettore_default(0, c1, c2)

            valore_default = convertitore.Bintoing_X(value_def_2, NByte, Signed)
        End If


        If GetOnlyOneSelected() Then

            ' Guards the division. A default of 0 hides and empties the percentage fields, while
            ' the absolute difference below is still shown.
            If Math.Abs(valore_default) > 0 Then
                percentuale = ((valore_attuale - valore_default) / valore_default) * 100
                correzione_percentuale_valore.Text = FORMATTA_VALORE(percentuale, Formato)
                correzione_percentuale_valore_separatore.Visible = True
                correzione_percentuale_valore.Visible = True
                correzione_percentuale_valore_etichetta.Visible = True
            Else
                correzione_percentuale_valore_separatore.Visible = False
                correzione_percentuale_valore.Visible = False
                correzione_percentuale_valore_etichetta.Visible = False
                correzione_percentuale_valore.Text = ""
            End If

            assoluto = valore_attuale - valore_default
            correzione_assoluta_valore.Text = FORMATTA_VALORE(assoluto, Formato)
            correzione_assoluta_valore_separatore.Visible = True
            correzione_assoluta_valore.Visible = True
            correzione_assoluta_valore_etichetta.Visible = True


        Else
            correzione_assoluta_valore.Text = ""
            correzione_percentuale_valore.Text = ""

            correzione_percentuale_valore_separatore.Visible = True
            correzione_percentuale_valore.Visible = True
            correzione_percentuale_valore_etichetta.Visible = True
            correzione_assoluta_valore_separatore.Visible = True
            correzione_assoluta_valore.Visible = True
            correzione_assoluta_valore_etichetta.Visible = True

        End If
    End Sub
    ''' <summary>
    ''' Selection changes made while IsSelectionChanged is True, as in DopoModificaSu_Grid_New, are
    ''' ignored. Any other change updates the toolbar.
    ''' </summary>
    Private Sub HandleGridChanged(sender As System.Object, e As System.EventArgs) Handles Grid_New.SelectionChanged
        If IsSelectionChanged = True Then Exit Sub
        UpdateToolbarForSelection()
    End Sub

    ''' <summary>
    ''' Returns True when the displayed array equals the default at every (row, column) from 0 up to
    ''' the upper bounds of dimensions 2 and 3 of the default array. Position (0,0) is skipped, so a
    ''' difference at (0,3) counts but one at (0,0) does not. The search stops at the first
    ''' difference.
    ''' </summary>
    Public Function vettore_immutato() As Boolean

        Dim jj As Integer, kk As Integer

        Dim immutato As Boolean = True
        Dim righe_max As Integer
        Dim colonne_max As Integer
        righe_max = VETTORE_VISUALIZZATO.UBound_vettore_default(2)
        For jj = 0 To righe_max

            colonne_max = VETTORE_VISUALIZZATO.UBound_vettore_default(3)


            For kk = 0 To colonne_max

                If jj > 0 Or kk > 0 Then
                    If VETTORE_VISUALIZZATO.Vettore_default(0, jj, kk) <> VETTORE_VISUALIZZATO.Vettore_visualizzato(0, jj, kk) Then
                        immutato = False
                        Exit For
                    End If
                End If

            Next
            ' Leaves the outer loop as soon as the inner loop has found a difference.
            If immutato = False Then Exit For
        Next

        Return immutato

    End Function

    ''' <summary>
    ''' Undoes the array edits. Grid_Key_Filter_Edit_Data_ready, called with -1,-1, supplies the
    ''' editing parameters. Only if it returns True is the current state handed to
    ''' GridFilterService, undone there and read back, and the grid refreshed.
    ''' </summary>
    Public Sub Annulla_modifiche_ARRAY_MACRO()

        Dim idx1 As Integer
        Dim idx2 As Integer
        Dim convertitore As New ScaleConverter
        Dim min_valore_edit As Double
        Dim max_valore_edit As Double

        Dim Formato As String = ""
        Dim tipo_valore As String = ""
        Dim variance As String = ""
        Dim BPsIndexesCollection As New List(Of GridBPsIndexes)
        Dim breakpoint1_incremento_y_in_ing As Double
        Dim breakpoint2_incremento_z_in_ing As Double

        Dim BP1_ValueType As String = ""
        Dim BP2_ValueType As String = ""
        Dim BP3_ValueType As String = ""
        Dim BP1_valori() As Double = {}
        Dim BP1_Formato As String = ""
        Dim BP2_Formato As String = ""
        Dim BP3_Formato As String = ""
        Dim BP2_valori() As Double = {}

        PrimaDiModificaSu_Grid_New()

        If Grid_Key_Filter_Edit_Data_ready(_currentIndex, -1, -1, idx1, idx2, convertitore, min_valore_edit, max_valore_edit, Formato, tipo_valore, variance, BPsIndexesCollection, breakpoint1_incremento_y_in_ing, breakpoint2_incremento_z_in_ing, _
       BP1_ValueType, BP2_ValueType, BP3_ValueType, BP1_valori, BP1_Formato, BP2_Formato, BP3_Formato, BP2_valori) Then
            ' Set for the whole undo and cleared after DopoModificaSu_Grid_New has run.
            FormStates(_currentIndex).selchange_proibito = True

            Dim vettore_taratura_convertito() As Byte = {}

            ' Fills vettore_taratura_convertito with a byte table of Base.num_bytes_tabella bytes,
            ' which the service receives along with the displayed array.
            CreaTabella0Based(vettore_taratura_convertito, FormStates(_currentIndex).Base.num_bytes_tabella)
            Dim ArrayOfModifiedBytes() As ModifiedByteInfo = {}
            Dim changed_array As Boolean
            changed_array = _dataModified

            ' InizializzaDati must come first, because Annulla_modifiche_ARRAY and
            ' RecuperaDatiModificati act on the data passed here. The returned byte table rebuilds
            ' the values table, and the returned flag replaces _dataModified.
            AppContext.AppContext.GridFilterService.InizializzaDati(0, FormStates(_currentIndex).Base, _
                                                                      ArrayOfModifiedBytes, AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.DeviceCatalog, Me, tipo_oggetto_descrittore, AppContext.AppContext.LanguageData, _
                                                                      AppContext.AppContext.LanguageData, OperatorName, CInt(ThresholdLevel), VETTORE_VISUALIZZATO, vettore_taratura_convertito, _
                                                                      changed_array, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormStates(_currentIndex).Base.Devicename).LSBMSB, PendingCount, _
                                                                      HeaderHeight, GetRowCount2(), GetColumnCount2(), tipo_oggetto_descrittore.Bp2Count, tipo_oggetto_descrittore.Bp1Count, IsRefreshing, NextIndex, FormStates(_currentIndex).CalibrazionePassaggio)

            AppContext.AppContext.GridFilterService.Annulla_modifiche_ARRAY()

            AppContext.AppContext.GridFilterService.RecuperaDatiModificati(VETTORE_VISUALIZZATO, vettore_taratura_convertito, changed_array, ArrayOfModifiedBytes)

            RiCreaTabellaValori(vettore_taratura_convertito)
            _dataModified = changed_array

            DopoModificaSu_Grid_New()

            FormStates(_currentIndex).selchange_proibito = False
        End If

    End Sub

    ''' <summary>
    ''' Writes the modified parts of the array to the device. It saves OFFLINE and forces it False,
    ''' waits for the pending worker and pauses 250 ms. PRE then sets the skip flag and takes the
    ''' snapshot. The write runs under a wait cursor, with mandatoryUpdate taken from IsGridVisible.
    ''' Afterwards the grid is refreshed, the skip flag is cleared and OFFLINE is restored.
    ''' </summary>
    Public Sub SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE(ByVal owner As Form)


        Dim old_offline As Boolean = AppContext.AppContext.OFFLINE

        AppContext.AppContext.OFFLINE = False


        ApplicationRuntime.PollingModule.WaitForPendingWorker()

        Thread.Sleep(250)


        DISPLAY_SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_PRE()


        Dim cursore As Cursor = Cursor.Current

        ' Set cursor as hourglass
        Cursor.Current = Cursors.WaitCursor

        PrimaDiModificaSu_Grid_New()

        Dim mandatoryUpdate As Boolean = IsGridVisible

        Dim ok As Boolean = AppContext.AppContext.GridFilterService.SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_CORE(owner, mandatoryUpdate)

        Cursor.Current = cursore

        ' On failure, message 34 is shown with DD_ByteUpdateDelay as its only argument, and the
        ' dialog result is not used.
        If Not ok Then
            Dim msg_in As String() = {Str(FormStates(_currentIndex).Base.DD_ByteUpdateDelay)}
            Dim msg As MsgBoxResult = DialogService.MessageBoxHelper.MsgBoxExtendedBufferedWithoutCheckbox(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.OkOnly, 34, msg_in)
        End If

        ' The grid is refreshed whether or not the write succeeded.
        DopoModificaSu_Grid_New()

        DISPLAY_SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_POST()

        AppContext.AppContext.OFFLINE = old_offline

    End Sub


    ''' <summary>
    ''' Sets the flag and stores the current defaults before a write, so they can be put back later
    ''' with RiprendoSituazionePrimaDellaConferma.
    ''' </summary>
    Public Sub DISPLAY_SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_PRE()
        AppContext.AppContext.GridFilterService.SkipCommunicationCheckBecauseAWritingOperationIsBeingDone = True

        MemorizzoSituazionePrimaDellaConferma()

    End Sub

    Public Function DISPLAY_SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_POST() As Boolean
        AppContext.AppContext.GridFilterService.SkipCommunicationCheckBecauseAWritingOperationIsBeingDone = False


    End Function


    ''' <summary>
    ''' Resizes CellIndexGrid to the bounds of dimensions 2 and 3 of the default array and copies
    ''' every default value except (0,0), which keeps the element's initial value. IsMouseCaptured
    ''' then marks that a snapshot exists.
    ''' </summary>
    Public Sub MemorizzoSituazionePrimaDellaConferma()

        ReDim CellIndexGrid(VETTORE_VISUALIZZATO.UBound_vettore_default(2), VETTORE_VISUALIZZATO.UBound_vettore_default(3))
        For ii As Integer = 0 To VETTORE_VISUALIZZATO.UBound_vettore_default(2)

            For jj As Integer = 0 To VETTORE_VISUALIZZATO.UBound_vettore_default(3)
                If ii > 0 Or jj > 0 Then
                    CellIndexGrid(ii, jj) = VETTORE_VISUALIZZATO.Vettore_default(0, ii, jj)
                End If
            Next jj

        Next ii
        IsMouseCaptured = True
    End Sub

    ''' <summary>
    ''' Acts only when a snapshot exists. It copies the snapshot into the displayed array, skipping
    ''' (0,0), up to the smaller of the grid count and the snapshot bound. For example, 5 grid rows
    ''' and a bound of 8 give rows 0 to 5. The copy is bracketed by PrimaDiModificaSu_Grid_New and
    ''' DopoModificaSu_Grid_New, and IsMouseCaptured stays set afterwards.
    ''' </summary>
    Public Sub RiprendoSituazionePrimaDellaConferma()

        If IsMouseCaptured Then
            PrimaDiModificaSu_Grid_New()
            FormStates(_currentIndex).selchange_proibito = True
            For ii As Integer = 0 To Math.Min(Grid_New.RowCount, CellIndexGrid.GetUpperBound(0))
                For jj As Integer = 0 To Math.Min(Grid_New.ColumnCount, CellIndexGrid.GetUpperBound(1))
                    If ii > 0 Or jj > 0 Then
                        VETTORE_VISUALIZZATO.Vettore_visualizzato(0, ii, jj) = CellIndexGrid(ii, jj)
                    End If

                Next jj

            Next ii

            DopoModificaSu_Grid_New()
            FormStates(_currentIndex).selchange_proibito = False
        End If

    End Sub

End Class

End Namespace
