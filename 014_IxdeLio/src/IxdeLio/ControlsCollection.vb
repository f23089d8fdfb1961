Namespace IxdeLio
Public Class ControlsCollection
    ''' <summary>
    ''' Shared, so every instance's Controls returns the collection built by the most recent
    ''' constructor call.
    ''' </summary>
    Private Shared _controlsCollection As Collection
    Public Sub New(ByVal myControl As Control)
        _controlsCollection = New Collection()
        ' Constructing PrivateClass fills the collection as a side effect; the object itself is
        ' discarded.
        Dim p As New PrivateClass(myControl)
    End Sub
    Public ReadOnly Property Controls() As Collection
        Get
            Return _controlsCollection
        End Get
    End Property

    Private Class PrivateClass
        Public Sub New(ByVal p As Control)
            If p.HasChildren = True Then
                Dim child As Control
                For Each child In p.Controls
                    ' Each child is added before its own descendants, giving depth-first
                    ' pre-order.
                    _controlsCollection.Add(child)
                    If (child.HasChildren = True) Then
                        Dim pcs As New PrivateClass(child)
                    End If
                Next
            End If
        End Sub
    End Class
End Class
End Namespace
