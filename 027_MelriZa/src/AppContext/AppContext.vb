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
    Public Devices As List(Of ECTServerNode)

    ''' <summary>The menu texts and messages (lang\MelriZa.SDBX).</summary>
    Public LanguageData As New DataSet

    ''' <summary>The text ID of table form in the language chosen (MelriZaCommonModule.OperatorName); the ID itself when missing.</summary>
    Public Function LoadPhrase(ByVal form As String, ByVal ID As String, ByVal arg() As String) As String
        Return CalneZa.EvneZa.GetMenuItem(LanguageData, form, MelriZaCommonModule.OperatorName, ID, ID, arg)
    End Function
End Module
End Namespace
