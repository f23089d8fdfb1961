Imports CalneZa

Namespace AppWindowState
''' <summary>
''' What the other tools ask of the editor through window messages (DalmeTra.clsWindowMessaging
''' records them here; CalibrationEditorModule.ProcessPendingActions acts on them), and the notices
''' the editor sends them when a calibration changes.
''' </summary>
Module CalibrationProgressMonitor
    ''' <summary>The editor's message window, by which the other tools find it.</summary>
    Public Const EditorWindowName As String = "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER"
    ''' <summary>
    ''' Client ID of the editor in a calibration notice (wParam = base + ID): its slot in the main
    ''' menu's calibration sessions (1 is the main menu's own).
    ''' </summary>
    Private Const EditorClientID As Integer = 2

    Public ReceivedMessage As New EvneZa.PassaggioDatiEditazioneCalibrazione
    ''' <summary>10 suspend, 1 and 2 resume the communication (0: none pending).</summary>
    Public ConnectionCommand As Integer
    ''' <summary>
    ''' The notice to the main menu: 1 asked (the main menu runs), 2 the start is done, 3 told it
    ''' runs, 4 told it closed.
    ''' </summary>
    Public CloseMode As Integer
    Public PendingAction As Integer
    Public RequestedWindowState As Short
    Public RequestedLanguage As Short
    Public CeilingValue As Integer
    Public TopAlignValue As Integer
    Public LeftAlignValue As Integer
    Public HeightAlignValue As Integer
    Public WidthAlignValue As Integer
    Public WindowStateChangeRequested As Boolean
    Public WidthAlignRequested As Boolean
    Public HeightAlignRequested As Boolean
    Public TopAlignRequested As Boolean
    Public LeftAlignRequested As Boolean
    Public MaximizeRequested As Boolean
    Public MaximizeWithCeiling As Boolean
    Public UiRefreshRequested As Boolean
    Public SelectionResetRequested As Boolean
    Public PendingNotification As Boolean
    Public CalibrationChangeRequested As Boolean
    Public ResyncPending As Boolean
    Public LanguageChangeRequested As Boolean
    Public DeviceListChanged As Boolean
    Public ChartModeRequested As Boolean
    Public AnimationSuspended As Boolean
    Public F8LogicRequested As Boolean
    Public WorkspaceRestoreEnabled As Boolean = True
    Public CurrentWindowState As Integer

    ''' <summary>The editor's name toward the device list and the other tools' notices.</summary>
    Public Function GetDevicesPath() As String
        Return EditorWindowName
    End Function
    Public Function GetProgressBar() As String
        Return EditorWindowName
    End Function
    Public Function GetProgressState() As String
        Return EditorWindowName
    End Function
    Public Function GetOwnerWindow() As String
        Return EditorWindowName
    End Function
    Public Function GetCalibrationState() As String
        Return EditorWindowName
    End Function
    Public Function UserCalibrationRoleIndex() As String
        Return EditorWindowName
    End Function

    ''' <summary>A calibration changed in another tool: the animation tick reloads it.</summary>
    Public Sub HandleCalibrationChange(ByVal message As EvneZa.PassaggioDatiEditazioneCalibrazione)
        ReceivedMessage = message
        ResyncPending = True
    End Sub

    ''' <summary>Tells the main menu that the editor runs (1) or has closed (0).</summary>
    Public Sub SetStartupMode(ByVal mode As Integer)
        Dim hwnd As IntPtr = ProcessAndWindowModule.GetWindowHandleFromWindowName(vbNullString, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER")
        If hwnd <> IntPtr.Zero Then MessageModule.SuperSendMessage(hwnd, CommonModuleAC.WM_ECTDN_NOTIFY, MessageModule.Message_Group.MSGGRP_CALIB_EDITOR, mode)
    End Sub

    Public Sub UpdateWindowState(ByVal state As Integer)
        CurrentWindowState = state
    End Sub

    ''' <summary>
    ''' Tells the displays and the main menu that calibration calIndex changed (commandBase + the
    ''' editor's client ID as wParam of a WM_COPYDATA holding the calibration record: its device,
    ''' type, descriptor, table start and size); the changed area is address and length, and a
    ''' change (1300) is followed by the bytes of its step (StepChangedBufferInfo, each its offset
    ''' in the table, value before and after), which it hands on. Best effort: a tool that isn't
    ''' running gets nothing.
    ''' </summary>
    Public Sub SendCommand(ByVal calIndex As Integer, ByVal modified As Boolean, ByVal commandBase As Integer, ByVal address As ULong, ByVal length As Integer)
        Dim record As New EvneZa.PassaggioDatiEditazioneCalibrazione
        Dim changes As New List(Of Byte)
        With AppState.CalibrationGlobals.Calibrations(calIndex)
            record.FullDeviceNameWithMultiIDAndElf = IO.Path.GetFileNameWithoutExtension(StringModule.StringaNonNull(.Device_della_calibrazione_fullPathDeviceName)).ToCharArray
            record.CalibrationType = .Requested_Calibration_Type
            record.Descriptor = StringModule.StringaNonNull(.nome_descrittore).ToCharArray
            record.CalibrationIndex1based = .tabella_selezionata
            If .BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata IsNot Nothing Then record.CalibrationStartAddress = .BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue
            record.CalibrationSize = .BasicCalibrationInfo.num_bytes_tabella
            record.ChangedMemoryAreaStartAddress = address
            record.ChangedMemoryAreaSize = length
            record.ECTModifierClientID = EditorClientID
            record.ECTObjectGUID = StringModule.StringaNonNull(.CalibrationEditingGUID).ToCharArray
            record.DD_PageSize = 1
            If commandBase = 1300 Then
                For Each change As EvneZa.ModifiedByteInfo In .StepChangedBufferInfo
                    changes.AddRange(BitConverter.GetBytes(change.offset))
                    changes.Add(change.valueBefore)
                    changes.Add(change.valueAfter)
                Next
                Array.Resize(.StepChangedBufferInfo, 0)
            End If
        End With
        Dim bytes As Byte() = record.ToByteArray.Concat(changes).ToArray
        For Each windowName As String In {"ELVENO_ECTDN_DISPLAY_MSG_MANAGER", "ELVENO_ECTDN_MAINMENU_MSG_MANAGER"}
            Try
                Dim hwnd As IntPtr = ProcessAndWindowModule.GetWindowHandleFromWindowName(vbNullString, windowName)
                If hwnd = IntPtr.Zero Then Continue For
                Dim pnt As IntPtr = Runtime.InteropServices.Marshal.AllocCoTaskMem(bytes.Length)
                Runtime.InteropServices.Marshal.Copy(bytes, 0, pnt, bytes.Length)
                Dim data As New MessageModule.COPYDATASTRUCT
                data.cbData = bytes.Length
                data.lpData = pnt
                MessageModule.SuperSendMessageCopy(hwnd, MessageModule.WM_COPYDATA, commandBase + EditorClientID, data)
                Runtime.InteropServices.Marshal.FreeCoTaskMem(pnt)
            Catch ex As Exception
            End Try
        Next
    End Sub

    Public Sub UpdateProgress(ByVal calIndex As Integer, ByVal modified As Boolean, ByVal commandBase As Integer, ByVal address As ULong, ByVal length As Integer)
        SendCommand(calIndex, modified, commandBase, address, length)
    End Sub
    Public Sub UpdateProgressMonitor(ByVal calIndex As Integer, ByVal modified As Boolean, ByVal commandBase As Integer, ByVal address As ULong, ByVal length As Integer)
        SendCommand(calIndex, modified, commandBase, address, length)
    End Sub
    Public Sub CalibrationTableWrite(ByVal calIndex As Integer, ByVal modified As Boolean, ByVal commandBase As Integer, ByVal address As ULong, ByVal length As Integer)
        SendCommand(calIndex, modified, commandBase, address, length)
    End Sub
End Module
End Namespace
