Imports System.IO
Imports System.Xml
Imports DorroLio
Imports DorroLio.EFIDbModule

''' <summary>
''' Finds the device names a profile's files use, for the profile export and for device
''' reassignment: display databases (.WDB: DBName of each WinCfg record; .CDB: Device of each
''' WinCfgInfo record) and XML files with an extension ending in X (DeviceName of every row).
''' </summary>
Module FileListLoader

    ''' <summary>
    ''' Adds, in upper case and once each, the device names one display database uses.
    ''' </summary>
    Public Sub LoadFormsList(ByVal databasePath As String, ByVal formsList As List(Of String))
        Dim isCalibrationDisplay As Boolean = (Path.GetExtension(databasePath).ToUpper = ".CDB")
        Dim fieldName As String = If(isCalibrationDisplay, "Device", "DBName")
        Using db As New EFITBaseNET
            If Not EFIDbOpen(db, databasePath, False, "", False, False) Then Exit Sub
            If Not db.EFIDtbSetActiveTable(If(isCalibrationDisplay, "WinCfgInfo", "WinCfg"), 0, False) Then Exit Sub
            For record As Integer = 1 To db.EFIDtbTableRecordsCount
                db.EFIDtbTableRecordsPointerOut = record
                AddName(formsList, db.EFIDtbTableRecordSet(fieldName))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Walks USER\&lt;profile&gt;.USR: deviceFiles gets the device names used, otherFiles the
    ''' files that name them.
    ''' </summary>
    Public Sub LoadFileLists(ByVal profileName As String, ByVal deviceFiles As List(Of String), ByVal otherFiles As List(Of String))
        Dim profileDir As String = CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\USER\" & profileName & ".USR"
        If Not Directory.Exists(profileDir) Then Exit Sub
        For Each fileName As String In Directory.GetFiles(profileDir, "*", SearchOption.AllDirectories)
            Dim extension As String = Path.GetExtension(fileName).ToUpper
            If extension = ".WDB" Or extension = ".CDB" Then
                otherFiles.Add(fileName)
                LoadFormsList(fileName, deviceFiles)
            ElseIf extension.Length = 5 AndAlso extension.EndsWith("X") Then
                Try
                    Dim ds As New DataSet
                    Using xmlIn As XmlReader = XmlReader.Create(fileName, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore, .XmlResolver = Nothing})
                        ds.ReadXml(xmlIn, XmlReadMode.ReadSchema)
                    End Using
                    Dim usesDevices As Boolean = False
                    For Each table As DataTable In ds.Tables
                        If table.Columns.Contains("DeviceName") Then
                            usesDevices = True
                            For Each row As DataRow In table.Rows
                                If Not IsDBNull(row("DeviceName")) Then AddName(deviceFiles, CStr(row("DeviceName")))
                            Next
                        End If
                    Next
                    If usesDevices Then otherFiles.Add(fileName)
                Catch ex As Exception
                    CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' The same lists, made new, for the profile the profile window hands on in profileName
    ''' (MainMenuStartup.LastErrorText).
    ''' </summary>
    Public Sub CercaRFOSuCartellaModuliCui_DevicePath(ByRef profileName As String, ByRef deviceNames As List(Of String), ByRef profileFiles As List(Of String))
        deviceNames = New List(Of String)
        profileFiles = New List(Of String)
        LoadFileLists(profileName, deviceNames, profileFiles)
    End Sub

    Private Sub AddName(ByVal names As List(Of String), ByVal name As String)
        name = UCase(Trim(name))
        If name <> "" AndAlso Not names.Contains(name) Then names.Add(name)
    End Sub

End Module
