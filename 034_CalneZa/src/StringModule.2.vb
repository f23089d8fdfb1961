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

    ''' <summary>An address in hex with two digits for each of its NByte bytes, e.g. (&amp;H1A, 4) gives "0000001A".</summary>
    Public Function FixedSizeAddressHex(ByVal indirizzo As ULong, ByVal NByte As Integer) As String
        Return Hex(indirizzo).PadLeft(NByte * 2, "0"c)
    End Function

End Module
