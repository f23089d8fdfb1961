' Refreshes the shared IsAuthorized flag from the authorization data of the first connected
' device. The flag is left False if the connection is closed or the read fails.
Imports CalneZa.MathModule

Namespace Hardware.Authorization

Module AuthorizationChecks

    Public LastStatusCode As Integer
    Public IsAuthorized As Boolean

    Public Sub RefreshAuthorization(ByVal e As Boolean)
        Dim readOk As Boolean
        ' Clearing the flag first means every early exit below leaves it False.
        IsAuthorized = False
        ApplicationSession.BusyIndicator.Show()
        If (Not DeviceContext.Connection.IsOpen) Then Exit Sub
        Dim Bit8Temp As Byte
        Dim i As Short
        Dim k As Byte
        Dim DatoRitornoVincoli(31) As Byte
        ' Fills the 32-byte buffer from device 0, passing e through unchanged.
        readOk = DeviceContext.Connection.Devices(0).ECTCommObj.SCO_LeggiAutorizzazioni(DatoRitornoVincoli, e)
        ApplicationSession.BusyIndicator.Hide()
        If (Not readOk) Then Exit Sub
        i = 14
        k = 1
        ' With i = 14, the byte checked is buffer index 15.
        Bit8Temp = DatoRitornoVincoli(i + 1)
        If (valore_dei_bit(Bit8Temp, k, k, False) = 1) Then
            IsAuthorized = True
        Else
            IsAuthorized = False
        End If
    End Sub
End Module
End Namespace
