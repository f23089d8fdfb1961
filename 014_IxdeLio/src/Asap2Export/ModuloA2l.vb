Imports System.IO
Imports System.Xml

Namespace lib_a2lgen_DN

    ''' <summary>
    ''' The ASAP2 (.A2L) export of a device through the generator lib_a2lgen_DN: the command line's
    ''' /ASAP2EXPORT_* options (ExportASAP2) and the device editor's export end in ExportA2L.
    ''' </summary>
    Public Module ModuloA2l

        ''' <summary>
        ''' Writes outputFile from deviceFile and the generator settings iniFile. The descriptions are
        ''' those of languageIndex (VarNameL/DescL columns); useAsap3DisplayId and useAsap3Name take
        ''' the display identifier and the name from the ASAPName column where it is filled;
        ''' descriptors, when not empty, keeps only the calibrations of those descriptors
        ''' (CalibrationTypeID). exportResult is the generator's code, 0 when the file was written
        ''' cleanly; its text is A2lgenGetError's.
        ''' </summary>
        Public Sub ExportA2L(ByVal deviceFile As String, ByVal languageIndex As Integer, ByVal useAsap3DisplayId As Boolean, ByVal useAsap3Name As Boolean, ByVal iniFile As String, ByVal outputFile As String, ByVal descriptors As List(Of String), ByVal createLogFile As Boolean, ByRef exportResult As Integer)
            Dim generatorFile As String = deviceFile
            If outputFile = "" Then outputFile = Path.ChangeExtension(deviceFile, ".a2l")
            Dim tempFolder As String = ""
            If File.Exists(deviceFile) AndAlso (useAsap3DisplayId Or useAsap3Name Or (descriptors IsNot Nothing AndAlso descriptors.Count > 0)) Then
                Dim device As New DataSet
                device.ReadXml(deviceFile, XmlReadMode.ReadSchema)
                For Each table As DataTable In device.Tables
                    If descriptors IsNot Nothing AndAlso descriptors.Count > 0 AndAlso table.TableName.StartsWith("Calibration") AndAlso table.Columns.Contains("CalibrationTypeID") Then
                        For Each row As DataRow In table.Select()
                            If Not descriptors.Contains(Convert.ToString(row("CalibrationTypeID")).ToUpper()) Then row.Delete()
                        Next
                    End If
                    UseAsap3Names(table, languageIndex, useAsap3DisplayId, useAsap3Name)
                Next
                device.AcceptChanges()
                ' The copy keeps the device's file name, which the generator writes as the PROJECT name.
                tempFolder = Path.Combine(Path.GetTempPath(), "a2l_" & Guid.NewGuid().ToString("N"))
                Directory.CreateDirectory(tempFolder)
                generatorFile = Path.Combine(tempFolder, Path.GetFileName(deviceFile))
                device.WriteXml(generatorFile, XmlWriteMode.WriteSchema)
            End If
            exportResult = New Lib_a2lgen_DN().A2lgenDoA2L(iniFile, generatorFile, outputFile, CByte(If(createLogFile, 1, 0)), CByte(languageIndex))
            If tempFolder <> "" Then Directory.Delete(tempFolder, True)
        End Sub

        ''' <summary>
        ''' Where a row of table has an ASAP3 name (ASAPName), it stands for its name in language
        ''' languageIndex (useAsap3DisplayId) and for its FactoryName (useAsap3Name).
        ''' </summary>
        Public Sub UseAsap3Names(ByVal table As DataTable, ByVal languageIndex As Integer, ByVal useAsap3DisplayId As Boolean, ByVal useAsap3Name As Boolean)
            If Not table.Columns.Contains("ASAPName") Then Exit Sub
            For Each row As DataRow In table.Select()
                Dim asapName As String = Convert.ToString(row("ASAPName"))
                If asapName = "" Then Continue For
                If useAsap3DisplayId AndAlso table.Columns.Contains("VarNameL" & languageIndex) Then row("VarNameL" & languageIndex) = asapName
                If useAsap3Name AndAlso table.Columns.Contains("FactoryName") Then row("FactoryName") = asapName
            Next
        End Sub

    End Module

End Namespace
