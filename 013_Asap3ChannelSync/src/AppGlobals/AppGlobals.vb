Imports CalneZa

Namespace AppGlobals
''' <summary>The settings of the ASAP3 link (FrmSetCom) and where they are kept.</summary>
Module AppGlobals
    ''' <summary>Zero-based COM port (2 is COM3), -1 none; baud-rate code 0..5 (see GetBaudRate).</summary>
    Public ComNumberSerialPort As Integer = -1
    Public BaudRateSerialPort As Integer
    Public TCPPort As Integer = 22222
    Public SerialPortPresent(255) As Boolean
    Public SerialPortsEnabled As Boolean = True
    ''' <summary>The settings database's user (the profile) and whether the device files may be changed.</summary>
    Public CodiceFlussoVB As String = "DEFAULT"
    Public IDDeviceToAlter As DorroLio.EvmeLor.AlterDeviceEnum = DorroLio.EvmeLor.AlterDeviceEnum.CanAlterDevice
    Public GeneralSettingsData As ECTGPSettings

    ''' <summary>present(n) is True for each COMn port of this machine.</summary>
    Public Sub CheckSerialPorts(ByRef present() As Boolean)
        Array.Clear(present, 0, present.Length)
        For Each name As String In System.IO.Ports.SerialPort.GetPortNames()
            Dim n As Integer
            If name.StartsWith("COM") AndAlso Integer.TryParse(name.Substring(3), n) AndAlso n <= UBound(present) Then present(n) = True
        Next
    End Sub

    ''' <summary>Reads the settings that FrmSetCom saves: transport, TCP port, calibration, COM port and baud rate.</summary>
    Public Sub LoadSettings()
        Dim data As DorroLio.EvmeLor = DeviceSession.AppContext.SharedData
        Dim iface = DeviceSession.AppContext.RemoteInterface
        If GeneralSettingsData Is Nothing Then GeneralSettingsData = New ECTGPSettings(Environment.SpecialFolder.ApplicationData, My.Application.Info.AssemblyName)
        ' TCP (1) unless the serial port (0) was chosen.
        Asap3ClassLibrary.Asap3Shared.ASAP3CommunicationMode = If(data.Carica_Settaggi(iface, IDDeviceToAlter, CodiceFlussoVB, "ASAP3", "Type").Trim = "0", Asap3ClassLibrary.Asap3Shared.transport.RS232, Asap3ClassLibrary.Asap3Shared.transport.TCPIP)
        TCPPort = CInt(Val(data.Carica_Settaggi(iface, IDDeviceToAlter, CodiceFlussoVB, "ASAP3", "Port")))
        If TCPPort < 1024 Or TCPPort > 49151 Then TCPPort = 22222
        GlobalVariables.CalibrationEnabled = CInt(Val(data.Carica_Settaggi(iface, IDDeviceToAlter, CodiceFlussoVB, "ASAP3", "CalibrationEnabled")))
        Integer.TryParse(GeneralSettingsData.GetGeneralSetting("ASAPSerialPortAddress", "-1").settingValue, ComNumberSerialPort)
        Integer.TryParse(GeneralSettingsData.GetGeneralSetting("ASAPSerialPortBaudRate", "0").settingValue, BaudRateSerialPort)
    End Sub
End Module
End Namespace

''' <summary>Calibration over ASAP3 (SELECT/GET/PUT_LOOK_UP_TABLE): 1 on, 0 off.</summary>
Module GlobalVariables
    Public CalibrationEnabled As Integer
End Module

Namespace Globals
Module SessionState
    ''' <summary>Set while a modal dialog of this program is open.</summary>
    Public enableTimer As Boolean
End Module
End Namespace
