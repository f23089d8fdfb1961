Imports PriteVia

Namespace DongleStartup
    ''' <summary>
    ''' Which commands the pages may run: sending and receiving calibrations and firmware need the
    ''' interface's permission key or the production dongle with its keys (both asked of
    ''' bingen.dll; this machine has neither, so they stay refused); the state of the page in use.
    ''' </summary>
    Module CommandFlags

        Private Declare Function dongleIsConnected Lib "bingen.dll" () As Short
        Private Declare Function dongleContainKeys Lib "bingen.dll" () As Short
        Private Declare Function isGoodInterface Lib "bingen.dll" () As Short

        Public CanSendCalibration As Boolean
        Public CanSendFirmware As Boolean
        Public FirmwareEnabled As Boolean
        Public TableEnabled As Boolean
        Public TableCmdAllowed As Boolean
        Public TablePcAllowed As Boolean
        Public TableFwAllowed As Boolean
        Public TableBinAllowed As Boolean
        Public EnableReceiveMainCalib As Boolean
        Public EnableReceiveSetupCalib As Boolean
        Public EnableReceiveLearnCalib As Boolean
        Public ReceiveMD_active As Boolean
        Public ReceiveDS_active As Boolean
        Public ReceiveLD_active As Boolean
        Public FlagEmulationIsActivated As Boolean

        ''' <summary>Interface codes the server reports (CAN interface, connected device).</summary>
        Public CanCode As Integer
        Public DeviceConnected As Integer

        ''' <summary>-1 before the first check, else what bingen.dll answered (1 = dongle with keys).</summary>
        Public DongleStatus As Short = -1
        Public DongleValid As Boolean

        Public IsBusy As Boolean
        Public IsReceiveLocked As Boolean
        Public UpdatesStopped As Boolean
        Public MenuHidden As Boolean

        ''' <summary>
        ''' Asks bingen.dll for the production dongle and its keys (DongleValid only when both are
        ''' there) and for the interface's permission key; the commands are allowed when one of
        ''' them grants. Without the library both count as absent.
        ''' </summary>
        Public Sub CheckDongle(ByVal force As Boolean)
            If Not force AndAlso DongleStatus <> -1 Then Exit Sub
            DongleValid = False
            DongleStatus = 0
            Dim granted As Boolean = False
            If StartupModule.IsDongleLibraryValid Then
                Try
                    If dongleIsConnected() = 1 AndAlso dongleContainKeys() = 1 Then
                        DongleStatus = 1
                        DongleValid = True
                    End If
                    granted = DongleValid OrElse isGoodInterface() = 1
                Catch ex As Exception
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try
            End If
            CanSendCalibration = granted : CanSendFirmware = granted : FirmwareEnabled = granted
            TableEnabled = granted : TableCmdAllowed = granted : TablePcAllowed = granted
            TableFwAllowed = granted : TableBinAllowed = granted
            EnableReceiveMainCalib = granted : EnableReceiveSetupCalib = granted : EnableReceiveLearnCalib = granted
            ReceiveMD_active = granted : ReceiveDS_active = granted : ReceiveLD_active = granted
        End Sub

        ''' <summary>
        ''' Reads whether the ECU runs its calibration in emulation memory (profile section
        ''' "MemoryEmulation", "Enabled").
        ''' </summary>
        Public Sub RefreshFlagEmulation(ByVal force As Boolean)
            FlagEmulationIsActivated = Val(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "MemoryEmulation", "Enabled", False)) <> 0
        End Sub

        Public Sub SetBusy(ByVal value As Boolean)
            IsBusy = value
        End Sub

        Public Sub SetLock_For_Receive(ByVal value As Boolean)
            IsReceiveLocked = value
        End Sub

        Public Sub SetUpdatesStopped(ByVal value As Boolean)
            UpdatesStopped = value
        End Sub

        Public Sub HideMenu(ByVal value As Boolean)
            MenuHidden = value
        End Sub

    End Module
End Namespace
