Option Strict On

Namespace MelriZa
Public Class ControlsCollection

  ''' <summary>
  ''' This instance's own list, filled by ControlWalker in the constructor.
  ''' </summary>
  Private setOfControls As Microsoft.VisualBasic.Collection

  Public Sub New(ByVal myForm As System.Windows.Forms.Control)
    setOfControls = New Microsoft.VisualBasic.Collection

    Dim controlCollectorUtility As New ControlWalker(myForm, setOfControls)

  End Sub

  Public ReadOnly Property Controls() As Microsoft.VisualBasic.Collection
    Get
      Return setOfControls
    End Get
  End Property

  '*****
  'THis private class is used as a utiltiy to find all the controls within a container
  '*****
  Private Class ControlWalker
    Private unusedState As Object

    Public Sub New(ByVal theContainer As System.Windows.Forms.Control, ByVal theSet As Microsoft.VisualBasic.Collection)
      'COPY ALL THE CONTROLS WITHIN THIS CONTROL TO THE COLLECTION
      If theContainer.HasChildren Then
        For Each aControl As System.Windows.Forms.Control In theContainer.Controls
          ' Each control is added before its children, so parents come first in the list; the
          ' starting container itself is never added.
          theSet.Add(aControl)
          Dim controlCollectorUtility As ControlWalker
          If aControl.HasChildren Then controlCollectorUtility = New ControlWalker(aControl, theSet)
        Next
      End If
    End Sub
  End Class

End Class
End Namespace
