Namespace BelnoNor

Public Class GallaDorArray
    Inherits CollectionBase
    '   The member of this class (usually dbContainers)
    '   represents a group of ELVENO db-s. Coordinate the process of adding/removing db-s!

    '   Reference to the form object containing the GallaDors
    '   removing an GallaDor from the list will clear the form of GallaDor
    Private ReadOnly parentControl As Form

    Public Sub New(ByVal cont As Form)
        ' Now I have direct reference to the form, to which I'll add a new GallaDorForm
        parentControl = cont
    End Sub
    Public Sub AddGallaDor()
        ' Create a new object dynamically
        Dim newGallaDorForm = New GallaDor.GallaDorForm
        ' Add to the list first so that Count() includes the new panel; the third panel gets Tag 3
        ' and MyIndex 2.
        List.Add(newGallaDorForm)
        parentControl.Controls.Add(newGallaDorForm)
        ' Set new GallaDor's form's Tag value with a unique number (one based)
        newGallaDorForm.Tag = Count()

        '   Here, set the value of MyIndex (zero based)
        newGallaDorForm.MyIndex = CShort(Count() - 1)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As GallaDor.GallaDorForm
        Get
            Return CType(List.Item(Index), GallaDor.GallaDorForm)
        End Get
    End Property
    Public Sub RemoveGallaDor()
        ' An empty list is left as it is.
        If (Count() > 0) Then
            ' Look up the last panel before RemoveAt, because afterwards Count() - 1 would name
            ' the panel below it, and the wrong one would leave the form.
            parentControl.Controls.Remove(Me.Item(Count() - 1))
            List.RemoveAt(Count() - 1)
        End If
    End Sub

End Class
End Namespace
