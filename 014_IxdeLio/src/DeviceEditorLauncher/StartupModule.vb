' Starts and stops the device editor. StartApplication checks the ECServer registry entry, loads
' menus and settings, creates the hidden messaging window and loads the device list. It then
' either runs one command-line operation and exits with a failure count (slave mode) or shows the
' device list form. ShutdownApplication disposes the messaging window and the device XML object,
' then ends and releases both remoting objects. InitializeMenusAndSettings creates the menu
' DataSets before loading files into them, and reads language and flags after the user and the
' DEVICE directory are set.
Imports System.Windows.Forms
Imports DorroLio
Imports CalneZa
Imports IxdeLio.Generico

Namespace DeviceEditorLauncher
Module StartupModule

    Public Sub StartApplication()


        Dim ECTServerPath As String = RegistryUtilityModule.GetEcuComServerRegistryValue("Class")
        ' An empty registry value shows a critical message, and End stops the process before any
        ' menus, messages or devices are set up.
        If ECTServerPath = "" Then
            MsgBox("Can't find 'ECServer TCP/IP'!" & vbCrLf & "Install ECServer TCP/IP application.", MsgBoxStyle.Critical, "Error")
            End
        End If


        InitializeMenusAndSettings()


        Register_WM_ECTDN_x()

        ' crea l'object per la ricezione dei messaggi window
        mWindowMessagingClass = New IxdeLio.ClsWindowMessaging()


        ' Passes the same name that ClsWindowMessaging uses as its window caption.
        Dim DeviceListTable As DataTable = SharedVars.ECTDevicesXMLClassObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyRemotable32AgentInterfaceObj, SharedVars.MyAlterParameter, ApplicationState.GlobalState.GetDeviceListWindowName, True, False, True)

        ' Only the first non-empty option in the ElseIf chain runs. ResCount becomes the process
        ' exit code: 0 on success, and each failure adds 1. For example, a failed TryCreateDevice
        ' exits with code 1.
        If SharedVars.SlaveMode = True Then
            Dim ResCount As Integer = 0
            If Light_ECTDN.CommandLineOptions.ValidateFileName.Length > 0 Then
                DeviceManagement.DeviceFileOperations.ImportElfFile(ResCount)
            ElseIf Light_ECTDN.CommandLineOptions.AddDescriptorTarget.Length > 0 Then
                Dim DeviceIndexBase As Integer = SharedVars.ECTDevicesXMLClassObj.GetDevice_MainIndex(Light_ECTDN.CommandLineOptions.AddDescriptorTarget)

                ' A negative index skips the import and leaves ResCount unchanged.
                If DeviceIndexBase >= 0 Then
                    If DeviceManagement.DeviceFileOperations.ImportDeviceDescriptor(DeviceIndexBase) Then
                        ResCount += 0
                    Else
                        ResCount += 1
                    End If
                End If
            ElseIf Light_ECTDN.CommandLineOptions.CreateFileName.Length > 0 Then
                If DeviceManagement.DeviceFileOperations.TryCreateDevice(Light_ECTDN.CommandLineOptions.CreateFileName, Light_ECTDN.CommandLineOptions.CreateNumber, Light_ECTDN.CommandLineOptions.CreateName) Then
                    ResCount += 0
                Else
                    ResCount += 1
                End If
            ElseIf Light_ECTDN.CommandLineOptions.PasswordProtectFile.Length > 0 Then
                Dim DeviceIndexBase As Integer = SharedVars.ECTDevicesXMLClassObj.GetDevice_MainIndex(Light_ECTDN.CommandLineOptions.PasswordProtectFile)
                If DeviceIndexBase >= 0 Then DeviceManagement.DeviceFileOperations.SetDevicePassword(DeviceIndexBase, Light_ECTDN.CommandLineOptions.ProtectionPassword)
                ' Success is read from CommandLineOptions.OperationSucceeded, not from a return
                ' value of the call above.
                If Light_ECTDN.CommandLineOptions.OperationSucceeded Then
                    ResCount += 0
                Else
                    ResCount += 1
                End If
            ElseIf Light_ECTDN.CommandLineOptions.UnprotectFile.Length > 0 Then
                Dim DeviceIndexBase As Integer = SharedVars.ECTDevicesXMLClassObj.GetDevice_MainIndex(Light_ECTDN.CommandLineOptions.UnprotectFile)
                If DeviceIndexBase >= 0 Then DeviceManagement.DeviceFileOperations.ReadDeviceMacro(DeviceIndexBase)
                If Light_ECTDN.CommandLineOptions.OperationSucceeded Then
                    ResCount += 0
                Else
                    ResCount += 1
                End If
            ElseIf Light_ECTDN.CommandLineOptions.Asap2ExportDeviceFileName <> "" And Light_ECTDN.CommandLineOptions.Asap2ExportOutputFile <> "" And Light_ECTDN.CommandLineOptions.Asap2ExportIniFile <> "" Then
                ' The export returns a count that is added to the exit code as is.
                Dim Ris As Integer = DeviceManagement.DeviceFileOperations.ExportAsap2Device()
                ResCount += Ris
            End If
            ' Ends the process here, so the device list form is never shown in slave mode.
            Environment.Exit(ResCount)
        Else
            My.Forms.FrmDeviceList.Show()
            ' The messaging window sets state 1 on WM_ECTDN_NOTIFY_REQUEST. Moving it to 2 only
            ' after the form is shown marks the request as accepted.
            If ApplicationState.GlobalState.NotifyRequestState = 1 Then ApplicationState.GlobalState.NotifyRequestState = 2 'Notification accepted ---> ok go on
        End If
    End Sub

    Public Sub ShutdownApplication()


        ' Destroying the messaging window's handle first stops further window messages during
        ' teardown.
        mWindowMessagingClass.Dispose()
        SharedVars.ECTDevicesXMLClassObj.Dispose()

        ' Each step has its own Try, so a failing EndRemoting or Dispose doesn't skip the
        ' remaining steps or the 32Agent teardown.
        Try
            MyRemoteDatabaseManagementStartStopObj.EndRemoting()
        Catch
        End Try
        Try
            MyRemoteDatabaseManagementStartStopObj.Dispose()
        Catch
        End Try
        Try
            MyRemoteDatabaseManagementStartStopObj = Nothing
        Catch
        End Try

        Try
            MyRemote32AgentStartStopObj.EndRemoting()
        Catch
        End Try
        Try
            MyRemote32AgentStartStopObj.Dispose()
        Catch
        End Try
        Try
            MyRemote32AgentStartStopObj = Nothing
        Catch
        End Try

    End Sub

    Public Sub LoadLanguageAndFlags()


        Try
            ' Any registry read error falls back to language 0.
            SharedVars.extern_Selected_Language = RegistryUtilityModule.GetJalriRiaSettingRegistryValue(False, "Default Language", 0)
        Catch
            SharedVars.extern_Selected_Language = 0
        End Try
        ' Str puts a leading space before non-negative numbers and Trim removes it. Language 0
        ' gives "L0", and 12 gives "L12".
        SharedVars.Extern_LinguaSel = "L" & Trim(Str(SharedVars.extern_Selected_Language))


        'Go ahead the setting
        ApplicationLevelSettingsObj.DeleteSetting("ShowOnlyMyLanguage")

        ' Only the exact stored string "True" enables the flag. A missing setting defaults to
        ' "False".
        SharedVars.extern_INCACompatibilityFlag = (ApplicationLevelSettingsObj.GetGeneralSetting("INCACompatibility", Boolean.FalseString).settingValue = Boolean.TrueString)

        Try

            Dim xmlMirrorRegValue As Object = RegistryUtilityModule.GetJalriRiaSettingRegistryValue(False, "XMLBeautyMirrorEnable", Nothing)

            ' A missing value is written back as 1, so mirroring starts enabled.
            If xmlMirrorRegValue Is Nothing Then

                RegistryUtilityModule.SetJalriRiaSettingRegistryValue("XMLBeautyMirrorEnable", 1)
                SharedVars.extern_XMLBeautyMirrorEnable = True
            Else

                ' Only 1 enables mirroring. For example, a stored 0 or 2 gives False.
                SharedVars.extern_XMLBeautyMirrorEnable = CInt(xmlMirrorRegValue) = 1
            End If
        Catch ex As Exception

            ' Any error, such as a value that CInt can't convert, rewrites 1 and enables
            ' mirroring.
            RegistryUtilityModule.SetJalriRiaSettingRegistryValue("XMLBeautyMirrorEnable", 1)
            SharedVars.extern_XMLBeautyMirrorEnable = True
        End Try

        SharedVars.extern_CheckELFDateEnable = (ApplicationLevelSettingsObj.GetGeneralSetting("CheckELFDate", Boolean.FalseString).settingValue = Boolean.TrueString)


    End Sub
    Public Function GetDeviceSettingsPath() As String
        ' Builds the path by appending "\DeviceSettings.XML" to the common ECT directory.
        GetDeviceSettingsPath = EvneZa.Directory_Common_ECT & "\DeviceSettings.XML"
    End Function

    Public Function GetChannelNavigationSettingsPath() As String
        GetChannelNavigationSettingsPath = EvneZa.Directory_Common_ECT & "\ChannelNavigationBarSettings.XML"
    End Function

    Public Sub InitializeMenusAndSettings()


        ' Fresh DataSets must exist before CaricaFileMenu fills them.
        SharedVars.ApplicationMenu = New DataSet
        SharedVars.CommonMenu = New DataSet
        IndividuaLingua(-1)
        CaricaFileMenu("IxdeLio", SharedVars.ApplicationMenu)
        CaricaFileMenu("MelsaVik", SharedVars.CommonMenu)
        ' Builds the context menu lookup from the common menu's "ContextMenu" table, using the
        ' current value of Extern_LinguaSel.
        contextMenuTableAsDictionary = MenuTableCurrentLanguageAsDictionary(SharedVars.CommonMenu, "ContextMenu", SharedVars.Extern_LinguaSel)


        Setta_user()
        EnsureDeviceDirectory()

        LoadLanguageAndFlags()

        Light_ECTDN.CommandLineOptions.ShowDeviceProperties = (ApplicationLevelSettingsObj.GetGeneralSetting("DeviceProperties", Boolean.FalseString).settingValue = Boolean.TrueString)

        Call SetLanguagesArray()

        ' A bound of -1 declares a zero-length array.
        Dim aStrToAdd(-1) As String
        extern_tullo = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "ToolTip", "LIKEOPERATOR", aStrToAdd)
    End Sub

    Private Sub EnsureDeviceDirectory()
        ' If the directory can't be created, the failure is only logged and startup continues.
        If Not System.IO.Directory.Exists(CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\DEVICE\") Then
            Try
                System.IO.Directory.CreateDirectory(CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\DEVICE\")
            Catch
                Call SuperDebugPrint("catch")
            End Try
        End If
    End Sub

End Module
End Namespace
