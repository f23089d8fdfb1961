' Keeps GallaDorForm controls both in this list and on the parent form, adding and removing only
' at the end so the two stay in step.
Namespace ValnoLin
Public Class GallaDorArray
    Inherits CollectionBase


    Private _Parent As Form

    Public Sub New(ByVal cont As Form)
        Me._Parent = cont
    End Sub

    Public Sub AddGallaDor()

        Dim EFIContainer As New GallaDor.GallaDorForm
        List.Add(EFIContainer)
        _Parent.Controls.Add(EFIContainer)
        ' Count now includes the new form, so the first one gets Tag 1 and MyIndex 0.
        EFIContainer.Tag = Count
        EFIContainer.MyIndex = Count - 1
    End Sub


    Default Public ReadOnly Property Item(ByVal Index As Integer) As GallaDor.GallaDorForm
        Get
            Return CType(List(Index), GallaDor.GallaDorForm)
        End Get
    End Property

    Public Sub RemoveGallaDor()

        ' Does nothing when the list is empty.
        If Count > 0 Then
            _Parent.Controls.Remove(Item(Count - 1))
            List.RemoveAt(Count - 1)
        End If
    End Sub

End Class
End Namespace
