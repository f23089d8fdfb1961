Namespace ApplicationState

#Region "ECTDN file"

''' <summary>
''' State shared across the process. Window messages set these fields, and they stay set until other
''' code resets them.
''' </summary>
Module GlobalState

    'ECTDN window message
    Public CeilingFlag As Boolean = False    'val del messaggio di ceiling della device list
    Public CeilingValue As Integer     'val del messaggio di ceiling della device list
    Public IsBusy As Boolean    'val del messaggio che focalzza l'applicazione corrente
    Public BusyCounter As Integer     'val del messaggio che focalzza l'applicazione corrente
    Public RestoreFlag As Boolean    'val del messaggio di restore della device list
    Public LoadedCount As Integer     'val del messaggio di restore della device list
    Public IsDirty As Boolean    'val del messaggio di find della device list
    Public DirtyCount As Integer     'val del messaggio di find della device list
    Public IsLocked As Boolean    'val del messaggio di top della device list
    Public LockCount As Integer     'val del messaggio di top della device list
    Public WindowStateChanged As Boolean    'val del messaggio di WindowState
    Public WindowState As Short     'val del messaggio di WindowState
    ''' <summary>
    ''' 0 means no request, 1 means a request was received, and 2 means it was accepted after the
    ''' device list was shown.
    ''' </summary>
    Public NotifyRequestState As Short      'Val della richiesta di giver notify
    Public NotifyPending As Boolean    'val del messaggio di close
    Public ProcessedCount As Integer     'usato dalla massage close ONLY
    Public AuxiliaryCount As Integer
    Public CloseRequested As Boolean    'val del messaggio di close per editor
    Public ResetMainDeviceRequested As Boolean = False    'val del messaggio di reset direttorio principale
    Public DeviceListMessage As String           'Messaggio generico proveniente dalla messaging windows del DEVICE LIST

    'ECTDN Window id
    Public Function GetDeviceListWindowName() As String
        ' The messaging window uses this exact caption, and other tools find it by this name.
        ' Changing the text breaks that lookup.
        GetDeviceListWindowName = "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER"
    End Function

    'sub che avvisa l'applicazione dello stato dell'applicazione corrente attraverso il codice
    Public Sub NotifyMainMenu(ByVal aCode As Integer)
        Dim HRemoteAppWin As IntPtr
        ' Errors in the lookup or the send are ignored, so the notification is only best effort.
        On Error Resume Next
        HRemoteAppWin = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(vbNullString, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER")
        ' A zero handle means the main-menu window was not found, and nothing is sent.
        If HRemoteAppWin <> 0 Then
            CalneZa.MessageModule.SuperSendMessage(HRemoteAppWin, CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY, 4, aCode)
        End If
    End Sub

End Module

#End Region

End Namespace
