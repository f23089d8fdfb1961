' Sends a calibration edit session's data to the other running tool windows through WM_COPYDATA,
' and declares two Windows API entry points, for power state and for system parameters. Both
' broadcast methods serialize e.EditData to bytes and copy them into a CoTaskMem block. Each then
' points a COPYDATASTRUCT at that block and sends it to each message-manager window found by name,
' freeing the block after each send. BroadcastCalibrationData tries the display and calibration
' managers with wParam 1001. The ExceptClient variant uses 1301 and leaves out the manager that
' matches the editing client's ID.
Imports System.Runtime.InteropServices
Imports CalneZa

Namespace PowerAndWindowMessaging

    Module PowerAndWindowHelper

        ''' <summary>
        ''' Powrprof entry point: a nonzero Hibernate asks for hibernation and zero asks for sleep,
        ''' and a nonzero Integer result means the request succeeded.
        ''' </summary>
        Public Declare Function SetSuspendState Lib "Powrprof" (ByVal Hibernate As Integer, ByVal ForceCritical As Integer, ByVal DisableWakeEvent As Integer) As Integer

        ''' <summary>
        ''' ANSI user32 entry point; lpvParam is passed ByRef so the call can read or fill the
        ''' NativeRect, depending on uAction.
        ''' </summary>
        Public Declare Function SystemParametersInfoA Lib "user32" (ByVal uAction As Integer, ByVal uParam As Integer, ByRef lpvParam As EctMain.MainMenuStartup.NativeRect, ByVal fuWinIni As Integer) As Integer

        Public SpareCounterA As Integer

        Public SpareFlagA As Boolean

        Public SpareCounterB As Integer

        Public SpareCounterC As Integer

        ''' <summary>
        ''' The display manager is tried before the calibration manager; each is looked up by exact
        ''' window name and skipped when the lookup returns a zero handle. Both sends share one Try,
        ''' so an exception in the display branch also skips the calibration send, and the empty
        ''' Catch hides it from the caller.
        ''' </summary>
        Public Sub BroadcastCalibrationData(ByVal e As CalibrationEditing.CalibrationEditorModule.CalibrationSession)

            Dim DatiCalibrazione As EvneZa.PassaggioDatiEditazioneCalibrazione

            DatiCalibrazione = e.EditData


            Dim MsgWindow As System.IntPtr

            Try


                MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DISPLAY_MSG_MANAGER")

                If MsgWindow.ToInt32 <> 0 Then

                    Dim BufferDati As Byte() = New Byte((DatiCalibrazione.StructureSize) + 1 - 1) {}
                    Dim PuntatoreDati As New IntPtr
                    ' ToByteArray must return at least StructureSize bytes, or Marshal.Copy throws
                    ' ArgumentException and the broadcast ends in the Catch.
                    BufferDati = DatiCalibrazione.ToByteArray
                    ' The bytes are copied to unmanaged memory so the pointer can travel in
                    ' COPYDATASTRUCT.lpData; cbData tells the receiver how many bytes to read from
                    ' it.
                    PuntatoreDati = Marshal.AllocCoTaskMem(DatiCalibrazione.StructureSize)
                    Marshal.Copy(BufferDati, 0, PuntatoreDati, DatiCalibrazione.StructureSize)
                    Dim DatiCopia As MessageModule.COPYDATASTRUCT
                    DatiCopia = New MessageModule.COPYDATASTRUCT
                    DatiCopia.cbData = DatiCalibrazione.StructureSize
                    ' dwData stays zero; the kind of payload is told apart by the wParam passed
                    ' with the send instead, 1001 here and 1301 in
                    ' BroadcastCalibrationDataExceptClient.
                    DatiCopia.dwData = IntPtr.Zero
                    DatiCopia.lpData = PuntatoreDati
                    MessageModule.SuperSendMessageCopy(MsgWindow, MessageModule.WM_COPYDATA, 1001, DatiCopia)
                    ' The block is released as soon as SuperSendMessageCopy returns; the pointer
                    ' is kept nowhere else.
                    Marshal.FreeCoTaskMem(PuntatoreDati)

                End If

                MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")

                If MsgWindow.ToInt32 <> 0 Then

                    Dim BufferDati As Byte() = New Byte((DatiCalibrazione.StructureSize) + 1 - 1) {}
                    Dim PuntatoreDati As New IntPtr
                    BufferDati = DatiCalibrazione.ToByteArray
                    PuntatoreDati = Marshal.AllocCoTaskMem(DatiCalibrazione.StructureSize)
                    Marshal.Copy(BufferDati, 0, PuntatoreDati, DatiCalibrazione.StructureSize)
                    Dim DatiCopia As MessageModule.COPYDATASTRUCT
                    DatiCopia = New MessageModule.COPYDATASTRUCT
                    DatiCopia.cbData = DatiCalibrazione.StructureSize
                    DatiCopia.dwData = IntPtr.Zero
                    DatiCopia.lpData = PuntatoreDati
                    MessageModule.SuperSendMessageCopy(MsgWindow, MessageModule.WM_COPYDATA, 1001, DatiCopia)
                    Marshal.FreeCoTaskMem(PuntatoreDati)

                End If

            Catch ex As Exception

            End Try

        End Sub


        ''' <summary>
        ''' Same packing as BroadcastCalibrationData, with wParam 1301. A manager is skipped when
        ''' ECTModifierClientID names it: 3 skips the display manager and 2 skips the calibration
        ''' manager, which are the IDs SendWindowState maps to those windows. Example: ID 2 sends
        ''' only to the display manager, while ID 5 sends to both.
        ''' </summary>
        Public Sub BroadcastCalibrationDataExceptClient(ByVal e As CalibrationEditing.CalibrationEditorModule.CalibrationSession)

            Dim DatiCalibrazione As EvneZa.PassaggioDatiEditazioneCalibrazione
            Dim MsgWindow As System.IntPtr

            DatiCalibrazione = e.EditData

            Try


                If DatiCalibrazione.ECTModifierClientID <> 3 Then


                    '----------------------------------------------------------------------------------------------- Inviato solo ai devices attivi

                    MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DISPLAY_MSG_MANAGER")

                    If MsgWindow.ToInt32 <> 0 Then

                        Dim BufferDati As Byte() = New Byte((DatiCalibrazione.StructureSize) + 1 - 1) {}
                        Dim PuntatoreDati As New IntPtr
                        BufferDati = DatiCalibrazione.ToByteArray
                        PuntatoreDati = Marshal.AllocCoTaskMem(DatiCalibrazione.StructureSize)
                        Marshal.Copy(BufferDati, 0, PuntatoreDati, DatiCalibrazione.StructureSize)
                        Dim DatiCopia As MessageModule.COPYDATASTRUCT
                        DatiCopia = New MessageModule.COPYDATASTRUCT
                        DatiCopia.cbData = DatiCalibrazione.StructureSize
                        DatiCopia.dwData = IntPtr.Zero
                        DatiCopia.lpData = PuntatoreDati
                        MessageModule.SuperSendMessageCopy(MsgWindow, MessageModule.WM_COPYDATA, 1301, DatiCopia)
                        Marshal.FreeCoTaskMem(PuntatoreDati)

                    End If

                End If


                If DatiCalibrazione.ECTModifierClientID <> 2 Then


                    '----------------------------------------------------------------------------------------------- Inviato solo ai devices attivi

                    MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")

                    If MsgWindow.ToInt32 <> 0 Then

                        Dim BufferDati As Byte() = New Byte((DatiCalibrazione.StructureSize) + 1 - 1) {}
                        Dim PuntatoreDati As New IntPtr
                        BufferDati = DatiCalibrazione.ToByteArray
                        PuntatoreDati = Marshal.AllocCoTaskMem(DatiCalibrazione.StructureSize)
                        Marshal.Copy(BufferDati, 0, PuntatoreDati, DatiCalibrazione.StructureSize)
                        Dim DatiCopia As MessageModule.COPYDATASTRUCT
                        DatiCopia = New MessageModule.COPYDATASTRUCT
                        DatiCopia.cbData = DatiCalibrazione.StructureSize
                        DatiCopia.dwData = IntPtr.Zero
                        DatiCopia.lpData = PuntatoreDati
                        MessageModule.SuperSendMessageCopy(MsgWindow, MessageModule.WM_COPYDATA, 1301, DatiCopia)
                        Marshal.FreeCoTaskMem(PuntatoreDati)

                    End If

                End If

            Catch ex As Exception

            End Try

        End Sub

    End Module

End Namespace
