' This form shows the rows of CurrentTable in a grid and matches a name typed in NewName against
' symbol lists, then writes the chosen match and some field values back to the current row. Load
' sets up the form: it reloads the check table, picks a starting row, and builds the list tabs
' according to SearchModePrefix. Typing in NewName (on Enter, or live when RealTimeSearch is
' checked) refreshes the lists through AggiornaListaVariabili and CorreggiSizeArray.
' UpdateDatabase_Click copies the single remaining match into globale, saves the row and refreshes
' the row colours and error controls. Closing saves the search filter, accepts pending changes and
' disposes the form.
#Region "Imports"

Imports IxdeLio.ListaVariabiliElfe
Imports CalneZa

#End Region

Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

#Region "Variabili di istanza"
    ''' <summary>
    ''' Set in NewName_TextChanged: True when the typed text differs from the current row's
    ''' FactoryName.
    ''' </summary>
    Private NameChanged As Boolean
    ''' <summary>
    ''' True only while the Load handler runs.
    ''' </summary>
    Private IsLoading As Boolean
    ''' <summary>
    ''' True only for the four array-style table names tested in Load.
    ''' </summary>
    Private IsArrayTable As Boolean
    ''' <summary>
    ''' Redimensioned in UpdateDatabase_Click to one element per CurrentTable row before
    ''' AggiornaColoriRighe is called.
    ''' </summary>
    Private Pev01b5CtIb() As Byte
    Private Aug01BFeKqv() As Byte

#End Region

#Region "Metodi Event Handler"
    ' Exit immediato: non effettua il commit ma esegue due semplici verifiche per vedere se ci sono modifiche in corso e se ci sono 
    ' chiede se salvare
    ' Parte eseguito alla chiusura della form con la X
    Private Sub frmELFSymbolsCheck_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim ToCheck As DataTable
        ' The grid is disabled before pending changes are read and accepted, so it takes no input
        ' during that step.
        CurrentTableGrid.Enabled = False
        ' GetChanges returns Nothing when no row has changed, which the next test covers.
        ToCheck = CurrentTable.GetChanges
        If Not ToCheck Is Nothing Then
            If ToCheck.Rows.Count > 0 Then
                For Each CurrentRow As DataRow In ToCheck.Rows
                    ' Only modified rows are compared, since added and deleted rows have no usable
                    ' Current/Original pair.
                    If CurrentRow.RowState <> DataRowState.Modified Then Continue For
                    For i As Integer = 0 To ToCheck.Columns.Count - 1
                        ' 20090126
                        If CurrentRow(i, DataRowVersion.Current).Equals(CurrentRow(i, DataRowVersion.Original)) = False Then
                        End If
                    Next
                Next
                ' Eventuale Commit La modifica è persistente solo in transazione ma la chiusura è senza commit
                CurrentTable.AcceptChanges()
                ' Reached only when at least one changed row existed; after AcceptChanges the
                ' current values become the original ones, so a later GetChanges finds none.
                SetChangedflag(True)
            End If
        End If
        ' 20110221
        If CurrentTable.TableName = "CalibrationTypes" Then
            ' For CalibrationTypes only, the DefaultView filter is reset to empty so that later
            ' views of the table show all of its rows.
            CurrentTable.DefaultView.RowFilter = ""
        End If

        ' Runs after FormClosing, which has already saved the search filter while the grid still
        ' existed.
        MyBase.Dispose()
    End Sub
    Private Sub frmELFSymbolsCheck_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' 20080724
        SalvaFiltroRicerca("ValidationList", CurrentTableGrid)
    End Sub

    ' Parte eseguito alla pressione di un tasto
    Private Sub frmELFSymbolsCheck_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim tasto As Short
        Dim shift As Short

        tasto = e.KeyCode
        ' KeyData keeps the modifier flags above the low 16 bits, so integer division by 65536
        ' keeps only those. For example, Shift+A gives (65536+65)\65536 = 1, and Ctrl gives 2.
        shift = e.KeyData \ 65536
        ' Only Escape acts. Close raises FormClosing and then FormClosed, so the same
        ' save-and-accept path runs as for the X button.
        If tasto = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    ' Parte eseguito all'apertura della Form
    Private Sub frmELFSymbolsCheck_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim QualeMessaggio As Integer
        Dim OldObjectName As String

        ' 20130801
        IsLoading = True

        ' Setta il testo degli oggetti proprietà in base alla lingua del form
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, Me.Name, True)

        ' ErrorRecordIndexes goes back to a single element before the table is reloaded and errors
        ' are counted again.
        ReDim ErrorRecordIndexes(0)

        'Imposto le colonne da vedere
        CommonForms.FormHelpers.ImpostaStile(Me)

        OldObjectName = Me.Name

        ' Set before Reload_ELFCheck_Table so that the reload can take the TabAdr column into
        ' account.
        ShowTabAdrFieldInGrid = CurrentTable.Columns.Contains("TabAdr")
        Select Case CurrentTable.TableName
            Case "CalibrationSharedAxes", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids"
                IsArrayTable = True
            Case Else
                IsArrayTable = False
        End Select

        ' setta i nomi delle variabili e le modifiche EP
        Reload_ELFCheck_Table()

        ' Gestisce l'aspetto della form in base alla presenza o meno di modifiche
        ' 20090126
        If DbWorkingData.ElfSymbolsCheckState.ModIsActive Then
            ' QualeMessaggio is filled ByRef only in this branch. Otherwise it keeps its default
            ' of 0.
            PanelModifiche.Visible = True
            ModificaInterfacciaInBaseAPresenzaErrori(QualeMessaggio)
        Else
            ' Cancella eventuali titoli di aree
            PanelModifiche.Visible = False
        End If

        ' Seleziona la riga su cui cliccare
        If CurrentTableGrid.Rows.Count > 0 Then
            ' AlignLast takes precedence and always selects the last grid row.
            If DbWorkingData.ElfSymbolsCheckState.AlignLast Then
                ' Se parto da DoubleClick sul name devo far vedere il record dell'altra copia nella tabella
                CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
            Else
                ' With no active modifications QualeMessaggio is still 0, so row 0 is selected.
                ' When the error count gave back a negative index, the last row is chosen.
                If QualeMessaggio >= 0 Then
                    CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(QualeMessaggio).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
                Else
                    ' Se parto da DoubleClick sul valore devo far vedere le ultime righe
                    CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedCell.ColumnIndex)
                End If
            End If
        End If

        'gestisce la presenza / l'ordinamento delle colonne
        For Each I As DataGridViewColumn In CurrentTableGrid.Columns
            ' Header clicks never reorder the grid, so row positions stay as loaded.
            I.SortMode = DataGridViewColumnSortMode.NotSortable
        Next I

        ' Both list controls are detached from their pages before the pages are removed, so they
        ' can be placed on new pages below. At least two pages must exist here.
        Me.ListsTabControl.TabPages(0).Controls.Clear()
        Me.ListsTabControl.TabPages(1).Controls.Clear()
        Me.ListsTabControl.TabPages.Clear()

        ' Both lists report ConfermaMaxresult to the same handler, whichever tabs are built
        ' afterwards.
        AddHandler ListaStrutturatainVB6.ConfermaMaxresult, AddressOf ConfermaMaxresult
        AddHandler ListaComplessainVB6.ConfermaMaxresult, AddressOf ConfermaMaxresult
        ' In prefix mode "Strutturata" is page 0 and "Completa" is page 1. Otherwise "Completa"
        ' alone is page 0. These keys become the page Names that UpdateDatabase_Click tests.
        If SearchModePrefix.Checked Then
            ListsTabControl.TabPages.Add("Strutturata", GetLangItem("frmELFSymbolsCheck", "TAB0", Nothing))
            ListsTabControl.TabPages.Add("Completa", GetLangItem("frmELFSymbolsCheck", "TAB1", Nothing))

            ' Carica la lista nella prima form
            ListsTabControl.TabPages(0).Controls.Add(Me.ListaStrutturatainVB6)
            ListaStrutturatainVB6.Dock = DockStyle.Fill

            ' Carica la lista nella seconda form
            ListsTabControl.TabPages(1).Controls.Add(Me.ListaComplessainVB6)
            ListaComplessainVB6.Dock = DockStyle.Fill

            ' toolTip
            ToolTip1.SetToolTip(NewName, GetLangItem("ToolTip", "PREFIX", Nothing))
        Else
            ListsTabControl.TabPages.Add("Completa", GetLangItem("frmELFSymbolsCheck", "TAB1", Nothing))

            ListsTabControl.TabPages(0).Controls.Add(Me.ListaComplessainVB6)
            ListaComplessainVB6.Dock = DockStyle.Fill

            ' toolTip
            ToolTip1.SetToolTip(NewName, GetLangItem("ToolTip", "REGULAREXPRESSION", Nothing))
        End If
        ' Aggiorna l'interfaccia in base ai dati sul database
        AggiornaUIDaDatabase(False)

        ' The live-search checkbox starts from the stored RealTimeSearchEnabled setting.
        RealTimeSearch.Checked = RealTimeSearchEnabled

        ' 20081014
        NameSearchGroupVisibility()

        ' The grid takes input again only after every control has been set up.
        CurrentTableGrid.Enabled = True

        ' 20130801
        IsLoading = False
    End Sub

    ''' <summary>
    ''' ErrorCount returns the number of errors and sets PrimoErroreBase0 ByRef. The bar runs from 1
    ''' to that count, and its value is pulled down when the count shrinks (value 5 with 3 errors
    ''' becomes 3). With zero errors the range collapses to 0..0 and the error commands are
    ''' disabled.
    ''' </summary>
    Public Sub ModificaInterfacciaInBaseAPresenzaErrori(ByRef PrimoErroreBase0 As Integer)
        Dim KKK As Integer

        '' 20090109
        KKK = ErrorCount(PrimoErroreBase0)

        If KKK > 0 Then
            BarErrori.Minimum = 1
            BarErrori.Maximum = KKK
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

        ' 20081010
        EliminaSelezionati.Enabled = CurrentTableGrid.SelectedRows.Count > 0

        ChiarisciMessaggiSuErrori()
    End Sub

    ''' <summary>
    ''' Only Enter starts a search. Other keys return at once.
    ''' </summary>
    Private Sub NewName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles NewName.KeyDown
        Dim Key As Keys
        Dim StringaLista As String
        Dim IsNewName As Boolean
        Dim myDr As DataRow

        Key = e.KeyCode

        If Key <> Keys.Enter Then
            Exit Sub
        End If

        StringaLista = Me.NewName.Text

        IsNewName = True

        ' IsNewName stays True when no row is current. Otherwise it is True only when the text
        ' differs from the row's FactoryName.
        If Not MyObjectsNavigator.BindingSource.Current Is Nothing Then
            myDr = DirectCast(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
            IsNewName = Me.NewName.Text <> CType(myDr("FactoryName"), String)
        Else
            IsNewName = True
        End If

        AggiornaListaVariabili(StringaLista, IsNewName)

        CorreggiSizeArray()
    End Sub

    ''' <summary>
    ''' Does something only for an array name whose maximum size is requested. The scrollbar then
    ''' moves to its Maximum, and the size label follows it.
    ''' </summary>
    Public Sub CorreggiSizeArray()
        ' 20110825
        If globale.IsArray Then
            If globale.UseMaxSize Then
                ArrayPortionScrollbar.Value = ArrayPortionScrollbar.Maximum
                ' Str puts a leading space before a positive number and Trim$ removes it. The
                ' label shows globale.ELFVarSize times the scrollbar value, so 4 and 10 show "40".
                SizeLab.Text = Trim$(Str(globale.ELFVarSize * ArrayPortionScrollbar.Value))
                SistemaAspettoArrayPortionScrollBarESize()
            End If
        End If
    End Sub

    Private Sub NewName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewName.TextChanged
        Dim Tipo As DataRow
        Dim IsNewName As Boolean
        Dim stringaLista As String

        ' The live search runs only when NewName is enabled and RealTimeSearch is checked. The
        ' block after it runs on every change.
        If Me.NewName.Enabled Then
            If RealTimeSearch.Checked = True Then
                stringaLista = Me.NewName.Text


                IsNewName = True

                If Not MyObjectsNavigator.BindingSource.Current Is Nothing Then
                    Tipo = DirectCast(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
                    IsNewName = Me.NewName.Text <> CType(Tipo("FactoryName"), String)
                Else
                    IsNewName = True
                End If

                AggiornaListaVariabili(stringaLista, IsNewName)

                CorreggiSizeArray()
            End If
        End If

        ' An exception from reading the current row or from the visibility checks is caught and
        ' dropped, so typing goes on.
        Try
            If Not MyObjectsNavigator.BindingSource.Current Is Nothing Then
                Tipo = DirectCast(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
                NameChanged = Me.NewName.Text <> CType(Tipo("FactoryName"), String)
                ' The name counts as an array when it ends with "]" after trimming. For example,
                ' "abc[3] " gives True.
                globale.IsArray = NewName.Text.Trim.EndsWith("]")
                VerificavisibilityUseMaxSize()
                VerificaVisibilityArrayPortionScrollBar()
                VerificaAbilitazioneArrayPortionScrollBar()
            End If
        Catch ex As Exception

        End Try

        ' Runs in every case, so the update command always reflects the latest text.
        VerificaAbilitazioneComandoAggiorna()
    End Sub

    ''' <summary>
    ''' Works only when the list on the selected tab has exactly one row. Otherwise it returns
    ''' before anything is changed.
    ''' </summary>
    Private Sub UpdateDatabase_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateDatabase.Click
        Dim kk As Integer
        If ListsTabControl.SelectedTab.Name = "Strutturata" Then
            If Me.ListaStrutturatainVB6.ListaElfa.Rows.Count = 1 Then
                globale.ELFVarSignChar = CByte(ListaStrutturatainVB6.ListaElfa.Rows(0).Cells("ELFVarType").Value)
                globale.ELFVarAddress = CStr(ListaStrutturatainVB6.ListaElfa.Rows(0).Cells("Address").Value)
            Else
                Exit Sub
            End If
        Else
            If Me.ListaComplessainVB6.ListaElfa.Rows.Count = 1 Then
                globale.ELFVarSignChar = CByte(ListaComplessainVB6.ListaElfa.Rows(0).Cells("ELFVarType").Value)
                globale.ELFVarAddress = CStr(ListaComplessainVB6.ListaElfa.Rows(0).Cells("Address").Value)
                ' Riporta l'array portion al valore minimo, da qui in avanti va resettato in NewNameTextChanged
                globale.UseMaxSize = False
                ' Unlike CorreggiSizeArray, the label shows ELFVarSize alone, without the
                ' scrollbar multiplier.
                SizeLab.Text = Trim$(Str(globale.ELFVarSize))
            Else
                Exit Sub
            End If
        End If

        ' This is paired with ReimpostaRigaInModifica at the end. Both early exits happen before
        ' it, so the two calls always run together.
        CommonForms.FormHelpers.ImpostaRigaInModifica(CurrentTableGrid)

        ' Aggiorna nel database i cambiamenti che si sono verificati
        ' 20100412

        Dim myDr As DataRow = DirectCast(MyObjectsNavigator.BindingSource.Current, DataRowView).Row


        ' Each field is assigned only when it differs from the control, so an unchanged column is
        ' not written.
        If CInt(myDr("Type")) <> CInt(TYPES_LIST.SelectedValue) Then
            '20190730
            myDr("Type") = CInt(TYPES_LIST.SelectedValue)
        End If

        ' 20121102
        If myDr.Table.Columns.Contains("BreakPoint1_Count") Then
            If CInt(myDr("BreakPoint1_Count")) <> BreakPoint1_Count.Value Then
                myDr("BreakPoint1_Count") = BreakPoint1_Count.Value
            End If
        End If

        If myDr.Table.Columns.Contains("BreakPoint2_Count") Then
            If CInt(myDr("BreakPoint2_Count")) <> BreakPoint2_Count.Value Then
                myDr("BreakPoint2_Count") = BreakPoint2_Count.Value
            End If
        End If

        If myDr.Table.Columns.Contains("EquiSpaced") Then
            If CBool(myDr("EquiSpaced")) <> EquiSpacedCheckBox.Checked Then
                myDr("EquiSpaced") = EquiSpacedCheckBox.Checked
            End If
        End If

        AggiornaDatabase(False)

        ' With an empty table the bounds are 0 To -1, which gives empty arrays.
        ReDim Pev01b5CtIb(0 To CurrentTable.Rows.Count - 1)
        ReDim Aug01BFeKqv(0 To CurrentTable.Rows.Count - 1)
        AggiornaColoriRighe()

        ' kk takes the first error index, but it is not used afterwards.
        ModificaInterfacciaInBaseAPresenzaErrori(kk)

        CommonForms.FormHelpers.ReimpostaRigaInModifica(CurrentTableGrid)
    End Sub

#End Region

End Class
End Namespace
