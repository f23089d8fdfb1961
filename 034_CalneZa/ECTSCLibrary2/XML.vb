Imports System.Xml

''' <summary>Helpers for the XML files of the suite.</summary>
Public NotInheritable Class XML

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The encoding a file is written in, as its byte order mark or XML declaration tells;
    ''' UTF-8 when it tells none. A later save can then write the file back the same way.
    ''' </summary>
    Public Shared Function GetXmlEncoding(ByVal fileName As String) As System.Text.Encoding
        Using reader As New XmlTextReader(fileName)
            reader.MoveToContent()
            Return If(reader.Encoding, System.Text.Encoding.UTF8)
        End Using
    End Function

    ''' <summary>The text without the characters that XML 1.0 does not allow.</summary>
    Public Shared Function RemoveInvalidXmlChars(ByVal text As String) As String
        If text Is Nothing Then Return Nothing
        Dim result As New System.Text.StringBuilder(text.Length)
        For i As Integer = 0 To text.Length - 1
            If i + 1 < text.Length AndAlso XmlConvert.IsXmlSurrogatePair(text(i + 1), text(i)) Then
                result.Append(text(i)).Append(text(i + 1))
                i += 1
            ElseIf XmlConvert.IsXmlChar(text(i)) Then
                result.Append(text(i))
            End If
        Next
        Return result.ToString
    End Function

End Class
