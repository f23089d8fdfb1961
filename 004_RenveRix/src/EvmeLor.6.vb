' Converts a device database into an XML file and files XML copies into a mirror folder tree
' sorted by version. ConvertDDBToXML loads the database tables into one DataSet and patches its
' TestIdDevice, Microchip and KernelID data. It then hands the DataSet to WriteDatasetXml, which
' writes through the remote interface when its server is enabled and locally otherwise. Either way
' it records the written DataSet in _datasetDictionary. CopyToBeautyMirror first moves any loose
' files in the mirror root into version folders through SpostaFileInBreauyMirrorInSottoCartelle,
' then copies the new file into its own version folder.
Imports System.Windows.Forms
Imports CalneZa
Imports CalneZa.FileModule

Partial Public Class EvmeLor
    Implements IDisposable
#Region "private vars"
#End Region

    ''' <summary>
    ''' Returns True whenever no exception escapes, even when the required tables are missing or the
    ''' write reports failure, so the result does not tell callers whether a file was written.
    ''' </summary>
    Public Function ConvertDDBToXML(ByVal ownerform As Form, ByVal MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface, ByVal NomeCompletoDDB As String, Optional ByVal NomeCompletoXML As String = "") As Boolean
        Dim SchemaOK As Boolean
        Dim dbOpenFlag As Boolean
        Dim MyElvenoBase As New EFITBaseNET
        Dim PathDDB As String = ""
        Dim NomeDDB As String = ""
        Dim EstDDB As String = ""
        ' Splits the DDB path into folder, name and extension; the name becomes the DataSet name,
        ' and the folder and name build the default XML path.
        CalneZa.FileModule.dividi_nome_file(NomeCompletoDDB, PathDDB, NomeDDB, EstDDB)
        ' The open comes before the Try, so the Finally disposes MyElvenoBase on every exit from
        ' the Try, including exceptions.
        ELVENODbModule.ELVENODbOpen(MyElvenoBase, NomeCompletoDDB, dbOpenFlag, "", False, False)
        Try
        Dim dsDataSetXMLComplessivo As New DataSet()
        dsDataSetXMLComplessivo.DataSetName = NomeDDB
        Dim tablelist() As String = {}
        ' The empty tablelist is passed as is; what gets loaded is decided by
        ' CaricaDatabaseTestoInDataSet.
        ELVENODbModule.CaricaDatabaseTestoInDataSet(MyElvenoBase, tablelist, dsDataSetXMLComplessivo)
        Dim contenutook As Boolean
        Dim writeCode1 As Byte
        Dim writeCode2 As Byte
        ' Marks every loaded row as unchanged, so the patches below are the only pending edits.
        dsDataSetXMLComplessivo.AcceptChanges()
        ' Conversion goes ahead only when CAN_Id, TabCan and Channels are all present; otherwise
        ' the Else shows the corruption message and nothing is written.
        If dsDataSetXMLComplessivo.Tables.Contains("CAN_Id") And dsDataSetXMLComplessivo.Tables.Contains("TabCan") And dsDataSetXMLComplessivo.Tables.Contains("Channels") Then
            Dim currow As DataRow()
            If dsDataSetXMLComplessivo.Tables("TabCan").Columns.Contains("TestIdDevice") Then
                Dim testiddevice As Boolean = True
                ' TabCan must have at least one row here, because row 0 is read directly; its
                ' TestIdDevice value is copied into the tables patched below.
                testiddevice = CBool(dsDataSetXMLComplessivo.Tables("TabCan").Rows(0).Item("TestIdDevice"))
                If dsDataSetXMLComplessivo.Tables.Contains("TabCanFW") Then
                    If Not dsDataSetXMLComplessivo.Tables("TabCanFW").Columns.Contains("TestIdDevice") Then
                        ' The column is added only when it is missing, so a TabCanFW table that
                        ' already has TestIdDevice keeps its own values.
                        dsDataSetXMLComplessivo.Tables("TabCanFW").Columns.Add(ELVENODbModule.AggiungiCampoXML("TestIdDevice", ELVENODbModule.ModelliDiDevice.ModelloGenericoMaster, Nothing))
                        For Each thisrow As DataRow In dsDataSetXMLComplessivo.Tables("TabCanFW").Rows
                            thisrow.Item("TestIdDevice") = testiddevice
                        Next
                    End If
                End If
                If dsDataSetXMLComplessivo.Tables.Contains("TabCanMap") Then
                    If Not dsDataSetXMLComplessivo.Tables("TabCanMap").Columns.Contains("TestIdDevice") Then
                        dsDataSetXMLComplessivo.Tables("TabCanMap").Columns.Add(ELVENODbModule.AggiungiCampoXML("TestIdDevice", ELVENODbModule.ModelliDiDevice.ModelloGenericoMaster, Nothing))
                        If dsDataSetXMLComplessivo.Tables("TabCanMap").Columns.Contains("MapInsideFW") Then
                            ' Only rows with MapInsideFW=2 receive the TabCan value; the other
                            ' rows keep whatever the new column holds.
                            currow = dsDataSetXMLComplessivo.Tables("TabCanMap").Select("MapInsideFW=2") ' cioe se firmware 
                            For f As Integer = 0 To currow.Length - 1
                                currow(f).Item("TestIdDevice") = testiddevice
                            Next
                        End If
                    End If
                End If
                If dsDataSetXMLComplessivo.Tables.Contains("MemoryMap") Then
                    If dsDataSetXMLComplessivo.Tables("MemoryMap").Columns.Contains("TestIdDevice") And dsDataSetXMLComplessivo.Tables("MemoryMap").Columns.Contains("ToDeviceVia") Then
                        ' 2 ^ 0 is 1, and Str(1) gives " 1" with a leading space, so the filter is
                        ' "ToDeviceVia= 1". Unlike the tables above, MemoryMap is only patched
                        ' when it already has both columns.
                        currow = dsDataSetXMLComplessivo.Tables("MemoryMap").Select("ToDeviceVia=" & Str(CByte(2 ^ 0))) ' cioe procedura
                        For f As Integer = 0 To currow.Length - 1
                            currow(f).Item("TestIdDevice") = testiddevice
                        Next
                    End If
                End If
            End If
            ' With no target given, the XML goes beside the DDB with the same name, e.g.
            ' folder\name.DDB becomes folder\name.XML.
            If NomeCompletoXML = "" Then NomeCompletoXML = PathDDB & "\" & NomeDDB & ".XML"
            Dim enamefromcode As String
            ' &H7F is 127; only a device with that CanAdr is checked for the EURO1 family.
            If CInt(dsDataSetXMLComplessivo.Tables("TabCan").Rows(0).Item("CanAdr")) = &H7F Then
                enamefromcode = CStr(dsDataSetXMLComplessivo.Tables("TabCan").Rows(0).Item("Descrizione"))
                ' The four name checks use Or, so all of them are evaluated. AndAlso then shows
                ' the Yes/No question only if at least one matches; any description containing
                ' "E1" is enough to trigger it.
                If (CalneZa.FileModule.GetFileWithoutExt(NomeCompletoDDB).ToUpper.Contains("EURO1") Or enamefromcode.ToUpper.Contains("EURO1") Or enamefromcode.ToUpper.Contains("EURO-1") Or enamefromcode.ToUpper.Contains("E1")) AndAlso MsgBox("Does the device" & vbCrLf & CalneZa.FileModule.GetFileWithoutExt(NomeCompletoDDB) & vbCrLf & "belong to the EURO1 family?", MsgBoxStyle.YesNo, "?") = MsgBoxResult.Yes Then
                    ' Adds a one-row Microchip table with both byte-order flags set to True; only
                    ' a Yes answer creates it.
                    dsDataSetXMLComplessivo.Tables.Add("Microchip")
                    With dsDataSetXMLComplessivo.Tables("Microchip")
                        .Columns.Add("MC_LSBMSB", Type.GetType("System.Boolean"))
                        .Columns.Add("MC_ForceTSAddressToMSBLSB", Type.GetType("System.Boolean"))
                        ' Rows.Add(1) creates the single row, and the next two lines set both of
                        ' its flags explicitly.
                        .Rows.Add(1)
                        .Rows(0).Item("MC_LSBMSB") = True
                        .Rows(0).Item("MC_ForceTSAddressToMSBLSB") = True
                    End With
                End If
            End If

            If dsDataSetXMLComplessivo.Tables.Contains("PrgProgrammerHeader") _
                   AndAlso dsDataSetXMLComplessivo.Tables("PrgProgrammerHeader").Columns.Contains("KernelID") Then
                ' With header rows present, KernelID is removed only when the kernel CAN id is in
                ' range; with no header rows, it is always removed.
                If dsDataSetXMLComplessivo.Tables("PrgProgrammerHeader").Rows.Count > 0 Then
                    If dsDataSetXMLComplessivo.Tables.Contains("CAN_Id") _
                               AndAlso dsDataSetXMLComplessivo.Tables("CAN_Id").Rows.Count > 0 _
                               AndAlso dsDataSetXMLComplessivo.Tables("CAN_Id").Columns.Contains("ToEcu_Kernel_CAN_Id") Then
                        ' Only row 0 of CAN_Id is read; the value returned by ValEsa decides the
                        ' removal below.
                        Dim dest = CalneZa.StringModule.ValEsa(CStr(dsDataSetXMLComplessivo.Tables("CAN_Id").Rows(0).Item("ToEcu_Kernel_CAN_Id")))
                        ' The range is exclusive: &H51 to &H59 (81 to 89) remove the column, while
                        ' &H50 and &H5A keep it.
                        If dest > &H50 And dest < &H5A Then
                            Try
                                ' A failed column removal is only logged and the write continues
                                ' with KernelID still present.
                                dsDataSetXMLComplessivo.Tables("PrgProgrammerHeader").Columns.Remove("KernelID")
                            Catch ex As Exception
                                CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                            End Try
                        End If

                    End If
                Else
                    Try
                        dsDataSetXMLComplessivo.Tables("PrgProgrammerHeader").Columns.Remove("KernelID")
                    Catch ex As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                    End Try
                End If
            End If
            ' contenutook is filled by the check but not read afterwards, so a failed memory-map
            ' check does not stop the write.
            ELVENODbModule.VerificaMemoryMap(dsDataSetXMLComplessivo, contenutook)
            CalneZa.DataSetUtilitiesModule.VerificaFormaleCampiDelleTabelleDelDataset(dsDataSetXMLComplessivo)
            ' Writes the DataSet with its schema through WriteDatasetXml; its Boolean result and
            ' status codes are not examined here.
            Me.WriteDatasetXml(ownerform, MyRemotableInterface, dsDataSetXMLComplessivo, NomeCompletoXML, XmlWriteMode.WriteSchema, False, SchemaOK, writeCode1, writeCode2)
        Else
            MsgBox("DDB is corrupted or incomplete." & vbCrLf & "Can't be converted to XML:" & NomeCompletoXML, MsgBoxStyle.Exclamation, "")
        End If
        ' This sits inside the Try, so the DataSet is not disposed when an exception is thrown;
        ' the Finally only releases MyElvenoBase.
        dsDataSetXMLComplessivo.Dispose()
        Finally
        MyElvenoBase.Dispose()
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Takes the server route or the local route, and records the DataSet in _datasetDictionary
    ''' only when the chosen writer returns True. The ByRef status codes and flags pass straight
    ''' through from the writer to the caller and to the dictionary entry.
    ''' </summary>
    Private Function WriteDatasetXml(ByVal ownerform As Windows.Forms.Form, ByVal remoteInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface, ByVal dsData As DataSet, ByVal fileName As String, ByVal writeMode As XmlWriteMode, ByVal writeOption As Boolean, ByRef schemaOk As Boolean, ByRef statusCode1 As Byte, ByRef statusCode2 As Byte, Optional ByVal extraOption As Boolean = False, Optional ByVal extraText As String = "", Optional ByRef resultFlag1 As Boolean = False, Optional ByRef resultFlag2 As Boolean = False) As Boolean

        Dim result As Boolean = False
        Dim xmlServerEnable As Boolean
        If Not remoteInterface Is Nothing Then
            Try
                ' An exception while reading ServerEnable is treated as a disabled server, so the
                ' write falls back to the local writer instead of failing.
                xmlServerEnable = remoteInterface.ServerEnable
            Catch ex As Exception
                xmlServerEnable = False
            End Try
        Else
            xmlServerEnable = False
        End If

        If xmlServerEnable Then ' il server se nel caso serva e' uno solo

            Dim oDateTime_updated As Date ' questo e' l'oggetto che torna indietro dal server con la data aggiornata
            result = remoteInterface.MyWriteXML_device_WithoutNullFields(ownerform, dsData, fileName, oDateTime_updated, writeMode, writeOption, schemaOk, statusCode1, statusCode2, extraOption, extraText, resultFlag1, resultFlag2)
            If result Then
                ' On the server route, the dictionary stores the timestamp the server returns
                ' after the write.
                Me._datasetDictionary.SetDataset(fileName, True, False, dsData, oDateTime_updated, 1, True, True, statusCode1, statusCode2, resultFlag1, resultFlag2)
            End If
        Else
            result = Me._xmlHelper.MyWriteXML_device_WithoutNullFields_NOSERVER(ownerform, dsData, fileName, writeMode, writeOption, schemaOk, statusCode1, statusCode2, extraOption, extraText, resultFlag1, resultFlag2)
            If result Then
                ' On the local route, the timestamp is the modification time of the file just
                ' written, read from disk.
                Dim oDateTime_updated As Date = FileDateTime(fileName) ' questo e' un oggetto fasullo in quanto il dataset non verra' piu' usato
                Me._datasetDictionary.SetDataset(fileName, True, False, dsData, oDateTime_updated, 1, True, True, statusCode1, statusCode2, resultFlag1, resultFlag2)
            End If

        End If
        Return result
    End Function

#Region "valuta XML beauty mirror copy"

    ''' <summary>
    ''' Copies nomeFileXML into XMLBeautyMirror\Major.Minor under the file's own folder, but only
    ''' when the registry setting is enabled. For example, folder\A.XML at version 2.5 ends up as
    ''' folder\XMLBeautyMirror\2.5\A.XML.
    ''' </summary>
    Private Sub CopyToBeautyMirror(ByVal MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface, ByVal nomeFileXML As String, ByVal mmaiunverude As CalneZa.VersionModule.MyVersion, ByVal SeServerOnlineSubitoTimestamp As Boolean)
        Dim val As Boolean = False
        Try

            ' A missing setting, or one that cannot be read, is created with value 1 and treated
            ' as enabled; any other stored value except 1 disables the mirror.
            Dim verifval = CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue("XMLBeautyMirrorEnable", Nothing)
            If verifval Is Nothing Then
                Const DATAEnaRollingCode As Integer = 1
                CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("XMLBeautyMirrorEnable", DATAEnaRollingCode)
                val = True
            Else

                val = CInt(verifval) = 1
            End If
        Catch ex As Exception
            Const DATAEnaRollingCode As Integer = 1
            CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("XMLBeautyMirrorEnable", DATAEnaRollingCode)
            val = True

        End Try
        If val Then

            Try
                Dim dst As New DataSet
                If SeServerOnlineSubitoTimestamp Then
                    Dim bavalid As Boolean
                    Dim avalid As Boolean
                    ' The file is read into a DataSet that is discarded right away; none of its
                    ' contents are used for the copy.
                    MyReadXML_general(MyRemotableInterface, dst, nomeFileXML, bavalid, avalid)
                End If
                dst.Dispose()

                Dim nomefile As String = CalneZa.FileModule.GetFileAndExt(nomeFileXML) ' <CANSW>_<NumDataset>.XML indicando con <> cosa scrivere
                Dim destdir = CalneZa.FileModule.GetPath(nomeFileXML) & "\XMLBeautyMirror"
                If Not IO.Directory.Exists(destdir) Then
                    IO.Directory.CreateDirectory(destdir)
                Else
                    ' Loose XML files already in the mirror root are first moved into their own
                    ' version folders, so the root itself never receives the copy.
                    If IO.Directory.GetFiles(destdir, "*.XML").Length > 0 Then
                        SpostaFileInBreauyMirrorInSottoCartelle(MyRemotableInterface, destdir, Nothing)
                    End If
                End If
                destdir = CalneZa.FileModule.GetPath(nomeFileXML) & "\XMLBeautyMirror\" & CStr(mmaiunverude.Major).Trim & "." & CStr(mmaiunverude.Minor).Trim
                If Not IO.Directory.Exists(destdir) Then
                    IO.Directory.CreateDirectory(destdir)
                End If

                ' The copy is made with the overwrite flag set, so an existing mirror copy with
                ' the same name and version folder is replaced. Any failure in this block is only
                ' logged.
                CalneZa.FileModule.File_SafeCopy(nomeFileXML, destdir & "\" & nomefile, True)
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Moves every XML file in the mirror root into a Major.Minor subfolder, using the Version
    ''' table read from each file.
    ''' </summary>
    Public Sub SpostaFileInBreauyMirrorInSottoCartelle(ByVal MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface, ByVal direBeautyMirror As String, Optional ByVal progressolocale As BarForm = Nothing)
        Dim tmp = IO.Directory.GetFiles(direBeautyMirror, "*.XML")
        ' A file with no Version rows is filed under 0.0, as a device written without one is.
        Dim maiunverude As VersionModule.MyVersion
        For f As Integer = 0 To tmp.Length - 1
            Dim fil = tmp(f)
            Dim dst As New DataSet
            maiunverude = Nothing

            Dim filevalido As Boolean = False
            Try

                Dim bavalid As Boolean
                Dim avalid As Boolean
                ' Any exception while reading the file or converting its Version fields sends
                ' control to the Catch, which deletes the file.
                MyReadXML_general(MyRemotableInterface, dst, fil, bavalid, avalid)
                If dst.Tables.Contains("Version") AndAlso dst.Tables("Version").Rows.Count > 0 Then
                    maiunverude.Major = CInt(dst.Tables("Version").Rows(0).Item("Major"))
                    maiunverude.Minor = CInt(dst.Tables("Version").Rows(0).Item("Minor"))
                    maiunverude.Build = CInt(dst.Tables("Version").Rows(0).Item("Build"))
                    maiunverude.Revision = CInt(dst.Tables("Version").Rows(0).Item("Revision"))
                End If

                dst.Dispose() ' add 335 CLEAN and GROUP MODE

                filevalido = True
            Catch ex As Exception
                IO.File.Delete(fil)
                filevalido = False
            End Try

            If filevalido Then
                Try
                    Dim destdir = direBeautyMirror & "\" & CStr(maiunverude.Major).Trim & "." & CStr(maiunverude.Minor).Trim
                    If Not IO.Directory.Exists(destdir) Then
                        IO.Directory.CreateDirectory(destdir)
                        ' The progress bar maximum grows by one for each new folder created, not
                        ' for each file moved.
                        If progressolocale IsNot Nothing Then
                            Dim val1 As Integer
                            Dim val2 As Boolean
                            progressolocale.GetMax(val1, val2)
                            progressolocale.SetMax(val1 + 1, val2)
                        End If
                    End If
                    Dim destfile = destdir & "\" & CalneZa.FileModule.GetFileAndExt(fil)

                    ' An existing file of the same name in the version folder is deleted before
                    ' the move, so the root file replaces it. If the move fails, the error is
                    ' swallowed and the file stays in the root.
                    If IO.File.Exists(destfile) Then
                        IO.File.Delete(destfile)
                    End If
                    IO.File.Move(fil, destfile)
                Catch ex As Exception

                End Try
            End If
        Next
    End Sub

#End Region


    ''' <summary>
    ''' Normalises the name to its XML form, reads it, and reports whether the loaded DataSet has a
    ''' table with that name. Exceptions from the read are not caught here.
    ''' </summary>
    Public Function EdbEsisteTabellaFileXML(ByVal MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface, ByVal filone As String, ByVal Nometabella As String) As Boolean
        Dim esiste As Boolean
        filone = xmlforce(filone)
        Dim dst As New DataSet
        Dim bavalid As Boolean
        Dim avalid As Boolean
        MyReadXML_general(MyRemotableInterface, dst, filone, bavalid, avalid)
        esiste = dst.Tables.Contains(Nometabella)
        dst.Dispose()
        Return esiste
    End Function

    ''' <summary>
    ''' Returns the whole path in upper case and replaces any non-XML extension with XML; for
    ''' example, c:\data\dev.ddb becomes C:\DATA\DEV.XML. A path already ending in .xml is only
    ''' upper-cased.
    ''' </summary>
    Public Function xmlforce(ByVal NomeCompleto As String) As String ' questa funzione e' necessaria perche' ho storicamente due sistemi che permettevano sia DDB che XML. Quindi al di fuori dalla open devo verificare che il DDB esista ed eventualmente sostituire lo XML

        Dim PathF As String = ""
        Dim NomeF As String = ""
        Dim EstensioneF As String = ""
        dividi_nome_file(NomeCompleto, PathF, NomeF, EstensioneF)
        Dim NomeCompletoV As String
        If UCase(EstensioneF) = "XML" Then
            NomeCompletoV = UCase(NomeCompleto)
        Else
            NomeCompletoV = UCase(PathF & "\" & NomeF & ".XML")
        End If
        Return NomeCompletoV
    End Function

End Class
