''' <summary>
''' Example host of the device-database panes: a GallaDorArray on this form with two panes side by
''' side. It does the host's part only: it shows a database's tables once a pane has loaded it,
''' tells a pane which field was clicked, and colours the cells of each shown table against the
''' other pane (gold: different, moccasin: missing there).
''' </summary>
Public Class GallaDorExampleForm
    Inherits Form

    Public ReadOnly Panes As BelnoNor.GallaDorArray

    Public Sub New()
        Text = "GallaDor"
        Size = New Size(1280, 720)
        Panes = New BelnoNor.GallaDorArray(Me)
        For i As Integer = 0 To 1
            Panes.AddGallaDor()
            Dim pane As GallaDor.GallaDorForm = Panes(i)
            AddHandler pane.OperazioniDiCaricamento_event, Sub() ShowLoadedDatabase(pane)
            AddHandler pane.EvidenziaDifferenzeTabella_event, Sub(table As Integer, forced As Boolean, index As Integer)
                                                                  ' Forced: the grid was drawn again, so its colour cache starts over.
                                                                  If forced AndAlso pane.Attivo Then pane.RiassegnaStringheEColori()
                                                                  CompareTables()
                                                              End Sub
            AddHandler pane.TableLoaded2, AddressOf CompareTables
            AddHandler pane.TableCellChanged, Sub(row As Integer, field As Integer) CompareTables()
            AddHandler pane.TableRowValidated, AddressOf CompareTables
            ' The field that the field menus act on is the one last clicked.
            AddHandler pane.TableCellMouseClick, Sub(e As DataGridViewCellMouseEventArgs) pane.SelectedColumn = e.ColumnIndex
            AddHandler pane.TableColumnHeaderMouseClick, Sub(e As DataGridViewCellMouseEventArgs) pane.SelectedColumn = e.ColumnIndex
        Next
        Panes(0).Dock = DockStyle.Fill
        Panes(1).Dock = DockStyle.Right
        Panes(1).Width = 640
    End Sub

    ''' <summary>The pane that has just loaded a database shows its tables; schema edits need it to be alone.</summary>
    Private Sub ShowLoadedDatabase(ByVal pane As GallaDor.GallaDorForm)
        pane.Attivo = True
        For Each other As GallaDor.GallaDorForm In Panes
            other.SonoSolo = Not (Panes(0).Attivo And Panes(1).Attivo)
        Next
        pane.AggiornaListaTabelle(pane.Font)
        pane.AbilitaMenu()
        pane.EseguiCaricamentoTabella_Programmatico(0)
        pane.AbilitaMenuTabella()
        CompareTables()
    End Sub

    ''' <summary>Colours each shown table cell by cell against the same table of the other pane.</summary>
    Public Sub CompareTables()
        For i As Integer = 0 To 1
            Dim pane As GallaDor.GallaDorForm = Panes(i), other As GallaDor.GallaDorForm = Panes(1 - i)
            If Not pane.Attivo OrElse Not pane.Tabella.Visible OrElse pane.ColoriLoc Is Nothing Then Continue For
            ' The other pane's rows as its grid shows them (a cell being edited gives its new value).
            Dim theirs As DataView = Nothing
            If other.Attivo AndAlso other.MyDataSet IsNot Nothing AndAlso other.MyDataSet.Tables.Contains(pane.NomeTabellaSelezionata) Then theirs = other.MyDataSet.Tables(pane.NomeTabellaSelezionata).DefaultView
            For r As Integer = 0 To Math.Min(pane.Tabella.Rows.Count, pane.ColoriLoc.GetLength(1)) - 1
                For c As Integer = 0 To Math.Min(pane.Tabella.Columns.Count, pane.ColoriLoc.GetLength(0)) - 1
                    Dim field As String = pane.Tabella.Columns(c).DataPropertyName
                    Dim difference As Short = 0
                    If theirs Is Nothing Then
                        difference = 0
                    ElseIf r >= theirs.Count OrElse Not theirs.Table.Columns.Contains(field) Then
                        difference = 3
                    ElseIf Not Equals(pane.Tabella.Rows(r).Cells(c).Value?.ToString(), theirs(r)(field)?.ToString()) Then
                        difference = 1
                    End If
                    pane.SetEqualColor(r, c, difference)
                Next
            Next
        Next
    End Sub

    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New GallaDorExampleForm)
    End Sub

End Class
