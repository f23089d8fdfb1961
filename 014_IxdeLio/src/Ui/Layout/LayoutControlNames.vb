Imports CalneZa.MathModule


Namespace Ui.Layout

Module LayoutControlNames

    ''' <summary>
    ''' Recupera il nome dei componenti contenuti in un TableLayoutPanel
    ''' passato come input
    ''' </summary>
    Public Sub GetVisibleControlNames(ByRef lista As List(Of String), ByVal p As TableLayoutPanel)
        ' Only column 0 is scanned. Empty cells and hidden controls are skipped, and names are
        ' appended to lista without clearing it first.
        For i = 0 To p.RowCount - 1
            Dim control = p.GetControlFromPosition(0, i)
            If control IsNot Nothing Then
                If control.Visible Then
                    lista.Add(control.Name)
                End If
            End If
        Next
    End Sub

End Module
End Namespace ' Ui.Layout
