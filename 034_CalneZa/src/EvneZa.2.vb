Partial Public Module EvneZa

    ''' <summary>
    ''' The installation folder is the "Path" setting. An empty SubFolder gives the folder itself, so
    ''' callers add "\Bin\..." or "\templates\..." to it.
    ''' </summary>
    Public Function GET_Directory_Installation_ECT(Optional ByVal SubFolder As String = "") As String
        If SubFolder = "" Then Return Directory_Base_ECT()
        Return GetJalriRiaPathANDAddSubFolder(SubFolder)
    End Function

    ''' <summary>
    ''' The data folder (DEVICE, USER, ...) lies in the same folder as the installation.
    ''' </summary>
    Public Function GET_Directory_Data_ECT(Optional ByVal SubFolder As String = "") As String
        Return GET_Directory_Installation_ECT(SubFolder)
    End Function

    ''' <summary>
    ''' The XML file that keeps the conversion formulas, read into the "ConversionFormulaDb" DataSet.
    ''' </summary>
    Public Function Nome_File_Memorizzazione_ConversionFormulas() As String
        Return GET_Directory_Data_ECT("") & "\ConversionFormulas.XML"
    End Function

    ''' <summary>
    ''' ELFVarType values of the device database; 3 is a float (see IsFloat).
    ''' </summary>
    Public Enum DatabaseELFVarType
        DTB_ELF_FLOAT = 3
    End Enum

End Module
