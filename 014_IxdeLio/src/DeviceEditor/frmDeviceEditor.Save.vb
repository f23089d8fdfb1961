Namespace DeviceEditor
''' <summary>
''' Save: the device's data set written back into its file (device extern_shared_IndiceDevice of the
''' list) through the device list, after which the editor ends with ReloadList so the list reads it
''' again; and the question ChiusuraProgetto asks when the window closes with changes.
''' </summary>
Partial Friend Class frmDeviceEditor

    ''' <summary>How Save writes the device: 0 into its own file.</summary>
    Private CurrentSaveProjectType As Integer

    Public Function SaveProject(ByVal askFirst As Boolean, ByVal saveType As Integer) As Boolean
        If askFirst AndAlso MsgBox(GetLangItem(Me.Name, "BUTTON_CMD2"), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Return False
        Dim versionUpdated, encrypted, passwordProtected As Boolean
        Dim written As Boolean = SharedVars.ECTDevicesXMLClassObj.MyWrite_DEVICE_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyRemotable32AgentInterfaceObj, DeviceDataSet, extern_shared_IndiceDevice, False, False, "", versionUpdated, encrypted, passwordProtected)
        If Not written Then Return False
        DeviceDataSet.AcceptChanges()
        SetChangedflag(False)
        EditorExitCode = DorroLio.IxdeLioExitCode.ReloadList
        Return True
    End Function

    ''' <summary>The device read again from its file (device extern_shared_IndiceDevice of the list), after the file was moved or rewritten.</summary>
    Public Sub ReloadDeviceData()
        Dim device As New DorroLio.ECTDevice(SharedVars, False, extern_shared_IndiceDevice)
        If Not device.Loaded Then Exit Sub
        DeviceDataSet = device.DeviceDataSet
        DeviceFileName = device.DeviceFileName
    End Sub

    ''' <summary>Yes saves, No leaves the changes, Cancel keeps the window open.</summary>
    Public Function AskSaveProject() As MsgBoxResult
        Dim answer As MsgBoxResult = MsgBox(GetLangItem(Me.Name, "BUTTON_CMD2") & "?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, Text)
        If answer = MsgBoxResult.Yes AndAlso Not SaveProject(False, CurrentSaveProjectType) Then Return MsgBoxResult.Cancel
        Return answer
    End Function

End Class
End Namespace
