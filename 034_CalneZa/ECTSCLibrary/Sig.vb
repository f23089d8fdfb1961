Imports System.Reflection

''' <summary>Whether an assembly comes from the suite's own signed build.</summary>
Public NotInheritable Class Sig

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True only when the assembly at path carries a strong-name key and it is the key this
    ''' library is signed with. An unsigned build, a file that is no assembly or a missing file
    ''' gives False, so the caller's rights check stays in force.
    ''' </summary>
    Public Shared Function CheckSignature(ByVal path As String) As Boolean
        Dim own() As Byte = GetType(Sig).Assembly.GetName().GetPublicKeyToken()
        If own Is Nothing OrElse own.Length = 0 Then Return False
        Try
            Dim other() As Byte = AssemblyName.GetAssemblyName(path).GetPublicKeyToken()
            Return other IsNot Nothing AndAlso other.SequenceEqual(own)
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
