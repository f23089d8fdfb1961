Namespace IxdeLio
Partial Public Class MemoryDownloadControl

    ''' <summary>
    ''' Every field of the download addresses holds a value: an empty one (a row just added) takes its column's default,
    ''' else 0, False or an empty text, so the panel reads each row.
    ''' </summary>
    Private Sub VerificaVariabilita()
        Dim tabella As DataTable = DeviceDataSet.Tables("TabDownloadAddresses")
        For Each riga As DataRow In tabella.Rows
            If riga.RowState = DataRowState.Deleted Then Continue For
            For Each colonna As DataColumn In tabella.Columns
                If Not IsDBNull(riga(colonna)) OrElse colonna.ReadOnly Then Continue For
                If Not IsDBNull(colonna.DefaultValue) Then
                    riga(colonna) = colonna.DefaultValue
                ElseIf colonna.DataType Is GetType(String) Then
                    riga(colonna) = ""
                ElseIf colonna.DataType Is GetType(Boolean) Then
                    riga(colonna) = False
                ElseIf colonna.DataType.IsPrimitive OrElse colonna.DataType Is GetType(Decimal) Then
                    riga(colonna) = Convert.ChangeType(0, colonna.DataType)
                End If
            Next
        Next
    End Sub

End Class
End Namespace
