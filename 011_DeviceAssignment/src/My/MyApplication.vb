' Prepares the application before its main startup sequence runs. A stored version is compared
' with the running one: when they differ, the disclaimer flag is reset and saved settings are
' upgraded. The disclaimer dialog appears unless the stored flag reads "1". The handler then fills
' the shared members of MainMenuStartup: settings, remoting hosts, the XML server setting, the
' scanner and the calibration editor. Command-line switches are also collected. Finally it marks
' startup busy and hands control to RunStartupSequence.
Option Strict On
Option Explicit On

Imports TalvaLor
Imports DorroLio
Imports CalneZa
Imports ECTSCLibrary2
Imports EctMain
Imports RemotableChartValueGetSetStartStop
Imports RemoteDeviceManagementStartStop

Namespace My
    
    Partial Friend Class MyApplication
        
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            If System.Environment.OSVersion.Version.Major >= 6 Then
                dpi.SetProcessDPIAware()
            End If

            Dim localDisclaimer As String = ""
            Dim localVersion As String = ""

            ' A failed read is ignored, so localVersion stays empty and differs from the running
            ' version, which triggers the disclaimer reset and the settings upgrade below.
            Try
                localVersion = CStr(GetJalriRiaSettingRegistryValue(False, "Version", ""))
            Catch ex As Exception

            End Try

            ' This reset must happen before the flag is read, so every new version shows the
            ' disclaimer again.
            If localVersion <> Info.Version.ToString Then
                SetJalriRiaSettingRegistryValue("Disclaimer", 0)
            End If

            Try
                localDisclaimer = CStr(GetJalriRiaSettingRegistryValue(False, "Disclaimer", 0))
            Catch ex As Exception

            End Try

            ' The flag is compared as text, so only a stored value whose string form is "1" skips
            ' the dialog.
            If localDisclaimer <> "1" Then
                My.Forms.Disclaimer.ShowDialog()
            End If

            MainMenuStartup.AboutDialog = New AboutBox(Info)

            ' Runs when the stored version differs from this one, carrying over settings saved by
            ' the previous version.
            If localVersion <> Info.Version.ToString Then
                My.Settings.Upgrade()
            End If

            MainMenuStartup.GeneralSettings = New ECTGPSettings(System.Environment.SpecialFolder.ApplicationData, Info.AssemblyName)
            MainMenuStartup.ExtraArguments = Info.DirectoryPath
            MainMenuStartup.ServerNodes = GetIps(e.CommandLine.Contains("/DEBUGFILE"))

            Localization.InterfaceLanguage.FillDictionary()

            ' RemoteManagement
            MainMenuStartup.ChartValueHost = New RemotableChartValueGetSetStartStopClass
            MainMenuStartup.ChartValueHost.InitRemoting(MainMenuStartup.ChartValueService)
            SendDebugMessage(51, "RemotableChartValueGetSetStartStopClass InitRemoting")

            RemotingHost.RemotingServerModule.StartRemotingServer()

            'RemoteDeviceManagement
            MainMenuStartup.RemoteDeviceManagerHost = New RemoteDeviceManagementStartStopClass
            SendDebugMessage(51, "new RemoteDeviceManagementStartStopClass")
            MainMenuStartup.RemoteDeviceManagerHost.InitRemoting(MainMenuStartup.RemoteDeviceManager)
            SendDebugMessage(51, "RemoteDeviceManagementStartStopClass InitRemoting")

            ' The XML server setting is written just before ApplyXmlServerSetting is called.
            MainMenuStartup.GeneralSettings.SetGeneralSetting("EFIECTXMLServer", New JalroTec(True))

            MainMenuStartup.ApplyXmlServerSetting()

            MainMenuStartup.SharedData = New EvmeLor
            SendDebugMessage(51, "new EvmeLor")

            MainMenuStartup.DeviceScanner = New ECTScanForDevice
            SendDebugMessage(51, "new ECTScanForDevice")

            MainMenuStartup.CalibrationEditor = New TalvaLor.CalibrationModifier(MainMenuStartup.RemoteDeviceManager, WindowStateNotifier.WindowNotifier.GetMainMenuManagerName(), 2)
            SendDebugMessage(51, "new CalibrationModifier")

            ' Arguments are trimmed and upper-cased before matching. For example, "/la" and
            ' "/DEBUGFILE" in that order build " /LA /DEBUGFILE", and other arguments are ignored.
            MainMenuStartup.PendingFreezeFile = ""
            For Each arg As String In e.CommandLine
                Select Case Trim(arg.ToUpper)
                    Case "/DEBUGFILE"
                        MainMenuStartup.PendingFreezeFile &= " /DEBUGFILE"
                    Case "/LA"
                        MainMenuStartup.PendingFreezeFile &= " /LA"
                End Select
            Next

            MainMenuStartup.DebugLogging = True

            MainMenuStartup.IsBusy = True

            ' ExtraFilePaths is filled before RunStartupSequence starts.
            FillActionList()
            MainMenuStartup.RunStartupSequence()
        End Sub

        Private Sub FillActionList()
            MainMenuStartup.ExtraFilePaths = New List(Of String) From {"CAN", "K-LINE", "ETHERNET"}
        End Sub


    End Class
End Namespace
