' Sets up the main MDI window and then keeps it in step with the device communication link.
' InitializeApplication loads the menu and language files, creates and starts the communication
' object and syncs device settings. RunPeriodicTasks is then called repeatedly. It consumes
' one-shot flags and counters held on MainMenuNotifier, runs ResumeCommunication with
' frmMDI.MainTime switched off, and then refreshes the traffic-light line indicator and the key
' icon. Module-level fields hold the last shown state (_lineState, _keyIconState, cached interface
' and dongle results), so screen elements and native queries are updated only when something
' changes. ConnectToServer, DisconnectCommunication and SetLineStatus are shared by the periodic
' path and by the request queue that SuspendLineIfEnabled fills.
Imports Microsoft.Win32
Imports MessageTexts.DialogTexts
Imports PriteVia.StartupModule
Imports System.Threading
Imports App.MenuNavigation.MenuNavigator
Imports App.MenuNavigation
Imports App.Notifications
Imports StatusBarUpdates
Imports ControlHelper.MessageBoxHelper
Imports DeviceGridUtilities
Imports ApplicationContext.ConfigLocations


Namespace JalriRia
Module MainFormController
    ''' <summary>
    ''' Records which of four image and tooltip combinations UpdateKeyIcon last applied (1 to 4), or
    ''' 0 when the icon is hidden. The resource image and localized tooltip are reloaded only when
    ''' this value changes.
    ''' </summary>
    Private _keyIconState As Integer = 0
    ''' <summary>
    ''' Holds the last value accepted by SetLineStatus: 1 online, 2 handshake, 4 offline. It starts
    ''' at 0, so the first SetLineStatus call with any of those values always repaints the
    ''' indicator.
    ''' </summary>
    Public _lineState As Integer
    Public _isCommunicationReady As Boolean
    Public _statusPollCount As Integer
    Public _lastTickTime As Double
    ''' <summary>
    ''' Selects the branch taken by ConnectToServer, DisconnectCommunication, SetOnlineLineState,
    ''' UpdateDeviceStatusBar and the periodic line check. When it is True, ConnectToServer returns
    ''' Ok at once and DisconnectCommunication acts. When it is False, the reverse holds.
    ''' </summary>
    Public _isDeviceMode As Boolean
    ''' <summary>
    ''' The previous connection results, kept so that IsGoodInterface and dongleContainKeys are
    ''' called only when a connection state flips, not on every tick.
    ''' </summary>
    Public _lastInterfaceConnected As Boolean
    Public _hasInterfaceKey As Boolean
    Public _lastDongleConnected As Boolean
    Public _hasDongleKeys As Boolean
    Public _hasKeyAccess As Boolean
    ''' <summary>
    ''' Together with _commCheckTimeout, this limits the server reachability probe in
    ''' RunPeriodicTasks to at most one per 1000 ms of TickCount.
    ''' </summary>
    Public _lastCommCheckTime As Long
    Public _commCheckTimeout As Integer = 1000

    ''' <summary>
    ''' These native functions return a Short. The callers treat only the value 1 as true.
    ''' </summary>
    Private Declare Function IsGoodInterface Lib "bingen.dll" Alias "isGoodInterface" () As Short
    Private Declare Function dongleContainKeys Lib "bingen.dll" () As Short
    Private Declare Function dongleIsConnected Lib "bingen.dll" () As Short
    Public Declare Function GetAsyncKeyState Lib "user32" Alias "GetAsyncKeyState" (ByVal vKey As Keys) As Short
    Public Declare Function GetForegroundWindow Lib "user32" Alias "GetForegroundWindow" () As Integer

    ''' <summary>
    ''' Leaves IsAccessAllowed True in silent mode. In interactive mode it clears the flag again
    ''' once the UI has been brought up.
    ''' </summary>
    Public Sub InitializeApplication()
        IsAccessAllowed = True

        CalneZa.EvneZa.CaricaFileMenu("ZenteVex", AppMenuFile)
        CalneZa.EvneZa.CaricaFileMenu("MelsaVik", CommonMenuFile)

        If Not SilentMode Then
            CalneZa.EvneZa.Carico_lingua_form(AppMenuFile, LanguageCode, frmMDI, frmMDI.Name, False)
        End If

        ' The parallel-communication variables on the first server node are initialized before the
        ' communication object is created and started below.
        ServerNodes(0).ECTCommObj.InizializzaVariabiliComunicazioneParallela()

        '******************************************************************************
        '           ISTANZIO l'istanza della classe di comunicazione di livello basso
        '******************************************************************************

        ConnectionServices.ConnectionManager.CreateCommunicationObject()
        ' The dongle check runs in both modes, but StartCommunication runs only when the UI is
        ' shown. In silent mode the link is opened later, through ConnectToServer.
        InitializeDongleCheck()
        If Not SilentMode Then
            ConnectionServices.ConnectionManager.StartCommunication()
        End If
        SyncDeviceSettings()

        If Not SilentMode Then
            IsLicensed = True
            UpdateMenuVisibility()
            ShowUserFileStatus()
            StatusBarUpdater.UpdateConnectionStatus()
            ' Records the tick count at which startup finished.
            _lastTickTime = My.Computer.Clock.TickCount
            IsAccessAllowed = False
        End If

    End Sub

    Public Sub RunPeriodicTasks()
        ' The startup page is loaded once, and only while the main form is enabled and no server
        ' is connected. The flag is cleared before loading so that a later pass does not repeat
        ' the load.
        If frmMDI.Enabled AndAlso (MainMenuNotifier.FlagSeven And Not IsServerConnected) Then
            MainMenuNotifier.FlagSeven = False
            LoadStartupPage()
        End If

        ' When the counter is 2, the main menu is notified and the counter moves to 3. The pass
        ' then returns early, skipping alignment, communication and icon work, and MainTime is
        ' left untouched.
        Select Case MainMenuNotifier.ShortValueFour

            Case 2
                MainMenuNotifier.NotifyMainMenu(1)
                MainMenuNotifier.ShortValueFour = 3
                Exit Sub

        End Select

        ' StatusFlagTwo is cleared even when FlagEleven is not set. The maximize therefore happens
        ' only if both flags are set in the same pass.
        If (MainMenuNotifier.StatusFlagTwo) Then
            MainMenuNotifier.StatusFlagTwo = False
            If (MainMenuNotifier.FlagEleven = True) Then
                MainMenuNotifier.FlagEleven = False
                CalneZa.FormAndControlModule.maximizeFormWithCeiling(System.Windows.Forms.Screen.FromControl(frmMDI), frmMDI, MainMenuNotifier.CounterOne)
            End If
        End If
        ' This block and the three after it are one-shot requests. Each clears its flag, applies
        ' one alignment using its own MainMenuNotifier counter, and then exports the CurrentPage
        ' value stored in the user settings file again.
        If (MainMenuNotifier.FlagThree = True) Then
            MainMenuNotifier.FlagThree = False
            CalneZa.FormAndControlModule.TryTopAlignment(frmMDI, MainMenuNotifier.CounterTwo)
            App.MemoryInterface.MemoryInterfaceStore.ExportPage(SharedData.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "MemoryInterface", "CurrentPage", False))
        End If
        If (MainMenuNotifier.FlagFour = True) Then
            MainMenuNotifier.FlagFour = False
            CalneZa.FormAndControlModule.TryLeftAlignment(frmMDI, MainMenuNotifier.CounterThree)
            App.MemoryInterface.MemoryInterfaceStore.ExportPage(SharedData.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "MemoryInterface", "CurrentPage", False))
        End If
        If (MainMenuNotifier.FlagFive = True) Then
            MainMenuNotifier.FlagFive = False
            CalneZa.FormAndControlModule.TryHeightAlignment(frmMDI, MainMenuNotifier.CounterFour)
            App.MemoryInterface.MemoryInterfaceStore.ExportPage(SharedData.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "MemoryInterface", "CurrentPage", False))
        End If
        If (MainMenuNotifier.FlagSix = True) Then
            MainMenuNotifier.FlagSix = False
            CalneZa.FormAndControlModule.TryWidthAlignment(frmMDI, MainMenuNotifier.CounterFive)
            App.MemoryInterface.MemoryInterfaceStore.ExportPage(SharedData.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "MemoryInterface", "CurrentPage", False))
        End If

        ' The polling timer stays off while ResumeCommunication runs, because that call can loop
        ' and sleep. It is turned back on below only when DeviceUiServices.BusyIndicator.BusyTimer is idle; otherwise it stays
        ' off after this call returns.
        frmMDI.MainTime.Enabled = False

        ' Any queued reconnect or disconnect, and any pending resume, is handled here while the
        ' timer is off. A resume blocks for up to 30 attempts, one second apart.
        ResumeCommunication()
        ' While the busy timer runs, MainTime stays disabled and none of the work below happens.
        ' Only one of the three branches runs per pass, and a language change takes priority over
        ' a window-state request.
        If Not (DeviceUiServices.BusyIndicator.BusyTimer.Enabled = True) Then
            frmMDI.MainTime.Enabled = True
            If MainMenuNotifier.FlagEight = True Then
                MainMenuNotifier.FlagEight = False
                MenuNavigator.ChangeLanguage(MainMenuNotifier.ShortValueOne)
            ElseIf MainMenuNotifier.FlagNine = True Then
                MainMenuNotifier.FlagNine = False
                ' Window state is synced only when the main form is the only open form.
                If My.Application.OpenForms.Count = 1 Then
                    Try
                        ' Only a change that crosses into or out of Minimized is applied. For
                        ' example, if the window is Normal and the request is Maximized, nothing
                        ' happens; if the window is Normal and the request is Minimized, the
                        ' window is minimized.
                        If (frmMDI.WindowState = FormWindowState.Minimized And CalneZa.ProcessAndWindowModule.NumeroInWindowState(MainMenuNotifier.ShortValueTwo) <> FormWindowState.Minimized) Or (frmMDI.WindowState <> FormWindowState.Minimized And CalneZa.ProcessAndWindowModule.NumeroInWindowState(MainMenuNotifier.ShortValueTwo) = FormWindowState.Minimized) Then
                            frmMDI.WindowState = CalneZa.ProcessAndWindowModule.NumeroInWindowState(MainMenuNotifier.ShortValueTwo)
                        End If
                    Catch ex As Exception
                        ' A failure in converting or applying the requested state is only logged,
                        ' so the periodic pass continues.
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                End If
            Else
                ' In offline mode the indicator is forced to red once, and the status bar is
                ' refreshed with it.
                If _isDeviceMode = False Then
                    If _lineState <> 4 Then
                        SetLineStatus(4)
                        StatusBarUpdater.UpdateConnectionStatus()
                    End If
                Else
                    ' For example, with _lastCommCheckTime at 10000, a tick of 10500 skips the
                    ' probe and a tick of 11200 runs it. The probe is also skipped while FlagTen
                    ' requests a full resume.
                    If (My.Computer.Clock.TickCount - _lastCommCheckTime) > _commCheckTimeout Then
                        CalneZa.CommonModuleAC.ValutoSeInibireStandBy()
                        If Not MainMenuNotifier.FlagTen Then
                            ' An unreachable server closes communication and turns the indicator
                            ' red, so the menus are rebuilt for the disconnected state.
                            If Not ServerNodes(0).ECTCommObj.SCO_IlClientEstConnessoAlServer(False) Then
                                CalneZa.MessageModule.SendDebugMessage(5, "Unreacheable server - Closing communication")
                                ConnectionServices.ConnectionManager.CloseCommunication()
                                SetLineStatus(4)
                                MenuNavigator.RefreshMenuState()
                            End If
                        End If
                        ' The timestamp moves forward whether or not the probe succeeded, so a
                        ' failing server is probed again only after the next interval.
                        _lastCommCheckTime = My.Computer.Clock.TickCount
                    End If
                    SetOnlineLineState()
                End If
                ' The key icon is left as it is while StatusFlagOne is set.
                If Not MainMenuNotifier.StatusFlagOne Then
                    UpdateKeyIcon()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Acts only in device mode. On the switch to online it shortens the main timer to 150 ms and
    ''' refreshes the status bar, then turns the indicator green through SetLineStatus.
    ''' </summary>
    Public Sub SetOnlineLineState()

        If (_isDeviceMode = True) Then
            If _lineState <> 1 Then
                frmMDI.MainTime.Interval = 150
                StatusBarUpdater.UpdateConnectionStatus()
                SetLineStatus(1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps the request to an image in two steps: 1 shows green with the online text, 2 shows
    ''' yellow with the handshake text, and 4 shows red with the offline text. Any other value
    ''' leaves statoDaVisualizzare at 0, so the image is unchanged and the tooltip is emptied, yet
    ''' _lineState still takes the new value. Repeating the current state does nothing.
    ''' </summary>
    Public Sub SetLineStatus(ByVal newState As Short)

        Dim statoDaVisualizzare As Short
        Dim ToolTipString As String = ""

        If (_lineState <> newState) Then

            Select Case newState

                Case 1
                    statoDaVisualizzare = 3
                    ToolTipString = frmMDI.BUTTON_ONLINE.Text

                Case 2
                    statoDaVisualizzare = 2
                    ToolTipString = frmMDI.BUTTON_HANDSHAKE.Text

                Case 4
                    statoDaVisualizzare = 1
                    ToolTipString = frmMDI.BUTTON_OFFLINE.Text
            End Select

            Select Case statoDaVisualizzare

                Case 1
                    frmMDI.Line.Image = My.Resources.semafororosso16x16
                Case 2
                    frmMDI.Line.Image = My.Resources.semaforogiallo16x16
                Case 3
                    frmMDI.Line.Image = My.Resources.semaforoverde16x16
            End Select

            frmMDI.Line.ToolTipText = ToolTipString
            ' Re-enables the indicator that SuspendLineIfEnabled disabled while a request was
            ' queued.
            frmMDI.Line.Enabled = True
            _lineState = newState

        End If

    End Sub

    Public Sub LoadDefaultLanguage()

        'Recupero il tipo di lingua dal registro di windows
        Try
            ' Any failure in reading the registry falls back to language 0.
            DefaultLanguageId = CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue(False, "Default Language", 0)
        Catch
            DefaultLanguageId = 0
        End Try

        ' Str puts a leading space before a non-negative number, and Trim removes it. Language 2
        ' therefore gives "L2".
        LanguageCode = "L" & Trim(Str(DefaultLanguageId))

    End Sub

    ''' <summary>
    ''' Stamps the activity tick for every request, but only code 0 does anything more. It queues a
    ''' request in ShortValueThree (1 to connect, 2 to disconnect) for ResumeCommunication to carry
    ''' out. It also disables the indicator, so further requests are ignored until SetLineStatus
    ''' enables it again.
    ''' </summary>
    Public Sub SuspendLineIfEnabled(ByRef requestCode As Integer)
        Dim parametriToken(-1) As String

        ConnectionServices.ConnectionManager.LastActivityTick = My.Computer.Clock.TickCount
        Select Case requestCode
            Case 0
                If frmMDI.Line.Enabled = True Then


                    If (_isDeviceMode = False) Then
                        MainMenuNotifier.ShortValueThree = 1
                    Else
                        MainMenuNotifier.ShortValueThree = 2
                    End If
                    frmMDI.Line.Enabled = False

                End If
        End Select
    End Sub

    ''' <summary>
    ''' An unknown key gives False. The comparison with "ETHERNET" is exact and without Trim, unlike
    ''' the trimmed comparisons in UpdateDeviceStatusBar.
    ''' </summary>
    Public Function IsEthernetDevice(ByVal FileToDecode As String) As Boolean
        If (ServerNodes(0).ECTCommObj.DevIDVAR.ContainsKey(FileToDecode) = True) Then
            If (ServerNodes(0).ECTCommObj.DevIDVAR(FileToDecode).LineString_Application = "ETHERNET") Then
                IsEthernetDevice = True
            Else
                IsEthernetDevice = False
            End If
        Else
            IsEthernetDevice = False
        End If
    End Function

    ''' <summary>
    ''' Formats the first item of the strip for the device stored under key Idxs, after the static
    ''' table data has been refreshed. It returns True only in device mode, with a valid static
    ''' table start address and both the line and bit-rate states good. An empty Idxs does nothing
    ''' and returns the default False.
    ''' </summary>
    Public Function UpdateDeviceStatusBar(ByVal StatusStr As StatusStrip, ByVal Idxs As String) As Boolean
        Dim LineaCommStr As String = ""
        Dim ToolTipStr As String = ""
        Dim Comando1 As String = ""
        Dim Comando2 As String = ""
        Dim Comando3 As String = ""
        Dim Comando4 As String = ""
        Dim BackColor As System.Drawing.Color
        Dim ForeColor As System.Drawing.Color
        Dim Stato As Boolean = True
        Dim NeedRefresh As Boolean


        If (Len(Idxs) <> 0) Then
            ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(_isDeviceMode, Idxs, True, True)

            ' Error 1 puts both firmware IDs in the tooltip, and error 2 adds a placeholder. Any
            ' other positive value leaves only the "FW error: " prefix. "?FW" marks the ID text in
            ' the two fallback branches below.
            If (ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).SourceError > 0) Then
                Comando2 = "FW error: "
                Select Case (ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).SourceError)
                    Case 1
                        Comando2 = Comando2 & vbCrLf & "DEV FW ID:" & ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).SourceIDValue & vbCrLf & "ECU FW ID:" & ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).SourceErrorText
                    Case 2
                        Comando2 = Comando2 & "DEV FW ID ?"
                End Select

                Comando3 = "?FW"
            Else
                Comando2 = ""
                Comando3 = "?"
            End If

            Dim App_Ext_Can_Id_flag_str As String = ""
            If (ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).App_Extended_CAN_Id_Flag = True) Then
                App_Ext_Can_Id_flag_str = " (29BIT)"
            End If
            If (_isDeviceMode = True) Then
                ' With a valid start address, the text has no "?" marker. A failed line or
                ' bit-rate state is wrapped in "!" and shown in red on yellow.
                If (ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).StaticTableStartAddress.IsOK()) Then
                    If (ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).LineState_Application = False) Then
                        Comando1 = "!"
                    Else
                        Comando1 = ""
                    End If
                    If (ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).BitRateState_Application = False) Then
                        Comando4 = "!"
                    Else
                        Comando4 = ""
                    End If
                    If (ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).LineState_Application = False) Or (ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).BitRateState_Application = False) Then
                        BackColor = Color.Yellow
                        ForeColor = Color.Red
                        Stato = False
                    Else
                        BackColor = Color.WhiteSmoke
                        ForeColor = Color.Black
                    End If
                    Dim BitRateStr2 As String = ""
                    ' Ethernet lines omit the bit-rate field. Worked example: ask ID 1792, answer
                    ' ID 1800, 29-bit IDs, line "CAN" failed, bit rate 500 good. This gives "ID
                    ' 0x700,0x708 (29BIT),!CAN!,500".
                    If (Trim(ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).LineString_Application) <> "ETHERNET") Then
                        BitRateStr2 = "," & Comando4 & Trim(Str(ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).BitRate_Application)) & Comando4
                    End If
                    LineaCommStr = "ID 0x" & Hex(ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).DB_AskBaseCANId_Application) & ",0x" & Hex(ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).DB_AnswerBaseCANId_Application) & App_Ext_Can_Id_flag_str & "," & Comando1 & Trim(ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).LineString_Application) & Comando1 & BitRateStr2

                    ToolTipStr = Comando2
                Else

                    ' Without a valid start address, the item is always red on yellow. The text
                    ' gains a double-spaced "?" or "?FW" marker after "ID".
                    BackColor = Color.Yellow
                    ForeColor = Color.Red
                    If (ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).LineState_Application = False) Then
                        Comando1 = "!"
                    Else
                        Comando1 = ""
                    End If
                    If (ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).BitRateState_Application = False) Then
                        Comando4 = "!"
                    Else
                        Comando4 = ""
                    End If
                    Dim BitRateStr2 As String = ""
                    If (Trim(ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).LineString_Application) <> "ETHERNET") Then
                        BitRateStr2 = "," & Comando4 & Trim(Str(ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).BitRate_Application)) & Comando4
                    End If
                    LineaCommStr = "ID  " & Comando3 & "  0x" & Hex(ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).DB_AskBaseCANId_Application) & ",0x" & Hex(ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).DB_AnswerBaseCANId_Application) & App_Ext_Can_Id_flag_str & "," & Comando1 & Trim(ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).LineString_Application) & Comando1 & BitRateStr2
                    ToolTipStr = Comando2
                    Stato = False
                End If

            Else
                ' Outside device mode the colours still follow the line and bit-rate states, but
                ' the function always returns False.
                If (ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).LineState_Application = False) Then
                    Comando1 = "!"
                Else
                    Comando1 = ""
                End If
                If (ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).BitRateState_Application = False) Then
                    Comando4 = "!"
                Else
                    Comando4 = ""
                End If
                If (ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).LineState_Application = False) Or (ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).BitRateState_Application = False) Then
                    BackColor = Color.Yellow
                    ForeColor = Color.Red
                Else
                    BackColor = Color.WhiteSmoke
                    ForeColor = Color.Black
                End If
                Dim BitRateStr2 As String = ""
                If (Trim(ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).LineString_Application) <> "ETHERNET") Then
                    BitRateStr2 = "," & Comando4 & Trim(Str(ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).BitRate_Application)) & Comando4
                End If
                LineaCommStr = "ID  " & Comando3 & "  0x" & Hex(ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).DB_AskBaseCANId_Application) & ",0x" & Hex(ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).DB_AnswerBaseCANId_Application) & App_Ext_Can_Id_flag_str & "," & Comando1 & Trim(ServerNodes(0).ECTCommObj.DevIDVAR(Idxs).LineString_Application) & Comando1 & BitRateStr2
                ToolTipStr = Comando2
                Stato = False
            End If

            ' Each property is written only when it differs, and the strip is refreshed once if
            ' any visible property changed. Exceptions, for example from a strip with no items,
            ' are swallowed, and the computed result is still returned.
            Try

                If (StatusStr.Items(0).BackColor <> BackColor) Then
                    StatusStr.Items(0).BackColor = BackColor
                    NeedRefresh = True
                End If
                If (StatusStr.Items(0).ForeColor <> ForeColor) Then
                    StatusStr.Items(0).ForeColor = ForeColor
                    NeedRefresh = True
                End If
                If (StatusStr.Items(0).Text <> LineaCommStr) Then
                    StatusStr.Items(0).Text = LineaCommStr
                    NeedRefresh = True
                End If
                If (StatusStr.Items(0).ToolTipText <> ToolTipStr) Then
                    StatusStr.Items(0).ToolTipText = ToolTipStr
                    NeedRefresh = True
                End If
                ' The key stored in Tag is what ConfirmAndScanDevices reads back when the item is
                ' used. Changing it alone does not force a refresh.
                If (CStr(StatusStr.Items(0).Tag) <> Idxs) Then
                    StatusStr.Items(0).Tag = Idxs
                End If
            Catch ex As Exception
            End Try
            If NeedRefresh Then
                StatusStr.Refresh()
            End If
            UpdateDeviceStatusBar = Stato
        End If
    End Function

    ''' <summary>
    ''' Acts only for ELF-oriented devices whose status item carries tooltip text. The tooltip is
    ''' the firmware error text that UpdateDeviceStatusBar wrote. After a Yes to message 300, a
    ''' failed scan shows message 301. Otherwise message 302 or 303 shows Varname, depending on
    ''' ResultFlag.
    ''' </summary>
    Public Sub ConfirmAndScanDevices(ByVal ToolStrip As ToolStripItem)
        Dim Idx As String
        Idx = CType(ToolStrip.Tag, String)

        If (ServerNodes(0).ECTCommObj.DevIDVAR(Idx).ElfOriented = True) Then
            If ToolStrip.ToolTipText <> "" Then
                Dim mException(0) As String
                mException(0) = ToolStrip.ToolTipText

                Dim ret As New MsgBoxResult
                ret = CalneZa.MessageModule.MessageBoxHelper.ShowMessage(frmMDI, AppMenuFile, CommonMenuFile, LanguageCode, MsgBoxStyle.Question + MsgBoxStyle.YesNo, 300, mException)

                If (ret = MsgBoxResult.Yes) Then
                    Dim Varname As String = ""
                    Dim Retvalue As Integer = 0
                    Dim ResultFlag As Boolean

                    If DeviceScanner.ScanForDevices2(ServerNodes(0).ECTCommObj, SharedData, MainMenuNotifier.ProgrammerMessageManagerName(), DeviceAlterMode, Idx, Varname, Retvalue, ResultFlag) = False Then
                        Dim args() As String = Nothing
                        CalneZa.MessageModule.MessageBoxHelper.ShowMessage(frmMDI, AppMenuFile, CommonMenuFile, LanguageCode, MsgBoxStyle.Exclamation, 301, args)
                        Exit Sub
                    Else

                        If ResultFlag Then
                            Dim args() As String = {Varname}
                            CalneZa.MessageModule.MessageBoxHelper.ShowMessage(frmMDI, AppMenuFile, CommonMenuFile, LanguageCode, MsgBoxStyle.Exclamation, 302, args)
                        Else
                            Dim args() As String = {Varname}
                            CalneZa.MessageModule.MessageBoxHelper.ShowMessage(frmMDI, AppMenuFile, CommonMenuFile, LanguageCode, MsgBoxStyle.Exclamation, 303, args)
                        End If
                    End If

                End If


            End If
        End If

    End Sub

    ''' <summary>
    ''' In device mode it returns Ok without any action. Otherwise the indicator turns yellow while
    ''' InitCommunication runs, and silent mode always passes True as its second argument.
    ''' </summary>
    Public Function ConnectToServer(Optional ByVal DeadWayProtocol As Boolean = False) As MsgBoxResult
        If (_isDeviceMode = True) Then
            ConnectToServer = MsgBoxResult.Ok
        Else
            SetLineStatus(2)
            Dim ResultOfSCO_InitCommunication As MsgBoxResult

            If SilentMode Then
                ResultOfSCO_InitCommunication = ConnectionServices.ConnectionManager.InitCommunication("", True)
            Else
                ResultOfSCO_InitCommunication = ConnectionServices.ConnectionManager.InitCommunication("", DeadWayProtocol)
            End If

            If Not SilentMode Then
                If Not DeadWayProtocol Then
                    ' Message 1000 appears only for an interactive, non-silent call that got No
                    ' back.
                    If ResultOfSCO_InitCommunication = MsgBoxResult.No Then
                        Dim ParametriToken(-1) As String
                        CalneZa.MessageModule.MessageBoxHelper.ShowMessage(frmMDI, AppMenuFile, CommonMenuFile, LanguageCode, MsgBoxStyle.OkOnly, 1000, ParametriToken)
                    End If
                End If

                MenuNavigator.RefreshMenuState()
            End If
            ' This turns the indicator green only if _isDeviceMode has become True by this point.
            ' Otherwise the yellow state remains.
            SetOnlineLineState()
            ConnectToServer = ResultOfSCO_InitCommunication
        End If
    End Function

    ''' <summary>
    ''' Acts only in device mode. The indicator turns red before the link is closed.
    ''' </summary>
    Public Sub DisconnectCommunication()
        If (_isDeviceMode = True) Then
            SetLineStatus(4)
            ConnectionServices.ConnectionManager.CloseCommunication()
            If (SilentMode = False) Then
                MenuNavigator.RefreshMenuState()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Chooses the key icon from the current menu, from interface and dongle key checks, and from
    ''' CrpOutputEnabled. The whole check runs only when EncryptionVisible is 1; otherwise the icon
    ''' is hidden and reset to state 0.
    ''' </summary>
    Public Sub UpdateKeyIcon()

        ' Captures visibility before the image swap, so it can be restored after the temporary
        ' hide.
        Dim tentativoDevice As Boolean = frmMDI.Ekey.Visible

        Dim showEnableFunctions As Boolean = True

        Select Case (MenuNavigator.CurrentMenuKey)

            ' On the programming and transmit menus the icon is allowed only when option four is
            ' enabled. The HDRCRP and settings menus always allow it, and every other menu hides
            ' it.
            Case "programmenu", "transmitmainmapmenu", "transmitsetupmapmenu", "transmitlearnmapmenu"
                If DeviceProgramming.ProgrammingConstants.IsEnabledOptionFour = True Then
                    showEnableFunctions = True
                Else
                    showEnableFunctions = False
                End If
            Case "HDRCRPmenu", "settingsmenu"
                showEnableFunctions = True
            Case Else
                showEnableFunctions = False
        End Select

        If (EncryptionVisible = 1) Then
            If (_isDeviceMode = True) Then
                Dim interfaceConnected As Boolean
                interfaceConnected = ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata()
                ' The interface key is queried only when the connection state flips. On connect,
                ' the server link is checked with True before IsGoodInterface is asked.
                If interfaceConnected <> _lastInterfaceConnected Then
                    If (interfaceConnected) Then
                        ServerNodes(0).ECTCommObj.SCO_IlClientEstConnessoAlServer(True)
                        _hasInterfaceKey = (IsGoodInterface() = 1)
                    Else
                        _hasInterfaceKey = False
                    End If
                End If
                _lastInterfaceConnected = interfaceConnected
            Else
                _lastInterfaceConnected = False
                _hasInterfaceKey = False
            End If
            ' If the dongle library is not valid, _hasDongleKeys keeps its previous value.
            If IsDongleLibraryValid = True Then
                Dim dongleConnected As Boolean
                dongleConnected = dongleIsConnected() = 1
                If dongleConnected <> _lastDongleConnected Then
                    If (dongleConnected) Then
                        _hasDongleKeys = (dongleContainKeys() = 1)
                    Else
                        _hasDongleKeys = False
                    End If
                End If
                _lastDongleConnected = dongleConnected
            End If

            ' Either source of a key is enough. For example, a good interface key with
            ' CrpOutputEnabled at 0 selects state 1, the coloured add-key icon.
            _hasKeyAccess = _hasInterfaceKey Or _hasDongleKeys
            If _hasKeyAccess Then
                If CrpOutputEnabled = 0 Then
                    If _keyIconState <> 1 Then
                        frmMDI.Ekey.Visible = False
                        Dim keyImage As System.Drawing.Image
                        keyImage = My.Resources.add_key_icon
                        frmMDI.Ekey.Image = keyImage
                        frmMDI.Ekey.ToolTipText = DeviceGridHelper.GetLocalizedMenuText("frmMDI", "BUTTON_INTERFACEKEY_EXISTS_AND_ENABLED", Nothing)
                        frmMDI.Ekey.Visible = tentativoDevice
                        _keyIconState = 1
                    End If
                Else
                    If (_keyIconState <> 2) Then
                        frmMDI.Ekey.Visible = False
                        Dim keyImage As System.Drawing.Image
                        keyImage = My.Resources.remove_key_icon
                        frmMDI.Ekey.Image = keyImage
                        frmMDI.Ekey.ToolTipText = DeviceGridHelper.GetLocalizedMenuText("frmMDI", "BUTTON_INTERFACEKEY_EXISTS_BUT_DISABLED", Nothing)
                        frmMDI.Ekey.Visible = tentativoDevice
                        _keyIconState = 2
                    End If
                End If
                ' In states 1 and 2, the visibility set by the menu check overrides the restored
                ' value on every call.
                frmMDI.Ekey.Visible = showEnableFunctions
            Else
                ' In states 3 and 4 the grayscale icon is hidden when it is first applied, and
                ' this method does not make it visible again.
                If CrpOutputEnabled = 0 Then
                    If _keyIconState <> 3 Then
                        frmMDI.Ekey.Visible = False
                        Dim keyImage As System.Drawing.Image
                        keyImage = My.Resources.add_key_icon_grayscale
                        frmMDI.Ekey.Image = keyImage
                        frmMDI.Ekey.ToolTipText = DeviceGridHelper.GetLocalizedMenuText("frmMDI", "BUTTON_INTERFACEKEY_DOES_NOT_EXIST_BUT_IS_ENABLED", Nothing)
                        _keyIconState = 3
                    End If
                Else
                    If (_keyIconState <> 4) Then
                        frmMDI.Ekey.Visible = False
                        Dim keyImage As System.Drawing.Image
                        keyImage = My.Resources.remove_key_icon_grayscale
                        frmMDI.Ekey.Image = keyImage
                        frmMDI.Ekey.ToolTipText = DeviceGridHelper.GetLocalizedMenuText("frmMDI", "BUTTON_INTERFACEKEY_DOES_NOT_EXIST_AND_DISABLED", Nothing)
                        _keyIconState = 4
                    End If
                End If
            End If
        Else
            frmMDI.Ekey.Visible = False
            _keyIconState = 0
        End If
    End Sub

    ''' <summary>
    ''' FlagTen forces a full reconnect with the main form disabled, and any queued request is
    ''' dropped. Up to 30 attempts are made, each followed on failure by a one-second sleep on the
    ''' calling thread. Afterwards, a queued value of 1 connects and a value of 2 disconnects, and
    ''' the queue is cleared first.
    ''' </summary>
    Public Sub ResumeCommunication()

        If (MainMenuNotifier.FlagTen) Then
            MainMenuNotifier.FlagTen = False

            CalneZa.MessageModule.SendDebugMessage(5, "Resuming communication ...")

            DisconnectCommunication()
            MainMenuNotifier.ShortValueThree = 0

            frmMDI.Enabled = False

            For i As Integer = 1 To 30


                ' A success needs both an Ok from ConnectToServer and a positive reachability
                ' probe. In device mode ConnectToServer returns Ok at once, so the probe decides.
                If ConnectToServer(True) = MsgBoxResult.Ok Then
                    If Not ServerNodes(0).ECTCommObj.SCO_IlClientEstConnessoAlServer(False) Then
                        CalneZa.MessageModule.SendDebugMessage(5, "Unreacheable server ? ..")
                        DisconnectCommunication()
                    Else
                        CalneZa.MessageModule.SendDebugMessage(5, "Communication successfully resumed: " & CStr(i))
                        Exit For
                    End If
                End If

                ' Logged after every failed attempt, whether the connect failed or the server was
                ' unreachable.
                CalneZa.MessageModule.SendDebugMessage(5, "Unable to resume communication: " & CStr(i))

                Thread.Sleep(1000)

            Next

            frmMDI.Enabled = True
            ' Resetting the timestamp keeps the periodic probe in RunPeriodicTasks from running
            ' again right after a resume.
            _lastCommCheckTime = My.Computer.Clock.TickCount
        End If

        Select Case (MainMenuNotifier.ShortValueThree)
            Case 1
                MainMenuNotifier.ShortValueThree = 0
                ConnectToServer()
            Case 2
                MainMenuNotifier.ShortValueThree = 0
                DisconnectCommunication()
        End Select
    End Sub

    ''' <summary>
    ''' Opens the page stored as CurrentPage in the user settings file. It falls back to
    ''' "programmenu" when the value is empty or HandleMenuCommand rejects it.
    ''' </summary>
    Public Sub LoadStartupPage()
        Dim Startup_page As String

        Startup_page = SharedData.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "MemoryInterface", "CurrentPage", False)

        If Startup_page <> "" Then
            If Not MenuNavigator.HandleMenuCommand(Startup_page) Then
                MenuNavigator.HandleMenuCommand("programmenu")
            End If
        Else
            MenuNavigator.HandleMenuCommand("programmenu")
        End If

    End Sub
End Module
End Namespace
