' Counts each debugprint call in a module-level counter and exposes a public trace listener.
Imports System.Diagnostics


Module debugmodule

    Dim progressivo As Integer
    Public twtl As TextWriterTraceListener


    Sub debugprint(ByVal stringa As String)


        progressivo += 1
    End Sub
End Module
