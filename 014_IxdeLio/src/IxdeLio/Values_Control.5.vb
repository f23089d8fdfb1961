' Keeps calibration-value rows consistent and drives the grid and navigator that show them. The
' per-type check rewrites the NByte and NByteSingleValue columns and refreshes the min/max bar
' items. Other members handle showing the control, reordering the table from a header click,
' jumping to the scaling or formula linked to the current row, and copying Var_Min/Var_Max into
' the edit limits of selected rows. They share the DeviceDataSet "CalibrationValues" table, the
' current row of Values_Navigator.BindingSource and the CambiamentoAttributiInCorso flag.
Imports CalneZa

Namespace IxdeLio
Partial Public Class Values_Control
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Set True just before the bulk rewrite of edit limits and reset to False right after it,
    ''' bracketing that batch.
    ''' </summary>
    Private CambiamentoAttributiInCorso As Boolean

    ''' <summary>
    ''' Normalises NByte and NByteSingleValue by record Type. Types 1 and 10 copy NByte into
    ''' NByteSingleValue, types 6 and 50 pin NByteSingleValue to 1, and type 9 forces both to 0. For
    ''' types 1, 6, 10 and 50, a blank Address under OnlyELFSections forces NByte to 0. CambioTipoFω
    ''' runs only if NByte itself was rewritten.
    ''' </summary>
    Sub VerificaNByteSingleCalibrationValue(ByVal Riga As DataRow)
        Dim NBYTEOriginale As Integer
        Dim CambiamentoFatto As Boolean
        ' If either column is missing, the row is left untouched and no changed flag is set.
        If Riga.Table.Columns.Contains("NByte") And Riga.Table.Columns.Contains("NByteSingleValue") Then
            Select Case CInt(Riga.Item("Type"))
                Case 9
                    ' Example: Type 9 with NByte 4 becomes 0, raises the changed flag and marks
                    ' CambiamentoFatto, so CambioTipoFω runs at the end.
                    If CInt(Riga.Item("NByte")) <> 0 Then Riga.Item("NByte") = 0 : SetChangedflag(True) : CambiamentoFatto = True
                    NBYTEOriginale = CInt(Riga.Item("NByte"))
                    If CInt(Riga.Item("NByteSingleValue")) <> NBYTEOriginale Then
                        Riga.Item("NByteSingleValue") = NBYTEOriginale
                        SetChangedflag(True)
                    End If
                    ' For type 9 the reload and min/max refresh always run; in the other cases
                    ' they run only when NByteSingleValue had to be corrected.
                    Carica_DatiFω(Riga)
                    ' Items 21 and 26 of ValuesBar take Var_Min and Var_Max from the navigator's
                    ' current row, which need not be Riga.
                    ValuesBar.ChangeItem(21, , NUM_to_STRINGA_decimali_significativi(DirectCast(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Min"), 10, "."))
                    ValuesBar.ChangeItem(26, , NUM_to_STRINGA_decimali_significativi(DirectCast(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Max"), 10, "."))
                    RicalcoloMinMax()
                    CheckMinEditMaxEditColors()
                Case = 1
                    ' Under OnlyELFSections a row with a blank Address gets NByte 0; otherwise the
                    ' size rules below apply.
                    If OnlyELFSections And StringaNonNull(Riga, "Address") = "" Then
                        If CInt(Riga.Item("NByte")) <> 0 Then Riga.Item("NByte") = 0 : SetChangedflag(True) : CambiamentoFatto = True
                    Else
                        ' Only 1, 2 or 4 are kept; for example NByte 3 or 8 is reset to 1, while 2
                        ' stays.
                        If CInt(Riga.Item("NByte")) <> 1 And CInt(Riga.Item("NByte")) <> 2 And CInt(Riga.Item("NByte")) <> 4 Then
                            Riga.Item("NByte") = 1
                            SetChangedflag(True)
                            CambiamentoFatto = True
                        End If
                    End If
                    NBYTEOriginale = CInt(Riga.Item("NByte"))
                    ' The reload and bar refresh run only when NByteSingleValue disagreed with
                    ' NByte, so an already consistent row causes no UI work.
                    If CInt(Riga.Item("NByteSingleValue")) <> NBYTEOriginale Then
                        Riga.Item("NByteSingleValue") = NBYTEOriginale
                        SetChangedflag(True)
                        Carica_DatiFω(Riga)
                        ValuesBar.ChangeItem(21, , NUM_to_STRINGA_decimali_significativi(DirectCast(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Min"), 10, "."))
                        ValuesBar.ChangeItem(26, , NUM_to_STRINGA_decimali_significativi(DirectCast(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Max"), 10, "."))
                        RicalcoloMinMax()
                        CheckMinEditMaxEditColors()
                    End If
                Case 10
                    If OnlyELFSections And StringaNonNull(Riga, "Address") = "" Then
                        If CInt(Riga.Item("NByte")) <> 0 Then Riga.Item("NByte") = 0 : SetChangedflag(True) : CambiamentoFatto = True
                    Else
                        ' Type 10 accepts only 2; for example NByte 4 becomes 2 and triggers
                        ' CambioTipoFω later.
                        If CInt(Riga.Item("NByte")) <> 2 Then
                            Riga.Item("NByte") = 2
                            SetChangedflag(True)
                            CambiamentoFatto = True
                        End If
                    End If
                    NBYTEOriginale = CInt(Riga.Item("NByte"))
                    If CInt(Riga.Item("NByteSingleValue")) <> NBYTEOriginale Then
                        Riga.Item("NByteSingleValue") = NBYTEOriginale
                        SetChangedflag(True)
                        Carica_DatiFω(Riga)
                        ValuesBar.ChangeItem(21, , NUM_to_STRINGA_decimali_significativi(DirectCast(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Min"), 10, "."))
                        ValuesBar.ChangeItem(26, , NUM_to_STRINGA_decimali_significativi(DirectCast(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Max"), 10, "."))
                        RicalcoloMinMax()
                        CheckMinEditMaxEditColors()
                    End If
                Case 6, 50
                    If OnlyELFSections And StringaNonNull(Riga, "Address") = "" Then
                        If CInt(Riga.Item("NByte")) <> 0 Then Riga.Item("NByte") = 0 : SetChangedflag(True) : CambiamentoFatto = True
                    Else
                        ' Only a lower bound applies here: 0 or a negative value becomes 1, while
                        ' 8 stays 8.
                        If CInt(Riga.Item("NByte")) < 1 Then Riga.Item("NByte") = 1 : SetChangedflag(True) : CambiamentoFatto = True
                    End If
                    NBYTEOriginale = CInt(Riga.Item("NByte"))
                    ' NByteSingleValue is pinned to 1 whatever NByte is; for example NByte 8 still
                    ' leaves NByteSingleValue at 1.
                    If CInt(Riga.Item("NByteSingleValue")) <> 1 Then
                        Riga.Item("NByteSingleValue") = 1
                        SetChangedflag(True)
                        Carica_DatiFω(Riga)
                        ValuesBar.ChangeItem(21, , NUM_to_STRINGA_decimali_significativi(DirectCast(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Min"), 10, "."))
                        ValuesBar.ChangeItem(26, , NUM_to_STRINGA_decimali_significativi(DirectCast(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Max"), 10, "."))
                        RicalcoloMinMax()
                        CheckMinEditMaxEditColors()
                    End If
                ' Types 7 and 8, like any Type not listed, leave both columns unchanged and never
                ' trigger CambioTipoFω.
                Case 7

                Case 8

            End Select
            ' Correcting only NByteSingleValue sets the changed flag but does not reach this call.
            If CambiamentoFatto Then
                CambioTipoFω()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Linear scan of the binding source's list that stops at the first Type 50 row; an empty list
    ''' returns False.
    ''' </summary>
    Function NameAndDateRecordAlreadyExistsInCalibrationValues() As Boolean
        For i As Integer = 0 To Values_Navigator.BindingSource.List.Count - 1
            Dim Riga As DataRow = DirectCast(Values_Navigator.BindingSource.List.Item(i), DataRowView).Row
            If CInt(Riga.Item("Type")) = 50 Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Same scan as above, looking for a Type 10 row instead.
    ''' </summary>
    Function CheckSumRecordAlreadyExistsInCalibrationValues() As Boolean
        For i As Integer = 0 To Values_Navigator.BindingSource.List.Count - 1
            Dim Riga As DataRow = DirectCast(Values_Navigator.BindingSource.List.Item(i), DataRowView).Row
            If CInt(Riga.Item("Type")) = 10 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Runs each time the control becomes visible. It applies ordering, enabling and button
    ''' visibility, then the group filter and column setup, and finally refreshes the current
    ''' record.
    ''' </summary>
    Private Sub Values_Control_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Visible Then
            If CommonPeparazioneAx Then GrigliaNonOrdinata(False)
            AbilitaDisabilita_Elementi_DaFiltroRecord()
            ' The validation and complete-with-device buttons need both OnlyELFSections and
            ' Using_ELF_For_Validation, while the add button shows only outside OnlyELFSections.
            Values_Pulsante_validazione.Visible = OnlyELFSections And Using_ELF_For_Validation
            Values_Pulsante_Aggiungi.Visible = Not OnlyELFSections
            Values_Pulsante_CompleteWithDevice.Visible = OnlyELFSections And Using_ELF_For_Validation
            Values_pulsante_Esporta.Visible = VerificaSePresenzaAlmenoUnParametroConComportamentoEsportaInFile()
            FiltroCalibrationValuesGroup(VALUES_AvailableGroups)
            VariablesGrid_checkEnabledColumnValue(VALUES_ALL, Me)
            ' Called last, so it works on the record that is current after the group filter has
            ' been applied.
            CambiaRecordSecco()
        End If
    End Sub

    ''' <summary>
    ''' Has no Handles clause; it only forwards to the scaling/formula navigation.
    ''' </summary>
    Private Sub Values_Pulsante_Esporta_nuova_Click(sender As Object, e As EventArgs)
        Editazione_Scaling_Or_Formula_Code()
    End Sub

    ''' <summary>
    ''' Does nothing until ApplicationReady. An empty Var_FormulaID on the current row selects the
    ''' scalings tab, otherwise the formulas tab. It then searches that navigator for the row whose
    ''' ID matches the one derived from the current row with the "Var_" prefix and moves there. With
    ''' no match, the position is left as it was.
    ''' </summary>
    Sub Editazione_Scaling_Or_Formula_Code()
        If StartupModule.ApplicationReady Then
            If Not CurrentRecordUsesFormula() Then
                ' The scaling branch switches MainTabs, while the formula branch switches
                ' TabCalibrationsObjects.
                frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageScalings")
                For i As Integer = 0 To GetScalingsControl().ScalingsNavigator.BindingSource.Count - 1
                    Dim Riga As DataRow = DirectCast(GetScalingsControl().ScalingsNavigator.BindingSource.List.Item(i), DataRowView).Row
                    ' Exit For stops at the first match, so duplicate IDs resolve to the lowest
                    ' list index.
                    If CStr(Riga.Item("ID")) = ScalingIDFromRow(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "Var_") Then
                        GetScalingsControl().ScalingsNavigator.BindingSource.Position = i
                        Exit For
                    End If
                Next
            Else
                frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationFormulas")
                For i As Integer = 0 To GetFormulasControl().Formulas_Navigator.BindingSource.Count - 1
                    Dim Riga As DataRow = DirectCast(GetFormulasControl().Formulas_Navigator.BindingSource.List.Item(i), DataRowView).Row
                    If CStr(Riga.Item("ID")) = FormulaIDFromRow(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "Var_") Then
                        GetFormulasControl().Formulas_Navigator.BindingSource.Position = i
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads parameters from the device into the "CalibrationValues" table.
    ''' </summary>
    Private Sub VALUES_Complete_Param_Br_Click(sender As Object, e As EventArgs) Handles Values_Pulsante_CompleteWithDevice.Click
        CaricaParametriDaDispositivo("CalibrationValues")
    End Sub

    ''' <summary>
    ''' A header click reorders the table only when the application is ready, the grid has rows,
    ''' OnlyELFSections is off, the column is bound to OffsetByte and the user confirms message 5,
    ''' which shows the header text.
    ''' </summary>
    Private Sub VALUES_ALL_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles VALUES_ALL.ColumnHeaderMouseClick
        If StartupModule.ApplicationReady Then
            If VALUES_ALL.Rows.Count = 0 Then Exit Sub
            Dim MOUSECLICKEDCOL_Index As Integer = e.ColumnIndex  'leggo l'indice della colonna sulla quale ho fatto click
            Dim datapropertyname As String = VALUES_ALL.Columns.Item(MOUSECLICKEDCOL_Index).DataPropertyName
            If Not OnlyELFSections Then
                If datapropertyname = "OffsetByte" Then
                    Dim risp As MsgBoxResult = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 5, _
                                                    {VALUES_ALL.Columns.Item(MOUSECLICKEDCOL_Index).HeaderText})
                    If risp = MsgBoxResult.No Then Exit Sub
                    ' The editor form stays disabled while the table is rebuilt and is re-enabled
                    ' before the record refresh.
                    frmDeviceEditor.Enabled = False
                    Dim ORDERED_DATATABLE As DataTable = DeviceDataSet.Tables("CalibrationValues").Copy
                    CopyTables(DeviceDataSet.Tables("CalibrationValues"), ORDERED_DATATABLE, "")
                    ' The copy is sorted ascending, then the original is cleared and refilled from
                    ' it, so the row order of the table itself changes, not just the view.
                    SortDataTable(ORDERED_DATATABLE, datapropertyname, " ASC")
                    DeviceDataSet.Tables("CalibrationValues").Clear()
                    CopyTables(ORDERED_DATATABLE, DeviceDataSet.Tables("CalibrationValues"), "")
                    SetChangedflag(True)
                    ' After the refill, AcceptChanges marks the rows Unchanged, while
                    ' SetChangedflag above still records the document as modified.
                    DeviceDataSet.Tables("CalibrationValues").AcceptChanges()
                    VisualizzaNPartNumerToolstrip()
                    RinominaFigliICalIndexCalibrationValuesTabPages()
                    frmDeviceEditor.Enabled = True
                    CambiaRecordSecco()
                End If
            End If
        End If
    End Sub

    Private Sub VALUES_ALL_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles VALUES_ALL.CellEnter
        If VALUES_ALL.Visible Then
            ' The record refresh runs only while the grid is visible and
            ' VariablesGrid_Values_ShowContextMenuStrip returns True.
            If VariablesGrid_Values_ShowContextMenuStrip() Then
                CambiaRecordSecco()
            End If
        End If
    End Sub

    Private Sub VALUES_ALL_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles VALUES_ALL.CellPainting
        VariablesGrid_CellPainting(sender, e)
    End Sub

    Private Sub VALUES_ALL_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles VALUES_ALL.CellContentClick

    End Sub

    Private Sub VALUES_ALL_MouseMove(sender As Object, e As MouseEventArgs)
    End Sub

    ''' <summary>
    ''' Outside OnlyELFSections, colours bar item 3 (address) and item 5 (size) red when
    ''' FormatoAddressESizePerDatabaseNonELF reports the value as not valid, otherwise with the
    ''' enabled back colour.
    ''' </summary>
    Public Sub VerificaIndirizzoESizePerDatabaseNonELF(ByVal riga As DataRow)
        If OnlyELFSections Then Exit Sub
        Dim Address_data_ok, Size_data_ok As Boolean
        ' Both flags start False and turn True only if the called routine sets them through its
        ' parameters; otherwise both items go red.
        FormatoAddressESizePerDatabaseNonELF(riga, Address_data_ok, Size_data_ok)
        If Address_data_ok Then
            ValuesBar.ChangeItem(3, , , , , , , ValuesBar.EnabledControlBackColor)
        Else
            ValuesBar.ChangeItem(3, , , , , , , Color.Red)
        End If
        If Size_data_ok Then
            ValuesBar.ChangeItem(5, , , , , , , ValuesBar.EnabledControlBackColor)
        Else
            ValuesBar.ChangeItem(5, , , , , , , Color.Red)
        End If
    End Sub

    Function CurrentRecordUsesFormula() As Boolean
        ' Requires a current row in the navigator; an empty Var_FormulaID means the row uses a
        ' scaling.
        Return CStr(DirectCast(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_FormulaID")) <> ""
    End Function

    Private Sub VALUES_ALL_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles VALUES_ALL.CellMouseClick
        VariablesGrid_CellMouseClick(sender, e)
    End Sub

    ''' <summary>
    ''' Collects the distinct grid rows behind the selected cells. It skips types 6, 10 and 50, rows
    ''' with a formula, ELFVarType 3, and rows whose edit limits already equal Var_Min/Var_Max. With
    ''' none left it shows message 151. Otherwise, after confirming message 150 (default No) with
    ''' the count, it copies Var_Min into Var_MinEdit and Var_Max into Var_MaxEdit.
    ''' </summary>
    Public Sub RiscalaAlMassimoValoriCalibrazione_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim [paramArray] As String() = {""}
        If Values_Navigator.BindingSource.List.Count > 0 Then
            ' The grid is put in parameter-number order before any row index is read, so the
            ' collected indexes refer to that order.
            GrigliaOrdinataPerNumeroParametro(VALUES_ALL)
            Dim ParticalMessage As String = ""
            Dim ListaRigheDaRiscalare As New List(Of Integer)

            ' Example: selected cells in rows 4, 4 and 7 yield the list {4, 7}.
            For i As Integer = 0 To VALUES_ALL.SelectedCells.Count - 1  ' cerco gli indici delle righe, senza duplicati, a partire dalle celle selezionate
                If Not ListaRigheDaRiscalare.Contains(VALUES_ALL.SelectedCells.Item(i).RowIndex) Then
                    Dim RigaGriglia As Integer = VALUES_ALL.SelectedCells.Item(i).RowIndex
                    Dim Riga As DataRow = DirectCast(VALUES_ALL.Rows(RigaGriglia).DataBoundItem, DataRowView).Row
                    Select Case GetCalibrationType(Riga)
                        Case 6, 10, 50
                        Case Else
                            If CStr(Riga.Item("Var_FormulaID")) = "" Then
                                If CByte(Riga.Item("ELFVarType")) <> 3 Then
                                    If DoubleNonNull(Riga, "Var_MinEdit") <> DoubleNonNull(Riga, "Var_Min") Or DoubleNonNull(Riga, "Var_MaxEdit") <> DoubleNonNull(Riga, "Var_Max") Then
                                        ListaRigheDaRiscalare.Add(RigaGriglia)
                                        ParticalMessage = ParticalMessage & (StringaNonNull(Riga, "FactoryName"))
                                    End If
                                End If
                            End If
                    End Select
                End If
            Next
            ParticalMessage = ParticalMessage & ((ControlChars.NewLine))
            If ListaRigheDaRiscalare.Count = 0 Then
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 151, [paramArray])
            Else
                ' Message 150 receives a one-element array holding the number of rows to rescale.
                [paramArray] = New String(0) {}
                [paramArray](0) = CStr(ListaRigheDaRiscalare.Count)
                If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 150, [paramArray]) = MsgBoxResult.Yes Then
                    Dim VariablesChanged As Boolean
                    ' Keeps the ordering state returned by GrigliaNonOrdinata(True) so it can be
                    ' restored once the loop ends.
                    Dim StatoOrdinamentoPrecedente As Boolean = GrigliaNonOrdinata(True)

                    ' The grid stays hidden while rows are rewritten and is shown again after the
                    ' ordering state is restored.
                    VALUES_ALL.Visible = False
                    VALUES_ALL.Refresh()
                    CambiamentoAttributiInCorso = True
                    Cursor.Current = Cursors.WaitCursor
                    ListaRigheDaRiscalare.Sort()
                    ' Indexes are sorted, then processed from the highest to the lowest.
                    For i As Integer = ListaRigheDaRiscalare.Count - 1 To 0 Step -1
                        Dim RigaGriglia As Integer = ListaRigheDaRiscalare.Item(i)
                        ' A row is skipped when the table row at the same index is in the Deleted
                        ' state.
                        If DeviceDataSet.Tables("CalibrationValues").Rows(RigaGriglia).RowState <> DataRowState.Deleted Then
                            Dim Riga As DataRow = DirectCast(VALUES_ALL.Rows(RigaGriglia).DataBoundItem, DataRowView).Row
                            ' Example: Var_MinEdit 5 and Var_Min 0 set Var_MinEdit to 0 and mark
                            ' VariablesChanged.
                            If DoubleNonNull(Riga, "Var_MinEdit") <> DoubleNonNull(Riga, "Var_Min") Then Riga.Item("Var_MinEdit") = Riga.Item("Var_Min") : VariablesChanged = True
                            If DoubleNonNull(Riga, "Var_MaxEdit") <> DoubleNonNull(Riga, "Var_Max") Then Riga.Item("Var_MaxEdit") = Riga.Item("Var_Max") : VariablesChanged = True
                        End If
                    Next
                    ' AcceptChanges, the changed flag and the toolstrip refresh happen only if at
                    ' least one limit was actually copied.
                    If VariablesChanged Then
                        DeviceDataSet.Tables("CalibrationValues").AcceptChanges()
                        SetChangedflag(True)
                        VisualizzaNPartNumerToolstrip()
                    End If
                    Cursor.Current = Cursors.Default
                    CambiamentoAttributiInCorso = False
                    GrigliaNonOrdinata(StatoOrdinamentoPrecedente)
                    VALUES_ALL.Visible = True
                    ColorZeroAndScaledValuesDataGridView(VALUES_ALL)
                    ' The current record is refreshed only if some row still matches
                    ' CurrentCalibrationTypeID.
                    If DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID = '" & CurrentCalibrationTypeID & "'").Length > 0 Then
                        CambiaRecordSecco()
                    End If
                End If
            End If
        End If
    End Sub

End Class
End Namespace
