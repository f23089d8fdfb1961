Imports CalneZa.StringModule

Namespace IxdeLio
''' <summary>The rule the panels' text boxes check their values by, and the texts of their property grids.</summary>
Partial Module CommonModule1

    ''' <summary>
    ''' The property grids' and their text boxes' menu texts (ValnoTix: CUT, COPY, PASTE), one table for every panel; the
    ''' menu files hold none, so the grids show the keys.
    ''' </summary>
    Public ReadOnly PropertyControlFontSize As New Dictionary(Of String, String)

    ''' <summary>
    ''' A box's value: an address or memory-map value an 0x hex number, a value any number, a size a whole number above 0
    ''' (hex or decimal); any of the kinds asked passes; with none asked, any text but empty.
    ''' </summary>
    Public Function checkValueRule(ByVal valore As String, ByVal IsMemMap As Boolean, ByVal IsAddress As Boolean, ByVal IsValue As Boolean, ByVal IsSize As Boolean, ByVal IsSigned As Boolean, ByVal unita As String) As Boolean
        If valore = "" Then Return False
        If Not (IsMemMap Or IsAddress Or IsValue Or IsSize) Then Return True
        If ValidEsa0x(valore) Then Return True
        If IsValue AndAlso IsNumeric(valore) Then Return True
        Return IsSize AndAlso IsInt(valore) AndAlso Val(valore) > 0
    End Function

End Module
End Namespace
