' Event handlers of a form that edits the project's current calibration or symbol table through
' CurrentTableGrid. Handlers refresh the variable list or the detail area from the grid, add a
' blank row, delete the selected rows that are not fixed variables, and rebuild the grid's binding
' and columns. The add, delete and reload paths all resize RowFlags and RowSelection to the
' table's row count and recolour the rows afterwards. While the table changes, each of these paths
' disables the grid, so the CellEnter and Click handlers skip AggiornaUIDaDatabase until it is
' enabled again. Reload_ELFCheck_Table also sets CalibrationStartAddress and CalibrationEndAddress
' in the shared ProjectContext from the active calibration type filter.
Namespace IxdeLio

    Partial Public Class frmELFSymbolsCheck
        Inherits System.Windows.Forms.Form


#Region " OnArrayPortionScroll "

        ''' <summary>
        ''' The label shows ArrayPortionSize times the scrollbar position, for example 16 and 3 give
        ''' "48". Str puts a leading space before non-negative numbers, and Trim removes it. Nothing
        ''' is updated while the scrollbar is disabled.
        ''' </summary>
        Private Sub OnArrayPortionScroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles ArrayPortionScrollbar.Scroll
            If ArrayPortionScrollbar.Enabled = True Then
                SizeLab.Text = Trim(Str(EditorHelpers.ArraySettings.ArrayPortionSize * Me.ArrayPortionScrollbar.Value))
                SistemaAspettoArrayPortionScrollBarESize()
            End If
        End Sub

#End Region

#Region " OnNewNameChanged "

        ''' <summary>
        ''' Passes the current NewName text to AggiornaListaVariabili with False, the same call
        ''' OnNewNameLeave makes.
        ''' </summary>
        Private Sub OnNewNameChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim FromName As String = NewName.Text
            AggiornaListaVariabili(FromName, False)
        End Sub

#End Region

#Region " OnNewNameLeave "

        ''' <summary>
        ''' Repeats the same list refresh as OnNewNameChanged, using the text left in NewName when
        ''' focus moves away.
        ''' </summary>
        Private Sub OnNewNameLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim FromName As String = NewName.Text
            AggiornaListaVariabili(FromName, False)
        End Sub

#End Region
#Region " ListsTabControl_SelectedIndexChanged "

        Private Sub ListsTabControl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListsTabControl.SelectedIndexChanged
            ' Switching tabs while _isLoading is True does not refresh, so the list is not rebuilt
            ' halfway through loading.
            If _isLoading = False Then
                Dim TableName As String = NewName.Text
                AggiornaListaVariabili(TableName, False)
            End If
        End Sub

#End Region

#Region " OnTableCellEvent "

        ''' <summary>
        ''' CellEnter also fires when code sets CurrentCell, so the Enabled check lets the add,
        ''' delete and reload paths move the cursor without a refresh; those paths disable the grid
        ''' while they work.
        ''' </summary>
        Private Sub OnTableCellEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles CurrentTableGrid.CellEnter
            If CurrentTableGrid.Enabled Then
                AggiornaUIDaDatabase(False)
            End If
        End Sub

#End Region

#Region " OnTableRefreshRequested "

        ''' <summary>
        ''' Gives the same refresh on a plain click, so clicking the cell that is already current
        ''' still updates the detail area.
        ''' </summary>
        Private Sub OnTableRefreshRequested(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrentTableGrid.Click
            If CurrentTableGrid.Enabled Then
                AggiornaUIDaDatabase(False)
            End If
        End Sub

#End Region

#Region " ApplyCalibrationFilter "

        ''' <summary>
        ''' Handles the Aggiungi button: adds one row with empty or default values to the current
        ''' table, then puts the cursor on the grid's last row.
        ''' </summary>
        Private Sub ApplyCalibrationFilter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Aggiungi.Click
            Dim IsTableInAddresses As Boolean
            Dim IsTableInFlash As Boolean
            Dim ReturnValue As Integer
            Dim DeviceIndex As Integer

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' Hiding and disabling the grid keeps it from repainting during the insert and makes
            ' OnTableCellEvent skip its refresh.
            CurrentTableGrid.Enabled = False
            CurrentTableGrid.Visible = False

            DeviceIndex = AppState.ProjectContext.CurrentDeviceIndex

            ' Rows in these five calibration tables get True for both the address flag and the
            ' flash flag passed to AddTableRow; rows in every other table get False for both.
            Select Case AppState.ProjectContext.CurrentTable.TableName
                Case "CalibrationSharedAxes", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids", "CalibrationTypes"
                    'se la tabella in uso contiene indirizzi
                    IsTableInAddresses = True
                    IsTableInFlash = True
                Case Else
                    'non contiene indirizzi che dovranno essere aggiornati
                    IsTableInAddresses = False
                    IsTableInFlash = False
            End Select

            ' The index that AddTableRow returns is kept in CurrentRowIndex; every text field is
            ' empty and DeviceIndex comes from the project context.
            CurrentRowIndex = TableEditing.RowFactory.AddTableRow(AppState.ProjectContext.CurrentTable, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, 1, 1, String.Empty, String.Empty, DeviceIndex, 0, String.Empty, 0, 1, False, 0, True, String.Empty, IsTableInAddresses, IsTableInFlash, False, False)

            ' AcceptChanges commits the new row. The buffers then get one slot per table row; a
            ' table with no rows gives them an upper bound of -1, which makes them empty arrays.
            AppState.ProjectContext.CurrentTable.AcceptChanges()
            'ridimensiona gli array di buffer
            ReDim RowFlags(AppState.ProjectContext.CurrentTable.Rows.Count - 1)
            ReDim RowSelection(AppState.ProjectContext.CurrentTable.Rows.Count - 1)

            CurrentTableGrid.Visible = True
            CurrentTableGrid.Enabled = True
            CalneZa.FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(CurrentTableGrid)

            ' Recolours only after the buffers have been resized to the new row count.
            AggiornaColoriRighe()

            ' Selects the last grid row in the first visible scrolling column. The grid is enabled
            ' by now, so this can also raise CellEnter and its refresh.
            CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)

            System.Windows.Forms.Cursor.Current = Cursors.Default
            ModificaInterfacciaInBaseAPresenzaErrori(ReturnValue)

            'aggiorna User Interface per il nuovo valore corrente
            AggiornaUIDaDatabase(False)

            ' The row count has changed, so the name search group's visibility is recalculated.
            NameSearchGroupVisibility()

        End Sub

#End Region

#Region " DeleteSelectedRows "

        ''' <summary>
        ''' Handles EliminaSelezionati: deletes the selected rows, after confirmation, except those
        ''' whose FactoryName is a fixed variable.
        ''' </summary>
        Private Sub DeleteSelectedRows(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EliminaSelezionati.Click
            Dim ReturnValue As Integer

            Dim selectedRowCount As Integer

            ' Holds the index of the current row, not a count, or 0 when there is no current cell;
            ' the cursor is put back at this index when the method finishes.
            selectedRowCount = If(CurrentTableGrid.CurrentCell Is Nothing, 0, CurrentTableGrid.CurrentCell.RowIndex)
            ' With nothing selected, message 14 is shown and the method goes straight to the
            ' closing refresh steps.
            If CurrentTableGrid.SelectedRows.Count = 0 Then
                UserMessages.MessageHelper.ShowMessage(Languages.LanguageCatalog.MessageTexts, Languages.LanguageCatalog.MessageTitles, AppState.ProjectContext.LanguageId, MsgBoxStyle.OkOnly, 14, New String() {""})
            Else
                Dim WrongRowsName As New List(Of String)
                Dim RightRowsToDelete As New List(Of DataGridViewRow)


                'prepara la lista delle variabili da eliminare e da non eliminare
                Dim VarsList As String = ""
                ' Splits the selection by IsFixedVariable. Names of fixed rows are collected for a
                ' warning, and all other rows are queued for deletion.
                For Each x As DataGridViewRow In CurrentTableGrid.SelectedRows
                    Dim FactoryName As String

                    FactoryName = CStr(x.Cells("FactoryName").Value)

                    If EditorHelpers.ArraySettings.IsFixedVariable(FactoryName) = False Then
                        RightRowsToDelete.Add(x)
                        VarsList &= vbCrLf & FactoryName
                    Else
                        WrongRowsName.Add(FactoryName)
                    End If
                Next
                VarsList &= vbCrLf


                ' Message 94 lists the protected names, for example rows "A" and "B" give "A, B";
                ' the remaining rows are still offered for deletion.
                If WrongRowsName.Count > 0 Then
                    Dim MessageArgs(0) As String

                    ReDim MessageArgs(0)
                    MessageArgs(0) = String.Join(", ", WrongRowsName.ToArray)
                    UserMessages.MessageHelper.ShowMessage(Languages.LanguageCatalog.MessageTexts, Languages.LanguageCatalog.MessageTitles, AppState.ProjectContext.LanguageId, MsgBoxStyle.OkOnly, 94, MessageArgs)
                End If

                ' When every selected row is fixed, message 95 is shown and the method exits,
                ' skipping the closing steps that reposition the cursor and refresh the UI.
                If RightRowsToDelete.Count = 0 Then
                    UserMessages.MessageHelper.ShowMessage(Languages.LanguageCatalog.MessageTexts, Languages.LanguageCatalog.MessageTitles, AppState.ProjectContext.LanguageId, MsgBoxStyle.OkOnly, 95, New String(-1) {})
                    Exit Sub
                End If

                'elimina le variabili che non sono fisse
                Dim MessageArgs1(0) As String

                ' The count is stored in the String argument, so 3 rows give "3". The No button is
                ' the default; any answer other than Yes leaves the table unchanged, but the
                ' closing steps still run.
                MessageArgs1(0) = RightRowsToDelete.Count
                If UserMessages.MessageHelper.ShowMessage(Languages.LanguageCatalog.MessageTexts, Languages.LanguageCatalog.MessageTitles, AppState.ProjectContext.LanguageId, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 3, MessageArgs1) = MsgBoxResult.Yes Then

                    UserMessages.MessageHelper.WriteDebugLog("eliminazione - inizio", True)
                    Me.Refresh()
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    CurrentTableGrid.Enabled = False
                    CurrentTableGrid.Visible = False

                    ' The progress bar counts one step per row to delete; it only advances in the
                    ' TabAdr branch.
                    UpdateProgressBar.Maximum = RightRowsToDelete.Count
                    UpdateProgressBar.Value = 0
                    UpdateProgressBar.Visible = True
                    Me.Refresh()


                    ' Tables with a TabAdr column need their index column renumbered after
                    ' deletion; the other branch deletes the rows without renumbering.
                    If AppState.ProjectContext.CurrentTable.Columns.Contains("TabAdr") = True Then
                        Dim i1, i2, i3 As Integer

                        i2 = -1
                        UserMessages.MessageHelper.WriteDebugLog("eliminazione - inizio eliminazione righe", False)
                        ' The grid rows are bound through the table's view, and the view's
                        ' contents shift as rows are deleted. The DataRow behind every queued grid
                        ' row is therefore captured before the first Delete.
                        Dim DataRowsToDelete As DataRow() = New DataRow(RightRowsToDelete.Count - 1) {}
                        Dim ArrayIndex As Integer = -1
                        For Each drRowAc As DataGridViewRow In RightRowsToDelete
                            ArrayIndex += 1
                            DataRowsToDelete(ArrayIndex) = CType(drRowAc.DataBoundItem, DataRowView).Row
                        Next
                        UserMessages.MessageHelper.WriteDebugLog("eliminazione - fine lista righe", False)
                        For i1 = 0 To UBound(DataRowsToDelete)
                            ' Delete only marks rows that already existed; the AcceptChanges below
                            ' removes them from the table.
                            DataRowsToDelete(i1).Delete()

                            ' The loop runs on the UI thread, so Refresh is needed to repaint the
                            ' bar after each row.
                            Me.UpdateProgressBar.Value = i1 + 1
                            Me.UpdateProgressBar.Refresh()
                        Next
                        UserMessages.MessageHelper.WriteDebugLog("eliminazione - fine eliminazione righe", False)
                        AppState.ProjectContext.CurrentTable.AcceptChanges()
                        UserMessages.MessageHelper.WriteDebugLog("eliminazione - acceptchanges finito", False)
                        'rinumera i tabadr dopo la cancellazione
                        For i3 = 0 To AppState.ProjectContext.CurrentTable.Rows.Count - 1
                            If CInt(AppState.ProjectContext.CurrentTable.Rows(i3).Item("TabAdr")) <> i3 Then
                                AppState.ProjectContext.CurrentTable.Rows(i3).Item("TabAdr") = i3
                            End If
                        Next
                        UserMessages.MessageHelper.WriteDebugLog("eliminazione - rinumerazione tabadr terminata", False)

                        'rivaluta i contatori dei byte nella flash
                        EditorHelpers.ArraySettings.RecalculateFlashByteCounters(True)


                    Else

                        ' Same capture-then-delete sequence as above, without progress updates or
                        ' TabAdr renumbering.
                        UserMessages.MessageHelper.WriteDebugLog("eliminazione - inizio eliminazione righe", False)
                        Dim DataRowsToDelete As DataRow() = New DataRow(RightRowsToDelete.Count - 1) {}
                        Dim ArrayIndex As Integer = -1
                        For Each drRowAc As DataGridViewRow In RightRowsToDelete
                            ArrayIndex += 1
                            DataRowsToDelete(ArrayIndex) = CType(drRowAc.DataBoundItem, DataRowView).Row
                        Next
                        UserMessages.MessageHelper.WriteDebugLog("eliminazione - fine lista righe", False)
                        For i1 As Integer = 0 To UBound(DataRowsToDelete)
                            DataRowsToDelete(i1).Delete()
                        Next
                        UserMessages.MessageHelper.WriteDebugLog("eliminazione - fine eliminazione righe", False)
                        AppState.ProjectContext.CurrentTable.AcceptChanges()

                        'rivaluta i contatori dei byte nella flash
                        EditorHelpers.ArraySettings.RecalculateFlashByteCounters(True)

                    End If

                    ' Logs the table and grid row counts one after the other so any mismatch after
                    ' deletion shows in the debug log.
                    UserMessages.MessageHelper.WriteDebugLog("eliminazione - righe dtb  " & Str(AppState.ProjectContext.CurrentTable.Rows.Count), False)
                    UserMessages.MessageHelper.WriteDebugLog("eliminazione - righe grid " & Str(CurrentTableGrid.Rows.Count), False)
                    ' The buffers shrink to the new row count before the rows are recoloured.
                    ReDim RowFlags(AppState.ProjectContext.CurrentTable.Rows.Count - 1)
                    ReDim RowSelection(AppState.ProjectContext.CurrentTable.Rows.Count - 1)


                    UpdateProgressBar.Visible = False

                    CurrentTableGrid.Enabled = True
                    CurrentTableGrid.Visible = True
                    CalneZa.FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(CurrentTableGrid)
                    AggiornaColoriRighe()


                    System.Windows.Forms.Cursor.Current = Cursors.Default

                End If
            End If

            ' Runs after a completed deletion, a declined confirmation, or an empty selection, but
            ' not after the all-fixed exit above.
            UserMessages.MessageHelper.WriteDebugLog("eliminazione - fine modifica", False)
            CurrentTableGrid.Refresh()
            ModificaInterfacciaInBaseAPresenzaErrori(ReturnValue)
            'riposiziona il cursore sulla precedente riga corrente
            If selectedRowCount < CurrentTableGrid.Rows.Count Then
                ' The previous index now points to the row after the deleted ones, when one
                ' exists. Otherwise the last row is selected, for example index 7 with 5 rows left
                ' selects index 4. An empty grid gets no current cell.
                CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(selectedRowCount).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
            Else
                If CurrentTableGrid.Rows.Count > 0 Then
                    CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
                End If
            End If


            'aggiorna User Interface per il nuovo valore corrente
            AggiornaUIDaDatabase(False)

            NameSearchGroupVisibility()
            UserMessages.MessageHelper.WriteDebugLog("eliminazione - fine operazioni conclusive", False)

        End Sub

#End Region

#Region " Reload_ELFCheck_Table "


        ''' <summary>
        ''' Rebinds the grid to the current table's default view, applying the calibration type
        ''' filter, and rebuilds every grid column from the columns the table actually has.
        ''' </summary>
        Public Sub Reload_ELFCheck_Table()
            Dim OldCursor As System.Windows.Forms.Cursor
            Dim CalibrationTypeTable As String
            Dim calTypeFilterTable As DataRow()
            Dim CalTypeRowFilter As DataRow
            Dim VarStartAddress As String
            Dim SBndSource As BindingSource
            Dim col As Integer

            OldCursor = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            SBndSource = New System.Windows.Forms.BindingSource

            ' Start 0 and end Long.MaxValue mean no address limit; they stay that way unless a
            ' single matching calibration type supplies an address range.
            AppState.ProjectContext.CalibrationStartAddress = 0
            AppState.ProjectContext.CalibrationEndAddress = Long.MaxValue
            ' An empty filter leaves the view's RowFilter as it was. The CalibrationTypes table is
            ' filtered on its own ID, and every other table on CalibrationTypeID, with the value
            ' placed between single quotes.
            If AppState.ProjectContext.CalibrationTypeFilter <> "" Then
                If AppState.ProjectContext.CurrentTable.TableName = "CalibrationTypes" Then
                    AppState.ProjectContext.CurrentTable.DefaultView.RowFilter = "ID='" & AppState.ProjectContext.CalibrationTypeFilter & "'"
                Else
                    AppState.ProjectContext.CurrentTable.DefaultView.RowFilter = "CalibrationTypeID='" & AppState.ProjectContext.CalibrationTypeFilter & "'"
                    CalibrationTypeTable = "CalibrationTypes"
                    ' Bounds are set only when exactly one CalibrationTypes row has this ID; zero
                    ' or several matches leave the range open.
                    calTypeFilterTable = CalibrationData.CalibrationStore.Database.Tables(CalibrationTypeTable).Select("ID = '" & AppState.ProjectContext.CalibrationTypeFilter & "'")
                    If calTypeFilterTable.Length = 1 Then
                        CalTypeRowFilter = calTypeFilterTable(0)
                        Try
                            VarStartAddress = CStr(CalTypeRowFilter.Item("Address"))
                            ' Address is converted with ValTollerante_EsaDecSeparatori; if the
                            ' conversion throws, the outer Catch resets the start to 0 and the end
                            ' stays Long.MaxValue.
                            AppState.ProjectContext.CalibrationStartAddress = CLng(CalneZa.StringModule.ValTollerante_EsaDecSeparatori(VarStartAddress, False))
                            Try
                                ' The end is start plus size minus 1; start 32768 with size 256
                                ' gives 33023. A size of 0 gives start - 1, which is below start
                                ' and is replaced by Long.MaxValue.
                                AppState.ProjectContext.CalibrationEndAddress = AppState.ProjectContext.CalibrationStartAddress + CLng(CalneZa.StringModule.ValTollerante_EsaDecSeparatori(CStr(CalTypeRowFilter.Item("Size")), False)) - 1
                                If AppState.ProjectContext.CalibrationEndAddress < AppState.ProjectContext.CalibrationStartAddress Then
                                    AppState.ProjectContext.CalibrationEndAddress = Long.MaxValue
                                End If
                            Catch
                                ' A Size value that cannot be converted keeps the start address
                                ' but leaves the end of the range open.
                                AppState.ProjectContext.CalibrationEndAddress = Long.MaxValue
                            End Try
                        Catch
                            AppState.ProjectContext.CalibrationStartAddress = 0
                        End Try
                    End If
                End If
            End If

            ' Binding to DefaultView means the RowFilter set above applies to both the navigator
            ' and the grid.
            SBndSource.DataSource = AppState.ProjectContext.CurrentTable.DefaultView

            MyObjectsNavigator.BindingSource = SBndSource
            MyObjectsNavigator.Refresh()

            'ridimensiona gli array di buffer
            ReDim RowFlags(AppState.ProjectContext.CurrentTable.Rows.Count - 1)
            ' The buffers match the table's full row count, not just the filtered view's count.
            ReDim RowSelection(AppState.ProjectContext.CurrentTable.Rows.Count - 1)


            AggiornaColoriRighe()

            With CurrentTableGrid
                ' Disabled during the rebuild so cell events raised by rebinding do not trigger
                ' AggiornaUIDaDatabase.
                .Enabled = False

                ' With AutoGenerateColumns off, only the columns added below appear, and Clear
                ' removes the previous set first.
                .AutoGenerateColumns = False

                .DataSource = SBndSource

                .Columns.Clear()
                ' col is the next DisplayIndex. Columns added without one (OffsetByte,
                ' NByteSingleValue, VarNameL, ASAPName and non-current DescL) do not advance it,
                ' while hidden TabAdr, IsArray and ELFVarType still take a slot.
                col = 0
                If EditorHelpers.ArraySettings.ShowTabAdrColumn = True Then
                    ' DeleteSelectedRows renumbers TabAdr through the table, not this grid column.
                    .Columns.Add("TabAdr", "index")
                    .Columns(.Columns.Count - 1).DataPropertyName = "TabAdr"
                    .Columns(.Columns.Count - 1).ReadOnly = True
                    .Columns(.Columns.Count - 1).Visible = False
                    .Columns(.Columns.Count - 1).DisplayIndex = col
                    col += 1
                End If

                ' FactoryName is always added, and DeleteSelectedRows reads each selected row's
                ' cell by this column name.
                .Columns.Add("FactoryName", SettingsRoot.AppContext.GetString("frmELFSymbolsCheck", "CO_FACTORYNAME", Nothing))
                .Columns(.Columns.Count - 1).DataPropertyName = "FactoryName"
                .Columns(.Columns.Count - 1).ReadOnly = True
                .Columns(.Columns.Count - 1).DisplayIndex = col
                col += 1

                ' Each optional column is added only when the table has a column of the same name,
                ' so one grid layout serves every table.
                If AppState.ProjectContext.CurrentTable.Columns.Contains("Address") = True Then
                    .Columns.Add("Address", SettingsRoot.AppContext.GetString("frmELFSymbolsCheck", "CO_ADDRESS", Nothing))
                    .Columns(.Columns.Count - 1).DataPropertyName = "Address"
                    .Columns(.Columns.Count - 1).ReadOnly = True
                    .Columns(.Columns.Count - 1).Visible = True
                    .Columns(.Columns.Count - 1).DisplayIndex = col
                    col += 1
                End If
                If AppState.ProjectContext.CurrentTable.Columns.Contains("NByte") = True Then
                    .Columns.Add("NByte", SettingsRoot.AppContext.GetString("frmELFSymbolsCheck", "CO_NBYTE", Nothing))
                    .Columns(.Columns.Count - 1).DataPropertyName = "NByte"
                    .Columns(.Columns.Count - 1).ReadOnly = True
                    .Columns(.Columns.Count - 1).Visible = True
                    .Columns(.Columns.Count - 1).DisplayIndex = col
                    col += 1
                End If
                If AppState.ProjectContext.CurrentTable.Columns.Contains("OffsetByte") = True Then
                    .Columns.Add("OffsetByte", SettingsRoot.AppContext.GetString("frmELFSymbolsCheck", "CO_OFFSETBYTE", Nothing))
                    .Columns(.Columns.Count - 1).DataPropertyName = "OffsetByte"
                    .Columns(.Columns.Count - 1).ReadOnly = True
                    .Columns(.Columns.Count - 1).Visible = False
                End If
                If AppState.ProjectContext.CurrentTable.Columns.Contains("NByteSingleValue") = True Then
                    .Columns.Add("NByteSingleValue", SettingsRoot.AppContext.GetString("frmELFSymbolsCheck", "CO_NBYTESINGLEVALUE", Nothing))
                    .Columns(.Columns.Count - 1).DataPropertyName = "NByteSingleValue"
                    .Columns(.Columns.Count - 1).ReadOnly = True
                    .Columns(.Columns.Count - 1).Visible = False
                End If
                If AppState.ProjectContext.CurrentTable.Columns.Contains("Signed") = True Then
                    .Columns.Add("Signed", SettingsRoot.AppContext.GetString("frmELFSymbolsCheck", "CO_SIGNED", Nothing))
                    .Columns(.Columns.Count - 1).DataPropertyName = "Signed"
                    .Columns(.Columns.Count - 1).ReadOnly = True
                    .Columns(.Columns.Count - 1).Visible = True
                    .Columns(.Columns.Count - 1).DisplayIndex = col
                    col += 1
                End If
                ' Runs from 0 to MaxLanguageIndex inclusive. Only the DescL column of the current
                ' language is visible and gets a display slot; for example, with current index 1,
                ' DescL0 and DescL2 are added but hidden.
                For i As Integer = 0 To SettingsRoot.AppContext.MaxLanguageIndex
                    Dim sColumnName As String

                    sColumnName = "VarNameL" & Trim(Str(i))
                    If AppState.ProjectContext.CurrentTable.Columns.Contains(sColumnName) = True Then
                        .Columns.Add(sColumnName, sColumnName)
                        .Columns(.Columns.Count - 1).DataPropertyName = sColumnName
                        .Columns(.Columns.Count - 1).ReadOnly = True
                        .Columns(.Columns.Count - 1).Visible = False
                    End If

                    sColumnName = "DescL" & Trim(Str(i))
                    If AppState.ProjectContext.CurrentTable.Columns.Contains(sColumnName) = True Then
                        .Columns.Add(sColumnName, sColumnName)
                        .Columns(.Columns.Count - 1).DataPropertyName = sColumnName
                        .Columns(.Columns.Count - 1).ReadOnly = True
                        .Columns(.Columns.Count - 1).HeaderText = SettingsRoot.AppContext.GetString("frmELFSymbolsCheck", "CO_DESCRIPTION", Nothing)
                        ' The header comes from CO_DESCRIPTION for every language, so only the
                        ' visible column's text matters.
                        .Columns(.Columns.Count - 1).Visible = (i = AppState.ProjectContext.CurrentLanguageIndex)
                        If i = AppState.ProjectContext.CurrentLanguageIndex Then
                            .Columns(.Columns.Count - 1).DisplayIndex = col
                            col += 1
                        End If
                    End If

                    sColumnName = "ASAPName"

                    If AppState.ProjectContext.CurrentTable.Columns.Contains(sColumnName) = True Then
                        .Columns.Add(sColumnName, sColumnName)
                        .Columns(.Columns.Count - 1).DataPropertyName = sColumnName
                        .Columns(.Columns.Count - 1).ReadOnly = True
                        .Columns(.Columns.Count - 1).Visible = False
                    End If

                Next

                ' UseMaxSize is shown and placed after the description column whenever the table
                ' has it.
                If AppState.ProjectContext.CurrentTable.Columns.Contains("UseMaxSize") = True Then
                    .Columns.Add("UseMaxSize", SettingsRoot.AppContext.GetString("frmELFSymbolsCheck", "CO_USEMAXSIZE", Nothing))
                    .Columns(.Columns.Count - 1).DataPropertyName = "UseMaxSize"
                    .Columns(.Columns.Count - 1).ReadOnly = True
                    .Columns(.Columns.Count - 1).Visible = True
                    .Columns(.Columns.Count - 1).DisplayIndex = col
                    col += 1
                End If

                If AppState.ProjectContext.CurrentTable.Columns.Contains("IsArray") = True Then
                    ' IsArray and ELFVarType are bound with empty headers but stay hidden, so
                    ' their values are on each grid row without being displayed.
                    .Columns.Add("IsArray", "")
                    .Columns(.Columns.Count - 1).DataPropertyName = "IsArray"
                    .Columns(.Columns.Count - 1).ReadOnly = True
                    .Columns(.Columns.Count - 1).Visible = False
                    .Columns(.Columns.Count - 1).DisplayIndex = col
                    col += 1
                End If
                If AppState.ProjectContext.CurrentTable.Columns.Contains("ELFVarType") = True Then
                    .Columns.Add("ELFVarType", "")
                    .Columns(.Columns.Count - 1).DataPropertyName = "ELFVarType"
                    .Columns(.Columns.Count - 1).ReadOnly = True
                    .Columns(.Columns.Count - 1).Visible = False
                    .Columns(.Columns.Count - 1).DisplayIndex = col
                    col += 1
                End If

                .Refresh()

                ' Re-enabling the grid lets the cell handlers refresh the UI again.
                .Enabled = True

            End With

            'nascondi colonne che sono nella lista ValidationList (sono le colonne visibili per il form di validazione)
            EditorHelpers.ArraySettings.HideListedColumns("ValidationList", CurrentTableGrid)

            ' Recolours again now that the columns exist, then restores the cursor saved at entry
            ' instead of forcing the default one.
            AggiornaColoriRighe()
            System.Windows.Forms.Cursor.Current = OldCursor


        End Sub

#End Region


    End Class

End Namespace
