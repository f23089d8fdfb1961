Imports TalvaLor, DorroLio

Namespace AppContext
''' <summary>
''' What the display program's windows and modules share: the main window (the owner of the
''' dialogs), the device-database server, the device list with its settings, the way the devices
''' are opened, and the communication server (element 0 is the one the program talks through).
''' </summary>
Module AppContext
    ''' <summary>The main window; its constructor sets it.</summary>
    Public MainForm As MelriZa.frmMDI
    ''' <summary>The device-database server (ipc://EFIECTIPCPort/EFIECTXMLServer).</summary>
    Public RemoteDeviceManager As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
    ''' <summary>The device list (DEVICE\*.XML) and the settings database.</summary>
    Public DeviceCatalog As New EvmeLor()
    Public AlterDeviceMode As EvmeLor.AlterDeviceEnum
    Public Devices() As ECTServerNode
End Module
End Namespace
