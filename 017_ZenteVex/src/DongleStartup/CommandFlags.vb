Imports PriteVia

Namespace DongleStartup
    ''' <summary>
    ''' Which commands the pages enable, read from the user's profile (section "Commands", each
    ''' flag by its name, "1" when missing), the state of the page in use, and the production
    ''' dongle's state, asked of bingen.dll.
    ''' </summary>
    Module CommandFlags

        Private Declare Function dongleIsConnected Lib "bingen.dll" () As Short
        Private Declare Function dongleContainKeys Lib "bingen.dll" () As Short

        Public CanSendCalibration As Boolean = True
        Public CanSendFirmware As Boolean = True
        Public FirmwareEnabled As Boolean = True
        Public TableEnabled As Boolean = True
        Public TableCmdAllowed As Boolean = True
        Public TablePcAllowed As Boolean = True
        Public TableFwAllowed As Boolean = True
        Public TableBinAllowed As Boolean = True
        Public EnableReceiveMainCalib As Boolean = True
        Public EnableReceiveSetupCalib As Boolean = True
        Public EnableReceiveLearnCalib As Boolean = True
        Public ReceiveMD_active As Boolean = True
        Public ReceiveDS_active As Boolean = True
        Public ReceiveLD_active As Boolean = True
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

        Public Sub LoadFromProfile()
            CanSendCalibration = ReadFlag("CanSendCalibration")
            CanSendFirmware = ReadFlag("CanSendFirmware")
            FirmwareEnabled = ReadFlag("FirmwareEnabled")
            TableEnabled = ReadFlag("TableEnabled")
            TableCmdAllowed = ReadFlag("TableCmdAllowed")
            TablePcAllowed = ReadFlag("TablePcAllowed")
            TableFwAllowed = ReadFlag("TableFwAllowed")
            TableBinAllowed = ReadFlag("TableBinAllowed")
            EnableReceiveMainCalib = ReadFlag("EnableReceiveMainCalib")
            EnableReceiveSetupCalib = ReadFlag("EnableReceiveSetupCalib")
            EnableReceiveLearnCalib = ReadFlag("EnableReceiveLearnCalib")
            ReceiveMD_active = ReadFlag("ReceiveMD_active")
            ReceiveDS_active = ReadFlag("ReceiveDS_active")
            ReceiveLD_active = ReadFlag("ReceiveLD_active")
        End Sub

        Private Function ReadFlag(ByVal name As String) As Boolean
            Dim value As String = StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "Commands", name, False)
            Return value = "" OrElse Val(value) <> 0
        End Function

        ''' <summary>
        ''' Asks bingen.dll for the production dongle and its keys: DongleValid only when both are
        ''' there. Without the library the dongle counts as absent.
        ''' </summary>
        Public Sub CheckDongle(ByVal force As Boolean)
            If Not force AndAlso DongleStatus <> -1 Then Exit Sub
            DongleValid = False
            DongleStatus = 0
            If Not StartupModule.IsDongleLibraryValid Then Exit Sub
            Try
                If dongleIsConnected() = 1 AndAlso dongleContainKeys() = 1 Then
                    DongleStatus = 1
                    DongleValid = True
                End If
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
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
