Namespace Global.DorroLio
''' <summary>
''' Holds the formula and scaling settings for one entry. Clone gives each copy its own
''' ScaleConverter, so changing the scaling on a copy leaves the original alone.
''' </summary>
Public Class DtbScalingOrFormula
    Implements ICloneable
    '/// <summary>
    '/// Chiave selezionata dall'utente per riconoscere lo scaling o la formula classicamente presente nella property DisplayUnit.
    '/// </summary>
    Public FormulaID As String
    '/// <summary>
    '/// La stringa di testo che rappresenta la formula da convertire al fine di ottenere un valore interno.
    '/// </summary>
    Public Formula As String
    '/// <summary>
    '/// Chiave di selezione per scegliere quale scaling sarà utilizzato al fine della conversione di un valore interno in esterno.
    '/// </summary>
    Public ScalingID As String
    '/// <summary>
    '/// Flag che indica come dovranno essere considerati i limiti riferendosi allo scaling.
    '/// </summary>
    Public LimitType As Integer
    '/// <summary>
    '/// Flag che indica come dovranno essere considerati i limiti.
    '/// </summary>
    Public LimitMode As Integer
    '/// <summary>
    '/// Class that represents the method used to convert an internal numeric value in a physic one.
    '/// </summary>
    Public scaling As GallaNor.ScaleConverter = New GallaNor.ScaleConverter

    Public Sub New()
        scaling = New GallaNor.ScaleConverter
    End Sub

    ' Implement the ICloneable interface method 
    Public Function Clone() As Object Implements ICloneable.Clone
        ' MemberwiseClone copies the strings and integers as they are, but scaling would still
        ' point to the original's object, so it is replaced with its own Clone.
        Dim copy As DtbScalingOrFormula = DirectCast(MemberwiseClone(), DtbScalingOrFormula)
        copy.scaling = CType(scaling.Clone(), GallaNor.ScaleConverter)
        Return copy
    End Function 'ICloneable.Clone 

End Class
End Namespace
