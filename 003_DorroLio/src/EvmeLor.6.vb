' Saves, mirrors and inspects XML device databases, sending work either to a remote interface or
' to local handlers. A write goes through the remote server when it reports itself enabled, and
' otherwise through _localXmlHandler. Either way, a successful write refreshes the shared
' _datasetCache with the file's timestamp. The beauty mirror copies a database file into a
' "Major.Minor" subfolder under XMLBeautyMirror beside it. Before that copy, any loose XML files
' left at the mirror root are sorted into their own version folders by reading each file's Version
' table.
Imports System.IO
Imports System.Windows.Forms
Imports CalneZa
Namespace Global.DorroLio

Partial Public Class EvmeLor

#Region " XML database "
    ''' <summary>
    ''' Returns True only when the chosen writer succeeds, and _datasetCache is updated only in that
    ''' case. A failed write leaves the cached entry for FileWithoutExt as it was.
    ''' </summary>
    Private Function WriteDatasetToXml(Owner As Form, MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, DataSet As DataSet, FileWithoutExt As String _
                                    , XmlMode As XmlWriteMode, OelCopyForeignKey As Boolean, ByRef stringIsDirty As Boolean, ByRef stringIsReadonly As Byte, ByRef securityLevel As Byte, Optional opParamVirtualIsBanned As Boolean = False, Optional opversion As String = "" _
                                    , Optional ByRef opFirstFlag As Boolean = False, Optional ByRef opSecondFlag As Boolean = False) As Boolean
        Dim retbool As Boolean = False
        Dim myserverenable As Boolean = False
        ' If reading ServerEnable throws, the server is treated as disabled, so an unreachable
        ' remote falls back to the local writer instead of failing the save.
        If MyRemotableInterface IsNot Nothing Then
            Try
                myserverenable = MyRemotableInterface.ServerEnable
            Catch ex As Exception
                myserverenable = False
            End Try
        Else
            myserverenable = False
        End If
        Dim nowFile As Date
        If myserverenable Then
            ' No window to the server, as in MyReadXML_device_MACRO.
            retbool = MyRemotableInterface.MyWriteXML_device_WithoutNullFields(Nothing, DataSet, FileWithoutExt, nowFile, XmlMode _
                                                      , OelCopyForeignKey, stringIsDirty, stringIsReadonly, securityLevel, opParamVirtualIsBanned, opversion, opFirstFlag, opSecondFlag)
            If retbool Then
                ' On the server path, the cache timestamp is nowFile as passed to the remote
                ' write, not a value read from the local disk.
                _datasetCache.SetDataset(FileWithoutExt, True, False, DataSet, nowFile, 1, True, True, stringIsReadonly, securityLevel, opFirstFlag, opSecondFlag)
            End If
        Else
            retbool = _localXmlHandler.MyWriteXML_device_WithoutNullFields_NOSERVER(Owner, DataSet, FileWithoutExt, XmlMode _
                                                      , OelCopyForeignKey, stringIsDirty, stringIsReadonly, securityLevel, opParamVirtualIsBanned, opversion, opFirstFlag, opSecondFlag)
            If retbool Then
                ' On the local path, the cache timestamp comes from the file system.
                ' FileWithoutExt must name an existing file here, otherwise FileDateTime throws
                ' out of this function.
                Dim fileinfo As Date = FileDateTime(FileWithoutExt)
                _datasetCache.SetDataset(FileWithoutExt, True, False, DataSet, fileinfo, 1, True, True, stringIsReadonly, securityLevel, opFirstFlag, opSecondFlag)
            End If
        End If
        Return retbool
    End Function
    ''' <summary>
    ''' Copies filedb into XMLBeautyMirror\Major.Minor next to it. Build and Revision are ignored,
    ''' so copies of files with the same name and the same major and minor version go to the same
    ''' target path.
    ''' </summary>
    Private Sub CopyToBeautyMirror(MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface _
                                      , AlterParameter As AlterDeviceEnum _
                                      , filedb As String _
                                      , myversion As VersionModule.MyVersion _
                                      , isDirty As Boolean)
        Dim exibeatymirrorregistryfound As Boolean = False
        Dim isDatasetDirty As Boolean
        Dim isIntegrityCheck As Boolean
        Try
            ' A missing registry value, or an error while reading it, writes the value 1 back, so
            ' mirroring is on by default. Any stored value other than 1 turns it off.
            Dim answer As Object = RegistryUtilityModule.GetJalriRiaSettingRegistryValue(False, "XMLBeautyMirrorEnable", Nothing)
            If answer Is Nothing Then
                RegistryUtilityModule.SetJalriRiaSettingRegistryValue("XMLBeautyMirrorEnable", 1)
                exibeatymirrorregistryfound = True 'se non esiste per default è a 1
            Else
                exibeatymirrorregistryfound = (CType(answer, Integer) = 1)
            End If
        Catch ex As Exception
            RegistryUtilityModule.SetJalriRiaSettingRegistryValue("XMLBeautyMirrorEnable", 1)
            exibeatymirrorregistryfound = True 'se non esiste per default è a 1
        End Try
        If exibeatymirrorregistryfound Then
            'effettuo il backup solo se è settato lo switch
            Try
                Dim ds As New DataSet
                If isDirty Then
                    'leggo per forza tutti i dati dal dispositivo poichè il mirror è uguale
                    Me.MyReadXML_general(MyRemotableInterface, AlterParameter, ds, filedb, isDatasetDirty, isIntegrityCheck)
                End If
                ds.Dispose()
                Dim filename As String = FileModule.GetFileAndExt(filedb)
                Dim beautyMirrorDirectory As String = FileModule.GetPath(filedb) & "\XMLBeautyMirror"
                ' The first time, the mirror root is created. After that, XML files lying directly
                ' in the root are moved into version folders before the new copy is placed.
                If Not Directory.Exists(beautyMirrorDirectory) Then
                    Directory.CreateDirectory(beautyMirrorDirectory)
                Else
                    Dim listafile() As String = Directory.GetFiles(beautyMirrorDirectory, "*.XML")
                    If listafile.Length > 0 Then
                        SpostaFileInBeautyMirrorInSottoCartelle(MyRemotableInterface, AlterParameter, beautyMirrorDirectory, Nothing)
                    End If
                End If
                ' Example: for version 2.5, the target is <path of filedb>\XMLBeautyMirror\2.5.
                beautyMirrorDirectory = FileModule.GetPath(filedb) & "\XMLBeautyMirror\" & CStr(myversion.Major).Trim & "." & CStr(myversion.Minor).Trim
                If Not Directory.Exists(beautyMirrorDirectory) Then
                    Directory.CreateDirectory(beautyMirrorDirectory)
                End If
                ' Any failure in the mirror step is only logged through SuperDebugPrint, so the
                ' caller's save is not affected.
                FileModule.File_SafeCopy(filedb, beautyMirrorDirectory & "\" & filename, True)
            Catch ex As Exception
                'non faccio nulla se non scrivo il file
                CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Moves each top-level XML file in direBeautyMirror into a subfolder named after the Major and
    ''' Minor values in its Version table. Files that cannot be read are deleted rather than moved.
    ''' </summary>
    Public Sub SpostaFileInBeautyMirrorInSottoCartelle(MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface _
                                           , AlterParameter As AlterDeviceEnum _
                                           , direBeautyMirror As String _
                                           , Optional ByVal progressolocale As BarForm = Nothing)
        Dim listafile() As String = IO.Directory.GetFiles(direBeautyMirror, "*.XML")
        For Each filedb As String In listafile
            Dim dataset As New DataSet
            Dim isDatasetDirty As Boolean
            Dim isIntegrityCheck As Boolean
            Dim myversion As VersionModule.MyVersion = Nothing
            Dim validXml As Boolean = False
            Try
                ' An exception while reading the file or converting the Version fields sends
                ' control to the Catch block, which deletes the file. Only files that parsed fully
                ' reach the move step.
                Me.MyReadXML_general(MyRemotableInterface, AlterParameter, dataset, filedb, isDatasetDirty, isIntegrityCheck)
                If dataset.Tables.Contains("Version") AndAlso dataset.Tables("Version").Rows.Count > 0 Then
                    myversion.Major = CType(dataset.Tables("Version").Rows(0)("Major"), Integer)
                    myversion.Minor = CType(dataset.Tables("Version").Rows(0)("Minor"), Integer)
                    myversion.Build = CType(dataset.Tables("Version").Rows(0)("Build"), Integer)
                    myversion.Revision = CType(dataset.Tables("Version").Rows(0)("Revision"), Integer)
                End If
                dataset.Dispose()
                validXml = True
            Catch ex As Exception
                File.Delete(filedb)
                validXml = False
            End Try
            If validXml Then
                Try
                    ' The folder name uses only Major and Minor. A file with no Version rows keeps
                    ' the values myversion started with.
                    Dim folderversion As String = direBeautyMirror & "\" & CStr(myversion.Major).Trim & "." & CStr(myversion.Minor).Trim
                    If Not IO.Directory.Exists(folderversion) Then
                        IO.Directory.CreateDirectory(folderversion)
                        ' Each newly created version folder adds one to the progress form's
                        ' maximum, so the caller's bar stays in step with the extra work.
                        If progressolocale IsNot Nothing Then
                            Dim mymax As Integer
                            Dim mymaxbusy As Boolean
                            progressolocale.GetMax(mymax, mymaxbusy)
                            progressolocale.SetMax(mymax + 1, mymaxbusy)
                        End If
                    End If
                    Dim newfilename As String = folderversion & "\" & FileModule.GetFileAndExt(filedb)
                    ' An existing file with the same name in the version folder is removed first,
                    ' so File.Move does not fail on a name clash. Any other move error is
                    ' swallowed and the file stays at the root.
                    If IO.File.Exists(newfilename) Then
                        IO.File.Delete(newfilename)
                    End If
                    IO.File.Move(filedb, newfilename)
                Catch ex As Exception

                End Try
            End If
        Next
    End Sub
    ''' <summary>
    ''' Normalizes the name with Xmlforce, then reads the file with DoNotAlterDevice, so the device
    ''' is not changed. It returns whether the loaded dataset has a table named Nometabella.
    ''' </summary>
    Public Function EdbEsisteTabellaFileXML(MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal filone As String, ByVal Nometabella As String) As Boolean
        filone = Xmlforce(filone)
        Dim eo As Boolean
        Dim isDatasetDirty As Boolean
        Dim isIntegrityCheck As Boolean
        Dim dsx As New DataSet
        MyReadXML_general(MyRemotableInterface, AlterDeviceEnum.DoNotAlterDevice, dsx, filone, isDatasetDirty, isIntegrityCheck)
        eo = dsx.Tables.Contains(Nometabella)
        dsx.Dispose()
        Return eo
    End Function
    ''' <summary>
    ''' Always returns an uppercased name. If the extension is XML in any case, the whole name is
    ''' uppercased, e.g. a\b.xml becomes A\B.XML. Otherwise the name is rebuilt from the path and
    ''' file name parts given by dividi_nome_file, with an .XML extension added.
    ''' </summary>
    Public Function Xmlforce(ByVal NomeCompleto As String) As String
        Dim lapath, filename, ext As String
        lapath = "" : filename = "" : ext = ""
        FileModule.dividi_nome_file(NomeCompleto, lapath, filename, ext)
        If UCase(ext) = "XML" Then
            Xmlforce = UCase(NomeCompleto)
        Else
            Xmlforce = UCase(lapath & "\" & filename & ".XML")
        End If
    End Function
#End Region

End Class
End Namespace
