' Part of the ArrayContainerControl user control that drives the ARRAY_ALL grid, which is bound
' through MyNavigator to the DeviceDataSet table named by NomeTabella. The code deletes selected
' rows after a confirmation and reorders the table by a clicked column. It also reacts to cell
' edits, key presses and selection changes, and updates tab images and items of ArrayTabControl
' and ArrayBar. The paths that change table data set the changed flag, call
' Aggiorna_Contenuto_Database and then refresh the grid or current record. Most handlers return at
' once when FunctionModule.EditModeOff is set, so the grid cannot be changed in that mode.
#Region "Imports"

Imports CalneZa
Imports IxdeLio.Localization
Imports IxdeLio.UserInterface


#End Region

Namespace IxdeLio
Partial Public Class ArrayContainerControl
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Set True while EliminaArray deletes rows and set back to False once the deletions are
    ''' accepted; the visibility handler also resets it to False.
    ''' </summary>
    Private ReadOnly_Array As Boolean '28/06/2007
    ''' <summary>
    ''' Chooses which grid-population routine the header-click sort calls afterward: 1 calls
    ''' PopolaGrigliaArray, 2 PopolaGrigliaCurve, 3 PopolaGrigliaMap, and any other value
    ''' repopulates nothing.
    ''' </summary>
    Private ArrayNum As Byte

#Region "Array context menu"

    ''' <summary>
    ''' Deletes every grid row that has at least one selected cell, after a Yes/No confirmation. On
    ''' Yes it commits the deletions, saves, rebinds the groups, optionally rebuilds automated
    ''' labels, refills the combos and rebinds the child navigators. Nothing happens when the bound
    ''' list is empty.
    ''' </summary>
    Public Sub EliminaArray()

        If FunctionModule.EditModeOff Then Exit Sub

        Dim MsgStr() As String = {""}
        Dim elenco As System.Collections.Generic.List(Of Integer)
        Dim LastAutoLabelUpdate As Date

        If MyNavigator.BindingSource.List.Count > 0 Then

            CancellaEventualeCellaCorrenteGriglia(ARRAY_ALL)

            Dim VettStr As String
            VettStr = ""

            elenco = New System.Collections.Generic.List(Of Integer)

            For k As Integer = 0 To ARRAY_ALL.SelectedCells.Count - 1
                Dim i As Integer
                ' Several selected cells can share a row, so each row index is recorded once;
                ' three cells selected in row 2 and one in row 5 give elenco = {2, 5} and a count
                ' of 2.
                If elenco.Contains(ARRAY_ALL.SelectedCells(k).RowIndex) Then Continue For
                i = ARRAY_ALL.SelectedCells(k).RowIndex
                elenco.Add(i)
                Dim Ro As System.Data.DataRow = CType(ARRAY_ALL.Rows(i).DataBoundItem, System.Data.DataRowView).Row
                VettStr = VettStr & CStr(Ro("FactoryName"))
            Next
            VettStr = VettStr & vbNewLine

            ReDim MsgStr(0)
            ' Only the number of distinct rows is passed as the argument of message 3.
            MsgStr(0) = CStr(elenco.Count)

            ' DefaultButton2 makes No the default answer, so pressing Enter cancels the deletion.
            If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 3, MsgStr) = MsgBoxResult.Yes Then


                ' The value returned here is handed back to the same call after the deletion,
                ' putting the tooltip state back as it was.
                Dim stato As Boolean = GCSE_ChangeCurrentToolTip(True)

                ' The grid stays hidden while rows are removed, so it is not redrawn after each
                ' delete.
                ARRAY_ALL.Visible = False
                ARRAY_ALL.Refresh()

                ReadOnly_Array = True

                Cursor.Current = Windows.Forms.Cursors.WaitCursor
                ' Indexes are sorted and then walked from the highest down. A deleted row drops
                ' out of the bound view, so deleting lower rows first would shift the indices
                ' still to be processed onto other rows.
                elenco.Sort()
                For i As Integer = elenco.Count - 1 To 0 Step -1
                    Dim i_curr As Integer
                    i_curr = elenco(i)
                    If DeviceDataSet.Tables(NomeTabella).Rows(i_curr).RowState <> DataRowState.Deleted Then
                        Dim Ro As System.Data.DataRow = CType(ARRAY_ALL.Rows(i_curr).DataBoundItem, System.Data.DataRowView).Row
                        Ro.Delete()
                    End If
                Next i

                ' AcceptChanges removes the rows marked Deleted from the table for good, before
                ' the database update and the group binding below read it.
                DeviceDataSet.Tables(NomeTabella).AcceptChanges()
                Cursor.Current = Windows.Forms.Cursors.Default

                ReadOnly_Array = False


                Call GCSE_ChangeCurrentToolTip(stato)
                Call SetChangedflag(True)
                Call Aggiorna_Contenuto_Database()

                ' The groups are bound with a flag telling whether any row of the current
                ' calibration type remains after the deletion.
                BindArrayGroups(Me, DeviceDataSet.Tables(NomeTabella).Select("CalibrationTypeID='" & _
                                                      CurrentCalibrationTypeID & _
                                                      "'").Length > 0)


                ' Only with RemoteUEFileVersionSupported are the automated labels recomputed and
                ' the database converted, in the order step1, import details, update from server,
                ' step2.
                If Variabili_globali.RemoteUEFileVersionSupported Then
                    Dim expstring As String
                    expstring = SetAutomatedLabelsOnDBChange(LastAutoLabelUpdate)

                    Call ProcessSelectFromAutomatedLabelDBList(expstring, _
                                                               False, False, NomeTabella, False, True)

                    DBManage.GDB_Convert_step1()
                    Call RemoteUESharedDeviceSQL.Import_from_DB_details()
                    Call RemoteUESharedDeviceSQL.UpDateDBFieldsFromServer(Variabili_globali.RemoteUEFileVersionSupported)
                    DBManage.GDB_Convert_step2()
                End If

                ARRAY_ALL.Visible = True

                RiempiCombo(ARRAY_ALL)
                CorreggiRappresentazioneVerticalScrollBarDataGridView(ARRAY_ALL)

                MainSplitter.Visible = (DeviceDataSet.Tables(NomeTabella).Select("CalibrationTypeID = '" & CurrentCalibrationTypeID & "'").Length > 0)

                ' CambiaRecordSecco is called only while the table still has rows.
                If DeviceDataSet.Tables(NomeTabella).Rows.Count > 0 Then
                    CambiaRecordSecco()
                End If

                ' The curve, map, cuboid and shared-axis navigators are bound to the master again,
                ' so they follow whatever row is current after the deletion.
                Call BindChildToMaster_i(Navigator_CURVE(), DeviceDataSet.Tables("CalibrationCurves"))
                Call BindChildToMaster_i(Navigator_MAP(), DeviceDataSet.Tables("CalibrationMaps"))
                Call BindChildToMaster_i(Navigator_CUBOID(), DeviceDataSet.Tables("CalibrationCuboids"))
                Call BindChildToMaster_i(Navigator_SharedAxes(), DeviceDataSet.Tables("CalibrationSharedAxes"))
            End If
        End If


    End Sub

#End Region

    ''' <summary>
    ''' Re-reads the localized texts, shows the navigator, and shows MainSplitter only when the
    ''' table holds rows of CurrentCalibrationTypeID.
    ''' </summary>
    Private Sub Array_FULL_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        cerca.ToolTipText = GetLangItem("frmDeviceEditor", "TXT35", Nothing)

        Array_pulsante_eredita.Text = GetLangItem("frmDeviceEditor", "BUTTON_COMMON_INHERITS", Nothing)

        MyNavigator.Visible = True
        ReadOnly_Array = False


        MainSplitter.Visible = (DeviceDataSet.Tables(NomeTabella).Select("CalibrationTypeID = '" & CurrentCalibrationTypeID & "'").Length > 0)

        Dim Col As DataGridViewColumn
        ' Turning off the grid's own column sort leaves header clicks to
        ' ARRAY_ALL_ColumnHeaderMouseClick, which reorders the underlying table instead.
        For Each Col In ARRAY_ALL.Columns
            Col.SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        ' Groups 7 and 6 of ArrayBar are enabled only when the table has at least one row, of any
        ' calibration type.
        ArrayBar.ChangeGroup(7, Nothing, (DeviceDataSet.Tables(NomeTabella).Rows.Count > 0), Nothing)
        ArrayBar.ChangeGroup(6, Nothing, (DeviceDataSet.Tables(NomeTabella).Rows.Count > 0), Nothing)

    End Sub

#Region "BP prefix status changed"

    ''' <summary>
    ''' Switches the image of the tab tied to a prefix between its normal resource and its EXC1
    ''' variant according to PrefissoOk. For example, "Var_" with False puts line_chart_iconEXC1 on
    ''' ValueBand. A prefix not listed leaves every tab unchanged.
    ''' </summary>
    Public Sub ArrayBPPrefixStatusChanged(ByVal Prefisso As String,
                                         ByVal PrefissoOk As Boolean)

        '27/01/22
        Select Case Prefisso
            Case "Home"
                If PrefissoOk Then
                    ArrayTabControl.Tabs("MainBand").Image = My.Resources.home1
                Else
                    ArrayTabControl.Tabs("MainBand").Image = My.Resources.homeEXC1
                End If
            Case "Var_"
                If PrefissoOk Then
                    ArrayTabControl.Tabs("ValueBand").Image = My.Resources.line_chart_icon
                Else
                    ArrayTabControl.Tabs("ValueBand").Image = My.Resources.line_chart_iconEXC1
                End If
            Case "BreakPoint1_"
                If PrefissoOk Then
                    ArrayTabControl.Tabs("Bp1Band").Image = My.Resources.one
                Else
                    ArrayTabControl.Tabs("Bp1Band").Image = My.Resources.oneEXC1
                End If
            Case "BreakPoint2_"
                If PrefissoOk Then
                    ArrayTabControl.Tabs("Bp2Band").Image = My.Resources.two
                Else
                    ArrayTabControl.Tabs("Bp2Band").Image = My.Resources.twoEXC1
                End If
            Case "BreakPoint3_"
                If PrefissoOk Then
                    ArrayTabControl.Tabs("Bp3Band").Image = My.Resources.Three
                Else
                    ArrayTabControl.Tabs("Bp3Band").Image = My.Resources.threeEXC1
                End If

        End Select

        '13/03/18
    End Sub

    Public Sub ArrayBPXCOUNTChanged()

        ' RicalcolaSize runs only after the navigator has been initialized.
        If Me.Navigator_inizializzato Then
            Call RicalcolaSize()
        End If

    End Sub

#End Region


    Private Sub ARRAY_ALL_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles ARRAY_ALL.CellBeginEdit

        If FunctionModule.EditModeOff Then Exit Sub

        PreparaCellaGrigliaPerEdit(ARRAY_ALL)

    End Sub


    ''' <summary>
    ''' After an edit the changed flag is always set. Checkbox cells then go through CheckSemaforo
    ''' and SRB, all other cells go through Aggiorna_Contenuto_Database, and the combos are refilled
    ''' in both cases.
    ''' </summary>
    Private Sub ARRAY_ALL_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ARRAY_ALL.CellEndEdit

        If FunctionModule.EditModeOff Then Exit Sub

        CancellaEventualeCellaCorrenteGriglia(ARRAY_ALL)
        SetChangedflag(True) 'Inserimento dell'instruzione 07/08/06

        ' The cell kind is tested by its runtime type name, so only an exact
        ' DataGridViewCheckBoxCell takes the checkbox branch.
        If CType(sender, DataGridView).Rows(e.RowIndex).Cells(e.ColumnIndex).GetType.Name = "DataGridViewCheckBoxCell" Then

            Call CheckSemaforo(CheckSemaforo_Ritorno())

            SRB()
        Else
            Aggiorna_Contenuto_Database()
        End If

        RiempiCombo(ARRAY_ALL)


    End Sub


    Private Sub ARRAY_ALL_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ARRAY_ALL.KeyDown

        If FunctionModule.EditModeOff Then Exit Sub

        ClipBoardGestione_Array_Start(ARRAY_ALL, e)

    End Sub

    Private Sub RICERCATO_Array_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RICERCATO_Array.KeyDown

        If FunctionModule.EditModeOff Then Exit Sub

        ' Only Enter starts a search, which uses the text box contents against MyNavigator.
        If e.KeyCode = Keys.Enter Then
            GeneralControlFind(CType(RICERCATO_Array, System.Windows.Forms.ToolStripTextBox).Text, MyNavigator)
        End If

    End Sub

    Private Sub Array_pulsante_eredita_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Array_pulsante_eredita.Click


        If FunctionModule.EditModeOff Then Exit Sub

        InheritanceArray(NomeTabella, ARRAY_ALL)
        CambiaRecordSecco() ' Solo per abilitare i pulsanti.

    End Sub


    Private Sub Array_Navigator_Aggiungi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Array_Navigator_Aggiungi.Click

        If FunctionModule.EditModeOff Then Exit Sub

        Aggiungi_ARRAY(NomeTabella)
    End Sub

    Private Sub Groups_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Groups.SelectionChanged
        If FunctionModule.EditModeOff Then Exit Sub
        ' The remove-link button is enabled only while at least one row of Groups is selected.
        eliminaLinkAGruppo.Enabled = (Groups.SelectedRows.Count > 0)
    End Sub


    Private Sub AvailableGroups_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AvailableGroups.SelectionChanged
        If FunctionModule.EditModeOff Then Exit Sub
        ' The add-link button is enabled only while at least one row of AvailableGroups is
        ' selected.
        AggiungiLinkAGruppo.Enabled = (AvailableGroups.SelectedRows.Count > 0)
    End Sub

    Private Sub Array_FULL_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If FunctionModule.EditModeOff Then Exit Sub

        ' The refresh work below runs only while the control is visible.
        If Me.Visible Then


            If ToolTipBalloonAttivato Then
                GCSE_ChangeCurrentToolTip(False)
            End If

            ' Validazione is shown only when both RemoteUEFileVersionSupported and
            ' EnableValidationTools are True.
            Validazione.Visible = Variabili_globali.RemoteUEFileVersionSupported And Variabili_globali.EnableValidationTools
            Array_pulsante_Esporta.Visible = IsExportAllowed()

            AdattaGridRigheAllaComboBox(AvailableGroups)
            NascondiColonnePrefisso(ARRAY_ALL, Me)
            CambiaRecordSecco()

        End If

    End Sub


    Private Sub Array_Pulsante_CompleteWithDevice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Array_Pulsante_CompleteWithDevice.Click
        If FunctionModule.EditModeOff Then Exit Sub
        CompleteWithDevice(NomeTabella)
    End Sub

    ''' <summary>
    ''' Sorts the bound table itself by the clicked column, after a Yes/No confirmation (message 5,
    ''' given the column header text), instead of sorting the grid view.
    ''' </summary>
    Private Sub ARRAY_ALL_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles ARRAY_ALL.ColumnHeaderMouseClick
        Dim i As Integer
        Dim s As String
        Dim mess As MsgBoxResult
        Dim msgStr(0) As String
        '09/05/07

        If FunctionModule.EditModeOff Then Exit Sub

        ' Nothing happens before the navigator is initialized or when the grid is empty.
        If Not Navigator_inizializzato Then Exit Sub

        If ARRAY_ALL.Rows.Count = 0 Then Exit Sub

        i = e.ColumnIndex

        s = ARRAY_ALL.Columns(i).DataPropertyName

        ' Without RemoteUEFileVersionSupported only the OffsetByte column may be sorted; with it,
        ' any column may. A click on FactoryName therefore sorts only when the flag is True.
        If Not (Variabili_globali.RemoteUEFileVersionSupported) And s <> "OffsetByte" Then Exit Sub

        '27/10/11

        ReDim msgStr(0)
        msgStr(0) = ARRAY_ALL.Columns(i).HeaderText
        mess = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 5, msgStr)

        If mess = MsgBoxResult.No Then Exit Sub

        ' The property timer is stopped while the table is emptied and refilled, and it is
        ' restarted once the grid has been repopulated.
        FormuleIniziali.TimerProprieta.Enabled = False

        Dim appoggio As DataTable

        ' The rows are sorted in a copy, the original table is cleared and the sorted rows are
        ' copied back. The same DataTable object therefore stays bound while its row order
        ' changes.
        appoggio = DeviceDataSet.Tables(NomeTabella).Copy()

        CopyTables(DeviceDataSet.Tables(NomeTabella), appoggio, "")

        SortDataTable(appoggio, s, " ASC")

        DeviceDataSet.Tables(NomeTabella).Clear()
        CopyTables(appoggio, DeviceDataSet.Tables(NomeTabella), "")


        Call SetChangedflag(True)

        ' AcceptChanges makes the refilled rows count as unchanged rather than added.
        DeviceDataSet.Tables(NomeTabella).AcceptChanges()

        Call Aggiorna_Contenuto_Database()

        Select Case ArrayNum
            Case 1
                PopolaGrigliaArray()
            Case 2
                PopolaGrigliaCurve()
            Case 3
                PopolaGrigliaMap()

        End Select


        FormuleIniziali.TimerProprieta.Enabled = True

        CambiaRecordSecco() 'per gestire la Visualizza immediatamente la colonna della valutazione formula

    End Sub


    ''' <summary>
    ''' Refreshes the current record only when CheckSemaforo_Ritorno returns True.
    ''' </summary>
    Public Sub ReloadArrayItem()


        If FunctionModule.EditModeOff Then Exit Sub

        If CheckSemaforo_Ritorno() Then
            CambiaRecordSecco() 'viene richiamato solo in modalità BindingSource->DGV
        End If

    End Sub


    Private Sub ARRAY_ALL_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ARRAY_ALL.CellEnter

        '03/04/13

        If FunctionModule.EditModeOff Then Exit Sub

        ' Uses the same guard as ReloadArrayItem, so entering a cell refreshes the record view
        ' only when CheckSemaforo_Ritorno is True.
        If CheckSemaforo_Ritorno() Then
            CambiaRecordSecco() '25/09/08
        End If
    End Sub


    Private Sub ARRAY_ALL_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles ARRAY_ALL.CellPainting
        If FunctionModule.EditModeOff Then Exit Sub

        VariablesGrid_CellPainting(sender, e)

    End Sub


    ''' <summary>
    ''' For non-ELF databases, checks the address and size of a row and sets ArrayBar item 3
    ''' (address) and item 5 (size) in error when FormatoAddressESizePerDatabaseNonELF reports them
    ''' wrong, clearing the error otherwise. With RemoteUEFileVersionSupported it does nothing.
    ''' </summary>
    Public Sub VerificaIndirizzoESizePerDatabaseNonELF_array(ByVal riga As System.Data.DataRow)

        Dim BooleanoAddressCorretto As Boolean
        Dim BooleanoSizeCorretta As Boolean

        If Variabili_globali.RemoteUEFileVersionSupported Then Exit Sub

        Call FormatoAddressESizePerDatabaseNonELF(riga, _
                                                                BooleanoAddressCorretto, _
                                                                BooleanoSizeCorretta)

        If BooleanoAddressCorretto Then
            ArrayBar.SetItemIsInError(3, False)
        Else
            ArrayBar.SetItemIsInError(3, True)
        End If

        If BooleanoSizeCorretta Then
            ArrayBar.SetItemIsInError(5, False)
        Else
            ArrayBar.SetItemIsInError(5, True)
        End If

    End Sub

    Private Sub ARRAY_ALL_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles ARRAY_ALL.CellMouseClick

        '02/11/06 Possibilità di Marcare una cella anche con il Mouse sopra le pagine precedente/successive

        VariablesGrid_CellMouseClick(sender, e)

    End Sub


    Private Sub Array_pulsante_Esporta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Array_pulsante_Esporta.Click
        ExportFormDataGridView(NomeTabella, ARRAY_ALL, MyNavigator)
    End Sub


    ''' <summary>
    ''' Returns True as soon as any column of the current row whose name ends in FormulaID holds a
    ''' non-empty value. It returns False when the navigator, its binding source or its current item
    ''' is Nothing, or when every such column is empty.
    ''' </summary>
    Public Function CurrentArrayUsesFormula() As Boolean

        Dim col As Data.DataColumn
        If MyNavigator IsNot Nothing Then
            If MyNavigator.BindingSource IsNot Nothing Then
                If MyNavigator.BindingSource.Current IsNot Nothing Then
                    For Each col In CType(MyNavigator.BindingSource.Current, DataRowView).Row.Table.Columns
                        If col.ColumnName.EndsWith("FormulaID") Then
                            If CStr(CType(MyNavigator.BindingSource.Current, DataRowView).Row(col.ColumnName)) <> "" Then
                                Return True
                            End If
                        End If
                    Next

                End If
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' When the current row uses a formula, Exportable is forced to False, and the change is saved
    ''' only if the value was True. ArrayBar item 60 then shows Exportable, with the sixth argument
    ''' False in the formula case and True otherwise. The Else branch reads BindingSource.Current
    ''' without the checks made in CurrentArrayUsesFormula, so a current row must exist before this
    ''' is called.
    ''' </summary>
    Public Sub CheckExportToAsap2_Method()
        If CurrentArrayUsesFormula() Then
            If CBool(CType(MyNavigator.BindingSource.Current, DataRowView).Row("Exportable")) Then
                CType(MyNavigator.BindingSource.Current, DataRowView).Row("Exportable") = False
                Call SetChangedflag(True)
                Call Aggiorna_Contenuto_Database()
            End If
            Call ArrayBar.ChangeItem(60, Nothing, CType(MyNavigator.BindingSource.Current, DataRowView).Row("Exportable"), Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        Else

            Call ArrayBar.ChangeItem(60, Nothing, CType(MyNavigator.BindingSource.Current, DataRowView).Row("Exportable"), Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If

    End Sub
End Class
End Namespace
