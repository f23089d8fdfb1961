' Holds one empty method whose calls run no code.
Imports System.Threading.Thread

Module Module1

    ''' <summary>
    ''' Friend keeps callers within this same assembly.
    ''' </summary>
    Friend Sub ForceAssemblyLoad()
    End Sub

End Module
