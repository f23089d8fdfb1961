' Holds module-level calibration state and a lookup that returns a blank DescriptorLine instead of
' failing when the index runs past the array's end.
Imports CalneZa.EvneZa
Imports CalneZa

Namespace CalibrationData
Partial Module CalibrationHelpers

#Region "Dichiarazione struttura e variabili locali"

  Private GroupCount As Integer
  Private CurveCount As Integer

  Private CalibrationObjects() As OggettoDescrittoreClass                     ' descrittori dei vari parametri associati ai dispositivi 
  Private GroupDefinitions() As EvneZa.GRUPPO_TIPO                   'array di supporto che definisce i vari tipi CPO
  Private IndexValues() As Integer
  Private LimitValues() As Double

#End Region
#Region "Indizi calibrazione"

  Public Structure DescriptorLine
    Public Label As String
    Public Value As Double
  End Structure

  Public Function GetItemOrDefault(ByVal items() As DescriptorLine, ByVal index As Integer) As DescriptorLine
    ' Only the upper bound is tested: with three items (UBound 2), index 2 returns the last item,
    ' while index 3 gets an empty label and zero value.
    If (index <= UBound(items)) Then
      GetItemOrDefault = items(index)
    Else
      Dim k As DescriptorLine
      k.Label = ""
      k.Value = 0
      GetItemOrDefault = k
    End If
  End Function

#End Region
End Module
End Namespace
