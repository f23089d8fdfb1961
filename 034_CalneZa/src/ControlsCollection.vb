''' <summary>
''' Every control inside a control, at any depth, parents before their children; the control
''' itself is not in the list.
''' </summary>
Public Class ControlsCollection

    Private ReadOnly _controls As New Collection

    Public Sub New(ByVal parent As Control)
        Add(parent)
    End Sub

    Private Sub Add(ByVal parent As Control)
        For Each child As Control In parent.Controls
            _controls.Add(child)
            Add(child)
        Next
    End Sub

    Public ReadOnly Property Controls As Collection
        Get
            Return _controls
        End Get
    End Property

End Class
