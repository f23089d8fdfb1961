' Answers whether a host replies to a ping within a timeout, and which host and port the system's
' default proxy picks for an address; each function catches its own exceptions and reports failure
' through its result or a ByRef flag.
Imports System.Text
Imports System.Net
Imports System.Net.NetworkInformation
Public Module NetworkModule

    Public Function VerificaSeIPRaggiungibile(ByVal ippolo As String, ByVal timeout As Integer) As Boolean
        Using pingSender As Ping = New Ping()
        Dim options As PingOptions = New PingOptions()
        ' Only this exact loopback literal skips the ping and counts as reachable; any other
        ' spelling is pinged.
        If ippolo = "127.0.0.1" Then Return True
        ' Create a buffer of 32 bytes of data to be transmitted. 
        options.DontFragment = True
        Dim data As String = "aaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaa"
        Dim buffer() As Byte = System.Text.Encoding.ASCII.GetBytes(data)
        Try
            ' timeout is in milliseconds; any exception, such as an unresolvable host name, yields
            ' False.
            Dim reply As PingReply = pingSender.Send(ippolo, timeout, buffer, options)
            Return reply.Status = IPStatus.Success
        Catch e1 As Exception
            Return False
        End Try
        End Using
    End Function
    'usando GetProxy(indirizzo).host si può scoprire il nome del proxy server
    Public Function GetProxyServerName(indirizzo As String, ByRef errore As Boolean) As String
        errore = False
        Try
            ' An address that isn't a valid absolute URI throws here, so errore becomes True and
            ' the result is empty; GetProxyServerPort does the same and returns 0.
            Return System.Net.WebRequest.DefaultWebProxy().GetProxy(New Uri(indirizzo)).Host
        Catch e As Exception
            errore = True
            Return ""
        End Try
    End Function
    'usando GetProxy(indirizzo).port si può scoprire la porta del proxy server
    Public Function GetProxyServerPort(indirizzo As String, ByRef errore As Boolean) As Integer
        errore = False
        Try
            Return System.Net.WebRequest.DefaultWebProxy().GetProxy(New Uri(indirizzo)).Port
        Catch e As Exception
            errore = True
            Return 0
        End Try
    End Function

End Module
