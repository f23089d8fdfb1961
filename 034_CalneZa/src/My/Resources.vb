' The resources AboutBox names (two pictures and the disclaimer text) are not among the sources, so
' they stand here empty: the box shows no picture and an empty disclaimer.
Namespace My.Resources
    Friend Module Resources
        Friend ReadOnly Property logo_trasparente As System.Drawing.Bitmap = Nothing
        Friend ReadOnly Property sfondo_about As System.Drawing.Bitmap = Nothing
        Friend ReadOnly Property Disclaimer As String = ""
    End Module
End Namespace
