Namespace MelriZa
''' <summary>
''' What the options form (frmSetCom) changes outside itself: the open calibration-array editors
''' reload their table with the new editing options, and the serial ports present are listed.
''' </summary>
Module EditorManager
    ''' <summary>Every calibration-array editor open on a page loads its table again.</summary>
    Public Sub RefreshOpenEditors()
        For Each window As Integer In MelriZaCommonModule.ControlCache.Keys
            For Each ctrl As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(window).Values
                If ctrl.tipo = 104 OrElse ctrl.tipo = 105 Then
                    Dim found As Boolean
                    Dim editor As Controllo_tipo_CalibrationArray = MelriZaCommonModule.ItemControllers(window).GetCalibrationArray(ctrl.MyKeyInCollection, found)
                    If found Then editor.Ricaricami()
                End If
            Next
        Next
    End Sub

    ''' <summary>Marks available(n) True for each port COMn present, False for the others.</summary>
    Public Sub FindSerialPortsAvaliables(ByVal available() As Boolean)
        Array.Clear(available, 0, available.Length)
        For Each port As String In System.IO.Ports.SerialPort.GetPortNames()
            Dim n As Integer
            If port.StartsWith("COM") AndAlso Integer.TryParse(port.Substring(3), n) AndAlso n <= UBound(available) Then available(n) = True
        Next
    End Sub
End Module

End Namespace
