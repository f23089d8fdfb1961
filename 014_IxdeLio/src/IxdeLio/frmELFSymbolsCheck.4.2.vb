' Edits the rows of the current project table by binding each row to an ELF variable picked from
' search lists, while showing how many rows are in error. Form load builds the list tabs, the
' error bar and the starting cell. Typing in NewName refreshes the variable lists and the
' array-size controls. The Update button copies the single matched variable's type and address
' into SessionHelpers.ArraySettings, writes the edited row and recomputes row colours and the
' error bar. Closing saves the grid filter, then commits pending table changes to the database and
' disposes the form.
Imports TALDARIO
Imports CalneZa
Imports DorroLio
Imports ECTSCLibrary2

Imports DevComponents.DotNetBar
Namespace IxdeLio
Partial Public Class frmELFSymbolsCheck
    Inherits Form

#Region "Structures"


#End Region

#Region "Variabili"
#End Region

#Region "VariabiliGetter"

#End Region

#Region "VariabiliFunzioniAPuntatore"

#End Region
#Region "VariabiliGetterFunzioniAPuntatore"

#End Region

#Region "EventiControlli"

    ''' <summary>
    ''' Runs after FormClosing has saved the search filter. Pending changes are committed only when
    ''' GetChanges returns at least one row, so closing without edits skips the database update.
    ''' </summary>
    Private Sub HandleFormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs)
        CurrentTableGrid.Enabled = False
        Dim TheChanges As DataTable
        TheChanges = EditorSession.ProjectContext.CurrentTable.GetChanges()
        If TheChanges IsNot Nothing Then
            If TheChanges.Rows.Count > 0 Then
                Dim MyRow As DataRow
                Dim i As Integer
                For Each MyRow In TheChanges.Rows
                    For i = 0 To TheChanges.Columns.Count - 1
                        If Not MyRow(i, DataRowVersion.Current).Equals(MyRow(i, DataRowVersion.Original)) Then
                        End If
                    Next
                Next
                ' AcceptChanges comes before AggiornaDatabase(True), so the table has no pending
                ' edits by the time the database update runs.
                EditorSession.ProjectContext.CurrentTable.AcceptChanges()
                SessionHelpers.ArraySettings.AggiornaDatabase(True)
            End If
        End If
        ' Clears any row filter left on the CalibrationTypes view, so other users of that table
        ' see every row again.
        If EditorSession.ProjectContext.CurrentTable.TableName = "CalibrationTypes" Then EditorSession.ProjectContext.CurrentTable.DefaultView.RowFilter = ""
        ' The form disposes itself here, so an instance is shown once and its event handlers are
        ' not added twice.
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Stores the grid's search filter under the key "ValidationList" while the grid still exists.
    ''' </summary>
    Private Sub HandleFormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs)
        SessionHelpers.ArraySettings.SalvaFiltroRicerca("ValidationList", CurrentTableGrid)
    End Sub
    ''' <summary>
    ''' Only Escape acts; it closes the form, which runs FormClosing and then FormClosed. All other
    ''' keys pass through.
    ''' </summary>
    Private Sub HandleEscapeKey(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        Dim KeyCode As Int16
        Dim Shift As Int16
        KeyCode = CShort(e.KeyCode)
        Shift = CShort(e.KeyData \ &H10000)
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                Me.Close()
        End Select
    End Sub
    ''' <summary>
    ''' _isLoading stays True for the whole load, and the grid is enabled only at the end.
    ''' </summary>
    Private Sub HandleFormLoad(sender As Object, e As System.EventArgs)
        _isLoading = True
        FormTracker.FormPosition.SetFormXY(Me, Name)
        Dim FamilyListFileName As String
        ReDim ErrorRowIndices(0)
        SessionHelpers.ArraySettings.ImpostaStile(Me)
        FamilyListFileName = Name


        ' The array-portion scrollbar is used only for tables that have a "TabAdr" column.
        SessionHelpers.ArraySettings.UseArrayPortionScrollBar = EditorSession.ProjectContext.CurrentTable.Columns.Contains("TabAdr")
        Select Case EditorSession.ProjectContext.CurrentTable.TableName
            ' These four table names mark a calibration table; every other table clears the flag.
            Case "CalibrationSharedAxes", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids"
                _isCalibrationTable = True
            Case Else
                _isCalibrationTable = False
        End Select
        Reload_ELFCheck_Table()
        Dim ErrorBase0 As Int32
        ' ErrorBase0 is filled through the ByRef argument only when modifications are active.
        ' Otherwise it stays 0 and the first row gets the cursor.
        If EditorSession.ProjectContext.ModIsActive Then
            PanelModifiche.Visible = True
            ModificaInterfacciaInBaseAPresenzaErrori(ErrorBase0)
        Else
            PanelModifiche.Visible = False
        End If
        If CurrentTableGrid.Rows.Count > 0 Then
            If EditorSession.ProjectContext.AlignLast Then
                CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
            Else
                ' A non-negative index selects that row. A negative one falls back to the last
                ' row.
                If ErrorBase0 >= 0 Then
                    CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(ErrorBase0).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
                Else
                    CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedCell.ColumnIndex)
                End If
            End If
        End If
        Dim Col As DataGridViewColumn
        ' No column can be sorted, so clicking a header never reorders the grid rows.
        For Each Col In CurrentTableGrid.Columns
            Col.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        ' Indexing pages 0 and 1 needs both designer tab pages to exist. All pages are then
        ' removed and rebuilt below according to the search mode.
        ListsTabControl.TabPages(0).Controls.Clear()
        ListsTabControl.TabPages(1).Controls.Clear()
        ListsTabControl.TabPages.Clear()
        AddHandler PrimaryElfVariables.ConfermaMaxresult, AddressOf ConfermaMaxresult
        AddHandler FlatVariablesList.ConfermaMaxresult, AddressOf ConfermaMaxresult
        If SearchModePrefix.Checked Then
            ' TabPages.Add(key, text) sets the page Name to the key, and HandleTabSelected checks
            ' for the name "Strutturata".
            ListsTabControl.TabPages.Add("Strutturata", ResourceLocalizer.AppContext.GetML("frmELFSymbolsCheck", "TAB0", Nothing))
            ListsTabControl.TabPages.Add("Completa", ResourceLocalizer.AppContext.GetML("frmELFSymbolsCheck", "TAB1", Nothing))
            ListsTabControl.TabPages(0).Controls.Add(PrimaryElfVariables)
            PrimaryElfVariables.Dock = DockStyle.Fill
            ListsTabControl.TabPages(1).Controls.Add(FlatVariablesList)
            FlatVariablesList.Dock = DockStyle.Fill

            ' In prefix mode both lists are shown, and the NewName tooltip explains prefix search.
            ' Otherwise only the flat list is shown, with the regular-expression tooltip.
            GetToolTip().SetToolTip(NewName, ResourceLocalizer.AppContext.GetML("ToolTip", "PREFIX", Nothing))
        Else
            ListsTabControl.TabPages.Add("Completa", ResourceLocalizer.AppContext.GetML("frmELFSymbolsCheck", "TAB1", Nothing))
            ListsTabControl.TabPages(0).Controls.Add(FlatVariablesList)
            FlatVariablesList.Dock = DockStyle.Fill


            GetToolTip().SetToolTip(NewName, ResourceLocalizer.AppContext.GetML("ToolTip", "REGULAREXPRESSION", Nothing))
        End If
        AggiornaUIDaDatabase(False)

        RealTimeSearch.Checked = EditorSession.ProjectContext.RealTimeSearch
        NameSearchGroupVisibility()

        CurrentTableGrid.Enabled = True
        _isLoading = False
    End Sub
    ''' <summary>
    ''' ErrorCount returns the number of rows in error and passes the first error index back through
    ''' PrimoErroreBase0 to the caller. With 3 errors and a bar value of 5, the range becomes 1..3
    ''' and the value is clamped to 3. With no errors, the bar and the delete-errors button are
    ''' zeroed and disabled.
    ''' </summary>
    Public Sub ModificaInterfacciaInBaseAPresenzaErrori(ByRef PrimoErroreBase0 As Int32)

        Dim NumeroErrori As Int32 = ErrorCount(PrimoErroreBase0)
        If NumeroErrori > 0 Then
            BarErrori.Minimum = 1
            BarErrori.Maximum = NumeroErrori
            If BarErrori.Value > BarErrori.Maximum Then
                BarErrori.Value = BarErrori.Maximum
            End If
            BarErrori.Enabled = True
            EliminaErrori.Enabled = True
        Else
            BarErrori.Minimum = 0
            BarErrori.Maximum = 0
            BarErrori.Value = 0
            BarErrori.Enabled = False
            EliminaErrori.Enabled = False
        End If
        ' Delete-selected is enabled only while at least one grid row is selected.
        EliminaSelezionati.Enabled = CurrentTableGrid.SelectedRows.Count > 0
        ChiarisciMessaggiSuErrori()
    End Sub
    ''' <summary>
    ''' Enter always runs the search, even when real-time search is off. FDiff is True when there is
    ''' no current row or the text differs from the row's FactoryName.
    ''' </summary>
    Private Sub HandleNameKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles NewName.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter '  	The ENTER key. 
                Dim RVal As String
                RVal = NewName.Text
                Dim FDiff As Boolean = True
                If MyObjectsNavigator.BindingSource.Current IsNot Nothing Then
                    Dim TheRow As DataRow
                    TheRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
                    FDiff = NewName.Text <> CStr(TheRow("FactoryName"))
                Else
                    FDiff = True
                End If
                AggiornaListaVariabili(RVal, FDiff)
                CorreggiSizeArray()
        End Select
    End Sub
    ''' <summary>
    ''' Acts only when both UseMaxSize and ShowMaxSize are set. It moves the scrollbar to its
    ''' maximum and shows the resulting size. For example, a portion length of 16 and a maximum of 4
    ''' display "64", because Trim removes the leading space that Str adds.
    ''' </summary>
    Public Sub CorreggiSizeArray()
        If SessionHelpers.ArraySettings.UseMaxSize Then
            If SessionHelpers.ArraySettings.ShowMaxSize Then
                ArrayPortionScrollbar.Value = ArrayPortionScrollbar.Maximum
                SizeLab.Text = Trim(Str(SessionHelpers.ArraySettings.SingleArrayPortionLenght * ArrayPortionScrollbar.Value))
                SistemaAspettoArrayPortionScrollBarESize()
            End If
        End If
    End Sub
    Private Sub HandleNameChanged(sender As Object, e As System.EventArgs) Handles NewName.TextChanged
        Dim RVal As String
        ' Searches on every keystroke only while the box is enabled and real-time search is
        ' checked. Otherwise the list refresh waits for Enter.
        If NewName.Enabled Then
            If Me.RealTimeSearch.Checked Then
                RVal = NewName.Text
                Dim FDiff As Boolean = True
                If MyObjectsNavigator.BindingSource.Current IsNot Nothing Then
                    Dim TheRow As DataRow
                    TheRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
                    FDiff = NewName.Text <> CStr(TheRow("FactoryName"))
                Else
                    FDiff = True
                End If
                AggiornaListaVariabili(RVal, FDiff)
                CorreggiSizeArray()
            End If
        End If
        ' An exception in this block clears the name-changed flag and max-size setting, and the
        ' Update command check below still runs.
        Try
            If MyObjectsNavigator.BindingSource.Current IsNot Nothing Then
                Dim TheRow As DataRow
                TheRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
                ' Convert.ToString turns a DBNull FactoryName into an empty string, so such a row
                ' counts as changed whenever the box has text.
                _isNameChanged = NewName.Text <> Convert.ToString(TheRow("FactoryName"))
                ' A name ending in "]" after trimming, such as "Var[10]", turns on max-size
                ' handling for arrays.
                SessionHelpers.ArraySettings.UseMaxSize = NewName.Text.Trim.EndsWith("]")
                VerificavisibilityUseMaxSize()
                VerificaVisibilityArrayPortionScrollBar()
                VerificaAbilitazioneArrayPortionScrollBar()
            End If
        Catch
            _isNameChanged = False
            SessionHelpers.ArraySettings.UseMaxSize = False
        End Try
        VerificaAbilitazioneComandoAggiorna()
    End Sub
    ''' <summary>
    ''' Handles the Update button click. It needs exactly one matching row in the list of the
    ''' selected tab. With zero or several matches it exits before anything is written.
    ''' </summary>
    Private Sub HandleTabSelected(sender As Object, e As System.EventArgs) Handles UpdateDatabase.Click
        If ListsTabControl.SelectedTab.Name = "Strutturata" Then
            If PrimaryElfVariables.ListaElfa.Rows.Count = 1 Then
                SessionHelpers.ArraySettings.ELFVarType = CType(PrimaryElfVariables.ListaElfa.Rows(0).Cells("ELFVarType").Value, Byte)
                SessionHelpers.ArraySettings.ELFAddress = CType(PrimaryElfVariables.ListaElfa.Rows(0).Cells("Address").Value, String)
            Else
                Exit Sub
            End If
        Else
            If FlatVariablesList.ListaElfa.Rows.Count = 1 Then
                SessionHelpers.ArraySettings.ELFVarType = CType(FlatVariablesList.ListaElfa.Rows(0).Cells("ELFVarType").Value, Byte)
                SessionHelpers.ArraySettings.ELFAddress = CType(FlatVariablesList.ListaElfa.Rows(0).Cells("Address").Value, String)
                ' A match from the flat list turns max-size display off and shows a single portion
                ' length as the size.
                SessionHelpers.ArraySettings.ShowMaxSize = False
                SizeLab.Text = Trim(Str(SessionHelpers.ArraySettings.SingleArrayPortionLenght))
            Else
                Exit Sub
            End If
        End If

        ' ImpostaRigaInModifica comes before the row edits and ReimpostaRigaInModifica at the end.
        ' The write below needs a current row in the binding source.
        SessionHelpers.ArraySettings.ImpostaRigaInModifica(CurrentTableGrid)
        Dim CdRw As DataRow
        CdRw = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
        ' Each column is assigned only when its value differs from the control's value. The
        ' BreakPoint and EquiSpaced columns are touched only when the table has them.
        If CInt(CdRw("Type")) <> CInt(TYPES_LIST.SelectedValue) Then CdRw("Type") = CInt(TYPES_LIST.SelectedValue)

        If CdRw.Table.Columns.Contains("BreakPoint1_Count") Then
            If CInt(CdRw("BreakPoint1_Count")) <> BreakPoint1_Count.Value Then CdRw("BreakPoint1_Count") = BreakPoint1_Count.Value
        End If
        If CdRw.Table.Columns.Contains("BreakPoint2_Count") Then
            If CInt(CdRw("BreakPoint2_Count")) <> BreakPoint2_Count.Value Then CdRw("BreakPoint2_Count") = BreakPoint2_Count.Value
        End If
        If CdRw.Table.Columns.Contains("EquiSpaced") Then
            If CBool(CdRw("EquiSpaced")) <> EquiSpacedCheckBox.Checked Then CdRw("EquiSpaced") = CBool(EquiSpacedCheckBox.Checked)
        End If

        AggiornaDatabase(False)
        ' ReDim without Preserve reallocates both per-row arrays, cleared and sized to the current
        ' row count, before the rows are recoloured.
        ReDim RowFlags(EditorSession.ProjectContext.CurrentTable.Rows.Count - 1)
        ReDim RowSelection(EditorSession.ProjectContext.CurrentTable.Rows.Count - 1)
        AggiornaColoriRighe()
        Dim ErrorBase0 As Int32
        ModificaInterfacciaInBaseAPresenzaErrori(ErrorBase0)
        SessionHelpers.ArraySettings.ReimpostaRigaInModifica(CurrentTableGrid)
    End Sub

#End Region
End Class
End Namespace
