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
    ''' The data folder (DEVICE, USER, ...): the "DataPath" setting once the main menu's settings
    ''' have moved it (SET_Directory_Data_ECT), else the installation folder.
    ''' </summary>
    Public Function GET_Directory_Data_ECT(Optional ByVal SubFolder As String = "") As String
        Dim dataPath As String = CStr(GetJalriRiaSettingRegistryValue("DataPath", ""))
        If dataPath = "" Then Return GET_Directory_Installation_ECT(SubFolder)
        If SubFolder = "" Then Return dataPath
        Return dataPath & "\" & SubFolder
    End Function

    Public Sub SET_Directory_Data_ECT(ByVal folder As String)
        SetJalriRiaSettingRegistryValue("DataPath", folder)
    End Sub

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

    ''' <summary>
    ''' The same lookup, for callers that keep the scaling as a ScaleConverter.
    ''' </summary>
    Public Function GetScalingParameters(riga As DataRow, calibrationscalingtable As DataTable, scalingid As String, ByRef scaling As GallaNor.ScaleConverter) As Boolean
        Dim g1, o1, g2, o2 As Double
        If Not GetScalingParameters(riga, calibrationscalingtable, scalingid, g1, o1, g2, o2) Then Return False
        scaling = New GallaNor.ScaleConverter(g1, o1, g2, o2)
        Return True
    End Function

    Public Function GetScalingParameters(riga As DataRowView, calibrationscalingtable As DataTable, scalingid As String, ByRef scaling As GallaNor.ScaleConverter) As Boolean
        Return GetScalingParameters(riga.Row, calibrationscalingtable, scalingid, scaling)
    End Function

    ''' <summary>
    ''' MinMaxIngCalcolato for callers that hold the scaling as a ScaleConverter.
    ''' </summary>
    Public Sub MinMaxIngCalcolato(scaling As GallaNor.ScaleConverter, BytesIn As Integer, BitIn As Byte, Signed As Boolean, Floatvalue As Boolean, ByRef MinimoCalcolato As Double, ByRef MassimoCalcolato As Double, Optional ByRef ValoreBinarioMinimo As ULong = 0UL, Optional ByRef ValoreBinarioMassimo As ULong = 0UL)
        MinMaxIngCalcolato(scaling.G1, scaling.O1, scaling.G2, scaling.O2, BytesIn, BitIn, Signed, Floatvalue, MinimoCalcolato, MassimoCalcolato, ValoreBinarioMinimo, ValoreBinarioMassimo)
    End Sub

    ''' <summary>
    ''' GetFormulaScaling for callers that take the linear scaling back as a ScaleConverter.
    ''' </summary>
    Function GetFormulaScaling(formula As String, ListaVariabiliFormule As Dictionary(Of String, CalibrationValueStructureAndContent), NByteSingleValue As Integer, ByRef MinEdit As Double, ByRef maxedit As Double, ByRef scaling As GallaNor.ScaleConverter) As Boolean
        Dim g1, o1, g2, o2 As Double
        If Not GetFormulaScaling(formula, ListaVariabiliFormule, NByteSingleValue, False, MinEdit, maxedit, g1, o1, g2, o2) Then Return False
        scaling = New GallaNor.ScaleConverter(g1, o1, g2, o2)
        Return True
    End Function

End Module
