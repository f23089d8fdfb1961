Namespace IxdeLio
''' <summary>The window's views of the device drawn again after the device was read again from its ELF.</summary>
Module EditorElaborazioneTabCanModule

    ''' <summary>A channel's row was changed in the channels list and waits to be written into the device.</summary>
    Public ChannelItemChanged As Boolean

    ''' <summary>The window's title with the device's name and ELF.</summary>
    Public Sub DrawTabHead()
        DeviceEditor.frmDeviceEditor.SetTitle(SharedVars.MyRemotableDatabaseManagementInterfaceObj, extern_shared_IndiceDevice)
    End Sub

    Public Sub DrawVirtualCheckListView()
        If GetVirtualChannelsControl() IsNot Nothing Then GetVirtualChannelsControl().VIRTUALCHANNELS_ALL.Refresh()
    End Sub

    Public Sub DrawValuesCheckListView()
        If GetCalibrationValuesControl() IsNot Nothing Then GetCalibrationValuesControl().VALUES_ALL.Refresh()
    End Sub

End Module
End Namespace
