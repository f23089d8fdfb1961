Imports System.Runtime.InteropServices

''' <summary>Strings handed to native code.</summary>
Public NotInheritable Class StringUtilities

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The address of a zero-terminated UTF-16 copy of text in unmanaged memory, for a native
    ''' call that takes a wide string. The copy lives until the process ends.
    ''' </summary>
    Public Shared Function GetStringAddress(ByVal text As String) As IntPtr
        Return Marshal.StringToHGlobalUni(text)
    End Function

End Class
