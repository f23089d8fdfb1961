' Hosts a hidden native window whose caption is the main menu manager name, so the separately
' running ECT tools can find it and reach the main menu through window messages. WndProc sorts
' each message first by its id and then by the wParam tool group. It answers notify requests by
' forwarding a notify to the requested tool's window, and it records tool start and exit in
' MainMenuStartup flags and ToolLauncher menu states. It reloads the device list when the device
' editor reports a change, stores reported window states in WindowNotifier, and turns WM_COPYDATA
' payloads into PendingWriteBatch entries on CalibrationEditorModule.PendingBatches. The handle
' lives from New until Dispose, and every message, handled or not, still goes on to the base
' window procedure.
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices.Marshal
Imports System.Math
Imports CalibrationEditing
Imports EctAppLauncher
Imports EctMain
Imports WindowStateNotifier


Namespace ECTMainMenu
    ''' <summary>
    ''' A NativeWindow subclass with no form of its own: it owns exactly one window handle, made in
    ''' New and given up in Dispose.
    ''' </summary>
    Public NotInheritable Class ClsWindowMessaging
        Inherits NativeWindow
        Implements IDisposable

        Public extern_memo_line_status As Boolean

        ''' <summary>
        ''' Win32 delivers these messages on the thread that created the handle in New, so every
        ''' flag, menu and queue change below runs on that thread.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As Message)

            ' Never assigned; it exists only so that Len(prog_dic) can give the byte size of one
            ' ModifiedByteInfo record when the 1302/1303 payload is split up.
            Dim prog_dic As CalneZa.EvneZa.ModifiedByteInfo

            ' The custom ECTDN ids come from CommonModuleAC, and for those messages the wParam
            ' names the tool group that sent the message or is its target.
            Select Case m.Msg
                Case &H10 'WM_CLOSE
                    ' Only the flag is set here; the base call at the end still gives WM_CLOSE its
                    ' default handling.
                    MainMenuStartup.IsTimedOut = True
                Case &H7E 'WM_DISPLAYCHANGE
                    WindowNotifier.IsBusy = True
                Case CalneZa.CommonModuleAC.WM_ECTDN_WORKSPACE_SAVED
                    ' A workspace-saved message counts only when it comes from the calibration
                    ' editor group; any other wParam is ignored.
                    Select Case m.WParam.ToInt32
                        Case CalneZa.MessageModule.Message_Group.MSGGRP_CALIB_EDITOR
                            WindowNotifier.IsInitialized = True
                        Case Else
                            'not my message?
                    End Select
                Case CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY_REQUEST
                    ' Holds the target window handle; zero means no matching window was found,
                    ' which is taken to mean the tool is not running.
                    Dim x As IntPtr
                    Select Case m.WParam.ToInt32
                        Case CalneZa.MessageModule.Message_Group.MSGGRP_CALIB_EDITOR
                            'send a ECTN_NOTIFY to calibration editor
                            x = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")
                            If x.ToInt32 <> 0 Then
                                ' Both wParam and lParam carry MSGGRP_ECTMAINMENU, so the
                                ' receiving tool sees that the notify comes from the main menu.
                                Call CalneZa.MessageModule.SuperSendMessage(x, CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY, CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU, CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU)
                            End If
                        Case CalneZa.MessageModule.Message_Group.MSGGRP_DISPLAY 'displays
                            x = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DISPLAY_MSG_MANAGER")
                            If x.ToInt32 <> 0 Then
                                Call CalneZa.MessageModule.SuperSendMessage(x, CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY, CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU, CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU)
                            End If
                        Case CalneZa.MessageModule.Message_Group.MSGGRP_ASAP
                            x = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_ASAP3_MSG_MANAGER")
                            If x.ToInt32 <> 0 Then
                                Call CalneZa.MessageModule.SuperSendMessage(x, CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY, CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU, CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU)
                            End If
                        Case CalneZa.MessageModule.Message_Group.MSGGRP_DEVEDIT
                            x = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER")
                            If x.ToInt32 <> 0 Then
                                Call CalneZa.MessageModule.SuperSendMessage(x, CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY, CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU, CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU)
                            End If
                        Case CalneZa.MessageModule.Message_Group.MSGGRP_PROGRAMMER
                            x = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER")
                            If x.ToInt32 <> 0 Then
                                Call CalneZa.MessageModule.SuperSendMessage(x, CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY, CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU, CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU)
                            End If
                        Case CalneZa.MessageModule.Message_Group.MSGGRP_ECT
                            ' The charting tool and the oscilloscope are found by the start of a
                            ' process's main window title instead, so their notify goes to that
                            ' main window.
                            x = CalneZa.ProcessAndWindowModule.FindProcessByStringBeginOfMainwindow("ECT Charting Tool")
                            If x.ToInt32 <> 0 Then
                                Call CalneZa.MessageModule.SuperSendMessage(x, CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY, CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU, CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU)
                            End If
                        Case CalneZa.MessageModule.Message_Group.MSGGRP_OSCILLOSCOPE
                            x = CalneZa.ProcessAndWindowModule.FindProcessByStringBeginOfMainwindow("ECT Oscilloscope")
                            If x.ToInt32 <> 0 Then
                                Call CalneZa.MessageModule.SuperSendMessage(x, CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY, CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU, CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU)
                            End If

                    End Select

                Case CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY
                    ' For every tool group the same pattern holds: one group flag is cleared
                    ' first, then lParam 1 means the tool reports it is running and any other
                    ' value, including 0, means it has exited.
                    Select Case m.WParam.ToInt32
                        Case CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU
                            'regular message

                        Case CalneZa.MessageModule.Message_Group.MSGGRP_CALIB_EDITOR
                            'Msg calibration editor
                            MainMenuStartup.IsSampling = False
                            ' For example, lParam 1 keeps the DalmeTra menu entry disabled while
                            ' the calibration editor runs, and lParam 0 re-enables it and raises
                            ' IsToolExited.
                            If m.LParam.ToInt32 = 1 Then
                                ToolLauncher.SetToolMenuEnabled("DalmeTra", False)
                                MainMenuStartup.IsInitialized = True
                            Else
                                ToolLauncher.SetToolMenuEnabled("DalmeTra", True)
                                MainMenuStartup.IsToolExited = True
                            End If

                        Case CalneZa.MessageModule.Message_Group.MSGGRP_DISPLAY
                            'Msg displays
                            MainMenuStartup.IsExtendedLogging = False
                            If m.LParam.ToInt32 = 1 Then
                                ToolLauncher.SetToolMenuEnabled("MelriZa", False)
                                MainMenuStartup.IsReadOnly = True
                            Else
                                ToolLauncher.SetToolMenuEnabled("MelriZa", True)
                                MainMenuStartup.IsToolExited = True
                            End If

                        Case CalneZa.MessageModule.Message_Group.MSGGRP_ASAP
                            'Msg ASAP3
                            MainMenuStartup.IsCalibrated = False
                            If m.LParam.ToInt32 = 1 Then
                                ToolLauncher.SetToolMenuEnabled("ECTASAP3", False)
                                MainMenuStartup.IsVisibleInTray = True
                            Else
                                ToolLauncher.SetToolMenuEnabled("ECTASAP3", True)
                                MainMenuStartup.IsToolExited = True
                            End If

                        Case CalneZa.MessageModule.Message_Group.MSGGRP_PROGRAMMER
                            'Msg Flashreader
                            MainMenuStartup.IsLimitEnabled = False
                            If m.LParam.ToInt32 = 1 Then
                                ToolLauncher.SetToolMenuEnabled("ZenteVex", False)
                                MainMenuStartup.IsEnabledAtStart = True
                            Else
                                ToolLauncher.SetToolMenuEnabled("ZenteVex", True)
                                MainMenuStartup.IsToolExited = True
                            End If

                        Case CalneZa.MessageModule.Message_Group.MSGGRP_ECT
                            'Msg ChartingTool
                            MainMenuStartup.IsZoomed = False
                            If m.LParam.ToInt32 = 1 Then
                                ' Only the charting tool's start is also written to the debug
                                ' message log.
                                CalneZa.MessageModule.SendDebugMessage(Enm_MessageSource.MainmenuClassModule, "ChartingTool notifies it is running")
                                ToolLauncher.SetToolMenuEnabled("WelneRex", False)
                                MainMenuStartup.IsDirty = True
                            Else
                                ToolLauncher.SetToolMenuEnabled("WelneRex", True)
                                MainMenuStartup.IsToolExited = True
                            End If

                        Case CalneZa.MessageModule.Message_Group.MSGGRP_OSCILLOSCOPE
                            'Msg Oscilloscope
                            MainMenuStartup.IsOffsetEnabled = False
                            If m.LParam.ToInt32 = 1 Then
                                ToolLauncher.SetToolMenuEnabled("ECTOscilloscope", False)
                                MainMenuStartup.IsOscilloscopeRunning = True
                            Else
                                ToolLauncher.SetToolMenuEnabled("ECTOscilloscope", True)
                                MainMenuStartup.IsToolExited = True
                            End If

                        Case CalneZa.MessageModule.Message_Group.MSGGRP_DEVEDIT
                            'Msg devedit
                            MainMenuStartup.IsRecording = False
                            If m.LParam.ToInt32 = 1 Then
                                ToolLauncher.SetToolMenuEnabled("IxdeLio", False)
                                MainMenuStartup.IsSelected = True
                            Else
                                ' The device list is reloaded before the menus are re-enabled and
                                ' refreshed, so each refreshed tool menu is built from the device
                                ' list as the editor left it.
                                MainMenuStartup.SharedData.LoadDeviceList(My.Forms.MainMenuForm, MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, WindowNotifier.GetMainMenuManagerName(), False, True, MainMenuStartup.DebugLogging)
                                ToolLauncher.SetToolMenuEnabled("IxdeLio", True)
                                ToolLauncher.RefreshToolMenu("MelriZa")
                                ToolLauncher.RefreshToolMenu("DalmeTra")
                                ToolLauncher.RefreshToolMenu("ZenteVex")
                                ToolLauncher.RefreshToolMenu("ECTASAP3")
                                ToolLauncher.RefreshToolMenu("ECTOscilloscope")
                                MainMenuStartup.IsToolExited = True
                            End If

                        Case Else
                            'not my message?

                    End Select
                Case CalneZa.CommonModuleAC.WM_ECTDN_DEVICELISTSTATUSCHANGE
                    Select Case m.WParam.ToInt32
                        Case CalneZa.MessageModule.Message_Group.MSGGRP_DEVEDIT
                            ' Does the same reload and refresh as the editor's exit path, but
                            ' leaves the IxdeLio entry and IsToolExited alone, because the editor
                            ' is still open when it reports a list change.
                            MainMenuStartup.SharedData.LoadDeviceList(My.Forms.MainMenuForm, MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, WindowNotifier.GetMainMenuManagerName(), False, True, MainMenuStartup.DebugLogging)
                            ToolLauncher.RefreshToolMenu("MelriZa")
                            ToolLauncher.RefreshToolMenu("DalmeTra")
                            ToolLauncher.RefreshToolMenu("ZenteVex")
                            ToolLauncher.RefreshToolMenu("ECTASAP3")
                            ToolLauncher.RefreshToolMenu("ECTOscilloscope")
                    End Select

                Case CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY_WINDOWSTATE
                    ' Each known group's lParam is stored unchanged in its WindowNotifier field;
                    ' no range check is made.
                    Select Case m.WParam.ToInt32
                        Case CalneZa.MessageModule.Message_Group.MSGGRP_ECTMAINMENU
                            'regular message

                        Case CalneZa.MessageModule.Message_Group.MSGGRP_CALIB_EDITOR
                            'message from CalibEd
                            WindowNotifier.CalibrationEditorWindowState = m.LParam.ToInt32

                        Case CalneZa.MessageModule.Message_Group.MSGGRP_DISPLAY
                            'message from displays
                            WindowNotifier.RetryCount = m.LParam.ToInt32

                        Case CalneZa.MessageModule.Message_Group.MSGGRP_ASAP
                            'message from asap
                            WindowNotifier.ASServiceWindowState = m.LParam.ToInt32

                        Case CalneZa.MessageModule.Message_Group.MSGGRP_PROGRAMMER
                            'message from Flashreader
                            WindowNotifier.TargetProcessId = m.LParam.ToInt32

                        Case Else
                            'not my message?
                    End Select

                ' Nothing is done here; the message gets only the base handling.
                Case &H1A 'WM_SETTINGCHANGE

                Case &H4A 'WM_COPYDATA
                    ' wParam tells which kind of calibration payload arrived, and each set of
                    ' codes maps to one CalibrationTypeInfo value on the queued batch.
                    Select Case m.WParam.ToInt32
                        Case 1002, 1003
                            Dim cds As New CalneZa.MessageModule.COPYDATASTRUCT
                            ' PtrToStructure reads the COPYDATASTRUCT that lParam points to; the
                            ' payload is copied into managed bytes at once because the sender's
                            ' buffer is only valid while the message is being handled.
                            cds = CType(PtrToStructure(m.LParam, cds.GetType()), CalneZa.MessageModule.COPYDATASTRUCT)
                            ' A zero-length payload queues nothing.
                            If cds.cbData > 0 Then
                                ' The array covers indices 0 to cbData - 1, so a 40-byte payload
                                ' gives indices 0 to 39.
                                Dim bytes(cds.cbData - 1) As Byte
                                Copy(cds.lpData, bytes, 0, cds.cbData)
                                Dim batch As New CalibrationEditorModule.PendingWriteBatch
                                batch.EditData.FromByteArray(bytes)
                                batch.Info = CalibrationEditorModule.CalibrationTypeInfo.FullData
                                CalibrationEditorModule.PendingBatches.Add(batch)
                            End If
                        Case 1102, 1103
                            Dim cds As New CalneZa.MessageModule.COPYDATASTRUCT
                            cds = CType(PtrToStructure(m.LParam, cds.GetType()), CalneZa.MessageModule.COPYDATASTRUCT)
                            If cds.cbData > 0 Then
                                Dim batch As New CalibrationEditorModule.PendingWriteBatch
                                ' Exactly StructureSize bytes are copied, the size FromByteArray
                                ' reads for a fixed block; cbData only decides whether anything is
                                ' copied.
                                Dim PP2Data(batch.EditData.StructureSize - 1) As Byte
                                Copy(cds.lpData, PP2Data, 0, batch.EditData.StructureSize)
                                batch.EditData.FromByteArray(PP2Data)
                                batch.Info = CalibrationEditorModule.CalibrationTypeInfo.FixedBlock
                                CalibrationEditorModule.PendingBatches.Add(batch)
                            End If
                        Case 1152, 1153
                            Dim cds As New CalneZa.MessageModule.COPYDATASTRUCT
                            cds = CType(PtrToStructure(m.LParam, cds.GetType()), CalneZa.MessageModule.COPYDATASTRUCT)
                            If cds.cbData > 0 Then
                                Dim bytes(cds.cbData - 1) As Byte
                                Copy(cds.lpData, bytes, 0, cds.cbData)
                                Dim batch As New CalibrationEditorModule.PendingWriteBatch
                                batch.EditData.FromByteArray(bytes)
                                batch.Info = CalibrationEditorModule.CalibrationTypeInfo.PartialData
                                CalibrationEditorModule.PendingBatches.Add(batch)
                            End If
                        ' Three codes, not two, map to a single-value batch.
                        Case 1202, 1203, 1205
                            Dim cds As New CalneZa.MessageModule.COPYDATASTRUCT
                            cds = CType(PtrToStructure(m.LParam, cds.GetType()), CalneZa.MessageModule.COPYDATASTRUCT)
                            If cds.cbData > 0 Then
                                Dim bytes(cds.cbData - 1) As Byte
                                Copy(cds.lpData, bytes, 0, cds.cbData)
                                Dim batch As New CalibrationEditorModule.PendingWriteBatch
                                batch.EditData.FromByteArray(bytes)
                                batch.Info = CalibrationEditorModule.CalibrationTypeInfo.SingleValue
                                CalibrationEditorModule.PendingBatches.Add(batch)
                            End If
                        Case 1302, 1303
                            Dim cds As New CalneZa.MessageModule.COPYDATASTRUCT
                            cds = CType(PtrToStructure(m.LParam, cds.GetType()), CalneZa.MessageModule.COPYDATASTRUCT)
                            If cds.cbData > 0 Then
                                Dim bytes(cds.cbData - 1) As Byte
                                ' The payload is a head of StructureSize bytes for EditData,
                                ' followed by a tail of change records.
                                Dim data_length As Integer = cds.cbData
                                Copy(cds.lpData, bytes, 0, data_length)
                                Dim batch As New CalibrationEditorModule.PendingWriteBatch
                                Dim tmp_dic As CalneZa.EvneZa.ModifiedByteInfo() = New CalneZa.EvneZa.ModifiedByteInfo() {}
                                Dim tmp_bytes As Byte() = {}
                                ' For example, cbData 100 with StructureSize 88 leaves a tail of
                                ' 12 bytes; a tail of zero or less means no change records.
                                Dim tail_length As Integer = data_length - batch.EditData.StructureSize
                                If tail_length > 0 Then ReDim tmp_bytes(tail_length - 1)
                                Dim head_bytes(batch.EditData.StructureSize - 1) As Byte
                                Array.Copy(bytes, head_bytes, batch.EditData.StructureSize)
                                If tail_length > 0 Then
                                    Array.Copy(bytes, batch.EditData.StructureSize, tmp_bytes, 0, tail_length)
                                    ' The record count is the tail length divided by
                                    ' Len(prog_dic), rounded by CInt; with a 6-byte record, a
                                    ' 12-byte tail gives 2 records, indices 0 and 1.
                                    ReDim tmp_dic(CInt(tail_length / Len(prog_dic)) - 1)
                                    Dim pos As Integer = 0
                                    For i As Integer = 0 To tmp_dic.Length - 1
                                        ' Each record is read in order: an offset via BitConverter
                                        ' in the machine's byte order, then pos moves on by the
                                        ' size of the offset field, followed by one byte before
                                        ' the change and one byte after it.
                                        tmp_dic(i).offset = BitConverter.ToInt32(tmp_bytes, pos)
                                        pos += Len(tmp_dic(i).offset)
                                        tmp_dic(i).valueBefore = tmp_bytes(pos)
                                        pos += 1
                                        tmp_dic(i).valueAfter = tmp_bytes(pos)
                                        pos += 1
                                    Next
                                    ' The head is parsed only after the records, and the batch is
                                    ' queued only when a tail exists.
                                    batch.EditData.FromByteArray(head_bytes)
                                    batch.Info = CalibrationEditorModule.CalibrationTypeInfo.ModifiedBytes
                                    If tail_length > 0 Then batch.SetChanges(tmp_dic)
                                    CalibrationEditorModule.PendingBatches.Add(batch)
                                Else
                                    ' With no change records nothing is queued; only a debug line
                                    ' is written.
                                    CalneZa.CommonModuleAC.SuperDebugPrint("???????")
                                End If
                            End If
                    End Select

            End Select
            ' Reached for every message, so handled messages and ignored ones alike still get the
            ' default processing.
            MyBase.WndProc(m)
        End Sub

        Public Sub New()
            Dim tCP As New CreateParams
            ' Other tools look up this window by this caption, so it has to match the name they
            ' search for.
            tCP.Caption = WindowNotifier.GetMainMenuManagerName()
            ' The handle is created here, so the window can receive messages as soon as the object
            ' exists.
            Me.CreateHandle(tCP)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Skips the work when no handle is held, as after an earlier Dispose, since both
            ' DestroyHandle and ReleaseHandle leave Handle at zero.
            If Not Me.Handle.Equals(IntPtr.Zero) Then
                Try
                    Me.DestroyHandle()
                Catch ex As InvalidCastException
                    ' Mono's X11 back end destroys only the windows of controls: this one is released.
                    Me.ReleaseHandle()
                End Try
            End If
        End Sub

    End Class
End Namespace
