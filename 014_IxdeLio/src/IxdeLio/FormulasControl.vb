' Lets the user add, rename, delete and edit the formulas in DeviceDataSet's CalibrationFormulas
' table, and lists the calibration objects that refer to the selected formula. Buttons and text
' boxes act on the row that Formulas_Navigator's BindingSource holds as current. CambiaRecordSecco
' copies that row into the text boxes and then rebuilds the reference grid and the button states,
' while the TextChanged handlers copy edits back into the row. A rename first writes the new ID
' into the formula-ID columns of the other tables whose names contain "Calibration", then renames
' the formula row itself. Deletion is refused while trova_riferimento_formula reports references,
' and double-clicking a reference switches the editor's tabs to that object.
Imports CalneZa
Imports DorroLio
Imports IxdeLio.FDmodule
Namespace IxdeLio
''' <summary>
''' Edits the CalibrationFormulas rows of DEV_TABLE through the BindingSource attached to
''' Formulas_Navigator. Every edit goes straight into the row and is followed by CaricaPagina(True)
''' and SetChangedflag(True).
''' </summary>
Public Class FormulasControl
    ''' <summary>
    ''' Re-entry guard for ValidaNuovoNomeFormula. It is set True on entry and reset to False on
    ''' each of its exit paths, and its negation is copied into Formulas_Navigator_text.Enabled, so
    ''' the navigator text box is disabled while a rename runs. A call made while it is True returns
    ''' at once.
    ''' </summary>
    Private In_SUBMIT_FormulaID As Boolean

    ''' <summary>
    ''' Asks for a new name for the current formula, starting from FORMULA_ID's text, and hands it
    ''' to ValidaNuovoNomeFormula. The answer is upper-cased, so a stored ID "Abc" is offered back
    ''' as the candidate "ABC".
    ''' </summary>
    Private Sub BUTTON_CHANGEFormulaNAME_Click(sender As Object, e As EventArgs) Handles BUTTON_CHANGEFormulaNAME.Click
        Dim er As Boolean
        Dim fld As String
        ' The literal lists letters, digits, underscore and hyphen as the prompt's character set.
        ' When er comes back True, or the answer is empty, the click ends with nothing changed.
        fld = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 22, {}, FORMULA_ID.Text, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-", er, False).ToUpper
        If er Then Exit Sub
        If fld = "" Then Exit Sub
        ValidaNuovoNomeFormula(fld)
    End Sub
    Private Sub Formulas_Navigator_text_TextChanged(sender As Object, e As EventArgs) Handles Formulas_Navigator_text.TextChanged
        If Formulas_Navigator.BindingSource Is Nothing Then
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Renames the formula at the BindingSource position to nome_Formula and rewrites the matching
    ''' references in the other calibration tables. The order is: guard against re-entry, stop if
    ''' the name is unchanged, check for a duplicate unless only letter case differs, rewrite the
    ''' references, rename the formula row, then raise the changed flag. Each early exit restores
    ''' the cursor, clears In_SUBMIT_FormulaID and re-enables Formulas_Navigator_text; skipping that
    ''' would leave every later rename blocked.
    ''' </summary>
    Sub ValidaNuovoNomeFormula(nome_Formula As String)
        Dim cur As Cursor = Cursor.Current
        Dim new_nome_Formula As String
        Dim cur_nome_Formula As String
        If In_SUBMIT_FormulaID Then
            Exit Sub
        Else
            In_SUBMIT_FormulaID = True
            Formulas_Navigator_text.Enabled = Not In_SUBMIT_FormulaID
            new_nome_Formula = nome_Formula
            ' The old name must be read before any row is edited, because both the reference scan
            ' and the final Select match against it.
            cur_nome_Formula = CType(Formulas_Navigator.BindingSource.List(Formulas_Navigator.BindingSource.Position), DataRowView).Row.Item("ID").ToString
            ' An identical name leaves nothing to do, so the state is restored and the method
            ' returns.
            If new_nome_Formula = cur_nome_Formula Then
                Cursor.Current = cur
                In_SUBMIT_FormulaID = False
                Formulas_Navigator_text.Enabled = Not In_SUBMIT_FormulaID
                Exit Sub
            End If
            ' A change of letter case only, e.g. "Abc" to "ABC", skips the duplicate lookup and
            ' goes straight to the rename.
            If new_nome_Formula.ToUpper = cur_nome_Formula.ToUpper Then
                'va bene è solo il case
            Else
                Dim fr As String = "ID='" & new_nome_Formula & "'"
                ' When uTrovaRecord returns True for the filter on the new ID, message 11 is shown
                ' and the rename is abandoned with the state restored. The Add handler shows the
                ' same message after the same kind of lookup.
                If uTrovaRecord("CalibrationFormulas", fr, new_nome_Formula, cur_nome_Formula) Then
                    Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 11, {""})
                    Cursor.Current = cur
                    In_SUBMIT_FormulaID = False
                    Formulas_Navigator_text.Enabled = Not In_SUBMIT_FormulaID
                    Exit Sub
                End If
            End If
            Dim filtro_ric As String
            Cursor.Current = Cursors.WaitCursor
            Dim dt As DataTable
            ' Every table except CalibrationFormulas whose name contains "Calibration" is scanned
            ' for up to four formula-ID columns. A table lacking one of them is skipped for that
            ' column. Each cell equal to the old name is set to the new one inside
            ' BeginEdit/EndEdit, and CaricaPagina(True) runs once per rewritten cell, not once per
            ' table.
            For Each dt In DeviceDataSet.Tables
                If dt.TableName <> "CalibrationFormulas" Then
                    If dt.TableName.Contains("Calibration") Then
                        If dt.Columns.Contains("Var_FormulaID") Then
                            Dim dr As DataRow
                            For Each dr In dt.Rows
                                ' Only cells whose text equals the old name are rewritten; every
                                ' other value is left as it is.
                                If StringaNonNull(dr, "Var_FormulaID") = cur_nome_Formula Then
                                    dr.BeginEdit()
                                    dr("Var_FormulaID") = new_nome_Formula
                                    dr.EndEdit()
                                    CaricaPagina(True)
                                End If
                            Next
                        End If
                        ' Same rewrite for the first break-point column; the BreakPoint2 and
                        ' BreakPoint3 blocks below repeat it column by column.
                        If dt.Columns.Contains("BreakPoint1_FormulaID") Then
                            Dim dr As DataRow
                            For Each dr In dt.Rows
                                If StringaNonNull(dr, "BreakPoint1_FormulaID") = cur_nome_Formula Then
                                    dr.BeginEdit()
                                    dr("BreakPoint1_FormulaID") = new_nome_Formula
                                    dr.EndEdit()
                                    CaricaPagina(True)
                                End If
                            Next
                        End If
                        If dt.Columns.Contains("BreakPoint2_FormulaID") Then
                            Dim dr As DataRow
                            For Each dr In dt.Rows
                                If StringaNonNull(dr, "BreakPoint2_FormulaID") = cur_nome_Formula Then
                                    dr.BeginEdit()
                                    dr("BreakPoint2_FormulaID") = new_nome_Formula
                                    dr.EndEdit()
                                    CaricaPagina(True)
                                End If
                            Next
                        End If
                        If dt.Columns.Contains("BreakPoint3_FormulaID") Then
                            Dim dr As DataRow
                            For Each dr In dt.Rows
                                If StringaNonNull(dr, "BreakPoint3_FormulaID") = cur_nome_Formula Then
                                    dr.BeginEdit()
                                    dr("BreakPoint3_FormulaID") = new_nome_Formula
                                    dr.EndEdit()
                                    CaricaPagina(True)
                                End If
                            Next
                        End If
                    End If
                End If
            Next

            ' The formula row is renamed last. Only the first row returned by Select is changed.
            ' If Select finds none, the references stay rewritten and the method still goes on to
            ' raise the changed flag.
            filtro_ric = "ID='" & cur_nome_Formula & "'"
            Dim RowsLocked() As DataRow = DeviceDataSet.Tables("CalibrationFormulas").Select(filtro_ric)
            If RowsLocked.Length > 0 Then
                RowsLocked(0).BeginEdit()
                RowsLocked(0).Item("ID") = nome_Formula
                RowsLocked(0).EndEdit()
                CaricaPagina(True)
            End If

            ' The changed flag is raised whenever this point is reached, whether or not any
            ' reference or row matched.
            SetChangedflag(True)
            Cursor.Current = cur
            In_SUBMIT_FormulaID = False
            Formulas_Navigator_text.Enabled = Not In_SUBMIT_FormulaID
        End If
    End Sub
    ''' <summary>
    ''' Deletes the current formula only when trova_riferimento_formula returns no references for
    ''' it. Otherwise it shows message 13 with the FACTORY_NAME of each reference and deletes
    ''' nothing. Nothing happens when the table is absent or the BindingSource list is empty.
    ''' </summary>
    Private Sub Formulas_Navigator_Elimina_Click(sender As Object, e As EventArgs) Handles Formulas_Navigator_Elimina.Click
        Dim nomeTabella As String = "CalibrationFormulas"
        If Not DeviceDataSet.Tables.Contains(nomeTabella) Then Exit Sub
        If Formulas_Navigator.BindingSource.List.Count > 0 Then
            Dim row_temp As DataRow = CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row
            Dim Formuladaeliminare As String = CType(row_temp, DataRow).Item("ID")
            Dim CanDelete As Boolean = True
            Dim strcan As String = ""
            Dim listaReferenze As New List(Of RelatedObjectsType)
            ' References are looked up for CurrentCalibrationTypeID, the same call
            ' AggiornaListaFormulaCollegati makes, so this check and the reference grid agree.
            trova_riferimento_formula(Formuladaeliminare, CurrentCalibrationTypeID, listaReferenze)
            CanDelete = (listaReferenze.Count = 0)
            If Not CanDelete Then
                ' The upper bound Count - 1 gives one slot per reference; references named A and B
                ' join to "A B", which is shown after a line break.
                Dim appo_str_arr(listaReferenze.Count - 1) As String
                For i As Integer = 0 To listaReferenze.Count - 1
                    appo_str_arr(i) = listaReferenze(i).FACTORY_NAME
                Next
                strcan = Join(appo_str_arr, " ")
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 13, {vbCrLf & strcan})
            Else
                ' DataRow.Delete marks the row Deleted, or removes it at once if it was added
                ' since the last AcceptChanges. CaricaPagina, the changed flag and
                ' CambiaRecordSecco then refresh the page.
                CType(row_temp, DataRow).Delete()
                CaricaPagina(True)
                SetChangedflag(True)
                CambiaRecordSecco()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enables the delete, delete-unused and rename buttons only when the BindingSource has rows.
    ''' With zero rows, or with no BindingSource attached, the ID, formula and notes boxes are
    ''' emptied and their editing controls disabled.
    ''' </summary>
    Private Sub AggiornaNavigationBar()
        If Formulas_Navigator.BindingSource IsNot Nothing Then
            Formulas_Navigator_Elimina.Enabled = (GetFormulasControl().Formulas_Navigator.BindingSource.Count > 0)
            Formulas_Navigator_EliminaInutilizzati.Enabled = (GetFormulasControl().Formulas_Navigator.BindingSource.Count > 0)
            BUTTON_CHANGEFormulaNAME.Enabled = (GetFormulasControl().Formulas_Navigator.BindingSource.Count > 0)
            If GetFormulasControl().Formulas_Navigator.BindingSource.Count = 0 Then
                FORMULA_ID.Text = ""
                FORMULA_CONTENT.Enabled = False
                FORMULA_NOTES.Enabled = False
                Addvariable.Enabled = False
                BUTTON_CHANGEFormulaNAME.Enabled = False
                FORMULA_CONTENT.Text = ""
                FORMULA_NOTES.Text = ""
            Else
                FORMULA_CONTENT.Enabled = True
                FORMULA_NOTES.Enabled = True
                Addvariable.Enabled = True
                BUTTON_CHANGEFormulaNAME.Enabled = True
            End If
        Else
            Formulas_Navigator_Elimina.Enabled = False
            Formulas_Navigator_EliminaInutilizzati.Enabled = False
            FORMULA_CONTENT.Enabled = False
            FORMULA_NOTES.Enabled = False
            Addvariable.Enabled = False
            BUTTON_CHANGEFormulaNAME.Enabled = False
            FORMULA_ID.Text = ""
            FORMULA_CONTENT.Text = ""
            FORMULA_NOTES.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the reference grid from scratch on each call. It clears rows and columns, recreates
    ''' the seven columns (TableName and DimensionIndex stay hidden and are read back by
    ''' AttivaOggetto), fills one row per reference of the current formula, then turns auto-sizing
    ''' on and shows the grid. The grid stays hidden with auto-size off while it is filled.
    ''' </summary>
    Public Sub AggiornaListaFormulaCollegati()
        FormulaRelatedObjectsList.Rows.Clear()
        FormulaRelatedObjectsList.Columns.Clear()
        FormulaRelatedObjectsList.Columns.Add("FactoryName", GetLangItem("frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing))
        FormulaRelatedObjectsList.Columns.Add("TableName", "")
        FormulaRelatedObjectsList.Columns("TableName").Visible = False
        FormulaRelatedObjectsList.Columns.Add("TableTranslatedName", GetLangItem("frmDeviceEditor", "LABEL_X_CONTAINERNAME", Nothing))
        FormulaRelatedObjectsList.Columns.Add("DimensionIndex", "")
        FormulaRelatedObjectsList.Columns("DimensionIndex").ValueType = System.Type.GetType("System.Int16")
        FormulaRelatedObjectsList.Columns("DimensionIndex").Visible = False
        FormulaRelatedObjectsList.Columns.Add("DimensionIndexTranslatedName", "")
        FormulaRelatedObjectsList.Columns.Add("Descriptor", GetLangItem("frmDeviceEditor", "LABEL_X_DESCRIPTORNAME", Nothing))
        FormulaRelatedObjectsList.Columns.Add("Offset", GetLangItem("frmDeviceEditor", "LABEL_X_RELATIVEADDRESS", Nothing))
        FormulaRelatedObjectsList.Visible = False
        FormulaRelatedObjectsList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        ' With no DeviceDataSet, no BindingSource or no current row, the grid is shown with
        ' headers only.
        If DeviceDataSet IsNot Nothing Then
            Try
                If Formulas_Navigator.BindingSource IsNot Nothing Then
                    If Formulas_Navigator.BindingSource.Current IsNot Nothing Then
                        Dim riga As DataRow = CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row
                        Dim ID_Corrente As String = riga.Item("ID")
                        ' A formula with an empty ID gets no lookup, so its grid stays empty.
                        If ID_Corrente <> "" Then
                            Dim listaReferenze As New List(Of RelatedObjectsType)
                            trova_riferimento_formula(ID_Corrente, CurrentCalibrationTypeID, listaReferenze)
                            If listaReferenze.Count > 0 Then
                                ' Rows.Add(n) creates n empty rows at once. The loop then fills
                                ' them by index, with i_inList counting from 0, so grid row k
                                ' holds reference k.
                                FormulaRelatedObjectsList.Rows.Add(listaReferenze.Count)
                                Dim i_inList As Integer = -1
                                For Each R As RelatedObjectsType In listaReferenze
                                    i_inList = i_inList + 1
                                    ' InvalidReferenced is True when the reference's DESCRIPTOR
                                    ' equals the current calibration type or is empty, and such
                                    ' rows are painted white. Any other descriptor, e.g. "T2"
                                    ' while the current type is "T1", paints the row gray.
                                    ' AttivaOggetto does not follow gray rows.
                                    Dim InvalidReferenced As Boolean = (R.DESCRIPTOR = CurrentCalibrationTypeID) Or (R.DESCRIPTOR = "")
                                    Dim icell As DataGridViewCell
                                    For Each icell In FormulaRelatedObjectsList.Rows(i_inList).Cells
                                        If Not InvalidReferenced Then
                                            icell.Style.BackColor = Color.Gray
                                        Else
                                            icell.Style.BackColor = Color.White
                                        End If
                                    Next
                                    FormulaRelatedObjectsList.Rows(i_inList).Cells("FactoryName").Value = R.FACTORY_NAME
                                    FormulaRelatedObjectsList.Rows(i_inList).Cells("TableName").Value = R.TABLE_NAME
                                    FormulaRelatedObjectsList.Rows(i_inList).Cells("Descriptor").Value = R.DESCRIPTOR
                                    ' For Channels the Offset column shows TAB_ADRESS, and for the
                                    ' calibration tables it shows OffsetByte. AttivaOggetto
                                    ' matches that value against TabAdr or OffsetByte
                                    ' respectively. Any other table name leaves the container name
                                    ' and the Offset cell empty.
                                    Select Case R.TABLE_NAME
                                        Case "Channels"
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("TableTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_CHANNELS", Nothing)
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("Offset").Value = R.TAB_ADRESS
                                        Case "CalibrationValues"
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("TableTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_VALUES", Nothing)
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("Offset").Value = R.OffsetByte
                                        Case "CalibrationCurves"
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("TableTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_CURVES", Nothing)
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("Offset").Value = R.OffsetByte
                                        Case "CalibrationMaps"
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("TableTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_MAPS", Nothing)
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("Offset").Value = R.OffsetByte
                                        Case "CalibrationCuboids"
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("TableTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_CUBOIDS", Nothing)
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("Offset").Value = R.OffsetByte
                                        Case "CalibrationSharedAxes"
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("TableTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_SHAREDAXES", Nothing)
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("Offset").Value = R.OffsetByte
                                        Case Else
                                    End Select

                                    FormulaRelatedObjectsList.Rows(i_inList).Cells("DimensionIndex").Value = R.DimensionIndex
                                    ' DimensionIndex 0 to 3 gets the label key TAB_C_VAR or
                                    ' TAB_C_BP1 to TAB_C_BP3; any other value gives an empty
                                    ' label.
                                    Select Case R.DimensionIndex
                                        Case 0
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("DimensionIndexTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_C_VAR", Nothing)
                                        Case 1
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("DimensionIndexTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_C_BP1", Nothing)
                                        Case 2
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("DimensionIndexTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_C_BP2", Nothing)
                                        Case 3
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("DimensionIndexTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_C_BP3", Nothing)
                                        Case Else
                                            FormulaRelatedObjectsList.Rows(i_inList).Cells("DimensionIndexTranslatedName").Value = ""
                                    End Select
                                Next
                            End If
                        End If
                    End If
                End If
            Catch
                ' An exception while filling is only passed to SuperDebugPrint. Rows already
                ' filled stay, and the grid is still made visible below.
                SuperDebugPrint("catch")
            End Try
        End If
        FormulaRelatedObjectsList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        FormulaRelatedObjectsList.Visible = True
    End Sub

    ''' <summary>
    ''' Creates a new formula. formcambia supplies the starting name, then the prompt repeats,
    ''' showing message 11 after each name that uTrovaRecord finds, until it gets a name that is not
    ''' found. An error flag or an empty answer cancels without adding anything. Names are
    ''' upper-cased as in the rename.
    ''' </summary>
    Private Sub Formulas_Navigator_Aggiungi_Click(sender As Object, e As EventArgs) Handles Formulas_Navigator_Aggiungi.Click
        Dim nomeTabella As String = "CalibrationFormulas"
        If Not DeviceDataSet.Tables.Contains(nomeTabella) Then Exit Sub
        Dim nome_Formula As String
        Dim Formula As String = ""
        Dim InverseFormula As String = ""
        nome_Formula = formcambia(Formula)
        Dim er2 As Boolean
        Do
            Dim msg(-1) As String
            nome_Formula = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 24, msg, nome_Formula, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-", er2, False).ToUpper
            If er2 Then Exit Sub
            If nome_Formula = "" Then Exit Sub
            Dim filtro_ric As String = "ID='" & nome_Formula & "'"
            If uTrovaRecord("CalibrationFormulas", filtro_ric, nome_Formula, "") Then
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 11, {""})
            Else
                Exit Do
            End If
        Loop
        ' The new row gets the chosen ID, the current calibration type, and the Formula and
        ' InverseFormula values as they stand at this point; Notes is not set here.
        Dim lVarNewRow As DataRow = DeviceDataSet.Tables.Item(nomeTabella).NewRow()
        lVarNewRow.Item("ID") = nome_Formula
        lVarNewRow.Item("CalibrationTypeID") = CurrentCalibrationTypeID
        lVarNewRow.Item("Formula") = Formula
        lVarNewRow.Item("InverseFormula") = InverseFormula
        DeviceDataSet.Tables.Item(nomeTabella).Rows.Add(lVarNewRow)
        ' Rows.Add appends, so the table's last index is where the new row sits; the position is
        ' moved there before the page is refreshed.
        GetFormulasControl().Formulas_Navigator.BindingSource.Position = DeviceDataSet.Tables.Item(nomeTabella).Rows.Count - 1
        CaricaPagina(True)
        SetChangedflag(True)
        CambiaRecordSecco()
    End Sub
    ''' <summary>
    ''' Copies Formula, InverseFormula and Notes of the current row into their text boxes, then
    ''' rebuilds the reference grid and the button states. While frmDeviceEditor is disabled it
    ''' returns at once, so calls made during the bulk delete, which disables that form, do nothing.
    ''' The text boxes are written only while VariabiliLocali.CaricamentoInCorso is True and the
    ''' list has rows. The grid and buttons are refreshed whenever the enabled check passes.
    ''' </summary>
    Sub CambiaRecordSecco()
        If Not frmDeviceEditor.Enabled Then Exit Sub
        ' TabOrderAbilitato(True) returns the previous setting, which is restored after the copy
        ' whichever branch was taken.
        Dim ABIL_OLD As Boolean = TabOrderAbilitato(True)
        If VariabiliLocali.CaricamentoInCorso Then
            If Formulas_Navigator.BindingSource IsNot Nothing Then
                If Formulas_Navigator.BindingSource.List.Count > 0 Then

                    ' Setting these Text properties fires the TextChanged handlers below. Their
                    ' comparison with the row value makes them exit without writing back when the
                    ' text matches.
                    GetFormulasControl().FORMULA_CONTENT.Text = StringaNonNull(CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row, "Formula")
                    GetFormulasControl().INVERSEFORMULA_CONTENT.Text = StringaNonNull(CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row, "InverseFormula")
                    GetFormulasControl().FORMULA_NOTES.Text = StringaNonNull(CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row, "Notes")

                End If
            End If
        End If
        TabOrderAbilitato(ABIL_OLD)
        AggiornaListaFormulaCollegati()
        AggiornaNavigationBar()
    End Sub


    ''' <summary>
    ''' Removes each formula that trova_riferimento_formula, called with that formula's own
    ''' CalibrationTypeID, reports as unreferenced. Each pass scans from the top, deletes the first
    ''' such row and starts a new pass, and the loop ends with a pass that deletes nothing, so three
    ''' deletions take four passes. The editor form is disabled and a wait cursor is shown
    ''' meanwhile, and the changed flag and a refresh follow.
    ''' </summary>
    Private Sub Formulas_Navigator_EliminaInutilizzati_Click(sender As Object, e As EventArgs) Handles Formulas_Navigator_EliminaInutilizzati.Click
        frmDeviceEditor.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Dim trovato As Boolean
        Do
            trovato = False
            Dim i As Integer
            Dim this_Formula As String
            For i = 0 To DeviceDataSet.Tables("CalibrationFormulas").Rows.Count - 1
                ' A formula deleted before (only marked Deleted until changes are accepted) is passed over.
                If DeviceDataSet.Tables("CalibrationFormulas").Rows(i).RowState = DataRowState.Deleted Then Continue For
                this_Formula = DeviceDataSet.Tables("CalibrationFormulas").Rows(i).Item("ID")
                Dim CalibrationID As String = DeviceDataSet.Tables("CalibrationFormulas").Rows(i).Item("CalibrationTypeID")
                Dim listaReferenze As New List(Of RelatedObjectsType)
                trova_riferimento_formula(this_Formula, CalibrationID, listaReferenze)
                If listaReferenze.Count = 0 Then
                    DeviceDataSet.Tables("CalibrationFormulas").Rows(i).Delete()
                    ' AcceptChanges commits every pending change in DeviceDataSet, not only this
                    ' deletion. The deleted row therefore leaves Rows at once and the indexes
                    ' after it shift down by one, which is why the For loop is left and the scan
                    ' restarts from index 0.
                    DeviceDataSet.AcceptChanges()
                    CaricaPagina(True)
                    ' Each deletion sets DELETE_COUNTER and appends a line "CalibrationFormulas
                    ' Delete " followed by the formula ID to DeletingLog.
                    DELETE_COUNTER = True
                    DeletingLog = DeletingLog & vbCrLf & "CalibrationFormulas Delete " & this_Formula
                    trovato = True
                    Exit For
                End If
            Next
        Loop While trovato
        Me.Cursor = Cursors.Default
        frmDeviceEditor.Enabled = True
        SetChangedflag(True)
        CambiaRecordSecco()
    End Sub

    Private Sub Formulas_Navigator_text_Click(sender As Object, e As EventArgs) Handles Formulas_Navigator_text.Click
    End Sub

    ''' <summary>
    ''' Any change to FORMULA_ID's text reruns CambiaRecordSecco, so the other boxes, the reference
    ''' grid and the buttons are refreshed from the current row.
    ''' </summary>
    Private Sub FormCambia_ID_TextChanged(sender As Object, e As EventArgs) Handles FORMULA_ID.TextChanged
        CambiaRecordSecco()
    End Sub
    ''' <summary>
    ''' Each time the control becomes visible, the formula grid is auto-sized to all cells, the
    ''' variable lists are reloaded for the current formula and the page is refreshed; hiding the
    ''' control does nothing.
    ''' </summary>
    Private Sub FormulasControl_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            Formula_DATAGRID.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            For Each dgvc As DataGridViewColumn In Formula_DATAGRID.Columns
                dgvc.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            Next
            Formula_DATAGRID.Refresh()
            CaricaVariabiliUlitzzabili()
            CambiaRecordSecco()
        End If
    End Sub
    ''' <summary>
    ''' Fills both variable lists with the FactoryName of each CalibrationValues row of the current
    ''' calibration type whose Var_ScalingID equals the ID in FORMULA_ID, whose Var_FormulaID is
    ''' empty and whose IsArray is False. The same selection runs once per list, so both lists get
    ''' the same names.
    ''' </summary>
    Public Sub CaricaVariabiliUlitzzabili()
        ' For type T1 and formula F the filter reads (CalibrationTypeID='T1') AND
        ' (Var_ScalingID='F') AND (Var_FormulaID='') AND (IsArray=False).
        Dim selectionString As String = "(CalibrationTypeID='" & CurrentCalibrationTypeID & "') AND (Var_ScalingID='" & FORMULA_ID.Text & "') AND (Var_FormulaID='') AND (IsArray=False)"
        AvailableVariables.Items.Clear()
        For Each externalvar As DataRow In DeviceDataSet.Tables("CalibrationValues").Select(selectionString)
            AvailableVariables.Items.Add(externalvar("FactoryName"))
        Next
        AvailableVariablesI.Items.Clear()
        For Each externalvar As DataRow In DeviceDataSet.Tables("CalibrationValues").Select(selectionString)
            AvailableVariablesI.Items.Add(externalvar("FactoryName"))
        Next
    End Sub

    ''' <summary>
    ''' Inserts the chosen variable in braces at FORMULA_CONTENT's caret. With text "A+B", the caret
    ''' at 2 and variable X, the result is "A+{X}B". The new text reaches the row through
    ''' FORMULA_CONTENT_TextChanged. Nothing happens when the list is empty or no name is chosen.
    ''' </summary>
    Private Sub Addvariable_Click(sender As Object, e As EventArgs) Handles Addvariable.Click
        If AvailableVariables.Items.Count > 0 Then
            If AvailableVariables.Text <> "" Then
                FORMULA_CONTENT.Text = FORMULA_CONTENT.Text.Insert(FORMULA_CONTENT.SelectionStart, "{" & AvailableVariables.Text & "}")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Unlike Addvariable, this handler appends "{name}" at the end of INVERSEFORMULA_CONTENT
    ''' rather than inserting it at the caret.
    ''' </summary>
    Private Sub AddvariableI_Click(sender As Object, e As EventArgs) Handles AddvariableI.Click
        If AvailableVariablesI.Items.Count > 0 Then
            If AvailableVariablesI.Text <> "" Then
                INVERSEFORMULA_CONTENT.Text &= "{" & AvailableVariablesI.Text & "}"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the box's text into the current row's Formula column, then refreshes the page, raises
    ''' the changed flag and updates the buttons. It exits when no row is current or when the row
    ''' already holds the same text, as it does right after CambiaRecordSecco has loaded the box.
    ''' </summary>
    Private Sub FORMULA_CONTENT_TextChanged(sender As Object, e As EventArgs) Handles FORMULA_CONTENT.TextChanged
        If Formulas_Navigator.BindingSource.Current Is Nothing Then Exit Sub
        If CStr(CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row.Item("Formula")) = GetFormulasControl().FORMULA_CONTENT.Text Then Exit Sub
        CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row.Item("Formula") = GetFormulasControl().FORMULA_CONTENT.Text
        CaricaPagina(True)
        SetChangedflag(True)
        AggiornaNavigationBar()
    End Sub

    ''' <summary>
    ''' Same write-back as for Formula, applied to the InverseFormula column.
    ''' </summary>
    Private Sub INVERSEFORMULA_CONTENT_TextChanged(sender As Object, e As EventArgs) Handles INVERSEFORMULA_CONTENT.TextChanged
        If Formulas_Navigator.BindingSource.Current Is Nothing Then Exit Sub
        If CStr(CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row.Item("InverseFormula")) = GetFormulasControl().INVERSEFORMULA_CONTENT.Text Then Exit Sub
        CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row.Item("InverseFormula") = GetFormulasControl().INVERSEFORMULA_CONTENT.Text
        CaricaPagina(True)
        SetChangedflag(True)
        AggiornaNavigationBar()
    End Sub

    ''' <summary>
    ''' Same write-back as for Formula, applied to the Notes column.
    ''' </summary>
    Private Sub Formula_Notes_TextChanged(sender As Object, e As EventArgs) Handles FORMULA_NOTES.TextChanged
        If Formulas_Navigator.BindingSource.Current Is Nothing Then Exit Sub
        If CStr(CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row.Item("Notes")) = GetFormulasControl().FORMULA_NOTES.Text Then Exit Sub
        CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row.Item("Notes") = GetFormulasControl().FORMULA_NOTES.Text
        CaricaPagina(True)
        SetChangedflag(True)
        AggiornaNavigationBar()
    End Sub

    ''' <summary>
    ''' Pressing Enter in the search box passes its text and Formulas_Navigator to
    ''' GeneralControlFind; other keys are ignored here.
    ''' </summary>
    Private Sub RICERCATO_formula_KeyDown(sender As Object, e As KeyEventArgs) Handles RICERCATO_Formula.KeyDown
        If e.KeyCode = Keys.Enter Then
            GeneralControlFind(RICERCATO_Formula.Text, Formulas_Navigator)
        End If
    End Sub

    Private Sub AvailableVariables_SelectedIndexChanged(sender As Object, e As EventArgs) Handles AvailableVariables.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' A double-click, and Enter in the handler below, both lead to AttivaOggetto.
    ''' </summary>
    Private Sub FormulaRelatedObjectsList_DoubleClick(sender As Object, e As EventArgs) Handles FormulaRelatedObjectsList.DoubleClick
        AttivaOggetto()
    End Sub
    ''' <summary>
    ''' Jumps to the object behind the selected row of the reference grid. It selects the editor tab
    ''' for the row's TableName, walks that tab's BindingSource and moves to the first row whose
    ''' TabAdr (for Channels) or OffsetByte equals the row's Offset. For curves, maps, cuboids and
    ''' shared axes it also selects the array tab that DimensionIndexToTabIndex gives for the row's
    ''' DimensionIndex. With no match the tab still switches but the position stays as it was; an
    ''' unknown table name does nothing.
    ''' </summary>
    Public Sub AttivaOggetto()
        If FormulaRelatedObjectsList.Rows.Count = 0 Then Exit Sub
        If FormulaRelatedObjectsList.CurrentRow Is Nothing Then Exit Sub
        ' Gray rows, whose descriptor is neither empty nor the current calibration type, are not
        ' followed. Only the current cell's colour is checked, which is enough because every cell
        ' of a row gets the same colour.
        If FormulaRelatedObjectsList.CurrentCell.Style.BackColor = Color.Gray Then Exit Sub
        Dim Dimension_Index As Integer = CInt(FormulaRelatedObjectsList.CurrentRow.Cells.Item("DimensionIndex").Value)
        ' Offset holds the value that AggiornaListaFormulaCollegati filled in; for example, Offset
        ' 16 on a CalibrationMaps row selects the first map whose OffsetByte is 16.
        Dim offset_add As Integer = CInt(FormulaRelatedObjectsList.CurrentRow.Cells.Item("Offset").Value)
        If FormulaRelatedObjectsList.Rows.Count > 0 Then
            If FormulaRelatedObjectsList.CurrentCell.RowIndex >= 0 Then
                Select Case CStr(FormulaRelatedObjectsList.CurrentRow.Cells.Item("TableName").Value)
                    Case "Channels"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageChannels")
                        For i As Integer = 0 To GetChannelsControl().ChannelsNavigator.BindingSource.Count - 1
                            Dim row As DataRow = CType(GetChannelsControl().ChannelsNavigator.BindingSource.List(i), DataRowView).Row
                            If CInt(row.Item("TabAdr")) = offset_add Then
                                GetChannelsControl().ChannelsNavigator.BindingSource.Position = i
                                Exit For
                            End If
                        Next
                    Case "CalibrationValues"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                        frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationValues")
                        For i As Integer = 0 To GetCalibrationValuesControl().Values_Navigator.BindingSource.Count - 1
                            Dim row As DataRow = CType(GetCalibrationValuesControl().Values_Navigator.BindingSource.List(i), DataRowView).Row
                            If CInt(row.Item("OffsetByte")) = offset_add Then
                                GetCalibrationValuesControl().Values_Navigator.BindingSource.Position = i
                                Exit For
                            End If
                        Next
                    Case "CalibrationCurves"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                        frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationCurves")
                        For i As Integer = 0 To GetCalibrationCurvesControl().MyNavigator.BindingSource.Count - 1
                            Dim row As DataRow = CType(GetCalibrationCurvesControl().MyNavigator.BindingSource.List(i), DataRowView).Row
                            If CInt(row.Item("OffsetByte")) = offset_add Then
                                GetCalibrationCurvesControl().MyNavigator.BindingSource.Position = i
                                GetCalibrationCurvesControl().ArrayTabControl.SelectedTab = GetCalibrationCurvesControl().ArrayTabControl.Tabs(DimensionIndexToTabIndex(Dimension_Index))
                                Exit For
                            End If
                        Next
                    Case "CalibrationMaps"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                        frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationMaps")
                        For i As Integer = 0 To GetCalibrationMapsControl().MyNavigator.BindingSource.Count - 1
                            Dim row As DataRow = CType(GetCalibrationMapsControl().MyNavigator.BindingSource.List(i), DataRowView).Row
                            If CInt(row.Item("OffsetByte")) = offset_add Then
                                GetCalibrationMapsControl().MyNavigator.BindingSource.Position = i
                                GetCalibrationMapsControl().ArrayTabControl.SelectedTab = GetCalibrationMapsControl().ArrayTabControl.Tabs(DimensionIndexToTabIndex(Dimension_Index))
                                Exit For
                            End If
                        Next
                    Case "CalibrationCuboids"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                        frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationCuboids")
                        For i As Integer = 0 To GetCalibrationCuboidsControl().MyNavigator.BindingSource.Count - 1
                            Dim row As DataRow = CType(GetCalibrationCuboidsControl().MyNavigator.BindingSource.List(i), DataRowView).Row
                            If CInt(row.Item("OffsetByte")) = offset_add Then
                                GetCalibrationCuboidsControl().MyNavigator.BindingSource.Position = i
                                GetCalibrationCuboidsControl().ArrayTabControl.SelectedTab = GetCalibrationCuboidsControl().ArrayTabControl.Tabs(DimensionIndexToTabIndex(Dimension_Index))
                                Exit For
                            End If
                        Next
                    Case "CalibrationSharedAxes"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")

                        ' Shared axes are reached only when the editor has a
                        ' TabPageCalibrationSharedAxes page; without it the method returns after
                        ' switching to the calibrations tab.
                        If frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes") Is Nothing Then Exit Sub
                        frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes")
                        For i As Integer = 0 To GetCalibrationSharedAxesControl().MyNavigator.BindingSource.Count - 1
                            Dim row As DataRow = CType(GetCalibrationSharedAxesControl().MyNavigator.BindingSource.List(i), DataRowView).Row
                            If CInt(row.Item("OffsetByte")) = offset_add Then
                                GetCalibrationSharedAxesControl().MyNavigator.BindingSource.Position = i
                                GetCalibrationSharedAxesControl().ArrayTabControl.SelectedTab = GetCalibrationSharedAxesControl().ArrayTabControl.Tabs(DimensionIndexToTabIndex(Dimension_Index))
                                Exit For
                            End If
                        Next
                    Case Else
                        'ignora
                End Select
            End If
        End If
    End Sub
    Private Sub FormulaRelatedObjectsList_KeyDown(sender As Object, e As KeyEventArgs) Handles FormulaRelatedObjectsList.KeyDown
        If e.KeyCode = Keys.Enter Then
            AttivaOggetto()
        End If
    End Sub

    ''' <summary>
    ''' Builds the designer controls first, since every later line uses them. It then hooks
    ''' Ricerca_PreviewKeyDown to the search box's inner Control, loads the language texts, prepares
    ''' Formulas_Navigator and sets the initial button state.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        AddHandler RICERCATO_Formula.Control.PreviewKeyDown, AddressOf Ricerca_PreviewKeyDown

        RICERCATO_Formula.ToolTipText = GetLangItem("frmDeviceEditor", "TXT27", Nothing)

        ImpostaControllo(Me)
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)

        Formula_Help.Text = GetLangItem("ToolTip", "CALIBRATIONBASEDSCALING", New String() {})
        ' Add any initialization after the InitializeComponent() call.
        Formulas_Navigator.Visible = True

        Formulas_Navigator_Aggiungi.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_ADD", Nothing)
        Formulas_Navigator_Elimina.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_DELETE", Nothing)
        Formulas_Navigator_EliminaInutilizzati.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_DELETE_UNUSED", Nothing)

        ImpostaNavigator(Formulas_Navigator)
        ' If no BindingSource is attached yet, AggiornaNavigationBar takes its branch that
        ' disables the editing controls and empties the boxes.
        AggiornaNavigationBar()
    End Sub

End Class
End Namespace
