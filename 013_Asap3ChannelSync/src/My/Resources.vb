' The pictures of the window (logo, toolbar icons) are not among the sources: the window shows
' none. The communication-line light is drawn: a green or red dot.
Namespace My.Resources
    Friend Module Resources
        Friend ReadOnly Property logo_200_2015 As System.Drawing.Bitmap = Nothing
        Friend ReadOnly Property gear_16 As System.Drawing.Bitmap = Nothing
        Friend ReadOnly Property info As System.Drawing.Bitmap = Nothing
        Friend ReadOnly Property semaforoverde16x16 As System.Drawing.Bitmap = Light(System.Drawing.Color.LimeGreen)
        Friend ReadOnly Property semafororosso16x16 As System.Drawing.Bitmap = Light(System.Drawing.Color.Red)

        Private Function Light(ByVal colour As System.Drawing.Color) As System.Drawing.Bitmap
            Dim picture As New System.Drawing.Bitmap(16, 16)
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(picture), brush As New System.Drawing.SolidBrush(colour)
                g.FillEllipse(brush, 2, 2, 12, 12)
            End Using
            Return picture
        End Function
    End Module
End Namespace
