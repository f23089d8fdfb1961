Imports System.Globalization

''' <summary>
''' Fills the placeholders of a text, as C's sprintf does, from up to four parallel arrays: the
''' items as written, their hexadecimal reading, their number and their text (the last three
''' may be Nothing). The n-th placeholder takes the n-th item.
''' </summary>
Public Class Stringclass

    ''' <summary>
    ''' %s puts the number, else the text, else the item as written; %d the number rounded to a
    ''' whole; %x the hexadecimal reading; %t the text; %% a single %. A placeholder with no
    ''' item left, or whose value is missing, stays as it is.
    ''' </summary>
    Public Function sprintf(ByVal format As String, ByVal items() As String, ByVal hexValues() As String, ByVal numbers() As String, ByVal texts() As String) As String
        If format Is Nothing Then Return Nothing
        Dim result As New System.Text.StringBuilder
        Dim index As Integer = 0
        Dim i As Integer = 0
        While i < format.Length
            Dim kind As Char = If(format(i) = "%"c AndAlso i + 1 < format.Length, Char.ToLower(format(i + 1)), ChrW(0))
            Dim value As String = Nothing
            If kind = "%"c Then
                value = "%"
            ElseIf "sdxt".IndexOf(kind) >= 0 AndAlso items IsNot Nothing AndAlso index < items.Length Then
                value = Placeholder(kind, Item(items, index), Item(hexValues, index), Item(numbers, index), Item(texts, index))
                If value IsNot Nothing Then index += 1
            End If
            If value Is Nothing Then
                result.Append(format(i))
                i += 1
            Else
                result.Append(value)
                i += 2
            End If
        End While
        Return result.ToString
    End Function

    Private Shared Function Item(ByVal values() As String, ByVal index As Integer) As String
        If values Is Nothing OrElse index >= values.Length OrElse values(index) = "" Then Return Nothing
        Return values(index)
    End Function

    Private Shared Function Placeholder(ByVal kind As Char, ByVal written As String, ByVal hexValue As String, ByVal number As String, ByVal text As String) As String
        Select Case kind
            Case "s"c
                If number IsNot Nothing Then Return number
                If text IsNot Nothing Then Return text
                Return If(written, "")
            Case "d"c
                Dim value As Double
                If Double.TryParse(If(number, written), NumberStyles.Float, CultureInfo.InvariantCulture, value) Then Return Math.Round(value).ToString(CultureInfo.InvariantCulture)
                Return Nothing
            Case "x"c
                Return hexValue
            Case Else
                Return If(text, written)
        End Select
    End Function

End Class
