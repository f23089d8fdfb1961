Partial Public Module StringModule

    ''' <summary>
    ''' The character that stands for a line break inside a comment of a calibration history file.
    ''' </summary>
    Public Const C_CrCommento As Byte = 13

    ''' <summary>
    ''' Indentation of the XML that is written by hand: quante tab characters.
    ''' </summary>
    Public Function tabbi(ByVal quante As Integer) As String
        Return New String(vbTab(0), quante)
    End Function

End Module
