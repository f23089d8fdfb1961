' Drives page navigation in the main MDI window. A menu key is checked against feature flags, the
' page currently inside frmMDI.MainPanel is asked to close, and a new page control is built,
' docked and shown in its place. TryOpenMenu is the gated entry point: it runs the communication
' cleanup steps, refuses keys whose flag is zero, handles exit and about itself, and passes every
' other known key to LoadMenuPage, which stores the chosen key as the current page. Each page's
' CloseMe event is wired to ClearMainPanel, which disposes everything in the panel.
' RefreshMenuVisibility, called directly or through ResetMenuRefresh and ChangeLanguage, relabels
' the menu items from the language data set and shows or hides them by the same flags TryOpenMenu
' checks, so the visible menus and the allowed navigation stay in step.
Imports ZenteVex
Imports CalneZa.MessageModule
Imports CalneZa.EvneZa


Namespace MenuNavigation
Module MenuNavigator
    ''' <summary>
    ''' Holds the key last passed to LoadMenuPage. It is assigned whether or not the key matched a
    ''' page, so after an unknown key it holds that unknown value.
    ''' </summary>
    Public CurrentMenuKey As String
    Public PendingCount As Integer
    Public SelectedIndex As Integer
    Public RetryCount As Integer
    Public LastErrorCode As Integer
    Structure MenuState
        Dim FirstValue As String
        Dim SecondValue As String
        Dim IsActive As Boolean
    End Structure
    ''' <summary>
    ''' Set by RefreshMenuVisibility to the MDI form's Name each time the menus are refreshed.
    ''' </summary>
    Private PreviousFormName As String
    ''' <summary>
    ''' Returns True when a page was loaded or the exit or about action ran. Returns False when the
    ''' key is unknown, its feature flag is zero, or memory protection blocks it. The cleanup steps
    ''' before the Select run on every call, including calls that are then refused, so a refused key
    ''' still leaves the delay page set, the ports cleared, DirectAlterDevice False and Ekey hidden.
    ''' </summary>
    Public Function TryOpenMenu(ByVal menuKey As String) As Boolean
        '********************************************
        '* Function that call a new page on MDI     *
        '*										        *
        '* PARAMS:                                  *
        '* page id (ex. Learn Functions Menu)	    *
        '*										        *
        '* Return value : Page found or not		    *
        '********************************************
        SendDebugMessage(5, "Mem 21.1")

        Dim tf As Boolean = False

        '=======================================================
        'Set the delay for the interrupt page
        '=======================================================
        OnOffDelayPage(True)

        SendDebugMessage(5, "Mem 21.2")

        '=======================================================
        'Abort every eventual watchdog command 
        '(that for example block the comm for the 
        ' interruption or that write a "unvalid format" into
        '=======================================================
        ClearComPortsBeforeDisconnectingThem()

        SendDebugMessage(5, "Mem 21.3")

        '=======================================================
        'Remove every object from the pipe line 
        'that could try to write into the communication protocol
        '=======================================================
        DirectAlterDevice = False

        frmMDI.Ekey.Visible = False


        ' Keys must match one of the literals below exactly as written; anything else falls to
        ' Case Else and returns False. Gated keys leave through Exit Function before LoadMenuPage
        ' is reached, so when a flag is zero the current page is neither closed nor replaced.
        Select Case menuKey
            Case "settingsmenu"
                'SettingsMenu
                tf = LoadMenuPage(menuKey)
            Case "exitmenu"
                'ExitMenu
                frmMDI.Close()
                tf = True
            Case "HDRCRPmenu"
                'CRP
                If AlwaysCRP_Com = 0 Then
                    TryOpenMenu = False
                    Exit Function
                End If
                tf = LoadMenuPage(menuKey)
            Case "newkernelfilesflashingmenu"
                'Flashing
                If AlwaysFlash_Com = 0 Then
                    TryOpenMenu = False
                    Exit Function
                End If
                tf = LoadMenuPage(menuKey)
            Case "programmenu"
                'Transfer Code (non usato piu')
                tf = LoadMenuPage(menuKey)
            Case "transmitmainmapmenu"
                'TxMain
                tf = LoadMenuPage(menuKey)
            Case "receivemainmapmenu"
                'AckRxMain
                tf = LoadMenuPage(menuKey)
            Case "transmitsetupmapmenu"
                'TxSetup
                If AlwaysTrasmettiSetup_Com = 0 Then
                    TryOpenMenu = False
                    Exit Function
                End If
                tf = LoadMenuPage(menuKey)
            Case "receivesetupmapmenu"
                'AckRxSetup
                If AlwaysTrasmettiSetup_Com = 0 Then
                    TryOpenMenu = False
                    Exit Function
                End If
                tf = LoadMenuPage(menuKey)
            Case "resetdiagnosticdatamenu"
                'ResetDiagnostica
                If AlwaysResetDiagnosi_Com = 0 Then
                    TryOpenMenu = False
                    Exit Function
                End If
                tf = LoadMenuPage(menuKey)
            Case "outputdiagnosemenu"
                'AckDiagnosi
                If AlwaysAckDiagnosi_Com = 0 Then
                    TryOpenMenu = False
                    Exit Function
                End If
                tf = LoadMenuPage(menuKey)
            Case "resetcountersmenu"
                'ResetContatori
                If AlwaysResetContatori_Com = 0 Then
                    TryOpenMenu = False
                    Exit Function
                End If
                tf = LoadMenuPage(menuKey)
            Case "transmitlearnmapmenu"
                'TxLearn
                If AlwaysLearnFunc_Com = 0 Then
                    TryOpenMenu = False
                    Exit Function
                End If
                tf = LoadMenuPage(menuKey)
            Case "receivelearnmapmenu"
                'AckRxLearn
                If AlwaysLearnFunc_Com = 0 Then
                    TryOpenMenu = False
                    Exit Function
                End If
                tf = LoadMenuPage(menuKey)
            Case "learnfunctionsmenu"
                'MemorizeLearn
                If AlwaysLearnFunc_Com = 0 Then
                    TryOpenMenu = False
                    Exit Function
                End If
                tf = LoadMenuPage(menuKey)
            Case "memoryuploadmenu"
                'DownloadMem
                If AlwaysMemDownload_Com = 0 Then
                    TryOpenMenu = False
                    Exit Function
                End If
                ' Two checks in order: the feature flag first, then GetProtectionStatus. Only a
                ' zero protection status shows the message box and refuses, so this page opens
                ' only when both checks pass.
                If GetProtectionStatus() = 0 Then
                    CalneZa.MessageModule.MessageBoxHelper.ShowMessage(frmMDI, LanguageDataSet, ProtectionMessageKey, PageLanguageCode, MsgBoxStyle.OkOnly, 99, Nothing)
                    TryOpenMenu = False
                    Exit Function
                End If
                tf = LoadMenuPage(menuKey)
            Case "customtoolsmenu"
                'CustomTool
                If AlwaysCustomTool_Com = 0 Then
                    TryOpenMenu = False
                    Exit Function
                End If
                tf = LoadMenuPage(menuKey)
            Case "aboutmenu"
                'About
                Dim ConfirmOldValue As Boolean = AboutConfirm
                AboutConfirm = True
                AboutForm.ShowDialog(frmMDI)
                AboutConfirm = ConfirmOldValue
                ' True here means the dialog was shown, whatever the user did in it.
                tf = True
            Case Else
                tf = False
        End Select

        TryOpenMenu = tf
    End Function

    ''' <summary>
    ''' Replaces the page in frmMDI.MainPanel with the one for menuKey. Returns True, or False for a
    ''' key with no case below (exitmenu and aboutmenu included). It does no flag or protection
    ''' checks, so those apply only when the call goes through TryOpenMenu. The old page is asked to
    ''' close before the key is matched, so even an unknown key closes the current page.
    ''' </summary>
    Public Function LoadMenuPage(ByVal menuKey As String) As Boolean
        SendDebugMessage(5, "Mem Load 1")
        '********************************************
        '* Function that call a new page on MDI     *
        '*										        *
        '* PARAMS:                                  *
        '* page id (ex. Learn Functions Menu)	    *
        '*										        *
        '* Return value : Page found or not		    *
        '********************************************

        Dim tf As Boolean = True

        Dim UnknownPage As Boolean

        ' The wait cursor set here is put back to Default just before the function returns.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        'Cancello vecchia form
        'Destroy old form
        CloseCurrentPanel(UnknownPage)

        SendDebugMessage(5, "Mem Load 2")

        ' Every page case follows the same order. It creates the control and hooks its CloseMe
        ' event to ClearMainPanel, so the page can empty the panel itself. It docks the control to
        ' fill and keeps it hidden while it is added and Load2 runs, so it is not displayed until
        ' Load2 has finished. It then shows and focuses the control.
        Select Case menuKey
            Case "resetdiagnosticdatamenu"
                'ResetDiagnostica
                Dim obj As New frmResetDiagnostica
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                obj.Load2(menuKey)
                obj.Visible = True
                obj.Select()
            Case "outputdiagnosemenu"
                'DiagSelection
                Dim obj As New frmDiagSelection
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                obj.Load2(menuKey)
                obj.Visible = True
                obj.Select()
            Case "newkernelfilesflashingmenu"
                'Flashing
                SetupTx = 0
                Rx = 0
                DataTx = ""
                Dim obj As New frmTrasTable
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                obj.Load2(menuKey)
                obj.Visible = True
                obj.Select()
            Case "programmenu"
                'Transfer Code (non usato piu')
                SendDebugMessage(5, "Mem Load 2 TF 1")
                SetupTx = 1
                Rx = 1
                DataTx = ""
                Dim obj As New frmTrasTable
                SendDebugMessage(5, "Mem Load 2 TF 2")
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                SendDebugMessage(5, "Mem Load 2 TF 3")
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                SendDebugMessage(5, "Mem Load 2 TF 4")
                obj.Load2(menuKey)
                SendDebugMessage(5, "Mem Load 2 TF 5")
                obj.Visible = True
                obj.Select()
                SendDebugMessage(5, "Mem Load 2 TF 6")

            Case "transmitmainmapmenu"
                'TxMain
                SetupTx = 2
                Rx = 1
                DataTx = "MAIN"
                Dim obj As New frmTrasTable
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                obj.Load2(menuKey)
                obj.Visible = True
                obj.Select()
            Case "transmitsetupmapmenu"
                'TxSetup
                SetupTx = 2
                Rx = 3
                DataTx = "SETUP"
                Dim obj As New frmTrasTable
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                obj.Load2(menuKey)
                obj.Visible = True
                obj.Select()
            Case "transmitlearnmapmenu"
                'TxLearn
                SetupTx = 2
                Rx = 2
                DataTx = "LEARN"
                Dim obj As New frmTrasTable
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                obj.Load2(menuKey)
                obj.Visible = True
                obj.Select()
            Case "receivemainmapmenu"
                'AckRxMain
                ValoreTastoreRotondo = 0
                RxReceive = 1
                tppopup = "MAIN"
                Dim obj As New frmReceive
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                obj.Load2(menuKey)
                obj.Visible = True
                obj.Select()
            Case "receivesetupmapmenu"
                'AckRxSetup
                ValoreTastoreRotondo = 0
                RxReceive = 3
                tppopup = "SETUP"
                Dim obj As New frmReceive
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                obj.Load2(menuKey)
                obj.Visible = True
                obj.Select()
            Case "receivelearnmapmenu"
                'AckRxLearn
                ValoreTastoreRotondo = 0
                RxReceive = 2
                tppopup = "LEARN"
                Dim obj As New frmReceive
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                obj.Load2(menuKey)
                obj.Visible = True
                obj.Select()
            Case "settingsmenu"
                'SettingsMenu
                Dim obj As New frmSetCom
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                obj.Load2(menuKey)
                obj.Visible = True
                obj.Select()
            Case "HDRCRPmenu"
                'CRP
                Dim obj As New frmCRPManager
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                obj.Load2(menuKey)
                obj.Visible = True
                obj.Select()
            Case "learnfunctionsmenu"
                'MemorizeLearn
                Dim obj As New frmLearn
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                obj.Load2(menuKey)
                obj.Visible = True
                obj.Select()
            Case "memoryuploadmenu"
                'DownloadMem
                Dim obj As New frmMemoryDownload
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                obj.Load2(menuKey)
                obj.Visible = True
                obj.Select()
            Case "resetcountersmenu"
                'ResetContatori
                Dim obj As New frmCounterReset
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                obj.Load2(menuKey)
                obj.Visible = True
                obj.Select()
            Case "customtoolsmenu"
                'CustomTool
                Dim obj As New frmCustomTools
                AddHandler obj.CloseMe, AddressOf ClearMainPanel
                obj.Dock = DockStyle.Fill
                obj.Visible = False
                frmMDI.MainPanel.Controls.Add(obj)
                obj.Load2(menuKey)
                obj.Visible = True
                obj.Select()
            ' Unknown key: nothing is added to the panel, but the code after the Select still
            ' runs, so the key is still stored as the current page.
            Case Else
                tf = False
        End Select

        '****************************
        ' Set into the registry new page name 
        '****************************

        CurrentMenuKey = menuKey
        ' Stores the key under MemoryInterface/CurrentPage. CloseCurrentPanel writes an empty
        ' string to the same entry when the panel was empty, and this later write then overrides
        ' it with the new key.
        SharedData.Salva_Settaggi(RemoteDeviceInterface, CurrentAlterDevice, ReadWriteRegistryPath, "MemoryInterface", "CurrentPage", menuKey, False, False)
        SaveLastVisualizedPage(menuKey)

        'Alzo form MDI
        frmMDI.Select()

        '************************************************************
        ' Ridisattivo il cursore
        ' Disable cursor
        '************************************************************
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Return tf

    End Function

    ''' <summary>
    ''' Removes and disposes every control in the panel, taking the last one on each pass so the
    ''' remaining indexes never shift. The loop re-reads Count, so it stops once the panel is empty
    ''' and does nothing if it already is. It serves as the CloseMe handler of each page created in
    ''' LoadMenuPage.
    ''' </summary>
    Public Sub ClearMainPanel()
        Do While frmMDI.MainPanel.Controls.Count > 0
            Dim lastControl As System.Windows.Forms.Control = frmMDI.MainPanel.Controls(frmMDI.MainPanel.Controls.Count - 1)
            frmMDI.MainPanel.Controls.Remove(lastControl)
            lastControl.Dispose()
        Loop
    End Sub

    ''' <summary>
    ''' Only the control at index 0 is examined, and it is matched by its Name string rather than
    ''' its type, so a page whose Name differs from these literals counts as unknown. A known page
    ''' gets ChiusuraControllo followed by a 500 ms pause; this sub does not remove the control
    ''' itself. An unknown page sets unknownPage True and returns at once, skipping the pause.
    ''' unknownPage is never set False here, so callers must start it False.
    ''' </summary>
    Public Sub CloseCurrentPanel(ByRef unknownPage As Boolean)

        '********************************************
        '* Sub that clear the old page first        *
        '* of loading a new page						    *
        '*										        *
        '* PARAMS: unknownPage (set when the loaded	*
        '*         page is not a known page)         *
        '********************************************

        Dim Page_Name As String

        If frmMDI.MainPanel.Controls.Count > 0 Then
            Page_Name = frmMDI.MainPanel.Controls.Item(0).Name

            Select Case Page_Name
                Case "frmCounterReset"
                    Dim f As frmCounterReset
                    f = CType(frmMDI.MainPanel.Controls.Item(0), frmCounterReset)
                    f.ChiusuraControllo()
                Case "frmCRPManager"
                    Dim f As frmCRPManager
                    f = DirectCast(frmMDI.MainPanel.Controls.Item(0), frmCRPManager)
                    f.ChiusuraControllo()
                Case "frmDiagSelection"
                    Dim f As frmDiagSelection
                    f = DirectCast(frmMDI.MainPanel.Controls.Item(0), frmDiagSelection)
                    f.ChiusuraControllo()
                Case "frmLearn"
                    Dim f As frmLearn
                    f = DirectCast(frmMDI.MainPanel.Controls.Item(0), frmLearn)
                    f.ChiusuraControllo()
                Case "frmMemoryDownload"
                    Dim f As frmMemoryDownload
                    f = DirectCast(frmMDI.MainPanel.Controls.Item(0), frmMemoryDownload)
                    f.ChiusuraControllo()
                Case "frmReceive"
                    Dim f As frmReceive
                    f = DirectCast(frmMDI.MainPanel.Controls.Item(0), frmReceive)
                    f.ChiusuraControllo()
                Case "frmResetDiagnostica"
                    Dim f As frmResetDiagnostica
                    f = DirectCast(frmMDI.MainPanel.Controls.Item(0), frmResetDiagnostica)
                    f.ChiusuraControllo()
                Case "frmSetCom"
                    Dim f As frmSetCom
                    f = DirectCast(frmMDI.MainPanel.Controls.Item(0), frmSetCom)
                    f.ChiusuraControllo()
                Case "frmTrasTable"
                    Dim f As frmTrasTable
                    f = DirectCast(frmMDI.MainPanel.Controls.Item(0), frmTrasTable)
                    f.ChiusuraControllo()
                Case "frmCustomTools"
                    Dim f As frmCustomTools
                    f = DirectCast(frmMDI.MainPanel.Controls.Item(0), frmCustomTools)
                    f.ChiusuraControllo()
                Case Else
                    unknownPage = True
                    Exit Sub
            End Select

            ' Blocks the calling thread for half a second after the old page's ChiusuraControllo,
            ' before the caller builds the next page.
            System.Threading.Thread.Sleep(500)

        Else
            '****************************
            ' Set into the registry no page name 
            '****************************
            SharedData.Salva_Settaggi(RemoteDeviceInterface, CurrentAlterDevice, ReadWriteRegistryPath, "MemoryInterface", "CurrentPage", "", False, False)
            ' With the panel empty, the stored current page is cleared both in the settings entry
            ' and through SaveLastVisualizedPage.
            SaveLastVisualizedPage("")
        End If


    End Sub

    ''' <summary>
    ''' Runs the same delay-page and port cleanup as TryOpenMenu, relabels all menu items, then sets
    ''' each item's visibility from its flag. Visibility is assigned in both directions, so an item
    ''' whose flag has become nonzero is shown again. aboutmenu2 and trasrecmenu2 are always set
    ''' visible.
    ''' </summary>
    Public Sub RefreshMenuVisibility()
        '************************************
        ' Ridisattivare il crocino di intervento'
        '************************************
        OnOffDelayPage(True)

        '=======================================================
        'Remove every object from the pipe line 
        'that could try to write into the communication protocol
        '=======================================================
        ClearComPortsBeforeDisconnectingThem()

        PreviousFormName = frmMDI.Name

        ' Labels are refreshed before visibility, so hidden items also get the current language
        ' text and are already correct if they are shown later.
        LocalizeMenus()

        frmMDI.aboutmenu2.Visible = True
        frmMDI.learnmenu2.Visible = AlwaysLearnFunc_Com <> 0
        frmMDI.customtoolsmenu2.Visible = AlwaysCustomTool_Com <> 0
        frmMDI.memoryuploadmenu2.Visible = AlwaysMemDownload_Com <> 0
        frmMDI.memoryuploadseparator2.Visible = AlwaysMemDownload_Com <> 0
        frmMDI.trasrecmenu2.Visible = True
        frmMDI.hdrmainmenu2.Visible = AlwaysCRP_Com <> 0
        frmMDI.newkernelfilesflashingmenu2.Visible = AlwaysFlash_Com <> 0
        frmMDI.NKFTSeparator2.Visible = AlwaysFlash_Com <> 0
        frmMDI.resetdiagnosticdatamenu2.Visible = AlwaysResetDiagnosi_Com <> 0
        frmMDI.outputdiagnosemenu2.Visible = AlwaysAckDiagnosi_Com <> 0
        frmMDI.resetcountersmenu2.Visible = AlwaysResetContatori_Com <> 0
        ' The diagnose drop-down is visible when any of its three flags is nonzero. For example,
        ' ResetDiagnosi 0, AckDiagnosi 1 and ResetContatori 0 show diagnosemenu2 and
        ' outputdiagnosemenu2, while resetdiagnosticdatamenu2 and resetcountersmenu2 stay hidden.
        frmMDI.diagnosemenu2.Visible = AlwaysResetDiagnosi_Com <> 0 Or AlwaysAckDiagnosi_Com <> 0 Or AlwaysResetContatori_Com <> 0
        frmMDI.setupmapseparator2.Visible = AlwaysTrasmettiSetup_Com <> 0
        frmMDI.transmitsetupmapmenu2.Visible = AlwaysTrasmettiSetup_Com <> 0
        frmMDI.receivesetupmapmenu2.Visible = AlwaysTrasmettiSetup_Com <> 0
        If InStr("ECT", "TCT") > 0 Then
            frmMDI.transmitmainmapmenu2.Visible = False
            frmMDI.receivemainmapmenu2.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Refreshes the menus and then sets PassaggioIntroVisualizzazione to False.
    ''' </summary>
    Public Sub ResetMenuRefresh()
        RefreshMenuVisibility()
        PassaggioIntroVisualizzazione = False
    End Sub

    Public Sub ChangeLanguage(ByVal languageIndex As Short)
        Dim OldLanguageCode As String

        OldLanguageCode = PageLanguageCode
        LL_Template_Selected = languageIndex
        ' Str puts a leading space before non-negative numbers and Trim removes it, so index 2
        ' gives " 2", then "2", then "L2", and index 10 gives "L10".
        PageLanguageCode = "L" + Trim(Str(LL_Template_Selected))

        ' The new code is stored before the MDI form is reloaded and before RefreshMenuVisibility
        ' runs. LocalizeMenus reads PageLanguageCode, so reversing the order would label the menus
        ' in the old language.
        Carico_lingua_form(LanguageDataSet, PageLanguageCode, frmMDI, frmMDI.Name, False)

        RefreshMenuVisibility()
        CaricoMenuScelta()

    End Sub

    ''' <summary>
    ''' Looks up every menu item's text in the frmMainMenu section, using each item's Tag as the
    ''' lookup key, so each item needs its Tag set. Each helper accepts one specific item type, so
    ''' the helper must match the item's class.
    ''' </summary>
    Public Sub LocalizeMenus()
        LocalizeToolButton("frmMainMenu", frmMDI.settingsmenu)
        LocalizeDropDownButton("frmMainMenu", frmMDI.hdrmainmenu2)
        LocalizeMenuItem("frmMainMenu", frmMDI.HDRCRPmenu2)
        LocalizeDropDownButton("frmMainMenu", frmMDI.trasrecmenu2)
        LocalizeMenuItem("frmMainMenu", frmMDI.programmenu2)
        LocalizeMenuItem("frmMainMenu", frmMDI.transmitmainmapmenu2)
        LocalizeMenuItem("frmMainMenu", frmMDI.receivemainmapmenu2)
        LocalizeMenuItem("frmMainMenu", frmMDI.transmitsetupmapmenu2)
        LocalizeMenuItem("frmMainMenu", frmMDI.receivesetupmapmenu2)
        LocalizeMenuItem("frmMainMenu", frmMDI.newkernelfilesflashingmenu2)
        LocalizeMenuItem("frmMainMenu", frmMDI.memoryuploadmenu2)
        LocalizeDropDownButton("frmMainMenu", frmMDI.learnmenu2)
        LocalizeMenuItem("frmMainMenu", frmMDI.transmitlearnmapmenu2)
        LocalizeMenuItem("frmMainMenu", frmMDI.receivelearnmapmenu2)
        LocalizeMenuItem("frmMainMenu", frmMDI.learnfunctionsmenu2)
        LocalizeDropDownButton("frmMainMenu", frmMDI.diagnosemenu2)
        LocalizeMenuItem("frmMainMenu", frmMDI.resetdiagnosticdatamenu2)
        LocalizeMenuItem("frmMainMenu", frmMDI.outputdiagnosemenu2)
        LocalizeMenuItem("frmMainMenu", frmMDI.resetcountersmenu2)
        LocalizeToolButton("frmMainMenu", frmMDI.customtoolsmenu2)
        LocalizeToolButton("frmMainMenu", frmMDI.aboutmenu2)
    End Sub

    ''' <summary>
    ''' The ToolStrip helpers keep any ampersand in the looked-up text, where ToolStrip treats it as
    ''' a mnemonic marker. The DotNetBar ButtonItem helpers below strip every ampersand instead.
    ''' </summary>
    Public Sub LocalizeDropDownButton(ByVal formName As String, ByVal item As ToolStripDropDownButton)
        item.Text = GetMenuItem(LanguageDataSet, formName, PageLanguageCode, item.Tag, "")
    End Sub

    ''' <summary>
    ''' Example: looked-up text "&amp;Settings" with suffix " (F2)" becomes the tooltip "Settings
    ''' (F2)". Replace removes every ampersand, not just the first.
    ''' </summary>
    Public Sub SetButtonTooltip(ByVal formName As String, ByVal item As DevComponents.DotNetBar.ButtonItem, ByVal suffix As String)
        item.Tooltip = Replace(GetMenuItem(LanguageDataSet, formName, PageLanguageCode, item.Tag, ""), "&", "") & suffix

    End Sub

    ''' <summary>
    ''' Same lookup as SetButtonTooltip, but it sets the visible text, with ampersands removed and
    ''' no suffix.
    ''' </summary>
    Public Sub LocalizeButtonItem(ByVal formName As String, ByVal item As DevComponents.DotNetBar.ButtonItem)
        item.Text = Replace(GetMenuItem(LanguageDataSet, formName, PageLanguageCode, item.Tag, ""), "&", "")
    End Sub

    Public Sub LocalizeMenuItem(ByVal formName As String, ByVal item As ToolStripMenuItem)
        item.Text = GetMenuItem(LanguageDataSet, formName, PageLanguageCode, item.Tag, "")
    End Sub

    Public Sub LocalizeToolButton(ByVal formName As String, ByVal item As ToolStripButton)
        item.Text = GetMenuItem(LanguageDataSet, formName, PageLanguageCode, item.Tag, "")
    End Sub

End Module
End Namespace
