' Process-wide device state held in public module fields, all starting as Nothing.
Namespace DeviceConfiguration
Module DeviceStateStore

    Public SelectedDeviceName As String

    '设备地址 设备信息
    Public DeviceMapsByName As Dictionary(Of String, CalneZa.DeviceMapClass)

    Public DeviceXmlData As DorroLio.XMLClass

End Module
End Namespace
