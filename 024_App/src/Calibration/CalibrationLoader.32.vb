' Orders tree nodes so that nodes whose Tag converts to True come first, then by the text of their
' "cname" cell.
Namespace Calibration
Partial Module CalibrationLoader

    Partial Public Class DescendingComparer
        Implements System.Collections.IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim nodeX As DevComponents.AdvTree.Node = CType(x, DevComponents.AdvTree.Node)
            Dim nodeY As DevComponents.AdvTree.Node = CType(y, DevComponents.AdvTree.Node)
            Dim keyX As String = ""
            Dim keyY As String = ""

            ' A True Tag gets a prefix that sorts ahead of the False prefix, so the flag outranks
            ' the name.
            If CBool(nodeX.Tag) Then
                keyX = "AAA_"
            Else
                keyX = "ZZZ_"
            End If

            If CBool(nodeY.Tag) Then
                keyY = "AAA_"
            Else
                keyY = "ZZZ_"
            End If

            ' For example, a True node named Zeta gives AAA_Zeta, which still precedes ZZZ_Alpha
            ' from a False node.
            keyX &= nodeX.Cells("cname").Text
            keyY &= nodeY.Cells("cname").Text

            ' Returns 0 only when both the flag and the name match.
            If keyX < keyY Then
                Return -1
            ElseIf keyX > keyY Then
                Return 1
            Else
                Return 0
            End If
        End Function
    End Class
End Module
End Namespace
