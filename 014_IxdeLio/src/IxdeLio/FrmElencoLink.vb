' For the channel current in the channels panel, the dialog lists every other row of the device
' data set that holds that channel's FactoryName in a text column, giving its table, object name
' and column. The constructor does all the work, filling the read-only grid once, so a later
' change to the device is not shown.
Imports CalneZa.StringModule

Namespace IxdeLio
''' <summary>The objects of the device that name the current channel (its FactoryName) in one of their fields: table, object, field.</summary>
Public Class FrmElencoLink
    Inherits Form

    Private ReadOnly Elenco As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                                      .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .RowHeadersVisible = False}

    Public Sub New()
        Text = GetLangItem("frmDeviceEditor", "BUTTON_COMMON_LINKS", Nothing)
        Size = New Size(640, 400)
        StartPosition = FormStartPosition.CenterParent
        ShowInTaskbar = False
        Controls.Add(Elenco)
        Elenco.Columns.Add("Table", NomeCampoTradotto("Links", "Table"))
        Elenco.Columns.Add("Object", NomeCampoTradotto("Links", "Object"))
        Elenco.Columns.Add("Field", NomeCampoTradotto("Links", "Field"))
        Dim corrente As BindingSource = GetChannelsControl().ChannelsNavigator.BindingSource
        ' With no current channel, or one with an empty name, the grid stays empty.
        If corrente Is Nothing OrElse corrente.Current Is Nothing Then Exit Sub
        Dim canale As DataRow = CType(corrente.Current, DataRowView).Row
        Dim nome As String = StringaNonNull(canale, "FactoryName")
        If nome = "" Then Exit Sub
        For Each tabella As DataTable In DeviceDataSet.Tables
            For Each riga As DataRow In tabella.Rows
                ' The channel's own row would match itself. Deleted rows are skipped because
                ' reading their fields throws.
                If riga Is canale OrElse riga.RowState = DataRowState.Deleted Then Continue For
                For Each colonna As DataColumn In tabella.Columns
                    ' Only String columns are compared, and only on an exact match, so a row
                    ' matching in two columns gives two lines.
                    If colonna.DataType Is GetType(String) AndAlso StringaNonNull(riga, colonna.ColumnName) = nome Then
                        Dim oggetto As String = NomeOggetto(riga)
                        Elenco.Rows.Add(tabella.TableName, oggetto, colonna.ColumnName)
                    End If
                Next
            Next
        Next
    End Sub

End Class
End Namespace
