Option Strict On

Namespace MelriZa
Public Class ControlsCollection

  ''' <summary>
  ''' Shared working list that ControlWalker fills while an instance is constructed.
  ''' </summary>
  Private Shared setOfControls As Microsoft.VisualBasic.Collection
  Private instanceControls As Microsoft.VisualBasic.Collection

  Public Sub New(ByVal myForm As System.Windows.Forms.Control)
    setOfControls = New Microsoft.VisualBasic.Collection

    Dim controlCollectorUtility As New ControlWalker(myForm)
    instanceControls = setOfControls

  End Sub

  Public ReadOnly Property Controls() As Microsoft.VisualBasic.Collection
    Get
      Return instanceControls
    End Get
  End Property

  '*****
  'THis private class is used as a utiltiy to find all the controls within a container
  '*****
  Private Class ControlWalker
    Private unusedState As Object

    Public Sub New(ByVal theContainer As System.Windows.Forms.Control)
      'COPY ALL THE CONTROLS WITHIN THIS CONTROL TO THE COLLECTION
      If theContainer.HasChildren Then
        For Each aControl As System.Windows.Forms.Control In theContainer.Controls
          ' Each control is added before its children, so parents come first in the list; the
          ' starting container itself is never added.
          setOfControls.Add(aControl)
          Dim controlCollectorUtility As ControlWalker
          If aControl.HasChildren Then controlCollectorUtility = New ControlWalker(aControl)
        Next
      End If
    End Sub
  End Class

End Class
End Namespace
