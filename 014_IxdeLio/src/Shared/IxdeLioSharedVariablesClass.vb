Namespace DorroLio

    ''' <summary>
    ''' The state the device manager and the device editor share with the device classes: the
    ''' device list, the remoting interfaces, the menu texts and the current language and user.
    ''' </summary>
    Public Class IxdeLioSharedVariablesClass
        Public ECTDevicesXMLClassObj As EvmeLor
        Public MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
        Public MyRemotable32AgentInterfaceObj As GallaNor.RemotableCOMMInterface
        Public MyAlterParameter As EvmeLor.AlterDeviceEnum = EvmeLor.AlterDeviceEnum.CanAlterDevice
        Public ApplicationMenu As DataSet
        Public CommonMenu As DataSet
        Public Extern_LinguaSel As String = "L0"
        Public extern_Selected_Language As Integer
        Public extern_UltimoIndicelingua As Integer = 1
        Public LanguageNames(1) As String
        Public CurrentForm As Form
        Public extern_DialogIsActive As Boolean
        Public extern_UserName As String = "DEFAULT"
        Public SlaveMode As Boolean
        Public extern_XMLBeautyMirrorEnable As Boolean
        Public extern_INCACompatibilityFlag As Boolean
        Public extern_CheckELFDateEnable As Boolean
        Public extern_TraslationsAreCollapsed As Boolean
    End Class

End Namespace
