Namespace MelriZa
''' <summary>
''' One logged row: its time and the values of the logged channels (engineering value, raw value and
''' text), indexed from 1 like the part's temporary arrays they are copied from.
''' </summary>
Public Class acquisizione
    Public Tempo_Date As Date
    Public valoriDECU() As Double
    Public valoriL() As ULong
    Public valoriS() As String

    Public Sub init(ByVal conteggioCanali As Integer)
        ReDim valoriDECU(conteggioCanali - 1)
        ReDim valoriL(conteggioCanali - 1)
        ReDim valoriS(conteggioCanali - 1)
    End Sub
End Class
End Namespace
