Imports CalneZa.EvneZa

Namespace IxdeLio
''' <summary>
''' The device editor's state under the one name each thing has in its panels: the data set of the device
''' being edited (ECTDevice.DeviceDataSet, set by EditorStart) and the menu text of the editor's language.
''' </summary>
Module DeviceModule

    Public DeviceDataSet As DataSet

    ''' <summary>The text of item strItem of menu table strForm (IxdeLio.SDBX) in the language chosen, strParams filling its %s.</summary>
    Public Function GetLangItem(ByVal strForm As String, ByVal strItem As String, Optional ByVal strParams() As String = Nothing) As String
        Return GetMenuItem(SharedVars.ApplicationMenu, strForm, SharedVars.Extern_LinguaSel, strItem, "", strParams)
    End Function

End Module
End Namespace
