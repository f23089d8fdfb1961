' Keeps the project's device list, read from DEVICE\Devices.XML under ProjectPath into the public
' DevicesDataSet, and builds lists of device XML files found on disk. ScanDeviceDirectories walks
' device subfolders, checks, converts or deletes each folder's XML file, and returns the survivors
' in a 1-based array. LoadFileListFromDirectory collects variant files named with a prefix into a
' list. UpdateElementInDeviceList reloads the device list from disk, rewrites the matching rows
' and saves the file with its schema, so ProjectPath must be set before it runs.
Imports System.IO
Imports RemotableInterfaceLib

<System.Runtime.InteropServices.ComVisible(False)>
Partial Public Class EvmeLor
    Implements System.IDisposable

    ''' <summary>
    ''' Entry points of the native elveno_bf.dll; each ByRef Byte parameter receives a pointer to
    ''' the byte that is passed, and the Integer parameters carry lengths.
    ''' </summary>
    Private Declare Function BfObjCreate Lib "elveno_bf.dll" Alias "bfObjCreate" () As Short
    Private Declare Function BfObjInit Lib "elveno_bf.dll" Alias "bfObjInit" (ByVal p0 As String, ByVal p1 As Short) As Short
    Private Declare Function BfObjSizeNewBuffer Lib "elveno_bf.dll" Alias "bfObjSizeNewBuffer" (ByVal p0 As Integer) As Integer
    Private Declare Function BfObjEncryptBuffer Lib "elveno_bf.dll" Alias "bfObjEncryptBuffer" (ByRef p0 As Byte, ByVal p1 As Integer, ByRef p2 As Byte, ByRef p3 As Integer) As Short
    Private Declare Function BfObjDecryptBuffer Lib "elveno_bf.dll" Alias "bfObjDecryptBuffer" (ByRef p0 As Byte, ByVal p1 As Integer, ByRef p2 As Byte, ByRef p3 As Integer) As Short
    Private Declare Function BfObjDestroy Lib "elveno_bf.dll" Alias "bfObjDestroy" () As Short

    Private Declare Function CreateFileA Lib "kernel32" (ByVal lpFileName As String, ByVal dwDesiredAccess As Long, ByVal dwShareMode As Long, ByVal lpSecurityAttributes As Long, ByVal dwCreationDisposition As Long, ByVal dwFlagsAndAttributes As Long, ByVal hTemplateFile As Long) As Long
    Private Declare Function CloseHandle Lib "kernel32" Alias "CloseHandle" (ByVal hObject As Long) As Long

    Private _isDirty As Boolean
    Private _xmlHelper As XMLClass
    Private _datasetDictionary As CalneZa.DatasetDictionary

    ''' <summary>
    ''' Expected to hold a "Devices" table with DeviceName, ELFName, ChildrenCount, ID, FileDate and
    ''' Encrypted columns; UpdateElementInDeviceList replaces the whole object each time it runs.
    ''' </summary>
    Public DevicesDataSet As DataSet

    Private DevicesFileName As String
    Private ProjectPath As String

    Private _configPath As String
    Private _backupPath As String

    ''' <summary>
    ''' Column name in the Devices table that pairs with DeviceName to identify a row.
    ''' </summary>
    Public Const ElfEstNameIndevices As String = "ELFName"

#Region "Private Procedures"

    ''' <summary>
    ''' For every subfolder D of DirectoryPath whose upper-cased extension equals Extension, the
    ''' file D\N.XML is taken as the device file, where N comes from GetFileWithoutExt(D). Entries
    ''' start at index 1 and slot 0 stays empty, so on return UBound(FilesList) equals the number of
    ''' files found.
    ''' </summary>
    Private Sub ScanDeviceDirectories(ByVal Owner As System.Windows.Forms.Form,
                                      ByVal MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface,
                                      ByVal DirectoryPath As String,
                                      ByVal Extension As String,
                                      ByRef FilesList() As FileListType)

        Dim MyFileName As String
        Dim MyCompleteFileName As String
        Dim DirectoryName As String
        Dim FileCount As Integer
        Dim MyExtension As String

        MyFileName = ""
        MyCompleteFileName = ""
        DirectoryName = ""
        FileCount = 0
        ' Only the folders are filtered by Extension; the device file inside each one always ends
        ' in ".XML".
        MyExtension = ".XML"
        ReDim FilesList(200)

        If Not Directory.Exists(DirectoryPath) Then
            ' A missing folder yields a single empty slot, which callers read as zero entries.
            ReDim FilesList(0)
            Exit Sub
        End If

        For Each Str As String In My.Computer.FileSystem.GetDirectories(DirectoryPath)

            ' Only the folder's side is upper-cased, so Extension must be passed in upper case,
            ' for example ".DEV", or nothing matches.
            If UCase(My.Computer.FileSystem.GetDirectoryInfo(Str).Extension) = Extension Then

                DirectoryName = Str
                MyFileName = CalneZa.FileModule.GetFileWithoutExt(DirectoryName)
                MyCompleteFileName = DirectoryName & "\" & MyFileName & MyExtension

                Dim FileExists As Boolean = False

                Dim MyFileDate As Date = Nothing

                Dim NumeroFile As Integer = 0

                Try

                    ' Counts variant files named like N.x.XML; any error while listing leaves the
                    ' count at 0.
                    NumeroFile = My.Computer.FileSystem.GetFiles(DirectoryName, FileIO.SearchOption.SearchTopLevelOnly, MyFileName & ".*" & MyExtension).Count

                Catch ex As Exception

                End Try

                ' When variants exist the folder is listed even without N.XML itself, and its date
                ' then stays Nothing.
                If NumeroFile > 0 Then
                    If File.Exists(MyCompleteFileName) Then
                        MyFileDate = FileDateTime(MyCompleteFileName)
                    End If
                    FileExists = True

                Else
                    If Not File.Exists(MyCompleteFileName) Then
                        ' The conversion is tried only when N.XML is absent; the existence checks
                        ' that follow decide what happens next.
                        TentaConversioneDeviceDaDDBAXML_SeXMLNonEsiste(Owner, MyRemotableInterface, MyCompleteFileName)
                    End If

                    If (File.Exists(MyCompleteFileName)) Then
                        ' An empty file is deleted. A file under 20000 bytes is read and deleted
                        ' if it has no CAN_Id table or if reading throws. When the read returns
                        ' False, or the file is larger, it is kept without being checked.
                        If (FileLen(MyCompleteFileName) = 0) Then
                            CalneZa.FileModule.File_SafeDelete(MyCompleteFileName)
                        ElseIf (FileLen(MyCompleteFileName) < 20000) Then
                            Try
                                Dim dataSet As New DataSet
                                Dim ContieneMatriceCAN As Boolean
                                Dim ContieneMatriceCANParziale As Boolean
                                If (MyReadXML_general(MyRemotableInterface, dataSet, MyCompleteFileName, ContieneMatriceCAN, ContieneMatriceCANParziale)) Then
                                    If (Not dataSet.Tables.Contains("CAN_Id")) Then
                                        CalneZa.FileModule.File_SafeDelete(MyCompleteFileName)
                                    End If
                                End If
                            Catch ex As Exception
                                CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                                CalneZa.FileModule.File_SafeDelete(MyCompleteFileName)
                            End Try
                        End If
                    End If
                    ' Checked again because the steps above may have created or deleted the file.
                    FileExists = File.Exists(MyCompleteFileName)
                    If FileExists Then
                        MyFileDate = FileDateTime(MyCompleteFileName)
                    End If
                End If

                If FileExists Then

                    FileCount = FileCount + 1

                    ' Grows the array in steps of 200; for example, the 201st entry raises the
                    ' upper bound from 200 to 400.
                    If FileCount > UBound(FilesList) Then
                        ReDim Preserve FilesList(UBound(FilesList) + 200)
                    End If

                    FilesList(FileCount).Name = MyFileName
                    FilesList(FileCount).CompleteName = MyCompleteFileName
                    FilesList(FileCount).FileDate = MyFileDate
                    FilesList(FileCount).ELFESTName = ""
                End If

            End If

        Next

        ' Trims the unused tail so that the upper bound matches FileCount.
        ReDim Preserve FilesList(FileCount)

    End Sub

    ''' <summary>
    ''' Adds to the list the caller passes in without clearing it, and looks only at the top level
    ''' of MainPath for files matching FilePrefix.*.XML.
    ''' </summary>
    Private Sub LoadFileListFromDirectory(ByVal MainPath As String, ByVal FilePrefix As String, ByRef FileList As List(Of FileListType))
        Dim MyFileName As String
        Dim MyCompleteFileName As String

        MyFileName = ""
        MyCompleteFileName = ""

        For Each MyTmpFileName In My.Computer.FileSystem.GetFiles(MainPath, FileIO.SearchOption.SearchTopLevelOnly, FilePrefix & ".*.XML")
            Dim MyCompleteFileName1 As FileInfo = My.Computer.FileSystem.GetFileInfo(MyTmpFileName)
            ' Removes only the last extension: "Pump.Ctrl.v2.XML" gives "Pump.Ctrl.v2".
            MyFileName = MyCompleteFileName1.Name.Substring(0, MyCompleteFileName1.Name.Length - MyCompleteFileName1.Extension.Length)
            MyCompleteFileName = MyCompleteFileName1.FullName

            Dim singleFile As FileListType
            singleFile = New FileListType
            singleFile.Name = MyFileName
            singleFile.CompleteName = MyCompleteFileName
            singleFile.FileDate = MyCompleteFileName1.LastWriteTime

            Dim parts() As String = MyFileName.Split(New [Char]() {"."c})
            If parts.Length >= 1 Then
                ' Takes everything after the first dot, so "Pump.Ctrl.v2" gives parts(0) = "Pump"
                ' and ELFESTName = "Ctrl.v2".
                singleFile.ELFESTName = MyFileName.Substring(parts(0).Length + 1, MyFileName.Length - parts(0).Length - 1)
            End If

            singleFile.VirtualFile = False

            FileList.Add(singleFile)
        Next

    End Sub

    Private Function GetElfPath(ByVal Dir As String, ByVal FileName As String) As String
        ' Dir must not end in a backslash: ("C:\P", "Pump") gives "C:\P\ELF\Pump.ELF".
        Return Dir & "\ELF\" & FileName & ".ELF"
    End Function

    Private Function GetEstFileNamePath(ByVal Dir As String, ByVal FileName As String) As String
        Return Dir & "\EST\" & FileName & ".EST"
    End Function

    ''' <summary>
    ''' Returns True at the first row whose Encrypted value converts to True, so DevicesDataSet must
    ''' already hold a Devices table.
    ''' </summary>
    Public Function ThereAreEncryptedDevices() As Boolean
        For Index As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
            If CBool(DevicesDataSet.Tables("Devices").Rows(Index).Item("Encrypted")) Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region "load and save all file lists"

    ''' <summary>
    ''' Throws away the in-memory list and reloads it from disk. If Devices.XML is missing or the
    ''' read fails, DevicesDataSet is left as an empty new DataSet and nothing is written.
    ''' </summary>
    Public Sub UpdateElementInDeviceList(ByVal MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface, ByVal MyDevice As DataSet, ByVal DeviceName As String, ByVal ElfEstName As String, ByVal OscilloScopeEnabled As Boolean)
        Dim MyPath As String = ProjectPath & "\DEVICE\"
        DevicesFileName = MyPath & "Devices.XML"
        If Not (DevicesDataSet Is Nothing) Then
            DevicesDataSet.Dispose()
        End If
        DevicesDataSet = New DataSet
        DevicesDataSet.DataSetName = "DeviceList"
        Dim ContieneMatriceCAN As Boolean
        Dim ContieneMatriceCANParziale As Boolean
        If File.Exists(DevicesFileName) Then
            If MyReadXML_general(MyRemotableInterface, DevicesDataSet, DevicesFileName, ContieneMatriceCAN, ContieneMatriceCANParziale) Then
                Dim RowsCount As Integer = DevicesDataSet.Tables("Devices").Rows.Count - 1
                For RowsCounter As Integer = 0 To RowsCount
                    Dim DR As DataRow = DevicesDataSet.Tables("Devices").Rows(RowsCounter)
                    ' Every row that matches both names and has no children is updated, not only
                    ' the first one; because And does not short-circuit, all three conversions run
                    ' for each row.
                    If CStr(DR.Item("DeviceName")) = DeviceName And CStr(DR.Item(ElfEstNameIndevices)) = ElfEstName And CInt(DR.Item("ChildrenCount")) <= 0 Then
                        Dim editedDeviceID As Integer = CInt(DR.Item("ID"))
                        FillDeviceRow(DevicesDataSet, editedDeviceID, MyDevice, False, OscilloScopeEnabled)
                        Dim DevicePath As String = GetDevice_PathAndCompleteName(editedDeviceID)
                        If File.Exists(DevicePath) Then
                            ' FileDate is refreshed only when the device's own file exists, so it
                            ' stays in step with the file that FillDeviceRow described.
                            DR.Item("FileDate") = FileDateTime(DevicePath)
                        End If
                    End If
                Next
                ' Sets the name back to "DeviceList" in case the read changed it, so the saved
                ' file keeps that root.
                DevicesDataSet.DataSetName = "DeviceList"
                ' The schema is written along with the data, and the CAN flag obtained from the
                ' read is passed back unchanged.
                MyWriteXML_general(MyRemotableInterface, DevicesDataSet, DevicesFileName, System.Data.XmlWriteMode.WriteSchema, ContieneMatriceCAN)
            End If
        End If

    End Sub

#End Region

End Class
