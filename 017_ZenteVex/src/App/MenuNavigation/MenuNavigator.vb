' Routes main-menu commands to the pages shown inside the main window's MainPanel, and keeps the
' menu's texts and visibility in step with the enabled features. HandleMenuCommand checks the
' StartupModule feature flag for a requested key and passes allowed keys to OpenMenuPage.
' OpenMenuPage first asks the current page to close through CloseActivePage, then builds the new
' page, wires its CloseMe event to ClearMainPanel, and records the key as the current page.
' UpdateMenuVisibility localizes the menu items through the Localize helpers and shows or hides
' them using the same flags that gate HandleMenuCommand, so a flagged item that is hidden is also
' refused when requested by key. ChangeLanguage switches LanguageCode and then reruns that
' refresh.
Imports ECTSCLibrary
Imports CalneZa
Imports DorroLio
Imports ZenteVex
Imports DongleStartup
Imports StatusBarUpdates
Imports DeviceProgramming
Imports AppForms
Imports PriteVia
Imports DeviceGridUtilities
Imports ControlHelper
Imports MessageTexts
Imports ApplicationContext
Imports App.MemoryInterface
Imports DeviceMemory

Namespace App.MenuNavigation
Module MenuNavigator

    ''' <summary>
    ''' Groups a menu key, its display text and an active flag as one value.
    ''' </summary>
    Public Structure MenuEntry
        Dim MenuKey As String
        Dim DisplayText As String
        Dim IsActive As Boolean
    End Structure

    ''' <summary>
    ''' Key of the last page passed to OpenMenuPage. It is set after that method's Select Case, even
    ''' when the key matched no page.
    ''' </summary>
    Public CurrentMenuKey As String
    ''' <summary>
    ''' Name of the main form, copied again each time UpdateMenuVisibility runs.
    ''' </summary>
    Private menuFormName As String
    Public PendingStateCode As Integer
    Public PendingStateIndex As Integer
    Public PendingStateRevision As Integer
    Public PendingStateSlot As Integer

    ''' <summary>
    ''' Returns True when a page was opened, the about dialog was shown, or the main form was asked
    ''' to close. Returns False for an unknown key, for a key whose feature flag is zero, or for a
    ''' memory upload with no uploaded devices.
    ''' </summary>
    Function HandleMenuCommand(ByVal LevelRequested As String) As Boolean
        Dim Temp1 As Boolean
        SendDebugMessage(5, "Mem 21.1")
        Dim RetVal As Boolean = False
        ' These preparation steps run for every request, including unknown or refused keys, before
        ' the key is examined.
        CommandFlags.HideMenu(True)
        SendDebugMessage(5, "Mem 21.2")
        StatusBarUpdater.UpdateConnectionStatus()
        SendDebugMessage(5, "Mem 21.3")
        ProgrammingConstants.IsEnabledOptionFour = False
        AppContext.MainFormContainer.frmMDI.Ekey.Visible = False
        ' Keys are matched case-sensitively, so "ProgramMenu" falls to Case Else and returns
        ' False.
        Select Case LevelRequested
            Case "settingsmenu"
                RetVal = OpenMenuPage(LevelRequested)
            ' Closes the main form directly; no page is opened and the current page is not asked
            ' to close first.
            Case "exitmenu"
                AppContext.MainFormContainer.frmMDI.Close()
                RetVal = True
            ' Each gated key returns False at once when its StartupModule flag is zero, and any
            ' nonzero value counts as enabled. Because CloseActivePage runs only inside
            ' OpenMenuPage, a refused request leaves the current page open.
            Case "HDRCRPmenu"
                If StartupModule.HdpCrpEnabled <> 0 Then
                    RetVal = OpenMenuPage(LevelRequested)
                Else
                    Temp1 = False
                    Return Temp1
                End If
            Case "newkernelfilesflashingmenu"
                If StartupModule.NkftEnabled <> 0 Then
                    RetVal = OpenMenuPage(LevelRequested)
                Else
                    Temp1 = False
                    Return Temp1
                End If
            ' The program page and both main-map pages have no flag check and always go to
            ' OpenMenuPage.
            Case "programmenu"
                RetVal = OpenMenuPage(LevelRequested)
            Case "transmitmainmapmenu"
                RetVal = OpenMenuPage(LevelRequested)
            Case "receivemainmapmenu"
                RetVal = OpenMenuPage(LevelRequested)
            ' The transmit and receive setup-map keys share SetupMapEnabled, and
            ' UpdateMenuVisibility hides both items together.
            Case "transmitsetupmapmenu"
                If StartupModule.SetupMapEnabled <> 0 Then
                    RetVal = OpenMenuPage(LevelRequested)
                Else
                    Temp1 = False
                    Return Temp1
                End If
            Case "receivesetupmapmenu"
                If StartupModule.SetupMapEnabled <> 0 Then
                    RetVal = OpenMenuPage(LevelRequested)
                Else
                    Temp1 = False
                    Return Temp1
                End If
            Case "resetdiagnosticdatamenu"
                If StartupModule.ResetDiagEnabled <> 0 Then
                    RetVal = OpenMenuPage(LevelRequested)
                Else
                    Temp1 = False
                    Return Temp1
                End If
            Case "outputdiagnosemenu"
                If StartupModule.OutputDiagnosisEnabled <> 0 Then
                    RetVal = OpenMenuPage(LevelRequested)
                Else
                    Temp1 = False
                    Return Temp1
                End If
            Case "resetcountersmenu"
                If StartupModule.CounterResetEnabled <> 0 Then
                    RetVal = OpenMenuPage(LevelRequested)
                Else
                    Temp1 = False
                    Return Temp1
                End If
            ' All three learn keys share LearnEnabled, which also controls the learn drop-down's
            ' visibility.
            Case "transmitlearnmapmenu"
                If StartupModule.LearnEnabled <> 0 Then
                    RetVal = OpenMenuPage(LevelRequested)
                Else
                    Temp1 = False
                    Return Temp1
                End If
            Case "receivelearnmapmenu"
                If StartupModule.LearnEnabled <> 0 Then
                    RetVal = OpenMenuPage(LevelRequested)
                Else
                    Temp1 = False
                    Return Temp1
                End If
            Case "learnfunctionsmenu"
                If StartupModule.LearnEnabled <> 0 Then
                    RetVal = OpenMenuPage(LevelRequested)
                Else
                    Temp1 = False
                    Return Temp1
                End If
            ' The page needs two things: the feature flag and at least one uploaded device. With
            ' zero devices a message box is shown and RetVal stays False, so the function falls
            ' through to return False without touching the current page.
            Case "memoryuploadmenu"
                If StartupModule.MemoryAreasReadingEnabled <> 0 Then
                    If DeviceExport.ExportHelpers.CountUploadedDevices() = 0 Then
                        CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppContext.MainFormContainer.frmMDI,
                                                    DialogTexts.AppMenuFile,
                                                    DialogTexts.CommonMenuFile,
                                                    StartupModule.LanguageCode,
                                                    MsgBoxStyle.OkOnly,
                                                    99,
                                                    Nothing)
                    Else
                        RetVal = OpenMenuPage(LevelRequested)
                    End If
                Else
                    Temp1 = False
                    Return Temp1
                End If
            Case "customtoolsmenu"
                If StartupModule.CustomToolsEnabled <> 0 Then
                    RetVal = OpenMenuPage(LevelRequested)
                Else
                    Temp1 = False
                    Return Temp1
                End If
            ' IsServerConnected is forced to True only while the modal about dialog is open. The
            ' earlier value is saved in ttt2 and written back once ShowDialog returns.
            Case "aboutmenu"
                Dim ttt2 = StartupModule.IsServerConnected
                StartupModule.IsServerConnected = True
                CType(StartupModule.AboutDialog, Form).ShowDialog(AppContext.MainFormContainer.frmMDI)
                StartupModule.IsServerConnected = ttt2
                RetVal = True
            ' Unknown keys do not reach OpenMenuPage, so the current page stays open and
            ' CurrentMenuKey is unchanged.
            Case Else
                RetVal = False
        End Select
        ' Only the non-gated paths reach this point; the gated refusals have already returned.
        Temp1 = RetVal
        Return Temp1
    End Function
    ''' <summary>
    ''' Replaces the page in MainPanel with the one for LevelRequested. Returns False only when the
    ''' key matches no page, although CloseActivePage and the current-page bookkeeping still run in
    ''' that case.
    ''' </summary>
    Function OpenMenuPage(ByVal LevelRequested As String) As Boolean
        Dim RetVal As Boolean
        SendDebugMessage(5, "Mem Load 1")
        RetVal = True
        ' The wait cursor stays on through closing and loading and is reset to the default just
        ' before returning.
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' RetVal goes in as True, and CloseActivePage only ever assigns True to it, so the result
        ' here depends on the Select Case below.
        CloseActivePage(RetVal)
        SendDebugMessage(5, "Mem Load 2")
        Select Case LevelRequested
            Case "resetdiagnosticdatamenu"
                ' Every page follows the same order. It is hooked to ClearMainPanel through
                ' CloseMe, docked to fill the panel, added while hidden, filled by Load2 with the
                ' key, and then made visible and focused, so it is never shown before Load2 has
                ' run.
                Dim tfResetDiag As New frmResetDiagnostica
                AddHandler tfResetDiag.CloseMe, AddressOf ClearMainPanel
                tfResetDiag.Dock = DockStyle.Fill
                tfResetDiag.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(tfResetDiag)
                tfResetDiag.Load2(LevelRequested)
                tfResetDiag.Visible = True
                tfResetDiag.[Select]()
            Case "outputdiagnosemenu"
                Dim tfDiagSel As New frmDiagSelection
                AddHandler tfDiagSel.CloseMe, AddressOf ClearMainPanel
                tfDiagSel.Dock = DockStyle.Fill
                tfDiagSel.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(tfDiagSel)
                tfDiagSel.Load2(LevelRequested)
                tfDiagSel.Visible = True
                tfDiagSel.[Select]()
            ' Five keys use frmTrasTable and differ only in the DeviceGridHelper Pending values
            ' set before the form is created. The values per key are: kernel files 0/0/"", program
            ' 1/1/"", transmit main 2/1/"MAIN", transmit setup 2/3/"SETUP", transmit learn
            ' 2/2/"LEARN".
            Case "newkernelfilesflashingmenu"
                ' These are assigned before New so they are already in place while the form is
                ' constructed and loaded.
                DeviceGridHelper.PendingShortValue = 0
                DeviceGridHelper.PendingByteValue = 0
                DeviceGridHelper.PendingStringValue = ""
                Dim tfMapKF As New frmTrasTable
                AddHandler tfMapKF.CloseMe, AddressOf ClearMainPanel
                tfMapKF.Dock = DockStyle.Fill
                tfMapKF.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(tfMapKF)
                tfMapKF.Load2(LevelRequested)
                tfMapKF.Visible = True
                tfMapKF.[Select]()
            Case "programmenu"
                SendDebugMessage(5, "Mem Load 2 TF 1")
                DeviceGridHelper.PendingShortValue = 1
                DeviceGridHelper.PendingByteValue = 1
                DeviceGridHelper.PendingStringValue = ""
                Dim tfMapKF As New frmTrasTable
                SendDebugMessage(5, "Mem Load 2 TF 2")
                AddHandler tfMapKF.CloseMe, AddressOf ClearMainPanel
                SendDebugMessage(5, "Mem Load 2 TF 3")
                tfMapKF.Dock = DockStyle.Fill
                tfMapKF.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(tfMapKF)
                SendDebugMessage(5, "Mem Load 2 TF 4")
                tfMapKF.Load2(LevelRequested)
                SendDebugMessage(5, "Mem Load 2 TF 5")
                tfMapKF.Visible = True
                tfMapKF.[Select]()
                SendDebugMessage(5, "Mem Load 2 TF 6")
            Case "transmitmainmapmenu"
                DeviceGridHelper.PendingShortValue = 2
                DeviceGridHelper.PendingByteValue = 1
                DeviceGridHelper.PendingStringValue = "MAIN"
                Dim tfMapKF As New frmTrasTable
                AddHandler tfMapKF.CloseMe, AddressOf ClearMainPanel
                tfMapKF.Dock = DockStyle.Fill
                tfMapKF.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(tfMapKF)
                tfMapKF.Load2(LevelRequested)
                tfMapKF.Visible = True
                tfMapKF.[Select]()
            Case "transmitsetupmapmenu"
                DeviceGridHelper.PendingShortValue = 2
                DeviceGridHelper.PendingByteValue = 3
                DeviceGridHelper.PendingStringValue = "SETUP"
                Dim tfMapKF As New frmTrasTable
                AddHandler tfMapKF.CloseMe, AddressOf ClearMainPanel
                tfMapKF.Dock = DockStyle.Fill
                tfMapKF.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(tfMapKF)
                tfMapKF.Load2(LevelRequested)
                tfMapKF.Visible = True
                tfMapKF.[Select]()
            Case "transmitlearnmapmenu"
                DeviceGridHelper.PendingShortValue = 2
                DeviceGridHelper.PendingByteValue = 2
                DeviceGridHelper.PendingStringValue = "LEARN"
                Dim tfMapKF As New frmTrasTable
                AddHandler tfMapKF.CloseMe, AddressOf ClearMainPanel
                tfMapKF.Dock = DockStyle.Fill
                tfMapKF.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(tfMapKF)
                tfMapKF.Load2(LevelRequested)
                tfMapKF.Visible = True
                tfMapKF.[Select]()
            ' Receive pages set the Last values instead of the Pending ones. LastShortValue is
            ' always 0, and the byte and string pairs match the transmit side: MAIN 1, SETUP 3,
            ' LEARN 2.
            Case "receivemainmapmenu"
                DeviceGridHelper.LastShortValue = 0
                DeviceGridHelper.LastByteValue = 1
                DeviceGridHelper.LastStringValue = "MAIN"
                Dim RecKF As New frmReceive
                AddHandler RecKF.CloseMe, AddressOf ClearMainPanel
                RecKF.Dock = DockStyle.Fill
                RecKF.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(RecKF)
                RecKF.Load2(LevelRequested)
                RecKF.Visible = True
                RecKF.[Select]()
            Case "receivesetupmapmenu"
                DeviceGridHelper.LastShortValue = 0
                DeviceGridHelper.LastByteValue = 3
                DeviceGridHelper.LastStringValue = "SETUP"
                Dim RecKF As New frmReceive
                AddHandler RecKF.CloseMe, AddressOf ClearMainPanel
                RecKF.Dock = DockStyle.Fill
                RecKF.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(RecKF)
                RecKF.Load2(LevelRequested)
                RecKF.Visible = True
                RecKF.[Select]()
            Case "receivelearnmapmenu"
                DeviceGridHelper.LastShortValue = 0
                DeviceGridHelper.LastByteValue = 2
                DeviceGridHelper.LastStringValue = "LEARN"
                Dim RecKF As New frmReceive
                AddHandler RecKF.CloseMe, AddressOf ClearMainPanel
                RecKF.Dock = DockStyle.Fill
                RecKF.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(RecKF)
                RecKF.Load2(LevelRequested)
                RecKF.Visible = True
                RecKF.[Select]()
            Case "settingsmenu"
                Dim Trsett As New frmSetCom
                AddHandler Trsett.CloseMe, AddressOf ClearMainPanel
                Trsett.Dock = DockStyle.Fill
                Trsett.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(Trsett)
                Trsett.Load2(LevelRequested)
                Trsett.Visible = True
                Trsett.[Select]()
            Case "HDRCRPmenu"
                Dim TRCRPM As New frmCRPManager
                AddHandler TRCRPM.CloseMe, AddressOf ClearMainPanel
                TRCRPM.Dock = DockStyle.Fill
                TRCRPM.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(TRCRPM)
                TRCRPM.Load2(LevelRequested)
                TRCRPM.Visible = True
                TRCRPM.[Select]()
            Case "learnfunctionsmenu"
                Dim TfLearning As New frmLearn
                AddHandler TfLearning.CloseMe, AddressOf ClearMainPanel
                TfLearning.Dock = DockStyle.Fill
                TfLearning.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(TfLearning)
                TfLearning.Load2(LevelRequested)
                TfLearning.Visible = True
                TfLearning.[Select]()
            Case "memoryuploadmenu"
                Dim tfUp As New frmMemoryDownload
                AddHandler tfUp.CloseMe, AddressOf ClearMainPanel
                tfUp.Dock = DockStyle.Fill
                tfUp.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(tfUp)
                tfUp.Load2(LevelRequested)
                tfUp.Visible = True
                tfUp.[Select]()
            Case "resetcountersmenu"
                Dim tfCnt As New frmCounterReset
                AddHandler tfCnt.CloseMe, AddressOf ClearMainPanel
                tfCnt.Dock = DockStyle.Fill
                tfCnt.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(tfCnt)
                tfCnt.Load2(LevelRequested)
                tfCnt.Visible = True
                tfCnt.[Select]()
            Case "customtoolsmenu"
                Dim tfCustomTools As New frmCustomTools
                AddHandler tfCustomTools.CloseMe, AddressOf ClearMainPanel
                tfCustomTools.Dock = DockStyle.Fill
                tfCustomTools.Visible = False
                AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Add(tfCustomTools)
                tfCustomTools.Load2(LevelRequested)
                tfCustomTools.Visible = True
                tfCustomTools.[Select]()
            ' No page is built, but the previous page has already been asked to close by
            ' CloseActivePage.
            Case Else
                RetVal = False
        End Select
        ' The key is stored in CurrentMenuKey, saved to the user file under
        ' MemoryInterface/CurrentPage, and passed to ExportPage. This happens for every key,
        ' including one that matched no page.
        CurrentMenuKey = LevelRequested
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, "MemoryInterface", "CurrentPage", LevelRequested, Nothing, False)
        MemoryInterfaceStore.ExportPage(LevelRequested)
        ' Focus returns to the main form after the new page was selected.
        AppContext.MainFormContainer.frmMDI.[Select]()
        Cursor.Current = System.Windows.Forms.Cursors.[Default]
        Return RetVal
    End Function
    ''' <summary>
    ''' Handler wired to every page's CloseMe event. It empties MainPanel and disposes each control
    ''' it removes.
    ''' </summary>
    Sub ClearMainPanel()
        Do While AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Count > 0
            ' Takes the last control each time so removal never shifts the index of the control
            ' picked next. The loop ends only when Count reaches 0.
            Dim A As Control = AppContext.MainFormContainer.frmMDI.MainPanel.Controls(AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Count - 1)
            AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Remove(A)
            ' Dispose comes after Remove, so the control has already left the panel when it is
            ' released.
            A.Dispose()
        Loop
    End Sub
    ''' <summary>
    ''' Asks the page currently in MainPanel to shut down through its own ChiusuraControllo. It does
    ''' not remove the page from the panel.
    ''' </summary>
    Sub CloseActivePage(ByRef retvalOK As Boolean)

        If AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Count > 0 Then
            ' Only the first control is examined, and its Name must match one of the page class
            ' names. Both sides are upper-cased, so the comparison ignores case.
            Select Case AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Item(0).Name.ToUpper
                Case "frmCounterReset".ToUpper
                    CType(AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Item(0), frmCounterReset).ChiusuraControllo()
                Case "frmCRPManager".ToUpper
                    CType(AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Item(0), frmCRPManager).ChiusuraControllo()
                Case "frmDiagSelection".ToUpper
                    CType(AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Item(0), frmDiagSelection).ChiusuraControllo()
                Case "frmLearn".ToUpper
                    CType(AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Item(0), frmLearn).ChiusuraControllo()
                Case "frmMemoryDownload".ToUpper
                    CType(AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Item(0), frmMemoryDownload).ChiusuraControllo()
                Case "frmReceive".ToUpper
                    CType(AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Item(0), frmReceive).ChiusuraControllo()
                Case "frmResetDiagnostica".ToUpper
                    CType(AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Item(0), frmResetDiagnostica).ChiusuraControllo()
                Case "frmSetCom".ToUpper
                    CType(AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Item(0), frmSetCom).ChiusuraControllo()
                Case "frmTrasTable".ToUpper
                    CType(AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Item(0), frmTrasTable).ChiusuraControllo()
                Case "frmCustomTools".ToUpper
                    CType(AppContext.MainFormContainer.frmMDI.MainPanel.Controls.Item(0), frmCustomTools).ChiusuraControllo()
                ' A control with an unrecognized name gets no ChiusuraControllo call and no pause;
                ' retvalOK is set to True and the method returns.
                Case Else
                    retvalOK = True
                    Exit Sub
            End Select
            ' After any recognized page is told to close, the UI thread blocks for 500
            ' milliseconds before the new page is built.
            Threading.Thread.Sleep(500)
        Else
            ' With an empty panel the saved current page is cleared to an empty string, both in
            ' the user file and through ExportPage. OpenMenuPage then overwrites it with the new
            ' key.
            StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, "MemoryInterface", "CurrentPage", "", Nothing, False)
            MemoryInterfaceStore.ExportPage("")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the menu from the current language and feature flags. Any flag whose value is
    ''' nonzero makes its items visible.
    ''' </summary>
    Sub UpdateMenuVisibility()
        CommandFlags.HideMenu(True)
        StatusBarUpdater.UpdateConnectionStatus()
        menuFormName = AppContext.MainFormContainer.frmMDI.Name

        ' Texts are reloaded on every call, so calling this after LanguageCode changes is enough
        ' to relabel the menu.
        LocalizeMainMenu()

        ' The about item and the transmit/receive drop-down are always shown, matching the ungated
        ' keys in HandleMenuCommand.
        AppContext.MainFormContainer.frmMDI.aboutmenu2.Visible = True
        AppContext.MainFormContainer.frmMDI.learnmenu2.Visible = (StartupModule.LearnEnabled <> 0)
        AppContext.MainFormContainer.frmMDI.customtoolsmenu2.Visible = (StartupModule.CustomToolsEnabled <> 0)
        AppContext.MainFormContainer.frmMDI.memoryuploadmenu2.Visible = (StartupModule.MemoryAreasReadingEnabled <> 0)
        ' Separators are tied to the same flag as the item they sit next to, so hiding a feature
        ' also removes its divider.
        AppContext.MainFormContainer.frmMDI.memoryuploadseparator2.Visible = (StartupModule.MemoryAreasReadingEnabled <> 0)
        AppContext.MainFormContainer.frmMDI.trasrecmenu2.Visible = True
        AppContext.MainFormContainer.frmMDI.hdrmainmenu2.Visible = (StartupModule.HdpCrpEnabled <> 0)
        AppContext.MainFormContainer.frmMDI.newkernelfilesflashingmenu2.Visible = (StartupModule.NkftEnabled <> 0)
        AppContext.MainFormContainer.frmMDI.NKFTSeparator2.Visible = (StartupModule.NkftEnabled <> 0)
        AppContext.MainFormContainer.frmMDI.resetdiagnosticdatamenu2.Visible = (StartupModule.ResetDiagEnabled <> 0)
        AppContext.MainFormContainer.frmMDI.outputdiagnosemenu2.Visible = (StartupModule.OutputDiagnosisEnabled <> 0)
        AppContext.MainFormContainer.frmMDI.resetcountersmenu2.Visible = (StartupModule.CounterResetEnabled <> 0)
        ' The diagnose drop-down stays visible while at least one of its three child features is
        ' enabled. For example, flags 0, 0 and 1 still show it with only the counter-reset item.
        AppContext.MainFormContainer.frmMDI.diagnosemenu2.Visible = (StartupModule.ResetDiagEnabled <> 0) Or
                                       (StartupModule.OutputDiagnosisEnabled <> 0) Or
                                       (StartupModule.CounterResetEnabled <> 0)
        AppContext.MainFormContainer.frmMDI.setupmapseparator2.Visible = (StartupModule.SetupMapEnabled <> 0)
        AppContext.MainFormContainer.frmMDI.transmitsetupmapmenu2.Visible = (StartupModule.SetupMapEnabled <> 0)
        AppContext.MainFormContainer.frmMDI.receivesetupmapmenu2.Visible = (StartupModule.SetupMapEnabled <> 0)
        If InStr("ECT", "TCT") > 0 Then
            AppContext.MainFormContainer.frmMDI.transmitmainmapmenu2.Visible = False
            AppContext.MainFormContainer.frmMDI.receivemainmapmenu2.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Refreshes the menu first and only then sets IsConfigured to False.
    ''' </summary>
    Sub RefreshMenuState()
        UpdateMenuVisibility()
        StartupModule.IsConfigured = False
    End Sub

    ''' <summary>
    ''' Switches the UI language to the numbered language in TypeOfProg, then refreshes the form
    ''' texts, the menu and the user-file status.
    ''' </summary>
    Sub ChangeLanguage(ByVal TypeOfProg As Short)
        Dim RPDBOldLanguage As String
        RPDBOldLanguage = StartupModule.LanguageCode
        StartupModule.DefaultLanguageId = TypeOfProg
        ' Str puts a leading space before non-negative numbers, and Trim removes it. For example,
        ' TypeOfProg 2 gives Str " 2" and LanguageCode "L2".
        StartupModule.LanguageCode = "L" & Trim(Str(StartupModule.DefaultLanguageId))
        ' Reloads the main form's texts in the new language before the menu items are relabelled.
        Carico_lingua_form(DialogTexts.AppMenuFile, StartupModule.LanguageCode, AppContext.MainFormContainer.frmMDI, AppContext.MainFormContainer.frmMDI.Name, False)
        ' UpdateMenuVisibility calls LocalizeMainMenu, so the menu picks up the new LanguageCode
        ' here.
        UpdateMenuVisibility()
        StartupModule.ShowUserFileStatus()
    End Sub

    ''' <summary>
    ''' Looks up each main-menu control's text in the "frmMainMenu" section, keyed by that control's
    ''' Tag. Different helpers are used because the ToolStrip button, drop-down and menu-item types
    ''' have no shared Text-bearing parameter type here.
    ''' </summary>
    Sub LocalizeMainMenu()
        LocalizeToolStripButton("frmMainMenu", AppContext.MainFormContainer.frmMDI.settingsmenu)
        LocalizeDropDownButton("frmMainMenu", AppContext.MainFormContainer.frmMDI.hdrmainmenu2)
        LocalizeMenuItem("frmMainMenu", AppContext.MainFormContainer.frmMDI.HDRCRPmenu2)
        LocalizeDropDownButton("frmMainMenu", AppContext.MainFormContainer.frmMDI.trasrecmenu2)
        LocalizeMenuItem("frmMainMenu", AppContext.MainFormContainer.frmMDI.programmenu2)
        LocalizeMenuItem("frmMainMenu", AppContext.MainFormContainer.frmMDI.transmitmainmapmenu2)
        LocalizeMenuItem("frmMainMenu", AppContext.MainFormContainer.frmMDI.receivemainmapmenu2)
        LocalizeMenuItem("frmMainMenu", AppContext.MainFormContainer.frmMDI.transmitsetupmapmenu2)
        LocalizeMenuItem("frmMainMenu", AppContext.MainFormContainer.frmMDI.receivesetupmapmenu2)
        LocalizeMenuItem("frmMainMenu", AppContext.MainFormContainer.frmMDI.newkernelfilesflashingmenu2)
        LocalizeMenuItem("frmMainMenu", AppContext.MainFormContainer.frmMDI.memoryuploadmenu2)
        LocalizeDropDownButton("frmMainMenu", AppContext.MainFormContainer.frmMDI.learnmenu2)
        LocalizeMenuItem("frmMainMenu", AppContext.MainFormContainer.frmMDI.transmitlearnmapmenu2)
        LocalizeMenuItem("frmMainMenu", AppContext.MainFormContainer.frmMDI.receivelearnmapmenu2)
        LocalizeMenuItem("frmMainMenu", AppContext.MainFormContainer.frmMDI.learnfunctionsmenu2)
        LocalizeDropDownButton("frmMainMenu", AppContext.MainFormContainer.frmMDI.diagnosemenu2)
        LocalizeMenuItem("frmMainMenu", AppContext.MainFormContainer.frmMDI.resetdiagnosticdatamenu2)
        LocalizeMenuItem("frmMainMenu", AppContext.MainFormContainer.frmMDI.outputdiagnosemenu2)
        LocalizeMenuItem("frmMainMenu", AppContext.MainFormContainer.frmMDI.resetcountersmenu2)
        LocalizeToolStripButton("frmMainMenu", AppContext.MainFormContainer.frmMDI.customtoolsmenu2)
        LocalizeToolStripButton("frmMainMenu", AppContext.MainFormContainer.frmMDI.aboutmenu2)
    End Sub

    ''' <summary>
    ''' Sets a drop-down button's text from the menu file entry for its Tag in the current
    ''' LanguageCode.
    ''' </summary>
    Sub LocalizeDropDownButton(ByVal LevelL As String, ByVal RefMenu As ToolStripDropDownButton)
        RefMenu.Text = CalneZa.EvneZa.GetMenuItem(DialogTexts.AppMenuFile, LevelL, StartupModule.LanguageCode, RefMenu.Tag, "", Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Builds a tooltip for a DotNetBar button. Every "&amp;" is removed from the looked-up text
    ''' and Addstring is appended, so "&amp;Program" with " (F5)" becomes "Program (F5)".
    ''' </summary>
    Sub SetButtonTooltip(ByVal LevelL As String, ByVal RefMenu As DevComponents.DotNetBar.ButtonItem, ByVal Addstring As String)
        RefMenu.Tooltip = Replace(CalneZa.EvneZa.GetMenuItem(DialogTexts.AppMenuFile, LevelL, StartupModule.LanguageCode, RefMenu.Tag, "", Nothing, Nothing), "&", "") & Addstring
    End Sub
    ''' <summary>
    ''' Same lookup as the tooltip helper, but the result, with "&amp;" removed, becomes the
    ''' button's text. For example, "&amp;Settings" shows as "Settings".
    ''' </summary>
    Sub LocalizeButtonItem(ByVal LevelL As String, ByVal RefMenu As DevComponents.DotNetBar.ButtonItem)
        RefMenu.Text = Replace(CalneZa.EvneZa.GetMenuItem(DialogTexts.AppMenuFile, LevelL, StartupModule.LanguageCode, RefMenu.Tag, "", Nothing, Nothing), "&", "")
    End Sub
    ''' <summary>
    ''' Menu-item text is used as returned, so an "&amp;" in it stays and acts as the ToolStrip
    ''' mnemonic marker.
    ''' </summary>
    Sub LocalizeMenuItem(ByVal LevelL As String, ByVal RefMenu As ToolStripMenuItem)
        RefMenu.Text = CalneZa.EvneZa.GetMenuItem(DialogTexts.AppMenuFile, LevelL, StartupModule.LanguageCode, RefMenu.Tag, "", Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' ToolStrip buttons also keep the returned text unchanged, including any "&amp;".
    ''' </summary>
    Sub LocalizeToolStripButton(ByVal LevelL As String, ByVal RefMenu As ToolStripButton)
        RefMenu.Text = CalneZa.EvneZa.GetMenuItem(DialogTexts.AppMenuFile, LevelL, StartupModule.LanguageCode, RefMenu.Tag, "", Nothing, Nothing)
    End Sub

End Module
End Namespace
