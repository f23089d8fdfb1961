Imports System.IO
Imports CalneZa
Imports EctMain
Imports EctAppLauncher
Imports WorkspaceFiles
Imports CalibrationEditing
Imports Xunit

' The main menu's side of the calibration editor: the workspace it saves and hands back to the
' editor, and the calibration sessions the tools register.
<Collection("MainMenu")>
Public Class MainMenuWorkspaceTests

    Private ReadOnly start As MainMenuStart

    Public Sub New(ByVal start As MainMenuStart)
        Me.start = start
    End Sub

    <Fact>
    Public Sub ASavedWorkspaceHandsTheCalibrationEditorItsCalibrationAgain()
        Dim dir As String = Path.Combine(start.DataDir, "Workspace")
        Directory.CreateDirectory(dir)
        ' What the running editor leaves in the workspace folder: its window and the calibration open in it.
        Dim export As String = Path.Combine(dir, "~Export_CalibrationEditor")
        File.WriteAllText(export, "<CalibrationEditor_WorkSpace><Tools><ID>CalibrationEditor</ID><OnLine>false</OnLine><WindowState>0</WindowState><Left>244</Left><Top>207</Top><Right>1036</Right><Bottom>818</Bottom></Tools>" &
                          "<CalibrationContents><Category>1</Category><DeviceName>ENGINE</DeviceName><DeviceDescription>New device</DeviceDescription><Mode>0</Mode><CalibrationName>MAP.TAB</CalibrationName><CalibrationType>MAIN</CalibrationType><CalibrationIndex>0</CalibrationIndex><CalibrationObjectIndex>0</CalibrationObjectIndex></CalibrationContents></CalibrationEditor_WorkSpace>")
        Dim saved As String = Path.Combine(dir, "W3.XML")
        WorkspaceManager.WriteWorkspace(saved)
        ' The editor deletes its export when it closes; the workspace is opened again later.
        File.Delete(export)
        WorkspaceManager.LoadWorkspaceFile(saved, True)

        ' The editor reads its workspace from ~Import_CalibrationEditor at its start.
        Dim handed As New DataSet
        handed.ReadXml(Path.Combine(dir, "~Import_CalibrationEditor"))
        Assert.Equal("MAP.TAB", CStr(handed.Tables("CalibrationContents").Rows(0)("CalibrationName")))
        Assert.Equal("CalibrationEditor", CStr(handed.Tables("Tools").Rows(0)("ID")))
        Assert.Equal("244", CStr(handed.Tables("Tools").Rows(0)("Left")))
    End Sub

    <Fact>
    Public Sub TheEndOfAnAsap3RunKeepsTheEditorsCalibrationSession()
        ' A device, so that the tools' entries can be enabled.
        Directory.CreateDirectory(Path.Combine(start.DataDir, "DEVICE", "ENGINE.DEV"))
        File.Copy(Path.Combine(start.DataDir, "Templates", "template.XML"), Path.Combine(start.DataDir, "DEVICE", "ENGINE.DEV", "ENGINE.XML"), True)
        MainMenuStartup.SharedData.LoadDeviceList(Nothing, MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, "TEST", False, True, False)
        ' The communication server's node, as the start fills it.
        MainMenuStartup.ServerNodes = TalvaLor.EvneZa.GetIps(False)
        ' The calibration editor (client 2) and ASAP3 (client 0) edit one calibration.
        Dim edit As New EvneZa.PassaggioDatiEditazioneCalibrazione
        edit.FullDeviceName = "ENGINE".ToCharArray
        edit.Descriptor = "MAIN".ToCharArray
        edit.CalibrationType = 1
        edit.CalibrationIndex1based = 1
        edit.ECTModifierClientID = 2
        edit.ECTObjectGUID = "EDITOR".ToCharArray
        CalibrationEditorModule.RegisterEdit(edit)
        edit.ECTModifierClientID = 0
        edit.ECTObjectGUID = "ASAP3".ToCharArray
        CalibrationEditorModule.RegisterEdit(edit)

        ' ASAP3's entry is disabled while it runs; the other tools' entries are enabled.
        ToolLauncher.SetToolMenuEnabled("MelriZa", True)
        ToolLauncher.SetToolMenuEnabled("DalmeTra", True)
        ToolLauncher.SetToolMenuEnabled("ECTASAP3", False)
        MainMenuStartup.SyncProcessWindows()
        Assert.Single(CalibrationEditorModule.Sessions)
        Assert.Equal(1, CalibrationEditorModule.Sessions(0).GetPendingCount())
    End Sub

    ' The device ENGINE: its main calibration (256 bytes at &H1000) holds its name, 10 bytes at offset 16 (the Type 50 value).
    ' The line to the ECU stand-in and the lines the start lists; the ECU's static table at &H4000 (its start at address
    ' 0 of the stand-in's image file) and the table's name in its memory.
    Friend Shared Sub WriteNamedEngine(ByVal dataDir As String)
        Dim device As New DataSet
        device.ReadXml(Path.Combine(dataDir, "Templates", "template.XML"), XmlReadMode.ReadSchema)
        Dim name As DataRow = device.Tables("CalibrationValues").NewRow()
        name("CalibrationTypeID") = "MAIN" : name("Type") = 50 : name("OffsetByte") = 16 : name("NByte") = 10
        device.Tables("CalibrationValues").Rows.Add(name)
        ' Its setup calibration (type 3), whose ECU reset is the variable of static table entry 60.
        Dim setup As DataRow = device.Tables("MemoryMap").NewRow()
        setup.ItemArray = device.Tables("MemoryMap").Rows(0).ItemArray
        setup("Counter") = 2 : setup("CalibrationType") = 3 : setup("XA_ResetECUAddress") = "*60"
        device.Tables("MemoryMap").Rows.Add(setup)
        device.Tables("CalibrationTypes").Rows.Add("SETUP", 3, "0x1000")
        Directory.CreateDirectory(Path.Combine(dataDir, "DEVICE", "ENGINE.DEV"))
        device.WriteXml(Path.Combine(dataDir, "DEVICE", "ENGINE.DEV", "ENGINE.XML"), XmlWriteMode.WriteSchema)
        MainMenuStartup.SharedData.LoadDeviceList(Nothing, MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, "TEST", False, True, False)
        MainMenuStartup.ServerNodes = TalvaLor.EvneZa.GetIps(False)
        MainMenuStartup.ExtraFilePaths = New List(Of String) From {"CAN", "K-LINE", "ETHERNET"}
        Using image As New FileStream(Path.Combine(Path.GetTempPath(), "EcbClientDLL-ecu.img"), FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
            image.Write({0, 0, &H40, 0}, 0, 4)
            image.Seek(&H1010, SeekOrigin.Begin)
            image.Write(Text.Encoding.ASCII.GetBytes("MAP7 10:15"), 0, 10)
        End Using
    End Sub

    <Fact>
    Public Sub AChangedCalibrationLeftByItsEditorOffersToRenameItsTable()
        WriteNamedEngine(start.DataDir)

        ' The calibration editor (client 2) opens the calibration and changes it; the session's sync with the ECU, as its leaving runs it.
        Dim edit As New EvneZa.PassaggioDatiEditazioneCalibrazione With {.FullDeviceName = "ENGINE".ToCharArray, .Descriptor = "MAIN".ToCharArray, .CalibrationType = 1, .CalibrationIndex1based = 1,
            .CalibrationStartAddress = &H1000, .CalibrationSize = 256, .ECTModifierClientID = 2, .ECTObjectGUID = "CHANGED".ToCharArray}
        CalibrationEditorModule.Sessions.RemoveAll(Function(s) EvneZa.UguaglianzaDatiEditazioneCalibrazione(s.EditData, edit))
        CalibrationEditorModule.RegisterEdit(edit)
        CalibrationEditorModule.RecordChange(edit, Nothing)
        ' Each message read and closed (a question so answered No).
        Dim messages As New List(Of String)
        Dim answer As New Timer With {.Interval = 200}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        Dim text As Reflection.FieldInfo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                        If text IsNot Nothing Then messages.Add(CStr(text.GetValue(f)).Trim()) : f.Close()
                                    Next
                                End Sub
        answer.Start()
        Try
            CalibrationEditorModule.Sessions.Last().SyncWithDevice(Nothing)
        Finally
            answer.Dispose()
        End Try
        Assert.Equal(1, messages.Count)
        Assert.Contains(messages(0), {"La tabella (MAP7) è stata modificata. Cambiarne il nome nell'ECU?", "The table (MAP7) has been changed. Rename it in the ECU?"})
        CalibrationEditorModule.Sessions.RemoveAll(Function(s) EvneZa.UguaglianzaDatiEditazioneCalibrazione(s.EditData, edit))
    End Sub

End Class
