Imports System.Runtime.InteropServices
Imports CalneZa
Imports AppWindowState

Namespace DalmeTra
''' <summary>
''' The editor's message window, named so the main menu and the other tools find it. Every message
''' but the workspace and close requests only records its value in CalibrationProgressMonitor;
''' ProcessPendingActions acts on them.
''' </summary>
Public Class clsWindowMessaging
    Inherits NativeWindow
    Implements IDisposable

    Private Const I_VALUE_FOR_CUSTOM_MESSAGE_FROM_WCF As Integer = 1001

    Protected Overrides Sub WndProc(ByRef m As Message)
        Select Case m.Msg
            Case CommonModuleAC.WM_ECTDN_SUSPENDCOMMUNICATION
                CalibrationProgressMonitor.ConnectionCommand = 10
            Case CommonModuleAC.WM_ECTDN_RESUMECOMMUNICATION
                CalibrationProgressMonitor.ConnectionCommand = 1
            Case CommonModuleAC.WM_ECTDN_CEILING
                CalibrationProgressMonitor.CeilingValue = m.WParam.ToInt32()
                CalibrationProgressMonitor.MaximizeWithCeiling = True
                CalibrationProgressMonitor.MaximizeRequested = True
            Case CommonModuleAC.WM_ECTDN_ALIGN_TOP
                CalibrationProgressMonitor.TopAlignValue = m.WParam.ToInt32()
                CalibrationProgressMonitor.TopAlignRequested = True
            Case CommonModuleAC.WM_ECTDN_ALIGN_LEFT
                CalibrationProgressMonitor.LeftAlignValue = m.WParam.ToInt32()
                CalibrationProgressMonitor.LeftAlignRequested = True
            Case CommonModuleAC.WM_ECTDN_ALIGN_HEIGHT
                CalibrationProgressMonitor.HeightAlignValue = m.WParam.ToInt32()
                CalibrationProgressMonitor.HeightAlignRequested = True
            Case CommonModuleAC.WM_ECTDN_ALIGN_WIDTH
                CalibrationProgressMonitor.WidthAlignValue = m.WParam.ToInt32()
                CalibrationProgressMonitor.WidthAlignRequested = True
            Case CommonModuleAC.WM_ECTDN_LANGUAGE
                CalibrationProgressMonitor.RequestedLanguage = CShort(m.WParam.ToInt32())
                CalibrationProgressMonitor.LanguageChangeRequested = True
            Case CommonModuleAC.WM_ECTDN_WINDOWSTATE
                CalibrationProgressMonitor.RequestedWindowState = CShort(m.WParam.ToInt32())
                CalibrationProgressMonitor.WindowStateChangeRequested = True
            Case CommonModuleAC.WM_ECTDN_SAVE_WORKSPACE
                ' The main menu waits for the export file, so it is written at once.
                CalibrationWorkspace.WorkspaceStorage.ExportWorkspace()
            Case CommonModuleAC.WM_ECTDN_CLOSE
                ' Mono closes no disabled window, and the window is disabled under the start's
                ' Opener: the dialogs over it are cancelled, and the end timer closes the window
                ' once it is enabled again.
                For Each dialog As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList()
                    dialog.Close()
                Next
                AppForms.AppRoot.MainForms.MainWindow.GetEndTimer().Enabled = True
            Case CommonModuleAC.WM_ECTDN_RESET_DEVICE_LIST, CommonModuleAC.WM_ECTDN_RELOAD_DEVICE
                CalibrationProgressMonitor.DeviceListChanged = True
            Case CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONGRAPHICPARAMETERCHANGED
                CalibrationProgressMonitor.ChartModeRequested = True
            Case CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONBPVISIBILITYCHANGED, CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED, CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED
                CalibrationProgressMonitor.UiRefreshRequested = True
            Case MessageModule.WM_COPYDATA
                If m.WParam.ToInt32() <> I_VALUE_FOR_CUSTOM_MESSAGE_FROM_WCF Then
                    Dim cds As MessageModule.COPYDATASTRUCT = CType(Marshal.PtrToStructure(m.LParam, GetType(MessageModule.COPYDATASTRUCT)), MessageModule.COPYDATASTRUCT)
                    If cds.cbData > 0 Then
                        Dim bytes(cds.cbData - 1) As Byte
                        Marshal.Copy(cds.lpData, bytes, 0, cds.cbData)
                        Dim received As New EvneZa.PassaggioDatiEditazioneCalibrazione
                        received.FromByteArray(bytes)
                        CalibrationProgressMonitor.ReceivedMessage = received
                        CalibrationProgressMonitor.CalibrationChangeRequested = True
                    End If
                End If
        End Select
        MyBase.WndProc(m)
    End Sub

    Public Sub New()
        Dim cp As New CreateParams()
        cp.Caption = CalibrationProgressMonitor.EditorWindowName
        CreateHandle(cp)
    End Sub

    ''' <summary>Lets the window go (Mono can't destroy a window that belongs to no control).</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ReleaseHandle()
    End Sub
End Class
End Namespace
