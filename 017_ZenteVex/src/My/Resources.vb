' Draws the main window's 16x16 pictures in code instead of loading them. Each property builds a
' new Bitmap on every read by calling one of three private painters: a filled disc with a grey
' rim, a key outline in one pen colour, or a bold letter. The module keeps no reference to what it
' returns, so every read costs a fresh allocation that the caller holds.
Namespace My.Resources
    ''' <summary>
    ''' The main window's pictures (the originals are not among the sources): the line state and
    ''' led lights drawn as coloured discs, the key icons as a key outline; emptyimage is blank.
    ''' </summary>
    Friend Module Resources

        ''' <summary>
        ''' The 12-pixel circle starts at (2,2), so it spans 2 to 14 and leaves a 2-pixel margin on
        ''' every side of the 16-pixel square. Anti-aliasing smooths its edge, and the rim is drawn
        ''' after the fill so that it stays on top.
        ''' </summary>
        Private Function Disc(ByVal color As Color) As Bitmap
            Dim b As New Bitmap(16, 16)
            Using g As Graphics = Graphics.FromImage(b)
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                Using brush As New SolidBrush(color)
                    g.FillEllipse(brush, 2, 2, 12, 12)
                End Using
                g.DrawEllipse(Pens.DimGray, 2, 2, 12, 12)
            End Using
            Return b
        End Function

        ''' <summary>
        ''' The ring covers x 1 to 7 and y 5 to 11. The shaft leaves its right edge at x 7 along the
        ''' middle row, y 8, and runs to the bitmap's edge. The two teeth hang down from the shaft
        ''' at x 12 and x 15, all drawn 2 pixels wide.
        ''' </summary>
        Private Function Key(ByVal color As Color) As Bitmap
            Dim b As New Bitmap(16, 16)
            Using g As Graphics = Graphics.FromImage(b), pen As New Pen(color, 2)
                g.DrawEllipse(pen, 1, 5, 6, 6)
                g.DrawLine(pen, 7, 8, 15, 8)
                g.DrawLine(pen, 12, 8, 12, 12)
                g.DrawLine(pen, 15, 8, 15, 11)
            End Using
            Return b
        End Function

        Friend ReadOnly Property semafororosso16x16 As Bitmap
            Get
                Return Disc(Color.Red)
            End Get
        End Property
        Friend ReadOnly Property semaforogiallo16x16 As Bitmap
            Get
                Return Disc(Color.Gold)
            End Get
        End Property
        Friend ReadOnly Property semaforoverde16x16 As Bitmap
            Get
                Return Disc(Color.LimeGreen)
            End Get
        End Property
        ''' <summary>
        ''' This is the same red disc as semafororosso16x16; the two names only tell different uses
        ''' apart.
        ''' </summary>
        Friend ReadOnly Property ledrossoacceso As Bitmap
            Get
                Return Disc(Color.Red)
            End Get
        End Property
        Friend ReadOnly Property ledverdeacceso As Bitmap
            Get
                Return Disc(Color.LimeGreen)
            End Get
        End Property
        Friend ReadOnly Property key_icon As Bitmap
            Get
                Return Key(Color.DarkGoldenrod)
            End Get
        End Property
        Friend ReadOnly Property add_key_icon As Bitmap
            Get
                Return Key(Color.Green)
            End Get
        End Property
        Friend ReadOnly Property remove_key_icon As Bitmap
            Get
                Return Key(Color.Red)
            End Get
        End Property
        ''' <summary>
        ''' The grayscale variants keep the key shape and change only the pen colour.
        ''' </summary>
        Friend ReadOnly Property add_key_icon_grayscale As Bitmap
            Get
                Return Key(Color.DarkGray)
            End Get
        End Property
        Friend ReadOnly Property remove_key_icon_grayscale As Bitmap
            Get
                Return Key(Color.Gray)
            End Get
        End Property
        ''' <summary>Settings, about and download buttons: a letter on the button.</summary>
        Private Function Letter(ByVal text As String) As Bitmap
            Dim b As New Bitmap(16, 16)
            ' The font is sized in pixels, so the letter does not grow or shrink with the screen's
            ' DPI setting.
            Using g As Graphics = Graphics.FromImage(b), f As New Font(FontFamily.GenericSansSerif, 9, FontStyle.Bold, GraphicsUnit.Pixel)
                g.DrawString(text, f, Brushes.Black, 2, 2)
            End Using
            Return b
        End Function
        Friend ReadOnly Property gear_16 As Bitmap
            Get
                Return Letter("S")
            End Get
        End Property
        Friend ReadOnly Property info As Bitmap
            Get
                Return Letter("i")
            End Get
        End Property
        Friend ReadOnly Property downloadTr As Bitmap
            Get
                Return Letter("D")
            End Get
        End Property
        Friend ReadOnly Property emptyimage As Bitmap
            Get
                ' A new Bitmap starts with every pixel fully transparent, so this leaves a slot
                ' blank.
                Return New Bitmap(16, 16)
            End Get
        End Property

    End Module
End Namespace
