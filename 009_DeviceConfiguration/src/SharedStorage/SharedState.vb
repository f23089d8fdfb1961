' Process-wide state shared by every device-management instance: application folder, device maps,
' XML accessor.
Imports CalneZa.CommonModuleAC

Namespace SharedStorage
    Module SharedState
        Public AppDirectory As String
        Public DeviceMaps As Dictionary(Of String, CalneZa.DeviceMapClass)
        Public XmlAccess As DorroLio.XMLClass
    End Module


End Namespace
