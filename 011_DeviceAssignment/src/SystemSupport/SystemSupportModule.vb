' Declares native calls for system suspend and for reading the desktop work area. It also pushes a
' calibration session's edit data to two other windows through WM_COPYDATA. Each send serializes
' the data to bytes, copies StructureSize bytes into a co-task buffer, wraps that buffer in a
' COPYDATASTRUCT, sends it and frees it. BroadcastCalibrationData sends to both the display and
' calibration windows with code 1001. RelayCalibrationData uses code 1301 and skips each window
' whose client ID matches the data's modifier ID. Both routines swallow every exception.
Imports System.Runtime.InteropServices

Namespace SystemSupport
Public Module SystemSupportModule

    Public ModeCode As Integer
    Public IsEnabled As Boolean
    Public RetryCount As Integer
    Public LastStatus As Integer

    ''' <summary>
    ''' Powrprof's SetSuspendState takes hibernate, force and disable-wake-events flags.
    ''' </summary>
    Public Declare Ansi Function SetSuspendState Lib "Powrprof" ( _
    ByVal p0 As Integer, _
    ByVal p1 As Integer, _
    ByVal p2 As Integer) As Integer

    Public Declare Ansi Function SystemParametersInfoA Lib "user32" ( _
    ByVal p0 As Integer, _
    ByVal p1 As Integer, _
    ByRef p2 As EctMain.MainMenuStartup.NativeRect, _
    ByVal p3 As Integer) As Integer

    Public Sub ReadSystemInfo(ByRef e As EctMain.MainMenuStartup.NativeRect)
        Dim mretval As Integer
        Dim workArea As EctMain.MainMenuStartup.NativeRect
        ' &H30 is SPI_GETWORKAREA, which fills the rectangle with the desktop area not covered by
        ' the taskbar.
        mretval = SystemParametersInfoA(&H30, 1, workArea, 0)
        ' The fields are copied one by one into the caller's rectangle, so e receives the work
        ' area as the result.
        e.Left = workArea.Left
        e.Top = workArea.Top
        e.Right = workArea.Right
        e.Bottom = workArea.Bottom
    End Sub

    Public Sub BroadcastCalibrationData(e As CalibrationEditing.CalibrationEditorModule.CalibrationSession)
        Dim mData As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione = e.EditData
        Try
#Region "DISPLAY"
            Dim windowHandle As IntPtr = CalneZa.ProcessAndWindowModule.FindProcessByWindowName(Nothing, CalneZa.ConstantsModule.ECTDNDisplayMessageManagerWindowsName, True)
            ' A zero handle means no window with that name was found, so this target is skipped
            ' without error.
            If windowHandle.ToInt32 <> 0 Then
                Dim ab(0 To mData.StructureSize) As Byte
                ab = mData.ToByteArray
                ' WM_COPYDATA carries a pointer, so the bytes must sit in unmanaged memory; the
                ' buffer is freed once the send call returns.
                Dim ipBuffer As IntPtr = Marshal.AllocCoTaskMem(mData.StructureSize)
                ' Exactly StructureSize bytes are copied, so ToByteArray must return at least that
                ' many. Otherwise Copy throws, and the outer Catch also skips the calibration send
                ' below.
                Marshal.Copy(ab, 0, ipBuffer, mData.StructureSize)
                Dim cds As New CalneZa.MessageModule.COPYDATASTRUCT
                cds.cbData = mData.StructureSize
                cds.dwData = System.IntPtr.Zero
                cds.lpData = ipBuffer
                ' Code 1001 is passed as the wParam; the relay routine passes 1301 instead, which
                ' lets receivers tell the two paths apart.
                CalneZa.MessageModule.SuperSendMessageCopy(windowHandle, CalneZa.MessageModule.WM_COPYDATA, 1001, cds)
                Marshal.FreeCoTaskMem(ipBuffer)
            End If
#End Region
#Region "CALIBRAZIONE"
            ' The same handle variable is reused; this lookup runs even when the display send was
            ' skipped.
            windowHandle = CalneZa.ProcessAndWindowModule.FindProcessByWindowName(Nothing, CalneZa.ConstantsModule.ECTDNCalibrationMessageManagerWindowsName, True)
            If windowHandle.ToInt32 <> 0 Then
                Dim ab(0 To mData.StructureSize) As Byte
                ab = mData.ToByteArray
                Dim ipBuffer As IntPtr = Marshal.AllocCoTaskMem(mData.StructureSize)
                Marshal.Copy(ab, 0, ipBuffer, mData.StructureSize)
                Dim cds As New CalneZa.MessageModule.COPYDATASTRUCT
                cds.cbData = mData.StructureSize
                cds.dwData = System.IntPtr.Zero
                cds.lpData = ipBuffer
                CalneZa.MessageModule.SuperSendMessageCopy(windowHandle, CalneZa.MessageModule.WM_COPYDATA, 1001, cds)
                Marshal.FreeCoTaskMem(ipBuffer)
            End If
#End Region
        Catch
        End Try

    End Sub

    Public Sub RelayCalibrationData(e As CalibrationEditing.CalibrationEditorModule.CalibrationSession)
        Dim mData As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione = e.EditData
        Try
#Region "DISPLAY"
            ' The display window is left out when the data's modifier ID equals clslocal.CLIENTID.
            If Not (mData.ECTModifierClientID = clslocal.CLIENTID) Then
                Dim windowHandle As IntPtr = CalneZa.ProcessAndWindowModule.FindProcessByWindowName(Nothing, CalneZa.ConstantsModule.ECTDNDisplayMessageManagerWindowsName, True)
                If windowHandle.ToInt32 <> 0 Then
                    Dim ab(0 To mData.StructureSize) As Byte
                    ab = mData.ToByteArray
                    Dim ipBuffer As IntPtr = Marshal.AllocCoTaskMem(mData.StructureSize)
                    Marshal.Copy(ab, 0, ipBuffer, mData.StructureSize)
                    Dim cds As New CalneZa.MessageModule.COPYDATASTRUCT
                    cds.cbData = mData.StructureSize
                    cds.dwData = System.IntPtr.Zero
                    cds.lpData = ipBuffer
                    CalneZa.MessageModule.SuperSendMessageCopy(windowHandle, CalneZa.MessageModule.WM_COPYDATA, 1301, cds)
                    Marshal.FreeCoTaskMem(ipBuffer)
                End If
            End If
#End Region
#Region "CALIBRAZIONE"
            ' This check compares against clslocal.MMClient2, not CLIENTID, so each target has its
            ' own skip rule.
            If Not (mData.ECTModifierClientID = clslocal.MMClient2) Then
                Dim windowHandle As IntPtr = CalneZa.ProcessAndWindowModule.FindProcessByWindowName(Nothing, CalneZa.ConstantsModule.ECTDNCalibrationMessageManagerWindowsName, True)
                If windowHandle.ToInt32 <> 0 Then
                    Dim ab(0 To mData.StructureSize) As Byte
                    ab = mData.ToByteArray
                    Dim ipBuffer As IntPtr = Marshal.AllocCoTaskMem(mData.StructureSize)
                    Marshal.Copy(ab, 0, ipBuffer, mData.StructureSize)
                    Dim cds As New CalneZa.MessageModule.COPYDATASTRUCT
                    cds.cbData = mData.StructureSize
                    cds.dwData = System.IntPtr.Zero
                    cds.lpData = ipBuffer
                    CalneZa.MessageModule.SuperSendMessageCopy(windowHandle, CalneZa.MessageModule.WM_COPYDATA, 1301, cds)
                    Marshal.FreeCoTaskMem(ipBuffer)
                End If
            End If
#End Region
        Catch
        End Try
    End Sub

End Module
End Namespace
