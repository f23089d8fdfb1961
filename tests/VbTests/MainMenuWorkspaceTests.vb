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

End Class
