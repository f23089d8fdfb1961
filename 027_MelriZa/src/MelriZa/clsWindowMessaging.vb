' A hidden native window that receives power broadcasts and inter-process window messages. It
' turns each one into flag and value changes on MelriZaCommonModule, ActiveWindowProvider or the
' main form, which the rest of the program then acts on. The constructor creates the window handle
' with a caption taken from CalibrationNotifier. WndProc remembers grid visibility across a
' suspend and builds password and calibration requests from wParam and lParam. It also copies
' WM_COPYDATA payloads into CalibrationData while the sender's memory is still valid. Every
' message, handled or not, is then passed on to the base WndProc.
Imports System.Runtime.InteropServices
Imports CalneZa
Imports MelriZaCommon
Imports DisplayInterop

Namespace MelriZa
Public Class clsWindowMessaging
     Inherits Windows.Forms.NativeWindow

    ' This class allows the main form to send commands or to read state through window messages

    Private Const WM_POWERBROADCAST As Integer = &H218
    ''' <summary>
    ''' These are wParam values of WM_POWERBROADCAST. The first four announce or query a suspend or
    ''' standby, and the last two report a resume.
    ''' </summary>
    Private Const PBT_APMQUERYSUSPEND As Integer = 0
    Private Const PBT_APMQUERYSTANDBY As Integer = 1
    Private Const PBT_APMSUSPEND As Integer = 4
    Private Const PBT_APMSTANDBY As Integer = 5
    Private Const PBT_APMRESUMESUSPEND As Integer = 7
    Private Const PBT_APMRESUMESTANDBY As Integer = 8
    Private Const WM_COPYDATA As Integer = &H4A
    ''' <summary>
    ''' These wParam values of WM_COPYDATA pick which flag the payload raises. Both payloads go to
    ''' CalibrationData.
    ''' </summary>
    Private Const I_VALUE_FOR_CUSTOM_MESSAGE_FROM_WCF As Integer = 1001
    Private Const I_VALUE_FOR_CUSTOM_MESSAGE_FROM_WCF_TO_EASY_READER As Integer = 1301

    ''' <summary>
    ''' Holds the grid visibility sampled when a suspend or standby is announced, so the resume
    ''' branch acts on the state from before sleep. It starts False, so a resume with no earlier
    ''' announcement changes nothing.
    ''' </summary>
    Private bFirstTimeMinimizedWindows As Boolean

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Select Case m.Msg
            Case WM_POWERBROADCAST
                ' Any of the four suspend or standby codes samples IsGridVisible again, and a
                ' later notification overwrites an earlier one.
                If (m.WParam.ToInt32() = PBT_APMQUERYSUSPEND) OrElse (m.WParam.ToInt32() = PBT_APMQUERYSTANDBY) OrElse (m.WParam.ToInt32() = PBT_APMSUSPEND) OrElse (m.WParam.ToInt32() = PBT_APMSTANDBY) Then
                    bFirstTimeMinimizedWindows = MelriZaCommonModule.IsGridVisible
                End If
                If (m.WParam.ToInt32() = PBT_APMRESUMESTANDBY) OrElse (m.WParam.ToInt32() = PBT_APMRESUMESUSPEND) Then
                    ' Acts only if the grid was visible before sleep: it sets LeftBound to 10 and
                    ' turns off the main form's communication line.
                    If bFirstTimeMinimizedWindows Then
                        MelriZaCommonModule.LeftBound = 10
                        AppContext.AppContext.MainForm.CommunicationLineEnabled = False
                    End If
                End If
            Case CommonModuleAC.WM_ECTDN_STORE_CURRENT_WORKSPACE_IN_REGISTRY
                MelriZaCommonModule.AutoScroll = True
            Case CommonModuleAC.WM_ECTDN_CLEAR_CALIBRATION_PASSWORD
                ' wParam gives the category and lParam the index. The request is marked pending
                ' with an empty message, and the reload request below is filled the same way.
                ActiveWindowProvider.PasswordClearRequest.Category = m.WParam.ToInt32()
                ActiveWindowProvider.PasswordClearRequest.Index = m.LParam.ToInt32()
                ActiveWindowProvider.PasswordClearRequest.IsPending = True
                ActiveWindowProvider.PasswordClearRequest.Message = ""

            Case CommonModuleAC.WM_ECTDN_NEW_CALIBRATION_PASSWORD
                ActiveWindowProvider.CalibrationReloadRequest.Category = m.WParam.ToInt32()
                ActiveWindowProvider.CalibrationReloadRequest.Index = m.LParam.ToInt32()
                ActiveWindowProvider.CalibrationReloadRequest.IsPending = True
                ActiveWindowProvider.CalibrationReloadRequest.Message = ""
            Case CommonModuleAC.WM_ECTDN_SUSPENDCOMMUNICATION
                ' A message whose wParam equals this application's own ApplicationID is ignored.
                ' Of the rest, only lParam = 1 changes IsLoaded.
                If Not (m.WParam.ToInt32() = MelriZa.StartupModule.ApplicationID) Then
                    If m.LParam.ToInt32() = 1 Then
                        'TO AVOID RECURSIVE CALL
                        MelriZaCommonModule.IsLoaded = True

                    End If

                End If

            Case CommonModuleAC.WM_ECTDN_RESUMECOMMUNICATION
                ' Mirrors the suspend case, with the same sender and lParam checks, but clears
                ' IsLoaded instead of setting it.
                If Not (m.WParam.ToInt32() = MelriZa.StartupModule.ApplicationID) Then
                    If m.LParam.ToInt32() = 1 Then
                        'TO AVOID RECURSIVE CALL
                        MelriZaCommonModule.IsLoaded = False

                    End If
                End If
            Case CommonModuleAC.WM_ECTDN_COMMSTATUS
                ' wParam 1 sets LeftBound to 1 and wParam 0 sets it to 2, and both turn off the
                ' communication line. Any other wParam changes nothing.
                If m.WParam.ToInt32() = 1 Then
                    MelriZaCommonModule.LeftBound = 1
                    AppContext.AppContext.MainForm.CommunicationLineEnabled = False
                ElseIf m.WParam.ToInt32() = 0 Then
                    MelriZaCommonModule.LeftBound = 2
                    AppContext.AppContext.MainForm.CommunicationLineEnabled = False
                End If
            Case CommonModuleAC.WM_ECTDN_LANGUAGE
                MelriZaCommonModule.IsConnected = True
                ' wParam is narrowed with CShort, so a value outside -32768 to 32767 throws
                ' OverflowException here. The WINDOWSTATE case below does the same.
                MelriZaCommonModule.DeviceCode = CShort(m.WParam.ToInt32())
            Case CommonModuleAC.WM_ECTDN_WINDOWSTATE
                MelriZaCommonModule.IsProcessing = True
                MelriZaCommonModule.StatusCode = CShort(m.WParam.ToInt32())

            Case WM_COPYDATA
                Dim CDS As MessageModule.COPYDATASTRUCT = New MessageModule.COPYDATASTRUCT
                Dim ExMess As MessageModule.COPYDATASTRUCT = New MessageModule.COPYDATASTRUCT
                Dim myBytes As Byte()

                ' lParam points to a COPYDATASTRUCT that belongs to the sender and is valid only
                ' while this message is handled. That is why the bytes are copied into a managed
                ' array before use.
                Select Case m.WParam.ToInt32()
                    Case I_VALUE_FOR_CUSTOM_MESSAGE_FROM_WCF
                        ' Specify the type so we marshal the right bits.
                        CDS = CType(Marshal.PtrToStructure(m.LParam, CDS.GetType()), MessageModule.COPYDATASTRUCT)
                        ' A zero-length payload leaves CalibrationData unchanged, but
                        ' IsCalibrationOpen is still raised below.
                        If CDS.cbData > 0 Then
                            ' Allocate a managed byte array.
                            ReDim myBytes(CDS.cbData - 1)
                            ' Copy the data from unmanaged memory to a managed array.
                            Marshal.Copy(CDS.lpData, myBytes, 0, CDS.cbData)

                            MelriZaCommonModule.CalibrationData.FromByteArray(myBytes)
                        End If
                        MelriZaCommonModule.IsCalibrationOpen = True

                    Case I_VALUE_FOR_CUSTOM_MESSAGE_FROM_WCF_TO_EASY_READER
                        ' Specify the type so we marshal the right bits.
                        ExMess = CType(Marshal.PtrToStructure(m.LParam, ExMess.GetType()), MessageModule.COPYDATASTRUCT)
                        ' Uses the same copy as above and differs only in raising ShowGridLines
                        ' afterwards. Other wParam values of WM_COPYDATA are ignored.
                        If ExMess.cbData > 0 Then
                            ' Allocate a managed byte array.
                            ReDim myBytes(ExMess.cbData - 1)
                            ' Copy the data from unmanaged memory to a managed array.
                            Marshal.Copy(ExMess.lpData, myBytes, 0, ExMess.cbData)

                            MelriZaCommonModule.CalibrationData.FromByteArray(myBytes)
                        End If
                        MelriZaCommonModule.ShowGridLines = True


                End Select

            ' RESET_DEVICE_LIST and RELOAD_DEVICE raise the same IsPrintPreview flag.
            Case CommonModuleAC.WM_ECTDN_RESET_DEVICE_LIST
                MelriZaCommonModule.IsPrintPreview = True
            Case CommonModuleAC.WM_ECTDN_RESET_MAIN_DEVICE
                MelriZaCommonModule.IsImporting = True
            Case CommonModuleAC.WM_ECTDN_RELOAD_DEVICE
                'ETECT4-703
                MelriZaCommonModule.IsPrintPreview = True
                'ETECT4-703

            Case CommonModuleAC.WM_ECTDN_CLOSE
                ' The end timer closes the main window, as its own exit does.
                AppContext.AppContext.MainForm.EndTimer.Enabled = True

            Case CommonModuleAC.WM_ECTDN_NOTIFY_REQUEST
                'avvisa quando sta per chiudere e esistono impianti da preservare: qua si va a controllare se anche gli altri display sono tutti pronti e fare o meno il close
                MelriZaCommonModule.ProgressValue = 1

            ' The ceiling and alignment messages below each raise one flag and store wParam,
            ' unchecked, in the matching value.
            Case CommonModuleAC.WM_ECTDN_CEILING
                MelriZaCommonModule.IsSaved = True
                MelriZaCommonModule.SelectedRow = m.WParam.ToInt32()

            Case CommonModuleAC.WM_ECTDN_ALIGN_TOP
                MelriZaCommonModule.IsChanged = True
                MelriZaCommonModule.SelectedColumn = m.WParam.ToInt32()

            Case CommonModuleAC.WM_ECTDN_ALIGN_LEFT
                MelriZaCommonModule.HasFocus = True
                MelriZaCommonModule.FocusedIndex = m.WParam.ToInt32()

            Case CommonModuleAC.WM_ECTDN_ALIGN_HEIGHT
                MelriZaCommonModule.IsCollapsed = True
                MelriZaCommonModule.ZoomLevel = m.WParam.ToInt32()

            Case CommonModuleAC.WM_ECTDN_ALIGN_WIDTH
                MelriZaCommonModule.IsHighlighted = True
                MelriZaCommonModule.HistoryIndex = m.WParam.ToInt32()

                'Aumento performance Grid Calibrazione ETECT4-891
            Case CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONGRAPHICPARAMETERCHANGED
                MelriZaCommonModule.IsSelectedAll = True

            Case CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONBPVISIBILITYCHANGED
                MelriZaCommonModule.IsLocked2 = True

            Case CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED
                MelriZaCommonModule.IsHidden = True

            Case CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED
                MelriZaCommonModule.IsTimerRunning = True



            Case Else
        End Select

        ' Runs for every message, handled or not, so default window processing still takes place.
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' The handle is created here with the caption from CalibrationNotifier, so the window can
    ''' receive messages as soon as the object exists.
    ''' </summary>
    Public Sub New()
        Dim cp As New System.Windows.Forms.CreateParams()
        cp.Caption = CalibrationMessaging.CalibrationNotifier.GetDisplayManagerWindowName()
        CreateHandle(cp)
    End Sub


End Class
End Namespace
