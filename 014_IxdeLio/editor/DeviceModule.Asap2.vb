Namespace IxdeLio
Partial Module DeviceModule

    ''' <summary>
    ''' Table tableName of a copy of the device as the HTML page shows it: where an object has an ASAP3 name (ASAPName), it stands
    ''' for its name in language languageIndex (useAsap3DisplayId) and for its FactoryName (useAsap3Name), as in the ASAP2 export.
    ''' </summary>
    Public Sub ApplyAsap3Names(ByVal device As DataSet, ByVal tableName As String, ByVal languageIndex As Integer, ByVal useAsap3DisplayId As Boolean, ByVal useAsap3Name As Boolean)
        lib_a2lgen_DN.ModuloA2l.UseAsap3Names(device.Tables(tableName), languageIndex, useAsap3DisplayId, useAsap3Name)
    End Sub

End Module
End Namespace
