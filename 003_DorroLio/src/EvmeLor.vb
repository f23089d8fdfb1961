' Builds and maintains the device lists: a scan of device folders, a scan of per-variant archive
' files, and the device index held in DevicesDataSet. CollectDeviceFiles accepts a folder only
' when it keeps a usable XML archive, and may first try a conversion or delete empty or undersized
' archives. AppendFileListEntries adds matching files from one folder, splitting each name into a
' device part and an ELF/EST part. UpdateElementInDeviceList reloads the index from Device.DLIX,
' refreshes the matching rows and saves the index once. ThereAreEncryptedDevices reads that
' dataset, so it needs the Devices table to be loaded first.
Imports System.IO
Imports System.Windows.Forms
Imports CalneZa
Namespace Global.DorroLio

<System.Runtime.InteropServices.ComVisible(False)>
Partial Public Class EvmeLor
    Implements IDisposable

    Private _localXmlHandler As XMLClass
    Private _datasetCache As DatasetDictionary

    ''' <summary>
    ''' Replaced on every UpdateElementInDeviceList call, which disposes the previous instance, so
    ''' references held elsewhere end up pointing at a disposed dataset.
    ''' </summary>
    Public DevicesDataSet As DataSet
    ''' <summary>
    ''' Both paths are set by UpdateElementInDeviceList: the DLIX index and the Devices.xml file
    ''' that can seed it.
    ''' </summary>
    Private _deviceDlixPath As String
    Private _ansiXmlFileName As String
    Private _backupPath As String
    Private _statusText As String

    ''' <summary>
    ''' Name of the Devices column that holds the combined Elf and Est name; the Select filter in
    ''' UpdateElementInDeviceList writes the same column name as a literal.
    ''' </summary>
    Public Const ElfEstNameIndevices As String = "ELFName" ' Combinazione Elf + Est del device


#Region "Sicurezza modalità crittografata"

    Private Declare Function bfObjCreate Lib "efi_bf.dll" () As Short
    Private Declare Function BfObjDestroy Lib "efi_bf.dll" Alias "bfObjDestroy" () As Short
    Private Declare Function bfObjInit Lib "efi_bf.dll" (ByVal p0 As String, ByVal p1 As Short) As Short
    Private Declare Function BfObjSizeNewBuffer Lib "efi_bf.dll" Alias "bfObjSizeNewBuffer" (ByVal p0 As Integer) As Integer
    Private Declare Function bfObjEncryptBuffer Lib "efi_bf.dll" (ByRef p0 As Byte, ByVal p1 As Integer, ByRef p2 As Byte, ByRef p3 As Integer) As Short
    Private Declare Function BfObjDecryptBuffer Lib "efi_bf.dll" Alias "bfObjDecryptBuffer" (ByRef p0 As Byte, ByVal p1 As Integer, ByRef p2 As Byte, ByRef p3 As Integer) As Short

    'Imports (AccessFile)
    Private Declare Function CreateFileA Lib "kernel32" (ByVal lpFileName As String, ByVal dwDesiredAccess As Long, ByVal dwShareMode As Long, ByVal lpSecurityAttributes As Long, ByVal dwCreationDisposition As Long, ByVal dwFlagsAndAttributes As Long, ByVal hTemplateFile As Long) As Long
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Long) As Long

#End Region

    ''' <summary>
    ''' Joins the root, the ELF subfolder and the extension, so root "Root" with name "Abc" gives
    ''' "Root\ELF\Abc.ELF".
    ''' </summary>
    Private Function BuildElfPath(ByVal PathUserDevices As String, ByVal ElfName As String) As String

        Return PathUserDevices & "\ELF\" & ElfName & ".ELF"
    End Function

    ''' <summary>
    ''' Same pattern as BuildElfPath, so "Root" with "Abc" gives "Root\EST\Abc.EST".
    ''' </summary>
    Private Function BuildEstPath(ByVal PathUserDevices As String, ByVal EstName As String) As String

        Return PathUserDevices & "\EST\" & EstName & ".EST"
    End Function


    ''' <summary>
    ''' Returns through ByRef FL one entry per accepted subfolder whose upper-cased extension equals
    ''' DExtension, so DExtension must be passed in upper case. Slot 0 is never filled and entries
    ''' start at index 1, so finding no device still leaves a one-element array.
    ''' </summary>
    Private Sub CollectDeviceFiles(ByVal StartForm As Form, ByVal MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal AlterParameter As AlterDeviceEnum, ByVal pathsource As String, ByVal DExtension As String, ByRef FL() As FileListType)

        Dim fname As String = ""
        Dim fcmp As String = ""
        Dim pathdir As String = ""
        Dim i As Integer = 0

        'x sicurezza ipercautelativa
        Dim DExtensionLowFunz As String = ".XML"

        ' Starts with 201 slots; the loop grows the array by 200 when full, and the end of the
        ' method trims it to the number of entries found.
        ReDim FL(0 To 200)


        ' A missing source folder gives a single empty slot rather than Nothing, so callers can
        ' still use UBound.
        If Not Directory.Exists(pathsource) Then

            ReDim FL(0 To 0)
            Exit Sub

        End If


        For Each foundfile As String In My.Computer.FileSystem.GetDirectories(pathsource)

            If UCase(My.Computer.FileSystem.GetDirectoryInfo(foundfile).Extension) = DExtension Then

                ' trovata directory
                pathdir = foundfile

                ' fcmp is the main archive inside the folder, named after the folder without its
                ' extension plus ".XML".
                fname = FileModule.GetFileWithoutExt(pathdir)

                fcmp = pathdir & "\" & fname & DExtensionLowFunz

                Dim bExists As Boolean = False

                Dim dt As Date = Nothing

                Dim n_xml_files As Integer = 0

                Try
                    ' Counts variant archives named fname.*.XML; any error while listing leaves
                    ' the count at 0, which sends the folder down the single-archive path below.
                    n_xml_files = My.Computer.FileSystem.GetFiles(pathdir, FileIO.SearchOption.SearchTopLevelOnly, fname & ".*" & DExtensionLowFunz).Count
                Catch ex As Exception

                End Try

                ' Any fname.*.XML archive accepts the folder. Where fcmp is missing too,
                ' CompleteName names a missing file and dt keeps the default Date.
                If n_xml_files > 0 Then

                    ' trovato almeno un file di archivio accettabile

                    ' verifico se esiste almeno un file xml: in questo caso va bene

                    If File.Exists(fcmp) Then

                        ' è andato tutto bene
                        dt = FileDateTime(fcmp)

                    End If

                    ' Variant archives alone are enough to accept the folder, even when fcmp does
                    ' not exist.
                    bExists = True
                Else

                    ' non è stato trovato nemmeno uno degli xml preferiti: è ammesso solo ESTFILE.XML
                    If File.Exists(fcmp) Then

                        ' è andato tutto bene

                    Else

                        ' TENTA CONVERSIONE DEL FILE CORRETTO ESTFILE.XML CHE NON ESISTE
                        TentaConversioneDeviceDaDDBAXML_SeXMLNonEsiste(StartForm, MyRemotableInterface, fcmp)

                    End If

                    ' Checked again because the conversion attempt above may have created fcmp.
                    If File.Exists(fcmp) Then


                        ' An empty archive is deleted, so the File.Exists check further down
                        ' rejects the folder.
                        If FileLen(fcmp) = 0 Then

                            ' il file è stato creato vuoto
                            FileModule.File_SafeDelete(fcmp)

                        Else

                            ' evita device con pre, post, dsp vuoti
                            If FileLen(fcmp) < 20000 Then

                                ' Archives under 20000 bytes are read as a test. They are deleted
                                ' if the read succeeds without a CAN_Id table, or if it throws. A
                                ' read that returns False keeps the file.
                                Try
                                    Dim dsTestMinFile As New DataSet

                                    Dim locReadAllDevice As Boolean
                                    Dim locReadOnlyList As Boolean
                                    If MyReadXML_general(MyRemotableInterface, AlterParameter, dsTestMinFile, fcmp, locReadAllDevice, locReadOnlyList) AndAlso Not dsTestMinFile.Tables.Contains("CAN_Id") Then
                                        FileModule.File_SafeDelete(fcmp)
                                    End If

                                Catch ex As Exception
                                    CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)

                                    FileModule.File_SafeDelete(fcmp)
                                End Try


                            End If

                        End If

                    End If

                    ' verifico se esiste almeno un file xml: in questo caso va bene

                    bExists = File.Exists(fcmp)

                    ' dt is only set for an archive that survived the checks above; otherwise the
                    ' folder is not added.
                    If bExists Then

                        ' valorizzo la data del file associata al file archivio che desidero aprire
                        dt = FileDateTime(fcmp)

                    End If

                End If

                If bExists Then

                    ' aggiungo la directory all'elenco

                    i += 1
                    ' Index i starts at 1 for the first accepted folder, so growth happens after
                    ' 200 entries.
                    If i > UBound(FL) Then

                        ReDim Preserve FL(0 To UBound(FL) + 200)

                    End If

                    ' Folder entries leave ELFESTName empty, unlike the entries built by
                    ' AppendFileListEntries.
                    FL(i).Name = fname
                    FL(i).CompleteName = fcmp
                    FL(i).FileDate = dt
                    FL(i).ELFESTName = ""

                End If

            End If

        Next


        ' Trims to exactly i entries plus the unused slot 0.
        ReDim Preserve FL(0 To i)


    End Sub

    ''' <summary>
    ''' Appends one entry for each top-level file matching strSearchExtension.*.XML, with no check
    ''' for duplicates already in the list. For "Pump.A1.XML" with strSearchExtension "Pump", Name
    ''' is "Pump.A1", ELFESTName is "A1" and FileDate is the last write time.
    ''' </summary>
    Private Sub AppendFileListEntries(ByVal strDirectoryListXMLDLIX As String, ByVal strSearchExtension As String, ByRef FilesList As List(Of FileListType))


        Dim fName As String = ""
        Dim fCompleteName As String = ""
        Dim aiExtension(0 To 0) As String
        aiExtension(0) = strSearchExtension & ".*.XML"


        For Each foundFile As String In My.Computer.FileSystem.GetFiles(strDirectoryListXMLDLIX, FileIO.SearchOption.SearchTopLevelOnly, aiExtension)

            Dim fFI As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(foundFile)


            fName = fFI.Name.Substring(0, fFI.Name.Length - fFI.Extension.Length)
            fCompleteName = fFI.FullName


            ' costruzione elemento file della Lista
            Dim FileToAdd As FileListType = Nothing

            FileToAdd.Name = fName
            FileToAdd.CompleteName = fCompleteName
            FileToAdd.FileDate = fFI.LastWriteTime

            Dim ParamList() As String

            ' The search pattern puts a dot after the first part of fName, so ELFESTName takes
            ' everything after the first dot. "Pump.A1.B" gives "A1.B".
            ParamList = fName.Split("."c)

            If ParamList.Length >= 1 Then

                FileToAdd.ELFESTName = fName.Substring(ParamList(0).Length + 1, fName.Length - ParamList(0).Length - 1)

                Dim Name As String = ParamList(0)

            End If

            FileToAdd.VirtualFile = False

            FilesList.Add(FileToAdd)


        Next


    End Sub

    ''' <summary>
    ''' Returns True at the first Devices row whose Encrypted value is true, and False for an empty
    ''' table.
    ''' </summary>
    Public Function ThereAreEncryptedDevices() As Boolean

        For I As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
            If CBool(DevicesDataSet.Tables("Devices").Rows(I)("Encrypted")) Then

                Return True

            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Reloads the index from disk, refreshes only the rows for this device and variant from
    ''' MyDevice, and writes the index back. Rows for other devices keep what the file had.
    ''' </summary>
    Public Sub UpdateElementInDeviceList(ByVal MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal AlterParameter As AlterDeviceEnum, ByVal MyDevice As DataSet, ByVal StandardPureNameWithoutMultiDeviceId As String, ByVal ElfEstName As String, ByVal OscilloScopeEnabled As Boolean)

        ' taglio corto rileggo quello che c'è adesso
        Dim LocDLIXPath As String

        ' The index lives in the DEVICE folder under the data directory; Devices.xml there is the
        ' fallback source.
        LocDLIXPath = CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\DEVICE\"

        _deviceDlixPath = LocDLIXPath & "Device.DLIX"
        _ansiXmlFileName = LocDLIXPath & "Devices.xml"


        ' Earlier readers of DevicesDataSet lose their data here, because the dataset is rebuilt
        ' from the file.
        If Not DevicesDataSet Is Nothing Then
            DevicesDataSet.Dispose()
        End If

        DevicesDataSet = New DataSet()
        DevicesDataSet.DataSetName = "DeviceList"

        ' When Device.DLIX is missing, Devices.xml is copied once to seed it; a failed copy is
        ' ignored, and the read below is then skipped.
        If Not File.Exists(_deviceDlixPath) Then

            If File.Exists(_ansiXmlFileName) Then

                Try
                    File.Copy(_ansiXmlFileName, _deviceDlixPath)

                Catch ex As Exception

                End Try

            End If

        End If

        Dim locAllReadDevice As Boolean
        Dim locReadOnlyList As Boolean

        If File.Exists(_deviceDlixPath) Then

            ' A failed read leaves the new empty dataset in place, and nothing is updated or
            ' saved.
            If MyReadXML_general(MyRemotableInterface, AlterParameter, DevicesDataSet, _deviceDlixPath, locAllReadDevice, locReadOnlyList) Then

                ' qui modifico SOLO LA DATA QUI! NON C'è BISOGNO DI RILEGGERE TUTTO XML

                Dim foundRows() As DataRow

                ' cerca solo se stesso (non figli)
                foundRows = DevicesDataSet.Tables("Devices").Select("DeviceName = '" & Replace(StandardPureNameWithoutMultiDeviceId, "'", "''") & "' AND ELFName = '" & Replace(ElfEstName, "'", "''") & "' AND ChildrenCount <= 0")

                ' Apostrophes in the names are doubled for the Select expression, and
                ' ChildrenCount <= 0 excludes parent rows, so only the device entry itself is
                ' refreshed.
                Dim i As Integer
                For i = 0 To foundRows.Length - 1

                    Dim fr As DataRow = foundRows(i)

                    ' The row ID is used both to refill the row from MyDevice and to locate the
                    ' device file.
                    Dim DevId As Integer = CInt(fr("ID"))

                    ' PER SICUREZZA IN QUESTO CASO AGGIORNA TUTTO DALL'XML CORRENTE IN MEMORIA
                    FillDeviceRow(DevicesDataSet, DevId, MyDevice, False, OscilloScopeEnabled)


                    ' FileDate is refreshed only when the device file exists; otherwise the date
                    ' read from the index stays.
                    Dim complFilePathAndName As String = GetDevice_PathAndCompleteName(DevId)

                    If File.Exists(complFilePathAndName) Then
                        fr("FileDate") = FileDateTime(complFilePathAndName)
                    End If

                Next

                ' SALVATAGGIO FILE XML RICOSTRUITO, UNA VOLTA SOLA
                SaveDevicesXML(MyRemotableInterface)

            End If

        End If

    End Sub


End Class
End Namespace
