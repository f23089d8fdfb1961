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

    ''' <summary>
    ''' The Type an ELF variable added to a table takes: a channel's conversion (0 a number, 1024 a text, as AggiornaDatabase
    ''' sets them from the ELF's sign), a value's number (1), and the shared axes, curves and maps of 1-byte (char) or
    ''' 2-byte (int) elements (60 and 61, 2 and 4, 3 and 5, the type lists' IDs).
    ''' </summary>
    Private Enum PURTypes
        unknownContinuousPUR = 0
        FloatBigEndian_integerSingleValue = 0
        Channel_String_variable = 1024
        unknown_STATIC_STRUCTURE_PUR = 1
        SharedAxisTypeChar = 60
        SharedAxisTypeInt = 61
        EctSingleByte2DTableCurve = 2
        EctSingleByte2DTableCurveInt = 4
        EctSingleByte3DTableMap = 3
        EctSingleByte3DTableMapInt = 5
    End Enum

    ''' <summary>The Type the form gives a cuboid or another table's variable (nothing sets another).</summary>
    Private myObjectType As Integer

End Class
End Namespace
