Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck

    ''' <summary>The type lists the form offers for each table (the menu file's CalibrationObjectType rows, FilterTable).</summary>
    Private DatasetFSC, PD1_DS, DatasetFSC_MAP, DatasetFSC_CUB As DataTable

    ''' <summary>The size in bytes of one element of the shown variable, which the portion slider steps by.</summary>
    Private NbyteSingleValueG As Integer

    ''' <summary>Whether the editor's ELF holds a variable of that name.</summary>
    Private Function IsFactoryNameInElfFile(ByVal nome As String) As Boolean
        Return ElfClassObject IsNot Nothing AndAlso ElfClassObject.VariableMap.ContainsKey(nome)
    End Function

End Class
End Namespace
