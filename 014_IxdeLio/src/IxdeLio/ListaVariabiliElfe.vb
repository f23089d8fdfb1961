Namespace IxdeLio
''' <summary>
''' Grid of variables from the image with the current and maximum result counts. The chosen row is
''' written into CacheVariabili and ElfSymbolsForm.
''' </summary>
Public Class ListaVariabiliElfe
    ''' <summary>
    ''' è il valore del max result corrente
    ''' </summary>
    ''' <remarks></remarks>
    Dim _MaxResultCountCorrente As Integer
    ''' <summary>
    ''' evento che che segnala all'esterno la conferma dell'attuale valore di max result count in seguito ad una modifica effettuata dall'utente
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ConfermaMaxresult()

    Private Sub ListaVariabiliElfe_Load(sender As Object, e As EventArgs) Handles Me.Load
        'MultiLanguage
        MAXRESULTCOUNT_LABEL.Text = GetLangItem("frmELFSymbolsCheck", "MAXRESULTCOUNT", Nothing)
        RESULTCOUNT_LABEL.Text = GetLangItem("frmELFSymbolsCheck", "RESULTCOUNT", Nothing)
    End Sub

    Private Sub ListaElfa_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles ListaElfa.CellClick

    End Sub
    ''' <summary>
    ''' seleziona la variabile della riga corrente del datagrid 
    ''' Viene richiamato dal click sul grid e dalla doppia attivazione della riga (sia con il mouse che con invio)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SelezionaVariabileDellaRigaCorrente()
        Dim riga As Integer = 0
        Try
            ' CurrentCell is Nothing when the grid has no current cell, so the read fails and riga
            ' becomes -1. The method then leaves without touching the cache.
            riga = ListaElfa.CurrentCell.RowIndex
        Catch ex As Exception
            riga = -1
        End Try
        If riga < 0 Then
            Exit Sub
        End If
        ' Needs grid columns named NByte, ELFVarType, Address and FactoryName. CByte below throws,
        ' uncaught, outside 0..255.
        globale.ELFVarSize = CInt(ListaElfa.Rows(riga).Cells("NByte").Value)
        ElfSymbolsForm.AggiornaTipoInListaCode(globale.ELFVarSize, 0)
        globale.ELFVarSignChar = CByte(ListaElfa.Rows(riga).Cells("ELFVarType").Value)
        globale.ELFVarAddress = CStr(ListaElfa.Rows(riga).Cells("Address").Value)
        ElfSymbolsForm.NewName.Text = CStr(ListaElfa.Rows(riga).Cells("FactoryName").Value)
        Dim nuovaselezione As Boolean = True
        If Not ElfSymbolsForm.MyObjectsNavigator.BindingSource.Current Is Nothing Then
            Dim _riga1 As DataRow = CType(ElfSymbolsForm.MyObjectsNavigator.BindingSource.Current, DataRowView).Row
            ' Not a new selection only when the chosen name equals FactoryName of the navigator's
            ' current row.
            nuovaselezione = ElfSymbolsForm.NewName.Text <> CStr(_riga1.Item("FactoryName"))
        Else
            nuovaselezione = True
        End If

        ElfSymbolsForm.AggiornaListaVariabili(ElfSymbolsForm.NewName.Text, nuovaselezione)
        ElfSymbolsForm.CorreggiSizeArray()

    End Sub

    Private Sub MaxResultCount_KeyDown(sender As Object, e As KeyEventArgs) Handles MaxResultCount.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter followed by focus loss calls this twice. The second call finds the value
                ' unchanged and raises nothing.
                ConfermaMaxResultLocale()

        End Select
    End Sub

    Private Sub MaxResultCount_LostFocus(sender As Object, e As EventArgs) Handles MaxResultCount.LostFocus
        ConfermaMaxResultLocale()

    End Sub
    ''' <summary>
    ''' Conferma l'attuale valore di max result count in seguito ad una modifica effettuata dall'utente
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ConfermaMaxResultLocale()
        Try

            ' CInt throws on empty or non-numeric text and the catch drops it, so invalid input
            ' keeps the old value and raises nothing. The event fires only on a real change.
            If _MaxResultCountCorrente <> CInt(MaxResultCount.Text) Then
                _MaxResultCountCorrente = CInt(MaxResultCount.Text)
                'segnala all'esterno la variazione del max result count 
                RaiseEvent ConfermaMaxresult()
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub ListaElfa_Sorted(sender As Object, e As EventArgs) Handles ListaElfa.Sorted


    End Sub

    Private Sub ListaElfa_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles ListaElfa.CellContentClick

    End Sub

    Private Sub ListaElfa_MouseUp(sender As Object, e As MouseEventArgs) Handles ListaElfa.MouseUp

    End Sub

    Private Sub ListaElfa_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles ListaElfa.CellEnter

    End Sub

    Private Sub ButtonOk_Click(sender As Object, e As EventArgs) Handles ButtonOk.Click
        'attiva il comando select corrente 
        SelezionaVariabileDellaRigaCorrente()


    End Sub

    Private Sub ListaElfa_SelectionChanged(sender As Object, e As EventArgs) Handles ListaElfa.SelectionChanged
        ' OK is enabled only with exactly one selected row.
        ButtonOk.Enabled = ListaElfa.SelectedRows.Count = 1
    End Sub

    Private Sub ListaElfa_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles ListaElfa.CellDoubleClick
        SelezionaVariabileDellaRigaCorrente()
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _MaxResultCountCorrente = CInt(MaxResultCount.Text)

    End Sub

    ''' <summary>The ELF symbols' form the list is in.</summary>
    Private ReadOnly Property ElfSymbolsForm As FrmELFSymbolsCheck
        Get
            Return DirectCast(FindForm(), FrmELFSymbolsCheck)
        End Get
    End Property

    Private Sub ListaElfa_KeyDown(sender As Object, e As KeyEventArgs) Handles ListaElfa.KeyDown
        If e.KeyCode = Keys.Enter Then
            SelezionaVariabileDellaRigaCorrente()
            e.SuppressKeyPress = True
        End If
    End Sub
End Class
End Namespace
