Imports lib_a2lgen_DN.ModuloA2l

Namespace DorroLio

    Partial Public Module ASAPExportModule

        ''' <summary>
        ''' The command line's ASAP2 export (/ASAP2EXPORT_*): the device deviceId, in the language
        ''' languageIndex, with the generator settings, output file, descriptors and log flag the
        ''' command line gave. messaggioerrore gets the generator's code (0 written cleanly).
        ''' </summary>
        Public Sub ExportASAP2(ByVal SharedVars As IxdeLioSharedVariablesClass, ByVal deviceId As String, ByVal languageIndex As Integer, ByVal replaceDisplayIdentifierWithAsap3Name As Boolean, ByVal replaceNameWithAsap3Name As Boolean, ByVal replaceRelatedChannelWithLabelIfMissing As Boolean, ByVal replacePeriodOnIdentifier As Boolean, ByVal replaceNumberOnIdentifier As Boolean, ByVal replaceIteratorOnIdentifier As Boolean, ByVal replaceSlashOnIdentifier As Boolean, ByRef messaggioerrore As Integer)
            Dim deviceIndex As Integer = SharedVars.ECTDevicesXMLClassObj.GetDevice_MainIndex(deviceId)
            Dim deviceFile As String = SharedVars.ECTDevicesXMLClassObj.CleanMultiDeviceSuffix(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(deviceIndex))
            ExportA2L(deviceFile, languageIndex, replaceDisplayIdentifierWithAsap3Name, replaceNameWithAsap3Name, Light_ECTDN.CommandLineOptions.Asap2ExportIniFile, Light_ECTDN.CommandLineOptions.Asap2ExportOutputFile, Light_ECTDN.CommandLineOptions.Asap2ExportDescriptorNames, Light_ECTDN.CommandLineOptions.Asap2ExportCreateLogFile, messaggioerrore)
        End Sub

    End Module

End Namespace
