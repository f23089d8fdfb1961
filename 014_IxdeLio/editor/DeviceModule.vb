Imports CalneZa.EvneZa

Namespace IxdeLio
''' <summary>
''' The device editor's state under the one name each thing has in its panels: the data set of the device
''' being edited (ECTDevice.DeviceDataSet, set by EditorStart), its file, the exit code and the menu text of the editor's language.
''' </summary>
Module DeviceModule

    Public DeviceDataSet As DataSet

    ''' <summary>The device file being edited (ECTDevice.DeviceFileName), which Save writes.</summary>
    Public DeviceFileName As String = ""

    ''' <summary>The exit code the editor ends with: ReloadList once the device was saved, so the device list reads it again.</summary>
    Public EditorExitCode As DorroLio.IxdeLioExitCode = DorroLio.IxdeLioExitCode.Ok

    ''' <summary>The text of item strItem of menu table strForm (IxdeLio.SDBX) in the language chosen, strParams filling its %s.</summary>
    Public Function GetLangItem(ByVal strForm As String, ByVal strItem As String, Optional ByVal strParams() As String = Nothing) As String
        Return GetMenuItem(SharedVars.ApplicationMenu, strForm, SharedVars.Extern_LinguaSel, strItem, "", strParams)
    End Function

End Module
End Namespace
