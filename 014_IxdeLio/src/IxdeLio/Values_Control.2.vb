' Handles edits to the calibration-value record that is current in Values_Navigator's
' BindingSource, along with the commands around that list. The property-grid change handler
' dispatches on item type and item name, writes the new value into the current DataRowView's row,
' and, once anything changed, runs a shared tail of checks and refreshes. Type changes go through
' VALUES_TYPES_LIST_SelectedIndexChanged_code, which can refuse the requested type and hands the
' accepted code back by reference. Several mutating paths first call
' ComunicaAValuesAll_COMMIT_IN_MODIFY(VALUES_ALL) before touching data and finish with
' SetAllColumnTypeModifiedToDefault(VALUES_ALL). Other handlers link and unlink groups, export,
' validate and delete the selected rows.
Imports ValnoTix.PropertyControl
Imports ValnoTix.Types
Imports CalneZa
Imports DorroLio
Imports DevComponents.DotNetBar
Imports ECTCheckSumProvider.CheckSum

Namespace IxdeLio
Partial Public Class Values_Control
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Set to True just before the row-deletion loop in EliminaValore and back to False after
    ''' AcceptChanges; this file only writes it.
    ''' </summary>
    Private IsRefreshingAll As Boolean


    ''' <summary>
    ''' The sender is taken to be the property control that raised the event, and the details of the
    ''' event are pulled from it rather than from e. The record is touched only when editing is
    ''' enabled, the application is ready and the item is named and enabled. Each branch sets
    ''' Modified only when it actually changed the row, and that flag gates the shared tail at the
    ''' end.
    ''' </summary>
    Private Sub PropertyControl1_PropertyChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim oPropertyControl As ValnoTix.PropertyControl
        oPropertyControl = CType(sender, ValnoTix.PropertyControl)
        Dim eventType As Integer
        Dim parentGroup As ValnoTix.Types.propertyGroup
        Dim itemIndex As Integer
        Dim propertyItem As ValnoTix.Types.propertyItem
        Dim fieldGroupName As String = ""
        Dim eventText As String = ""
        Dim eventValue As Object
        Dim color As System.Drawing.Color
        Dim Modified As Boolean
        Dim aggiornaListaGruppi As Boolean


        ' eventValue's runtime type depends on the item kind, as the later casts show: String for
        ' Notes and TEXT items, a type or subtype name for the combo boxes, and Boolean for
        ' checkboxes.
        oPropertyControl.GetLatestEventAttributes(eventType, parentGroup, itemIndex, propertyItem, fieldGroupName, eventText, eventValue)
        ' color and aggiornaListaGruppi are given starting values only because they are passed to
        ' InserisciValoreNelRecord; this handler never reads them afterwards.
        color = SystemColors.WindowText
        Modified = False
        aggiornaListaGruppi = False
        If Not ModificaAbilitata Then Exit Sub
        If StartupModule.ApplicationReady Then
            If propertyItem.Name <> "" And propertyItem.Enabled Then
                Select Case propertyItem.PropertyItemType
                    Case ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.CUSTOM
                        Select Case propertyItem.Name
                            Case ("Notes")
                                Dim NewValue As String = CType(eventValue, String)
                                ' For Notes, Modified is set only when InserisciValoreNelRecord
                                ' reports success; a rejected value leaves the record and the flag
                                ' untouched.
                                If Not InserisciValoreNelRecord(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, propertyItem.Name, NewValue, True, color, aggiornaListaGruppi, False, False) Then

                                Else
                                    Modified = True
                                End If

                            Case ("Var_ScalingOrFormulaID")
                                ' The Var_ScalingOrFormulaID item has three sub-buttons, told
                                ' apart by fieldGroupName, and each acts only on a Click event.
                                If fieldGroupName = "EditScalingOrFormula" Then
                                    If eventText = "Click" Then
                                        Editazione_Scaling_Or_Formula_Code()
                                        ' Modified is set unconditionally after the editor
                                        ' returns, so the shared tail runs even if nothing was
                                        ' edited.
                                        Modified = True
                                    Else

                                    End If
                                ElseIf fieldGroupName = "SelectScaling" Then
                                    If eventText = "Click" Then
                                        Dim ScID As String
                                        ' The current scaling ID is read as a non-null string.
                                        ' After SelezionaScalings_Code returns True, the same
                                        ' variable is what gets stored as Var_ScalingID.
                                        ScID = CalneZa.StringModule.StringaNonNull(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "Var_ScalingID")

                                        If SelezionaScalings_Code(ScID) Then
                                            ' Choosing a scaling clears Var_FormulaID directly on
                                            ' the row, before the new scaling ID is stored. The
                                            ' formula branch below does not clear Var_ScalingID.
                                            CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_FormulaID") = ""
                                            If InserisciValoreNelRecord(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "Var_ScalingID", ScID, True, color, aggiornaListaGruppi, False, False) Then
                                                ' This refresh is repeated in the shared tail,
                                                ' because Modified is also set here.
                                                UpdateValuesBarFromCurrentRecord()

                                                Modified = True
                                            End If
                                        Else

                                        End If
                                    End If
                                ElseIf fieldGroupName = "SelectFormula" Then
                                    If eventText = "Click" Then
                                        Dim ScID As String
                                        ScID = CalneZa.StringModule.StringaNonNull(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "Var_FormulaID")

                                        If SelezionaFormula_Code(ScID) Then
                                            If InserisciValoreNelRecord(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "Var_FormulaID", ScID, True, color, aggiornaListaGruppi, False, False) Then
                                                UpdateValuesBarFromCurrentRecord()

                                                Modified = True
                                            End If
                                        Else

                                        End If
                                    End If
                                End If
                        End Select


                    Case ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.COMBOBOX
                        Select Case propertyItem.Name
                            Case ("Type")
                                ' The selected name is mapped to its numeric code and compared
                                ' with the record's code, so choosing the type already in place
                                ' does nothing.
                                Dim InputTypeCodeNumber As Integer = GetTypeIdFromName(CStr(eventValue))
                                Dim Il_TypeCodeNumber As Integer = Leggi_Il_TypeCodeNumber(CType(Values_Navigator.BindingSource.Current, DataRowView).Row)
                                If Not InputTypeCodeNumber = Il_TypeCodeNumber Then
                                    Dim newToolTip As String = ""
                                    Dim requestedTypeCodeNumber As Integer = InputTypeCodeNumber
                                    ' requestedTypeCodeNumber goes in equal to the input code and
                                    ' comes back as the accepted code. When the two differ, the
                                    ' bar item is reset to the accepted code padded to two digits,
                                    ' so accepted 5 shows "05". The tooltip is updated in either
                                    ' case.
                                    VALUES_TYPES_LIST_SelectedIndexChanged_code(InputTypeCodeNumber, requestedTypeCodeNumber, newToolTip)
                                    If requestedTypeCodeNumber <> InputTypeCodeNumber Then
                                        ValuesBar.ChangeItem(itemIndex, Nothing, CType(requestedTypeCodeNumber, String).PadLeft(2, "0"c), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, newToolTip)
                                    Else
                                        ValuesBar.ChangeItem(itemIndex, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, newToolTip)
                                    End If
                                    ' Set even when the requested type was refused, so the record
                                    ' checks and the refresh still run.
                                    Modified = True
                                End If
                            Case ("SubType")
                                Dim InputSubTypeCodeNumber As Integer = GetSubTypeIdFromName(CStr(eventValue))
                                Dim actualSubTypeCodeNumber As Integer = Leggi_Il_SubTypeCodeNumber(CType(Values_Navigator.BindingSource.Current, DataRowView).Row)
                                If Not InputSubTypeCodeNumber = actualSubTypeCodeNumber Then
                                    ' The conversion of the SubType column can throw, for example
                                    ' on a non-numeric value; the exception is swallowed and
                                    ' Modified is still set.
                                    Try
                                        ' The row is compared again, and written directly only
                                        ' when its stored value really differs. It is then flagged
                                        ' as changed and a layout save is requested.
                                        If CInt(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("SubType")) <> InputSubTypeCodeNumber Then
                                            CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("SubType") = InputSubTypeCodeNumber
                                            SetChangedflag(True)
                                            RichiamaSalvataggioLayout()
                                        End If
                                    Catch ex As Exception
                                    End Try
                                    Modified = True
                                End If
                        End Select


                    Case ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.TEXT
                        ' here change item text and revert if necessary - update the datarow if content is valid
                        Dim TextBoxValue As String = CType(eventValue, String)
                        Dim InternalValue As Double
                        Select Case propertyItem.Name
                            ' Min/max edit text is parsed by ValVirgole and passed through the
                            ' proxy conversion before storing. It is then written with the
                            ' round-trip "R" format, with any comma replaced by a dot, so a
                            ' culture that prints 1,5 stores "1.5".
                            Case ("Var_MinEdit"), ("Var_MaxEdit")
                                InternalValue = CalneZa.ValVirgole(TextBoxValue, False)
                                CalibrationValueProxy.ValoreT_to_ValoreV_floating("Var_", CType(Values_Navigator.BindingSource.Current, DataRowView), InternalValue)
                                TextBoxValue = InternalValue.ToString("R").Replace(",", ".")
                        End Select
                        ' The min/max recalculation and the colour check follow only a successful
                        ' write.
                        If InserisciValoreNelRecord(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, propertyItem.Name, TextBoxValue, True, color, aggiornaListaGruppi, False, False) Then

                            Modified = True
                            RicalcoloMinMax()
                            CheckMinEditMaxEditColors()

                        End If
                        ' Min/max display text is rebuilt from the stored converted value. Val
                        ' reads only a dot as the decimal separator, which matches the dot written
                        ' above. The result is formatted with
                        ' NUM_to_STRINGA_decimali_significativi using 10 and ".".
                        Select Case propertyItem.Name

                            Case ("Var_MinEdit"), ("Var_MaxEdit")
                                Dim T As Double = CDbl(Val(TextBoxValue))
                                TextBoxValue = NUM_to_STRINGA_decimali_significativi(T, 10, ".")

                        End Select
                        ' The bar item shows TextBoxValue whether or not the record accepted it;
                        ' for min/max fields this is the converted value, not the typed text.
                        ValuesBar.ChangeItem(itemIndex, Nothing, TextBoxValue, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                    Case ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX
                        Dim checkState As Boolean = CType(eventValue, Boolean)
                        ' The stored value is converted to Boolean and compared first, so clicking
                        ' a checkbox to the state it already has changes nothing.
                        If Not Convert.ToBoolean(CType(Values_Navigator.BindingSource.Current, DataRowView).Row(propertyItem.Name)) = checkState Then
                            ' Pending grid edits are committed before the row is written directly,
                            ' so the grid and the row do not hold conflicting values.
                            ComunicaAValuesAll_COMMIT_IN_MODIFY(VALUES_ALL)


                            ' set the check state
                            CType(Values_Navigator.BindingSource.Current, DataRowView).Row(propertyItem.Name) = checkState

                            SetChangedflag(True)
                            RichiamaSalvataggioLayout()
                            SetAllColumnTypeModifiedToDefault(VALUES_ALL)

                            Modified = True
                        End If
                    ' Select Case runs only the first matching Case, so COMBOBOX items are handled
                    ' above; this case and the LABEL case take no action.
                    Case ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.COMBOBOX
                    Case ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.LABEL
                End Select


                ' Shared tail for any change: it re-checks the address and size and the byte count
                ' of the current row, refreshes the bar from the record and reloads the record
                ' display.
                If Modified Then
                    Me.VerificaIndirizzoESizePerDatabaseNonELF(CType(Values_Navigator.BindingSource.Current, DataRowView).Row)
                    VerificaNByteSingleCalibrationValue(CType(Values_Navigator.BindingSource.Current, DataRowView).Row)
                    UpdateValuesBarFromCurrentRecord()
                    CambiaRecordSecco()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' acceptedTypeCodeNumber starts as the requested code and falls back to the row's current Type
    ''' when a uniqueness check fails. Codes of zero or below, an unchanged type, or an application
    ''' that is not ready cause no change. Any exception is caught and only printed through
    ''' SuperDebugPrint.
    ''' </summary>
    Public Sub VALUES_TYPES_LIST_SelectedIndexChanged_code(ByVal requestedTypeCodeNumber As Integer, ByRef acceptedTypeCodeNumber As Integer, ByRef newToolTip As String)
        acceptedTypeCodeNumber = requestedTypeCodeNumber
        If StartupModule.ApplicationReady Then
            Try
                If requestedTypeCodeNumber > 0 Then
                    ' Works on the row at the BindingSource's current Position, reading the row's
                    ' present Type before anything is changed.
                    Dim cvRow As DataRow = CType(Values_Navigator.BindingSource.List(Values_Navigator.BindingSource.Position), DataRowView).Row
                    Dim tnow As Integer = CInt(cvRow("Type"))
                    If tnow <> requestedTypeCodeNumber Then

                        ' Pending grid edits are committed before the uniqueness checks and the
                        ' row changes that follow.
                        ComunicaAValuesAll_COMMIT_IN_MODIFY(VALUES_ALL)
                        ' Attenzione! NameAndDateRecordAlreadyExistsInCalibrationValues restituisce True se errore, cioè se trova duplicato.

                        If requestedTypeCodeNumber = 50 Then
                            ' For type 50, a duplicate shows message 90 and reverts the accepted
                            ' code; otherwise the name-and-date convention text becomes the new
                            ' tooltip.
                            If NameAndDateRecordAlreadyExistsInCalibrationValues() Then
                                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 90)
                                acceptedTypeCodeNumber = CInt(cvRow("Type"))
                            Else
                                newToolTip = GetLangItem("ToolTip", "NAMEANDDATEFIELD_CONVENTION")
                            End If
                        End If

                        If requestedTypeCodeNumber = 10 Then
                            ' For type 10, a duplicate checksum record shows message 91 and
                            ' reverts the accepted code. Otherwise the current SubType is kept
                            ' only if it is in SubTypeIDList, and is replaced by XorCheckSum if
                            ' not.
                            If CheckSumRecordAlreadyExistsInCalibrationValues() Then
                                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 91)
                                acceptedTypeCodeNumber = CInt(cvRow("Type"))
                            Else
                                ' CUShort throws on a value outside 0 to 65535, or on a
                                ' non-numeric value; the outer Catch handles that.
                                Dim SubTypeID As ECTCheckSumProvider.CheckSum.CheckSumTypeId = CType(CUShort(cvRow("SubType")), ECTCheckSumProvider.CheckSum.CheckSumTypeId)
                                If Not SubTypeIDList.Contains(SubTypeID) Then
                                    cvRow("SubType") = ECTCheckSumProvider.CheckSum.CheckSumTypeId.XorCheckSum
                                End If
                            End If
                        Else
                            ' Every type other than 10, including 50, has its SubType reset to 0.
                            If CInt(cvRow("SubType")) <> 0 Then
                                cvRow("SubType") = 0
                            End If
                        End If
                        ' The Type change and the two dependent recalculations by
                        ' CalibrationValueProxy happen inside one row edit, which EndEdit commits.
                        cvRow.BeginEdit()
                        cvRow("Type") = requestedTypeCodeNumber
                        UpdateValuesBarFromCurrentRecord()
                        CalibrationValueProxy.UTIL070_Azz_Var_Ridotte_da_Riga_Su_BindingSource(cvRow)
                        CalibrationValueProxy.CambiaScalingOSoloDecimalsSEPotenzaDello10PassaA123ETroncamentoNELLARIGA(cvRow)
                        cvRow.EndEdit()
                        ' After the edit a layout save is requested, the record display is
                        ' reloaded and the grid's column modified markers are reset.
                        RichiamaSalvataggioLayout()
                        CambiaRecordSecco()
                        SetAllColumnTypeModifiedToDefault(VALUES_ALL)
                    Else
                        'non fare assolutamente niente
                    End If
                Else
                    'no code or invalid code

                End If
            Catch ex As Exception
                SuperDebugPrint("catch")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Unlinks the group in the row that holds the first selected cell. ModifyVarGroupLink receives
    ''' an empty add argument and that group's ID as the one to remove.
    ''' </summary>
    Private Sub VALUES_eliminaLinkAGruppo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VALUES_eliminaLinkAGruppo.Click
        If Values_Groups.Rows.Count > 0 Then
            If Values_Groups.SelectedCells.Count > 0 Then
                ComunicaAValuesAll_COMMIT_IN_MODIFY(VALUES_ALL)
                Dim IL_GruppoAttivo As String = CStr(Values_Groups.Rows(Values_Groups.SelectedCells(0).RowIndex).Cells("ID").Value)


                ModifyVarGroupLink(Values_Navigator, Values_Groups, "", IL_GruppoAttivo)
                ' The remove button stays enabled only while whole rows are still selected in the
                ' linked-groups grid.
                VALUES_eliminaLinkAGruppo.Enabled = Values_Groups.SelectedRows.Count > 0
                SetAllColumnTypeModifiedToDefault(VALUES_ALL)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Links the single selected available group to the current record. A linear scan of the linked
    ''' groups by ID stops a second link to the same group, and such a duplicate is skipped without
    ''' a message.
    ''' </summary>
    Private Sub VALUES_AggiungiLinkAGruppo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VALUES_AggiungiLinkAGruppo.Click
        Dim QueryLibero As String
        Dim k As Integer
        If VALUES_AvailableGroups.Rows.Count > 0 Then
            If VALUES_AvailableGroups.SelectedRows.Count = 1 Then
                QueryLibero = CStr(VALUES_AvailableGroups.SelectedRows(0).Cells("ID").Value)
                Dim Doppione As Boolean
                For k = 0 To Values_Groups.Rows.Count - 1
                    If CStr(Values_Groups.Rows(k).Cells("ID").Value) = QueryLibero Then
                        Doppione = True
                        Exit For
                    End If
                Next k
                If Not Doppione Then

                    ComunicaAValuesAll_COMMIT_IN_MODIFY(VALUES_ALL)

                    ModifyVarGroupLink(Values_Navigator, Values_Groups, QueryLibero, "")
                    VALUES_eliminaLinkAGruppo.Enabled = Values_Groups.SelectedRows.Count > 0
                    SetAllColumnTypeModifiedToDefault(VALUES_ALL)

                End If
            End If
        End If
    End Sub

    Private Sub Values_Pulsante_validazione_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Values_Pulsante_validazione.Click
        ' Automatic validation is switched on before revalidating, so pressing the button also
        ' leaves that option enabled.
        If Not frmDeviceEditor.AutomaticValidationIsEnabled.Checked Then
            frmDeviceEditor.AutomaticValidationIsEnabled.Checked = True
        End If
        Refresh_Validate_Values()
    End Sub

    ''' <summary>
    ''' Reloads the record display whenever the navigator's text changes, but only once the
    ''' application is ready.
    ''' </summary>
    Private Sub Values_Navigator_Text_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Values_Navigator_Text.TextChanged
        If StartupModule.ApplicationReady Then
            CambiaRecordSecco()
        End If
    End Sub

    Private Sub Values_pulsante_Esporta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Values_pulsante_Esporta.Click
        ExportFormDataGridView("CalibrationValues", VALUES_ALL, Values_Navigator)
    End Sub

    Private Sub Values_Pulsante_Elimina_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Values_Pulsante_Elimina.Click
        EliminaValore()
    End Sub


    ''' <summary>
    ''' Gathers the distinct grid rows behind the selected cells. Rows whose FactoryName makes
    ''' VerificaSeRecordEModificabile return True are left out and their names reported with message
    ''' 94. After a Yes to confirmation 3, which shows the count of deletable rows, those rows are
    ''' deleted and the lists and filters are rebuilt.
    ''' </summary>
    Public Sub EliminaValore()
        Dim i As Integer
        Dim h As Integer
        Dim j As Integer
        Dim RecordDaEliminare As System.Data.DataRow
        Dim Titolo As String
        Dim elenco As List(Of Integer)
        Dim ValuesNotFound As List(Of String)
        Dim NomeDaCercareENome As String
        Dim WereReadOnly As Boolean
        Dim newDate As Date
        Dim ErroreProtetto As String() = {""}

        If Values_Navigator.BindingSource.List.Count > 0 Then
            ComunicaAValuesAll_COMMIT_IN_MODIFY(VALUES_ALL)
            Titolo = ""


            elenco = New List(Of Integer)
            ValuesNotFound = New List(Of String)

            For i = 0 To VALUES_ALL.SelectedCells.Count - 1
                ' Several selected cells on one row add that row only once; for example, three
                ' cells on row 4 queue row 4 a single time.
                If Not elenco.Contains(VALUES_ALL.SelectedCells(i).RowIndex) Then
                    h = VALUES_ALL.SelectedCells(i).RowIndex
                    RecordDaEliminare = CType(VALUES_ALL.Rows(h).DataBoundItem, DataRowView).Row
                    NomeDaCercareENome = StringaNonNull(RecordDaEliminare, "FactoryName")
                    If Not CalibrationValueProxy.VerificaSeRecordEModificabile(NomeDaCercareENome) Then
                        If Not elenco.Contains(h) Then
                            elenco.Add(h)
                            Titolo = Titolo & NomeDaCercareENome
                        End If
                    Else
                        ' Rows left out can be revisited, once for each selected cell, so the
                        ' names are de-duplicated here instead.
                        If Not ValuesNotFound.Contains(NomeDaCercareENome) Then
                            ValuesNotFound.Add(NomeDaCercareENome)
                        End If
                    End If

                End If
            Next
            Titolo = Titolo & vbCrLf

            If ValuesNotFound.Count > 0 Then
                ErroreProtetto = New String(-1) {}
                ErroreProtetto = New String(0) {}
                ' The excluded names are joined into one message argument, such as "A, B".
                ErroreProtetto(0) = Join(ValuesNotFound.ToArray(), ", ")
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 94, ErroreProtetto)
            End If

            ' When nothing can be deleted, message 95 is shown and the method returns before any
            ' change.
            If elenco.Count = 0 Then
                ErroreProtetto = New String() {}
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 95, ErroreProtetto)
                Exit Sub
            Else
                ErroreProtetto = New String(0) {}
                ErroreProtetto(0) = CStr(elenco.Count)
                ' DefaultButton2 makes No the default answer to the delete confirmation.
                If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, 3, ErroreProtetto) = MsgBoxResult.Yes Then

                    ' While deleting, forms are made read-only, the grid is hidden and the wait
                    ' cursor is shown; afterwards the earlier read-only state is restored.
                    WereReadOnly = SetAllFormsUserControlsReadOnly(True)
                    VALUES_ALL.Visible = False
                    VALUES_ALL.Refresh()
                    IsRefreshingAll = True
                    Windows.Forms.Cursor.Current = Cursors.WaitCursor
                    ' The indexes are sorted and deleted from the highest down, so each deletion
                    ' cannot shift a lower index that is still waiting in the list.
                    elenco.Sort()
                    For i = elenco.Count - 1 To 0 Step -1
                        j = elenco(i)
                        ' Rows already marked Deleted are skipped, since calling Delete on them
                        ' again would throw.
                        If Not DeviceDataSet.Tables("CalibrationValues").Rows(j).RowState = DataRowState.Deleted Then
                            Dim nr As DataRow = CType(VALUES_ALL.Rows(j).DataBoundItem, DataRowView).Row
                            nr.Delete()
                        End If
                    Next
                    ' AcceptChanges drops the deleted rows from the table for good and clears the
                    ' pending state of every row in it.
                    DeviceDataSet.Tables("CalibrationValues").AcceptChanges()


                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    IsRefreshingAll = False
                    SetAllFormsUserControlsReadOnly(WereReadOnly)

                    SetChangedflag(True)
                    RichiamaSalvataggioLayout()
                    ' The notification gets whether any rows remain for CurrentCalibrationTypeID.
                    NotificaCheStiAltAccorgendo(DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID='" & CurrentCalibrationTypeID & "'").Length > 0)
                    ' With the value filter active, the filter is re-run from the last non-empty
                    ' internal name, and the value, calibration and scaling lists are rebuilt.
                    If DatabaseLogin.FiltroValuesAttivo Then
                        Dim s As String = lastNotEmptyCalibrationValueInternalName(newDate)
                        RilanciaFiltroSuDataTable(s, False, False, "CalibrationValues", False, True)
                        MakeCalibrationValueList()
                        ListeCalibrazione.CompletaListaDaNavigatorePartendoDaIDVoluta()
                        ListeCalibrazione.AbilitaListaScaling(DatabaseLogin.FiltroValuesAttivo)
                        MakeCalibrationValuesSELECTSCALINGControlList()

                    End If
                    VALUES_ALL.Visible = True


                    SetAllColumnTypeModifiedToDefault(VALUES_ALL)
                    FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(VALUES_ALL)
                    Setta_e_valuta_SelectSuSelectedCalibrationScaling()
                    ' The record display is reloaded only if rows remain for the current
                    ' calibration type.
                    If DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID = '" & CurrentCalibrationTypeID & "'").Length > 0 Then
                        CambiaRecordSecco()
                    End If
                    SetLayoutNeeded()
                End If

            End If
        End If

    End Sub


    ''' <summary>
    ''' True when the current record's ELFVarType is 3.
    ''' </summary>
    Private Function EsadecimaleineA() As Boolean
        Return CByte(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("ELFVarType")) = 3


    End Function
    ''' <summary>
    ''' Returns the current record's Signed column as a Boolean.
    ''' </summary>
    Private Function VARIABILEFirmata() As Boolean
        Return CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Signed"))


    End Function

End Class
End Namespace
