Namespace IxdeLio
Partial Module DeviceModule

    ''' <summary>
    ''' Table tableName of a copy of the device as the HTML page shows it: where an object has an ASAP3 name (ASAPName), it stands
    ''' for its name in language languageIndex (useAsap3DisplayId) and for its FactoryName (useAsap3Name), as in the ASAP2 export.
    ''' </summary>
    Public Sub uSF8xQciVR(ByVal device As DataSet, ByVal tableName As String, ByVal languageIndex As Integer, ByVal useAsap3DisplayId As Boolean, ByVal useAsap3Name As Boolean)
        Dim table As DataTable = device.Tables(tableName)
        If Not table.Columns.Contains("ASAPName") Then Exit Sub
        For Each row As DataRow In table.Select()
            Dim asapName As String = Convert.ToString(row("ASAPName"))
            If asapName = "" Then Continue For
            If useAsap3DisplayId AndAlso table.Columns.Contains("VarNameL" & languageIndex) Then row("VarNameL" & languageIndex) = asapName
            If useAsap3Name AndAlso table.Columns.Contains("FactoryName") Then row("FactoryName") = asapName
        Next
    End Sub

End Module
End Namespace
