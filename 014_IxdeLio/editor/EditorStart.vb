' Reads the device list's command line, connects to the device-database server and loads the
' menus, language, user and device list. It then opens the device named by index. With /EXPORT1252
' it rewrites that device's file in code page 1252 and ends without a window. Otherwise it hands
' the device to the editor's shared state and runs the editor window. The return value is the exit
' code the device list reads.
Imports System.IO
Imports System.Xml
Imports DorroLio
Imports IxdeLio.Generico

Namespace IxdeLio
''' <summary>
''' The start of IxdeLio2.exe, the device editor. The device list starts it as
''' "IxdeLio2.exe /EDIT n [/DEBUGFILE]" or "IxdeLio2.exe /EXPORT1252 n", n being the device's index
''' in the device list, and reads its exit code (IxdeLioExitCode: 2 closes the list, 10 reloads it).
''' </summary>
Module EditorStart

    Public Function Main(ByVal args As String()) As Integer
        Dim editIndex As Integer = -1
        Dim exportIndex As Integer = -1
        Dim i As Integer = 0
        While i < args.Length
            Select Case args(i).Trim().ToUpper()
                Case "/EDIT"
                    ' A flag with no value after it is ignored. A value that does not parse sets
                    ' the index to 0 (TryParse's failure result), not -1.
                    If i < args.Length - 1 Then i += 1 : Integer.TryParse(args(i), editIndex)
                Case "/EXPORT1252"
                    If i < args.Length - 1 Then i += 1 : Integer.TryParse(args(i), exportIndex)
                Case "/DEBUGFILE"
                    extern_debugfile_parameter = True
            End Select
            i += 1
        End While
        ' Export wins when both flags are given: "/EDIT 3 /EXPORT1252 5" rewrites device 5 and
        ' never opens the editor.
        SharedVars.SlaveMode = exportIndex >= 0

        Dim isSilent As Boolean = SharedVars.SlaveMode
        ApplicationLevelSettingsObj = New CalneZa.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "IxdeLio")
        ' Without a database server the run ends here with Closed, before any menu or device is
        ' read.
        If Not ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(True, isSilent, MyRemoteDatabaseManagementStartStopObj, SharedVars.MyRemotableDatabaseManagementInterfaceObj) Then Return IxdeLioSharedEnumsModule.IxdeLioExitCode.Closed
        GallaNor.ECT32AgentLibrary.Inizializzazione32AgentRemoting(MyRemote32AgentStartStopObj, SharedVars.MyRemotable32AgentInterfaceObj)
        SharedVars.ECTDevicesXMLClassObj = New EvmeLor()
        SharedVars.ApplicationMenu = New DataSet
        SharedVars.CommonMenu = New DataSet
        IndividuaLingua(-1)
        CalneZa.EvneZa.CaricaFileMenu("IxdeLio", SharedVars.ApplicationMenu)
        CalneZa.EvneZa.CaricaFileMenu("MelsaVik", SharedVars.CommonMenu)
        Setta_user()
        SetLanguagesArray()
        ' The device list is read before the device is opened, because the device is picked by its
        ' index in this list.
        SharedVars.ECTDevicesXMLClassObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyRemotable32AgentInterfaceObj, SharedVars.MyAlterParameter, "IxdeLio2", Not SharedVars.SlaveMode, False, True)

        Using device As New ECTDevice(SharedVars, False, If(SharedVars.SlaveMode, exportIndex, editIndex))
            If Not device.Loaded Then Return IxdeLioSharedEnumsModule.IxdeLioExitCode.DeviceNotFound
            If SharedVars.SlaveMode Then
                ' The device file written again in code page 1252 (Windows Western), its schema kept.
                Dim isLocked As Boolean
                SharedVars.ECTDevicesXMLClassObj.MyWriteXML_general(SharedVars.MyRemotableDatabaseManagementInterfaceObj, device.DeviceDataSet, device.DeviceFileName, XmlWriteMode.WriteSchema, isLocked, 1252)
                ' A locked file reports DeviceNotFound, so the caller sees the rewrite as failed.
                Return If(isLocked, IxdeLioSharedEnumsModule.IxdeLioExitCode.DeviceNotFound, IxdeLioSharedEnumsModule.IxdeLioExitCode.Ok)
            End If
            ' DrawTabHead reads this index for the window's title.
            extern_shared_IndiceDevice = editIndex
            DeviceDataSet = device.DeviceDataSet
            DeviceFileName = device.DeviceFileName
            Application.EnableVisualStyles()
            ' Run blocks until the editor window closes. The device stays undisposed while it is
            ' edited.
            Application.Run(DeviceEditor.frmDeviceEditor)
        End Using
        ' Ok unless the editor changed it, e.g. ReloadList after RefreshDeviceList.
        Return EditorExitCode
    End Function

End Module
End Namespace
