''' <summary>
''' The command button's picture in the hue the control asks for (CtrlWinClass.CommandHue, 0 to 360
''' degrees), and the average colour of a part of it that the properties grid shows as a swatch.
''' </summary>
Module CommandImageModule
    ''' <summary>A copy of the picture with every pixel turned to the hue given; saturation, lightness and alpha kept.</summary>
    Public Function ChangeHue(ByVal hue As Single, ByVal source As Bitmap) As Bitmap
        ' A picture not among the sources (My.Resources gives none) stays none.
        If source Is Nothing Then Return Nothing
        Dim result As New Bitmap(source.Width, source.Height)
        For y As Integer = 0 To source.Height - 1
            For x As Integer = 0 To source.Width - 1
                Dim c As Color = source.GetPixel(x, y)
                result.SetPixel(x, y, FromHsl(c.A, hue, c.GetSaturation, c.GetBrightness))
            Next
        Next
        Return result
    End Function

    ''' <summary>The mean of the pixels in the rectangle (left, width, top, height), clipped to the picture.</summary>
    Public Function GetAverageColor(ByVal source As Bitmap, ByVal left As Integer, ByVal width As Integer, ByVal top As Integer, ByVal height As Integer) As Color
        Dim r, g, b, n As Long
        If source Is Nothing Then Return Color.Empty
        For y As Integer = Math.Max(0, top) To Math.Min(source.Height, top + height) - 1
            For x As Integer = Math.Max(0, left) To Math.Min(source.Width, left + width) - 1
                Dim c As Color = source.GetPixel(x, y)
                r += c.R : g += c.G : b += c.B : n += 1
            Next
        Next
        If n = 0 Then Return Color.Empty
        Return Color.FromArgb(CInt(r \ n), CInt(g \ n), CInt(b \ n))
    End Function

    Private Function FromHsl(ByVal alpha As Integer, ByVal hue As Single, ByVal saturation As Single, ByVal lightness As Single) As Color
        Dim chroma As Double = (1 - Math.Abs(2 * lightness - 1)) * saturation
        Dim h As Double = (hue Mod 360) / 60
        Dim x As Double = chroma * (1 - Math.Abs(h Mod 2 - 1))
        Dim r, g, b As Double
        Select Case Math.Floor(h)
            Case 0 : r = chroma : g = x
            Case 1 : r = x : g = chroma
            Case 2 : g = chroma : b = x
            Case 3 : g = x : b = chroma
            Case 4 : r = x : b = chroma
            Case Else : r = chroma : b = x
        End Select
        Dim m As Double = lightness - chroma / 2
        Return Color.FromArgb(alpha, CInt((r + m) * 255), CInt((g + m) * 255), CInt((b + m) * 255))
    End Function
End Module
