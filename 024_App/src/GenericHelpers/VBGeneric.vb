Imports zEBJ5N1ucTLDPjwZcgq

Namespace GenericHelpers
Module VBGeneric
    Public GenericFlag As Boolean
    Public GksCleared As Boolean
    Public SecondaryFlag As Boolean

    Public GenericText As String
    Public Sub ClearGks()
        GksCleared = True
    End Sub
    Public Function GetModeValue() As Integer
        Return 2
    End Function

    Public Sub EnableFileAccess()
        gestioneFiles.LetturaFW = True
        gestioneFiles.ScritturaFW = True
        gestioneFiles.LetturaModuloExp = True
    End Sub


    Public Function IsCoolerCodeValid(ByVal code As String) As Boolean
        Dim c As Byte() = CalneZa.BriraLix.cooler
        ' Only the first 100 bytes are decoded as ASCII and cleaned before an exact,
        ' case-sensitive match; a shorter stored buffer makes GetString throw.
        Return (code = CalneZa.StringModule.PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(c, 0, 100)))
    End Function
End Module
End Namespace
