Namespace ColorPalette
''' <summary>
''' The calibration-array chart's colours (OLE colours, as GetNETColorFromInt reads them) and its
''' line width in pixels: white background, red cursor line, green current-value line, blue active
''' and grey inactive strip lines, red markers.
''' </summary>
Public NotInheritable Class ColorSchemes
    Public NotInheritable Class ChartColors
        Public Shared Immagine As Integer = &HFFFFFF
        Public Shared LineaCursore As Integer = &HFF
        Public Shared LineaCorrente As Integer = &H8000
        Public Shared LineaAttiva As Integer = &HFF0000
        Public Shared LineaDisattiva As Integer = &HC0C0C0
        Public Shared Marker_color As Integer = &HFF
        Public Shared SpessoreLinea As Integer = 1
    End Class
End Class
End Namespace
