Namespace DeviceEditor
''' <summary>
''' Collapsed translations: the device's texts are kept in two languages (columns …L0 and …L1 of its
''' tables, e.g. VarNameL0 / VarNameL1, DescL0 / DescL1); with translations collapsed the texts of one
''' language stand for both.
''' </summary>
Partial Friend Class frmDeviceEditor

    ''' <summary>The language whose texts stand for both when translations are enabled again: L0.</summary>
    Private Const g_MASTER_LANGUAGE As Integer = 0

    ''' <summary>
    ''' The rows whose texts in the other language differ from those of language lang (changedRecords) and the column
    ''' pairs compared (columns); apply copies language lang's texts over the other's, the device then marked changed.
    ''' </summary>
    Public Sub VisualizzaMemoryMapByteModificata_pezzo_di_memoria_translation_cambiata(ByVal lang As Integer, ByVal apply As Boolean, ByRef changedRecords As Integer, ByRef columns As Integer)
        changedRecords = 0
        columns = 0
        Dim other As Integer = 1 - lang
        For Each t As DataTable In DeviceDataSet.Tables
            Dim pairs As New List(Of String)
            For Each c As DataColumn In t.Columns
                Dim baseName As String = c.ColumnName.Substring(0, c.ColumnName.Length - 1)
                If c.ColumnName.EndsWith("L" & lang) AndAlso t.Columns.Contains(baseName & other) Then pairs.Add(baseName)
            Next
            columns += pairs.Count
            For Each r As DataRow In t.Rows
                If r.RowState = DataRowState.Deleted Then Continue For
                Dim differs As Boolean = False
                For Each baseName As String In pairs
                    If Object.Equals(r(baseName & lang), r(baseName & other)) Then Continue For
                    differs = True
                    If apply Then r(baseName & other) = r(baseName & lang)
                Next
                If differs Then changedRecords += 1
            Next
        Next
        If apply AndAlso changedRecords > 0 Then SetChangedflag(True)
    End Sub

End Class
End Namespace
