Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' Orders nodes with unflagged ones first, each group by name.
    ''' </summary>
    Class AscendingCellComparer
        Implements IComparer
        Public Sub New()
            'compare two node tags
        End Sub

        Function Compare(ByVal e As Object, ByVal m As Object) As Integer Implements IComparer.Compare
            Dim q1 As DevComponents.AdvTree.Node = e
            Dim q2 As DevComponents.AdvTree.Node = m
            Dim d1 As String = ""
            Dim d2 As String = ""

            ' The prefixes differ at the first character, so the flag decides the order before the
            ' name is compared. A Nothing tag converts to False and counts as unflagged.
            If Not CBool(q1.Tag) Then
                d1 = "AAA_"
            Else
                d1 = "ZZZ_"
            End If
            If Not CBool(q2.Tag) Then
                d2 = "AAA_"
            Else
                d2 = "ZZZ_"
            End If

            ' Each node must have a cell keyed "cname". Nodes with the same flag and name compare
            ' equal.
            d1 += q1.Cells("cname").Text
            d2 += q2.Cells("cname").Text

            'Return -1 if the first is LESS than the second
            If d1 < d2 Then Return (-1)
            'Return 1 if the the first is GREATER than second
            If d1 > d2 Then Return (1)
            'At this point, both strings MUST be equal, so return 0
            Return (0)
        End Function

    End Class

    ''' <summary>
    ''' Orders nodes with flagged ones first. The prefixes are swapped, but names still sort in the
    ''' same direction.
    ''' </summary>
    Class DescendingCellComparer
        Implements IComparer
        Public Sub New()
            'compare two node tags
            '"true" has higher priority than "false"
        End Sub

        Function Compare(ByVal e As Object, ByVal m As Object) As Integer Implements IComparer.Compare
            Dim q1 As DevComponents.AdvTree.Node = e
            Dim q2 As DevComponents.AdvTree.Node = m
            Dim d1 As String = ""
            Dim d2 As String = ""

            If CBool(q1.Tag) Then
                d1 = "AAA_"
            Else
                d1 = "ZZZ_"
            End If
            If CBool(q2.Tag) Then
                d2 = "AAA_"
            Else
                d2 = "ZZZ_"
            End If

            d1 += q1.Cells("cname").Text
            d2 += q2.Cells("cname").Text

            'Return -1 if the first is LESS than the second
            If d1 < d2 Then Return (-1)
            'Return 1 if the the first is GREATER than second
            If d1 > d2 Then Return (1)
            'At this point, both strings MUST be equal, so return 0
            Return (0)
        End Function

    End Class

End Module
End Namespace
