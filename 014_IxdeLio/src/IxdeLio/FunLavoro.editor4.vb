Namespace IxdeLio
Partial Module FunLavoro

    ''' <summary>The item of a list whose code (in front of " -> ") is codice chosen; none when no item has it.</summary>
    Public Sub SelezionaValoreLista(ByVal lista As ComboBox, ByVal codice As Integer)
        lista.SelectedIndex = -1
        For i As Integer = 0 To lista.Items.Count - 1
            If Val(Split(CStr(lista.Items(i)), " -> ")(0)) = codice AndAlso CStr(lista.Items(i)).Contains(" -> ") Then lista.SelectedIndex = i : Exit For
        Next
    End Sub

    ''' <summary>The edits in progress on the rows of the data set ended, so that its tables hold them.</summary>
    Public Sub ChiudiDataset(ByVal dati As DataSet)
        For Each tabella As DataTable In dati.Tables
            For Each riga As DataRow In tabella.Rows
                If riga.HasVersion(DataRowVersion.Proposed) Then riga.EndEdit()
            Next
        Next
    End Sub

End Module
End Namespace
