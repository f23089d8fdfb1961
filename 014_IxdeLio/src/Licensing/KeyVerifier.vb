' Checks a supplied key against text decoded from the bytes that cooler returns; the other
' procedures either do nothing or return a constant.
Imports CalneZa.BriraLix
Imports CalneZa.StringModule
Imports System.Text

Namespace Licensing
Module KeyVerifier

    Public KeyFlag As Boolean
    Public KeyText As String
	Public Sub Initialize()
    End Sub
	Public Function GetVersionNumber() As Integer

        Return 4

	End Function
    Public Sub Shutdown()

   End Sub
	Public Function IsKeyValid(e As String) As Boolean
		Dim m As Byte()
		m = cooler()
		' Only the first 100 bytes are decoded as ASCII, and GetString throws if cooler returns
		' fewer bytes than that.
		Return e = PULISCI_STRINGA(Encoding.ASCII.GetString(m, 0, 100), False)
	End Function
End Module
End Namespace
