' Declares nested value structures and delegate signatures for DisplayController; none carries
' logic of its own.
Imports DevComponents.DotNetBar
Imports TalvaLor

Namespace DisplayEditor
Partial Friend Class DisplayController

   Public Structure SelectionEntry
      Dim Text As String
      Dim Index As Integer
   End Structure
   Public Structure FileCount
      Dim FileName As String
      Dim Occurrences As Integer
   End Structure

   ''' <summary>
   ''' Dim fields in a structure are public; edges are kept as absolute coordinates, not as a size.
   ''' </summary>
   Private Structure ControlBounds
      Dim Left As Integer
      Dim Top As Integer
      Dim Right As Integer
      Dim Bottom As Integer
   End Structure

   ''' <summary>
   ''' Unlike ControlBounds, this keeps origin plus extent, so the right edge is X + Width.
   ''' </summary>
   Private Structure IntFrame
      Dim X As Integer
      Dim Y As Integer
      Dim Width As Integer
      Dim Height As Integer
   End Structure

   Public Delegate Sub BarCallback(ByVal b As Bar)

   Public Delegate Sub ControlScaleHandler(ByVal contro As CtrlWinClass, ByVal value As Double)
   Public Delegate Sub ControlTextHandler(ByVal contro As CtrlWinClass, ByVal testo As String)

End Class
End Namespace
