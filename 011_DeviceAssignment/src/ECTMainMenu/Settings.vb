Imports CalneZa
Imports CalneZa.EvneZa
Imports CalneZa.RegistryUtilityModule
Imports CalneZa.MathModule
Imports CalneZa.FontModule
Imports CalneZa.NetworkModule
Imports CalneZa.FormAndControlModule
Imports CalneZa.CommonModuleAC
Imports EctMain
Imports System.IO

Namespace ECTMainMenu
''' <summary>
''' Settings dialog. Language, server, proxy, toolbar and font choices are stored only by OK. A data
''' folder change is carried out as soon as its radio button is picked, and Cancel does not undo it.
''' </summary>
Public Class Settings
    Private Sub Ok_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        MainMenuStartup.LanguageIndex = LanguageCombo.SelectedIndex
        ' The combo has two items, so anything outside 0 to 1, such as -1 with nothing selected,
        ' falls back to 0. Str puts a leading blank before non-negative numbers and Trim removes
        ' it, so index 1 gives "L1".
        If MainMenuStartup.LanguageIndex < 0 Or MainMenuStartup.LanguageIndex > 1 Then MainMenuStartup.LanguageIndex = 0
        MainMenuStartup.ProductName = "L" & Trim(Str(MainMenuStartup.LanguageIndex))


        Dim ip As String
        SetJalriRiaSettingRegistryValue("Default Language", MainMenuStartup.LanguageIndex)

        'riaggiorna lingua 
        EctAppLauncher.ToolLauncher.LoadLanguageSetting()

        MainMenuStartup.ApplyMenuTexts()

        If ThisPcOption.Checked Then
            ' Load treats exactly this loopback address as the this-PC choice.
            ip = Trim("127.0.0.1")
            SalvaIPClientInRegistro(ip)
        Else
            ip = Trim(IPTEXT.Text)
            SalvaIPClientInRegistro(ip)
        End If

        ' The typed address is stored as the second IP even when this PC is chosen, so Load can
        ' refill the box with it.
        Dim ip2 = Trim(IPTEXT.Text)
        SalvaIP2ClientInRegistro(ip2)


        MainMenuStartup.GeneralSettings.SetGeneralSetting("EFIECTXMLServer", New JalroTec(Me.UseXMLServer.Checked))
        MainMenuStartup.ApplyXmlServerSetting()

        MainMenuStartup.GeneralSettings.SetGeneralSetting("PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery", New JalroTec(Me.PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Checked))
        MainMenuStartup.GeneralSettings.SetGeneralSetting("AutomaticallySaveWorkspaceOnExitAndReloadOnStartup", New JalroTec(Me.AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.Checked))
        MainMenuStartup.ApplyPowerOffSetting()

        If (Me.CustomProxyO.Checked) Then
            ' True when exactly one of proxy address and port is filled. The empty field gets
            ' focus and the dialog stays open. Language, server IPs, XML server, power-off and
            ' workspace settings were already stored above, so they persist even then.
            If ((Me.HTTPProxyURI.Text.Trim() <> "" Or Me.HTTPProxyPort.Text <> "") And (Me.HTTPProxyURI.Text.Trim() = "" Or Me.HTTPProxyPort.Text = "")) Then
                If (Me.HTTPProxyURI.Text.Trim() = "") Then
                    Me.HTTPProxyURI.Focus()
                Else
                    Me.HTTPProxyPort.Focus()
                End If
                Return
            End If
        End If

        ' Set only after the proxy check. OK_Button has no DialogResult of its own, so the early
        ' return above keeps the form open.
        Me.DialogResult = DialogResult.OK


        MainMenuStartup.GeneralSettings.SetGeneralSetting("PROXY_Enabled", New JalroTec(Me.ProxyEnable.Checked))
        ' A failure storing the address or port is ignored and saving goes on.
        Try
            MainMenuStartup.GeneralSettings.SetGeneralSetting("PROXY_HTTPPROXYURI", New JalroTec(Me.HTTPProxyURI.Text))
        Catch
        End Try
        Try
            MainMenuStartup.GeneralSettings.SetGeneralSetting("PROXY_HTTPPROXYPort", New JalroTec(Me.HTTPProxyPort.Text))
        Catch
        End Try

        If (Me.CustomProxyO.Checked) Then
            MainMenuStartup.GeneralSettings.SetGeneralSetting("PROXY_Manual", New JalroTec(True))
        Else
            MainMenuStartup.GeneralSettings.SetGeneralSetting("PROXY_Manual", New JalroTec(False))
        End If

        MainMenuStartup.GeneralSettings.SetGeneralSetting("AllowDataDownloadToCheckForUpdates", New JalroTec(Me.AllowDataDownloadToCheckForUpdates.Checked))


        MainMenuStartup.GeneralSettings.SetGeneralSetting("MainFormBorderIsVisible", New JalroTec(Me.MainWindowBorderIsVisible.Checked))

        MainMenuStartup.GeneralSettings.SetGeneralSetting("AutoHide", New JalroTec(Me.autohide.Checked))

        ' Toolbar states are 0 or 1. The button is shown and enabled only for 1, and Load treats
        ' any nonzero value as checked.
        MainMenuStartup.AsapToolbarState = BoolToInt01(Me.ASAPMenu.Checked)
        MainMenuStartup.SharedData.Salva_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "ASAPMenu", "Enabled", CStr(CInt(MainMenuStartup.AsapToolbarState)), False, False)

        My.Forms.MainMenuForm.ASAP3T.Visible = MainMenuStartup.AsapToolbarState = 1
        My.Forms.MainMenuForm.ASAP3T.Enabled = MainMenuStartup.AsapToolbarState = 1

        MainMenuStartup.DeviceToolbarState = BoolToInt01(Me.DEVICEEDITORMenu.Checked)
        ' Stored through GeneralSettings, unlike the ASAP, oscilloscope and ECU logger states,
        ' which go through SharedData.Salva_Settaggi with the current profile name.
        MainMenuStartup.GeneralSettings.SetGeneralSetting("DEVICEEDITORMenu", New JalroTec(CInt(MainMenuStartup.DeviceToolbarState)))
        My.Forms.MainMenuForm.deviceT.Visible = MainMenuStartup.DeviceToolbarState = 1
        My.Forms.MainMenuForm.deviceT.Enabled = MainMenuStartup.DeviceToolbarState = 1

        MainMenuStartup.OscilloscopeToolbarState = BoolToInt01(Me.OSCILLOSCOPEMenu.Checked)
        MainMenuStartup.SharedData.Salva_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "OSCILLOSCOPEMenu", "Enabled", CStr(CInt(MainMenuStartup.OscilloscopeToolbarState)), False, False)
        My.Forms.MainMenuForm.ECTOscilloscopeT.Visible = MainMenuStartup.OscilloscopeToolbarState = 1
        My.Forms.MainMenuForm.ECTOscilloscopeT.Enabled = MainMenuStartup.OscilloscopeToolbarState = 1

        MainMenuStartup.EcuLoggerToolbarState = BoolToInt01(Me.ECULOGGERMenu.Checked)
        MainMenuStartup.SharedData.Salva_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "ECULOGGERMenu", "Enabled", CStr(CInt(MainMenuStartup.EcuLoggerToolbarState)), False, False)
        ' Shown and enabled only when the option is on and an ECU logger was found. The stored
        ' state is kept either way.
        My.Forms.MainMenuForm.ECU_LoggerT.Visible = MainMenuStartup.EcuLoggerToolbarState = 1 And MainMenuStartup.EcuLoggerFound
        My.Forms.MainMenuForm.ECU_LoggerT.Enabled = MainMenuStartup.EcuLoggerToolbarState = 1 And MainMenuStartup.EcuLoggerFound

        SetCustomFontSize(FontSizeInput.Value)
        ' Reapplies the main menu fonts after the new size is stored.
        SettaFontMenu(My.Forms.MainMenuForm, True, MainMenuUtilities.MainMenuHelper.FontScale)


        Me.Close()
    End Sub

    ''' <summary>
    ''' Nothing is stored here. Texts previewed through the language combo are not kept, since
    ''' ProductName is unchanged.
    ''' </summary>
    Private Sub cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Settings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Carico_lingua_form(Resources2.LanguageHelper.LanguageDataSet, MainMenuStartup.ProductName, Me, Me.Name, False)
        If MainMenuStartup.LanguageIndex < 0 Or MainMenuStartup.LanguageIndex > 1 Then MainMenuStartup.LanguageIndex = 0
        ' Setting SelectedIndex raises LanguageCombo_SelectedIndexChanged, which loads the form
        ' texts again for that language.
        Me.LanguageCombo.SelectedIndex = MainMenuStartup.LanguageIndex

        Dim ip = CaricaIPClientDaRegistro("")
        Dim ip2 = CaricaIP2ClientDaRegistro()

        Me.IPTEXT.Value = ip2

        If ip = "127.0.0.1" Then
            Me.ThisPcOption.Checked = True
            Me.IPTEXT.Enabled = False
            Me.SearchForServer.Enabled = False
        Else
            Me.OtherPcOption.Checked = True
            Me.IPTEXT.Enabled = True
            Me.SearchForServer.Enabled = True
        End If
        ' Hidden in the designer and shown here.
        SearchForServer.Visible = True

        Me.DEVICEEDITORMenu.Checked = MainMenuStartup.DeviceToolbarState <> 0
        Me.ASAPMenu.Checked = MainMenuStartup.AsapToolbarState <> 0
        Me.OSCILLOSCOPEMenu.Checked = MainMenuStartup.OscilloscopeToolbarState <> 0
        Me.ECULOGGERMenu.Checked = MainMenuStartup.EcuLoggerToolbarState <> 0

        If MainMenuStartup.EcuLoggerFound Then
            ' Column 4 holds ECULoggerGroup, and width 0 hides it when no ECU logger was found.
            ' The column uses a percent size, so 22 is a share, not pixels.
            Me.Applications.ColumnStyles(4).Width = 22
        Else
            Me.Applications.ColumnStyles(4).Width = 0
        End If

        ' A stored value counts as true only when it equals Boolean.TrueString, and any other text
        ' reads as false. Update checks and workspace autosave default to true, the rest to false.
        Me.ProxyEnable.Checked = (MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_Enabled", False).settingValue = Boolean.TrueString)
        Dim c_proxy_man = (MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_Manual", False).settingValue = Boolean.TrueString)
        Me.CustomProxyO.Checked = c_proxy_man
        Me.DefualtProxyO.Checked = Not c_proxy_man
        Me.HTTPProxyURI.Text = MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_HTTPPROXYURI", "").settingValue
        Me.HTTPProxyPort.Text = MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_HTTPPROXYPort", 0).settingValue
        Dim getNetworkAuthWithDialog As Boolean
        ' The read-only default fields show the system proxy for a sample address. They are never
        ' stored.
        Me.HTTPProxyURID.Text = GetProxyServerName("http://www.microsoft.com", getNetworkAuthWithDialog)
        Me.HTTPProxyPortD.Text = CStr(GetProxyServerPort("http://www.microsoft.com", getNetworkAuthWithDialog))

        Me.AllowDataDownloadToCheckForUpdates.Checked = (MainMenuStartup.GeneralSettings.GetGeneralSetting("AllowDataDownloadToCheckForUpdates", Boolean.TrueString).settingValue = Boolean.TrueString)

        Me.MainWindowBorderIsVisible.Checked = (MainMenuStartup.GeneralSettings.GetGeneralSetting("MainFormBorderIsVisible", Boolean.FalseString).settingValue = Boolean.TrueString)
        Dim abilitahide = (MainMenuStartup.GeneralSettings.GetGeneralSetting("AutoHide", Boolean.FalseString).settingValue = Boolean.TrueString)
        Me.autohide.Checked = abilitahide

        Me.UseXMLServer.Checked = (MainMenuStartup.GeneralSettings.GetGeneralSetting("EFIECTXMLServer", Boolean.FalseString).settingValue = Boolean.TrueString)
        Me.PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Checked = (MainMenuStartup.GeneralSettings.GetGeneralSetting("PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery", Boolean.FalseString).settingValue = Boolean.TrueString)
        Me.AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.Checked = (MainMenuStartup.GeneralSettings.GetGeneralSetting("AutomaticallySaveWorkspaceOnExitAndReloadOnStartup", Boolean.TrueString).settingValue = Boolean.TrueString)

        Dim baseFontSize As Single = 9
        baseFontSize = GetCustomFontSize(MainMenuUtilities.MainMenuHelper.FontScale)
        ' The range 7 to 11 replaces the designer's 8 to 11 and is set before Value. CInt rounds
        ' half to even, so both 9.5 and 10.5 give 10.
        Me.FontSizeInput.MinValue = 7
        Me.FontSizeInput.MaxValue = 11
        Me.FontSizeInput.Value = CInt(baseFontSize)
        Me.FontSizeGroup.Visible = True

        RefreshDataFolderPath()


        ' Wired with AddHandler rather than Handles so they can be detached.
        ' ImpostaCorrettamenteIOPzioniDatFolder removes and re-adds them, which leaves one
        ' subscription each.
        AddHandler DataFolderIsInstallationFolder.CheckedChanged, AddressOf DataFolderIsInstallationFolder_CheckedChanged
        AddHandler DataFolderIsSubDirOfProgramdataOrCustom.CheckedChanged, AddressOf DataFolderIsSubDirOfProgramdataOrCustom_CheckedChanged

        ImpostaCorrettamenteIOPzioniDatFolder()

    End Sub

    Public Sub RefreshDataFolderPath()
        Dim ecpath = (GET_Directory_Installation_ECT(""))
        Dim dtpath = (GET_Directory_Data_ECT(""))
        Dim parts = New String() {dtpath}
        ' When the data and installation folders coincide, the label shows the folder a switch to
        ' the custom option would move the data to. Otherwise it shows the current data folder.
        If ecpath.Trim().ToUpper() = dtpath.Trim().ToUpper() Then
            parts = New String() {Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Example Vendor", "ECT")}
        End If
        DataFolderIsSubDirOfProgramdataOrCustom.Text = MainMenuStartup.GetTaskText("Settings", "DataFolderIsCustom", parts)
    End Sub

    Private Sub ImpostaCorrettamenteIOPzioniDatFolder()
        ' settaggio del tipo di destinazione dei files
        RemoveHandler DataFolderIsInstallationFolder.CheckedChanged, AddressOf DataFolderIsInstallationFolder_CheckedChanged
        RemoveHandler DataFolderIsSubDirOfProgramdataOrCustom.CheckedChanged, AddressOf DataFolderIsSubDirOfProgramdataOrCustom_CheckedChanged
        Dim install_ect_dir = GET_Directory_Installation_ECT("")
        Dim data_ect_dir = GET_Directory_Data_ECT("")
        ' Exact comparison, unlike the Trim and ToUpper comparisons in RefreshDataFolderPath and
        ' in the CheckedChanged handlers.
        If data_ect_dir = install_ect_dir Then
            Me.DataFolderIsInstallationFolder.Checked = True
            Me.DataFolderIsSubDirOfProgramdataOrCustom.Checked = False
        Else
            Me.DataFolderIsSubDirOfProgramdataOrCustom.Checked = True
            Me.DataFolderIsInstallationFolder.Checked = False
        End If
        AddHandler DataFolderIsInstallationFolder.CheckedChanged, AddressOf DataFolderIsInstallationFolder_CheckedChanged
        AddHandler DataFolderIsSubDirOfProgramdataOrCustom.CheckedChanged, AddressOf DataFolderIsSubDirOfProgramdataOrCustom_CheckedChanged
    End Sub

    ''' <summary>
    ''' The custom proxy fields start disabled in the designer and follow this check box, including
    ''' when Load sets it.
    ''' </summary>
    Private Sub ProxyEnable_CheckedChanged(sender As Object, e As EventArgs) Handles ProxyEnable.CheckedChanged
        Me.ProxySettingsLayout.Enabled = ProxyEnable.Checked
    End Sub

    Private Sub LanguageCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LanguageCombo.SelectedIndexChanged
        Dim indice_lingua = Me.LanguageCombo.SelectedIndex
        ' -1 occurs when nothing is selected.
        If indice_lingua < 0 Or indice_lingua > 1 Then Exit Sub
        ' This only previews the texts. The language is stored by OK.
        Dim qf3 As String = "L" & Trim(Str(Me.LanguageCombo.SelectedIndex))
        Carico_lingua_form(Resources2.LanguageHelper.LanguageDataSet, qf3, Me, Me.Name, False)

    End Sub

    Private Sub OtherPcOption_CheckedChanged(sender As Object, e As EventArgs) Handles OtherPcOption.CheckedChanged
        ' Runs on uncheck as well as on check, and sets Enabled without looking at Checked. The
        ' final state therefore comes from whichever option handler runs last.
        If ThisPcOption.Checked = OtherPcOption.Checked Then
            ThisPcOption.Checked = Not OtherPcOption.Checked
        End If
        IPTEXT.Enabled = True
        SearchForServer.Enabled = True
    End Sub

    Private Sub ThisPcOption_CheckedChanged(sender As Object, e As EventArgs) Handles ThisPcOption.CheckedChanged
        If OtherPcOption.Checked = ThisPcOption.Checked Then
            OtherPcOption.Checked = Not ThisPcOption.Checked
        End If
        IPTEXT.Enabled = False
        SearchForServer.Enabled = False
    End Sub

    Private Sub SearchForServer_Click(sender As Object, e As EventArgs) Handles SearchForServer.Click

        Dim lista_pc As New List(Of TalvaLor.SyneBex.PCType)
        Me.Cursor = Cursors.WaitCursor
        MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_GetServerList(lista_pc)
        Me.Cursor = Cursors.Default

        ' When no servers are found, nothing is shown and the address is unchanged.
        If lista_pc.Count > 0 Then
            Dim Scelta As New FrmListaStringhePlain
            Carico_lingua_form(Resources2.LanguageHelper.LanguageDataSet, MainMenuStartup.ProductName, Scelta, "frmListaStringhePlain", False)
            Scelta.My_MultiSelectFlag = False
            Scelta.My_RecordsCount = 0
            Scelta.My_Record = Nothing
            Scelta.My_List = New DataTable
            Scelta.My_Rowfilter = ""
            Scelta.My_List.Columns.Clear()
            Scelta.My_List.Columns.Add(AggiungiCampo("Name", 10, Nothing))
            Scelta.My_List.Columns.Add(AggiungiCampo("IP", 10, Nothing))
            Dim qf3 As String = "L" & Trim(Str(Me.LanguageCombo.SelectedIndex))
            Scelta.Text = MainMenuStartup.GetMenuItemText("ConfiguraIPServer", "IPLIST_TITLE", qf3, Nothing)

            For i As Integer = 0 To lista_pc.Count - 1
                Dim dr = Scelta.My_List.NewRow
                dr.Item("Name") = lista_pc(i).Name
                dr.Item("IP") = "IP: " & lista_pc(i).IP
                Scelta.My_List.Rows.Add(dr)
            Next

            ' Bounds (1, 1) give a 2 by 2 array with one row per shown column. The column name
            ' goes at (i, 0) and its header text at (i, 1).
            Scelta.My_ColumnNamesToShowInTheVariableList = New String(1, 1) {}
            Scelta.My_ColumnNamesToShowInTheVariableList(0, 0) = "IP"
            Scelta.My_ColumnNamesToShowInTheVariableList(0, 1) = MainMenuStartup.GetMenuItemText("ConfiguraIPServer", "IPLIST_IP", qf3, Nothing)
            Scelta.My_ColumnNamesToShowInTheVariableList(1, 0) = "Name"
            Scelta.My_ColumnNamesToShowInTheVariableList(1, 1) = MainMenuStartup.GetMenuItemText("ConfiguraIPServer", "IPLIST_NAME", qf3, Nothing)

            Scelta.CaricaValori()
            Scelta.ShowDialog(My.Forms.MainMenuForm)

            ' My_Record stays Nothing when the list is closed without a choice, which leaves the
            ' address unchanged.
            If Scelta.My_Record IsNot Nothing Then
                IPTEXT.Value = CStr(Scelta.My_Record(0).Item("IP")).Replace("IP: ", "")
                ' Checking this raises OtherPcOption_CheckedChanged, which enables the address box
                ' and the search button.
                OtherPcOption.Checked = True
            End If
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            Scelta.Dispose()
        End If
    End Sub

    Private Sub Settings_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Pairs with the AddHandler calls in Load and in ImpostaCorrettamenteIOPzioniDatFolder.
        RemoveHandler DataFolderIsInstallationFolder.CheckedChanged, AddressOf DataFolderIsInstallationFolder_CheckedChanged
        RemoveHandler DataFolderIsSubDirOfProgramdataOrCustom.CheckedChanged, AddressOf DataFolderIsSubDirOfProgramdataOrCustom_CheckedChanged
    End Sub

    Private Sub OpenDataFolder_Click(sender As Object, e As EventArgs) Handles OpenDataFolder.Click
        Dim dataPath = GET_Directory_Data_ECT("")
        ' Process.Start on a folder path opens it in the shell.
        System.Diagnostics.Process.Start(dataPath)
    End Sub

    ''' <summary>
    ''' Moves the data from the current data folder to the installation folder after a Yes/No
    ''' prompt. It does this only when the two differ, ignoring case and surrounding blanks.
    ''' </summary>
    Private Sub DataFolderIsInstallationFolder_CheckedChanged(sender As Object, e As EventArgs)
        If DataFolderIsInstallationFolder.Checked Then
            If GET_Directory_Installation_ECT("").Trim().ToUpper() <> GET_Directory_Data_ECT("").Trim().ToUpper Then
                Dim indice_lingua As Integer
                indice_lingua = Me.LanguageCombo.SelectedIndex
                If indice_lingua < 0 Or indice_lingua > 1 Then indice_lingua = 0
                Dim lingua = "L" & Trim(Str(indice_lingua))
                Dim parts = New String() {GET_Directory_Data_ECT(""), GET_Directory_Installation_ECT("")}
                Dim IsPf86 = False
                ' Case-insensitive prefix test. It only chooses between prompt 52 and prompt 51.
                If GET_Directory_Installation_ECT("").ToUpper.StartsWith(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86).ToUpper) Then
                    IsPf86 = True
                End If
                Dim result = MsgBoxResult.No
                If IsPf86 Then
                    result = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.LanguageDataSet, Resources2.LanguageHelper.MessagesDataSet, lingua, MsgBoxStyle.YesNo, 52, parts)
                Else
                    result = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.LanguageDataSet, Resources2.LanguageHelper.MessagesDataSet, lingua, MsgBoxStyle.YesNo, 51, parts)
                End If

                If result = MsgBoxResult.Yes Then
                    Dim SourceDirectory As String = GET_Directory_Data_ECT("")
                    Dim TargetDirectory As String = GET_Directory_Installation_ECT("")
                    Dim copySucceeded As Boolean = False
                    Me.Cursor = Cursors.WaitCursor
                    ' Lets the wait cursor show before the copy blocks the UI thread.
                    System.Windows.Forms.Application.DoEvents()


                    Try
                        ' CopyDirectory throws when the source subfolder is missing, so LogFiles,
                        ' Common, Device, User and Workspace must all exist in the source or the
                        ' whole move fails. Files already in the target are overwritten.
                        My.Computer.FileSystem.CopyDirectory(Path.Combine(SourceDirectory, "LogFiles"), Path.Combine(TargetDirectory, "LogFiles"), True)
                        My.Computer.FileSystem.CopyDirectory(Path.Combine(SourceDirectory, "Common"), Path.Combine(TargetDirectory, "Common"), True)
                        My.Computer.FileSystem.CopyDirectory(Path.Combine(SourceDirectory, "Device"), Path.Combine(TargetDirectory, "Device"), True)
                        My.Computer.FileSystem.CopyDirectory(Path.Combine(SourceDirectory, "User"), Path.Combine(TargetDirectory, "User"), True)
                        My.Computer.FileSystem.CopyDirectory(Path.Combine(SourceDirectory, "Workspace"), Path.Combine(TargetDirectory, "Workspace"), True)
                        ' The stored data folder switches only after all five copies succeed. If
                        ' any copy throws, message 55 is shown and the data folder stays where it
                        ' was, though subfolders already copied remain in the target.
                        SET_Directory_Data_ECT(GET_Directory_Installation_ECT(""))
                        copySucceeded = True
                        Me.Cursor = Cursors.Default
                        parts = New String() {}
                        result = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.LanguageDataSet, Resources2.LanguageHelper.MessagesDataSet, lingua, MsgBoxStyle.OkOnly, 54, parts)
                    Catch ex As Exception
                        Me.Cursor = Cursors.Default
                        parts = New String() {}
                        result = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.LanguageDataSet, Resources2.LanguageHelper.MessagesDataSet, lingua, MsgBoxStyle.OkOnly, 55, parts)
                    End Try

                    Me.Cursor = Cursors.Default
                    ' Source subfolders are deleted only after the copy and the switch succeeded.
                    ' A delete failure shows message 56, but the new data folder stays in effect.
                    If copySucceeded Then
                        Try
                            Me.Cursor = Cursors.WaitCursor
                            System.Windows.Forms.Application.DoEvents()
                            Directory.Delete(Path.Combine(SourceDirectory, "LogFiles"), True)
                            Directory.Delete(Path.Combine(SourceDirectory, "Common"), True)
                            Directory.Delete(Path.Combine(SourceDirectory, "Device"), True)
                            Directory.Delete(Path.Combine(SourceDirectory, "User"), True)
                            Directory.Delete(Path.Combine(SourceDirectory, "Workspace"), True)
                            Me.Cursor = Cursors.Default
                            parts = New String() {}
                            result = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.LanguageDataSet, Resources2.LanguageHelper.MessagesDataSet, lingua, MsgBoxStyle.OkOnly, 57, parts)

                        Catch ex As Exception
                            Me.Cursor = Cursors.Default
                            parts = New String() {}
                            result = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.LanguageDataSet, Resources2.LanguageHelper.MessagesDataSet, lingua, MsgBoxStyle.OkOnly, 56, parts)
                        End Try
                    End If
                    Me.Cursor = Cursors.Default

                End If
            End If
            ' Runs whatever the answer, so after No or a failed copy the radio buttons return to
            ' match the stored data folder.
            ImpostaCorrettamenteIOPzioniDatFolder()
            RefreshDataFolderPath()
        End If

    End Sub

    ''' <summary>
    ''' Moves the data from the installation folder to CommonApplicationData\Example Vendor\ECT when
    ''' the data folder is currently the installation folder. That path is built three times here
    ''' and once in RefreshDataFolderPath, and all four must stay equal.
    ''' </summary>
    Private Sub DataFolderIsSubDirOfProgramdataOrCustom_CheckedChanged(sender As Object, e As EventArgs)
        If DataFolderIsSubDirOfProgramdataOrCustom.Checked Then
            If GET_Directory_Installation_ECT("").Trim().ToUpper() = GET_Directory_Data_ECT("").Trim().ToUpper Then
                Dim indice_lingua As Integer
                indice_lingua = Me.LanguageCombo.SelectedIndex
                If indice_lingua < 0 Or indice_lingua > 1 Then indice_lingua = 0
                Dim lingua = "L" & Trim(Str(indice_lingua))
                Dim parts = New String() {GET_Directory_Installation_ECT(""), Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Example Vendor", "ECT")}
                Dim result = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.LanguageDataSet, Resources2.LanguageHelper.MessagesDataSet, lingua, MsgBoxStyle.YesNo, 53, parts)

                If result = MsgBoxResult.Yes Then
                    Dim SourceDirectory As String = GET_Directory_Installation_ECT("")
                    Dim TargetDirectory As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Example Vendor", "ECT")
                    Dim copySucceeded As Boolean = False
                    Try
                        Me.Cursor = Cursors.WaitCursor
                        System.Windows.Forms.Application.DoEvents()
                        My.Computer.FileSystem.CopyDirectory(Path.Combine(SourceDirectory, "LogFiles"), Path.Combine(TargetDirectory, "LogFiles"), True)
                        My.Computer.FileSystem.CopyDirectory(Path.Combine(SourceDirectory, "Common"), Path.Combine(TargetDirectory, "Common"), True)
                        My.Computer.FileSystem.CopyDirectory(Path.Combine(SourceDirectory, "Device"), Path.Combine(TargetDirectory, "Device"), True)
                        My.Computer.FileSystem.CopyDirectory(Path.Combine(SourceDirectory, "User"), Path.Combine(TargetDirectory, "User"), True)
                        My.Computer.FileSystem.CopyDirectory(Path.Combine(SourceDirectory, "Workspace"), Path.Combine(TargetDirectory, "Workspace"), True)
                        SET_Directory_Data_ECT(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Example Vendor", "ECT"))
                        copySucceeded = True

                        Me.Cursor = Cursors.Default
                        parts = New String() {}
                        result = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.LanguageDataSet, Resources2.LanguageHelper.MessagesDataSet, lingua, MsgBoxStyle.OkOnly, 54, parts)

                    Catch ex As Exception
                        Me.Cursor = Cursors.Default
                        parts = New String() {}
                        result = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.LanguageDataSet, Resources2.LanguageHelper.MessagesDataSet, lingua, MsgBoxStyle.OkOnly, 55, parts)
                    End Try

                    If copySucceeded Then
                        Try
                            Me.Cursor = Cursors.WaitCursor
                            System.Windows.Forms.Application.DoEvents()
                            Directory.Delete(Path.Combine(SourceDirectory, "LogFiles"), True)
                            Directory.Delete(Path.Combine(SourceDirectory, "Common"), True)
                            Directory.Delete(Path.Combine(SourceDirectory, "Device"), True)
                            Directory.Delete(Path.Combine(SourceDirectory, "User"), True)
                            Directory.Delete(Path.Combine(SourceDirectory, "Workspace"), True)
                            Me.Cursor = Cursors.Default
                            parts = New String() {}
                            result = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.LanguageDataSet, Resources2.LanguageHelper.MessagesDataSet, lingua, MsgBoxStyle.OkOnly, 57, parts)

                        Catch ex As Exception
                            Me.Cursor = Cursors.Default
                            parts = New String() {}
                            result = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.LanguageDataSet, Resources2.LanguageHelper.MessagesDataSet, lingua, MsgBoxStyle.OkOnly, 56, parts)
                        End Try
                    End If
                    Me.Cursor = Cursors.Default

                End If
            End If
            ImpostaCorrettamenteIOPzioniDatFolder()
            RefreshDataFolderPath()
        End If
    End Sub
End Class
End Namespace
