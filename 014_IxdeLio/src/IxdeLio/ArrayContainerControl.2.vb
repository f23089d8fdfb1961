' Converts between numeric type IDs and type names by linear search over TypeIDList and
' TypeNameList, read at the same index, so both must stay aligned.
Imports System.Windows.Forms

Namespace IxdeLio
Partial Public Class ArrayContainerControl
    Inherits System.Windows.Forms.UserControl

    Public WithEvents Validazione As System.Windows.Forms.ToolStripButton
    Friend WithEvents sp5 As SMcMaster.TabSchemeProvider
    Friend WithEvents sp4 As SMcMaster.TabSchemeProvider

    ''' <summary>
    ''' First match wins; an unknown ID returns an empty string.
    ''' </summary>
    Private Function get_name_type(ByVal TypeID_In As Integer) As String
        Dim RetStr As String = ""
        For i As Integer = 0 To TypeIDList.Count - 1
            If TypeIDList(i) = TypeID_In Then
                RetStr = TypeNameList(i)
                Exit For
            End If
        Next
        Return RetStr
    End Function

    ''' <summary>
    ''' An unmatched name returns 0, indistinguishable from a real ID of 0.
    ''' </summary>
    Private Function get_ID_type(ByVal TypeName_In As String) As Integer
        Dim RetVal As Integer = 0
        For i As Integer = 0 To TypeNameList.Count - 1
            If TypeNameList(i) = TypeName_In Then
                RetVal = TypeIDList(i)
                Exit For
            End If
        Next
        Return RetVal
    End Function

End Class
End Namespace
