' Handles the receive side of a device panel: the Receive button checks the connection, imports
' the selected device and, for calibration types 1 to 3 (main, learn, setup), checks the matching
' permission flag before receiving in device mode. Changing the device row first saves the address
' history and rebuilds the source tab list, then reloads the descriptors for the checked tab. Both
' reloads read the device file into a DataSet and keep MemoryMap rows whose CalibrationType equals
' DeviceGridHelper.LastByteValue. They share _hasNoChildren with the timer tick, which uses it to
' decide whether the first status item is shown.
Imports CalneZa

Namespace ZenteVex
Partial Public Class frmReceive
    Inherits System.Windows.Forms.UserControl

    Private Sub OnReceiveCommandClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReceiveCommand.Click
        Dim rispmsg As Microsoft.VisualBasic.MsgBoxResult
        ' A Cancel answer from the connection prompt aborts the whole receive before any device or
        ' flag state is touched.
        rispmsg = JalriRia.MainFormController.ConnectToServer(False)
        If rispmsg = MsgBoxResult.Cancel Then Exit Sub

        If DeviceAccess.DeviceHelpers.ImportSelectedDevice(ListaDevice, False) = False Then Exit Sub

        ' Updates are marked as stopped before the calibration-type checks, so this flag is
        ' already set on every path that exits below.
        DongleStartup.CommandFlags.SetUpdatesStopped(True)

        StatusBarUpdates.StatusBarUpdater.UpdateConnectionStatus()


        ' The calibration type picks which permission flag applies: 1 main, 2 learn, 3 setup. Any
        ' other value skips every check and goes straight to the receive step.
        Select Case DeviceGridUtilities.DeviceGridHelper.LastByteValue
            Case 1
                'Il ReceiveCommand deve essere abilitato per permettere la ricezione via Click
                Me.ReceiveCommand.Enabled = Me.ReceiveCommand.Enabled And DongleStartup.CommandFlags.EnableReceiveMainCalib

                If DongleStartup.CommandFlags.EnableReceiveMainCalib = False Then
                    ' When the flag is False but no interface is connected and the device is not
                    ' Ethernet, the handler exits silently; the authorization message is shown
                    ' only when a link exists.
                    If Not (PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or JalriRia.MainFormController.IsEthernetDevice(PriteVia.StartupModule.CurrentDeviceId)) Then Exit Sub

                    Dim CalibrationTypeName() As String

                    ' ShowAuthorizationFailureMessage takes an array of names, so the single
                    ' calibration label is wrapped in a one-element array.
                    ReDim CalibrationTypeName(0)
                    CalibrationTypeName(0) = "Read Main Calibration"
                    DeviceGridUtilities.DeviceGridHelper.ShowAuthorizationFailureMessage(MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, CalibrationTypeName)
                    Exit Sub
                End If
            Case 2
                'Il ReceiveCommand deve essere abilitato per permettere la ricezione via Click
                Me.ReceiveCommand.Enabled = Me.ReceiveCommand.Enabled And DongleStartup.CommandFlags.EnableReceiveLearnCalib

                If DongleStartup.CommandFlags.EnableReceiveLearnCalib = False Then
                    If Not (PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or JalriRia.MainFormController.IsEthernetDevice(PriteVia.StartupModule.CurrentDeviceId)) Then Exit Sub

                    Dim CalibrationTypeName() As String

                    ReDim CalibrationTypeName(0)
                    CalibrationTypeName(0) = "Read Learn Calibration"
                    DeviceGridUtilities.DeviceGridHelper.ShowAuthorizationFailureMessage(MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, CalibrationTypeName)
                    Exit Sub
                End If

            Case 3
                'Il ReceiveCommand deve essere abilitato per permettere la ricezione via Click
                Me.ReceiveCommand.Enabled = Me.ReceiveCommand.Enabled And DongleStartup.CommandFlags.EnableReceiveSetupCalib

                If DongleStartup.CommandFlags.EnableReceiveSetupCalib = False Then
                    If Not (PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or JalriRia.MainFormController.IsEthernetDevice(PriteVia.StartupModule.CurrentDeviceId)) Then Exit Sub

                    Dim CalibrationTypeName() As String

                    ReDim CalibrationTypeName(0)
                    CalibrationTypeName(0) = "Read Setup Calibration"
                    DeviceGridUtilities.DeviceGridHelper.ShowAuthorizationFailureMessage(MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, CalibrationTypeName)
                    Exit Sub
                End If
        End Select

        ' Outside device mode the checks above still run but nothing is received.
        If JalriRia.MainFormController._isDeviceMode Then
            Me.Enabled = False
            AppForms.AppContext.MainFormContainer.frmMDI.MainBarLayout.Enabled = False  '' Disable input from forms
            ' The timer is stopped for the duration of the receive so OnUpdateTick cannot run
            ' mid-transfer, and the control and main bar are disabled so the user cannot start
            ' other actions.
            MyTimer.Enabled = False
            Gestione_frmReceive_ricevi_tabella(False)
            MyTimer.Enabled = True
            AppForms.AppContext.MainFormContainer.frmMDI.MainBarLayout.Enabled = True  '' Re-enable input from forms
            Me.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' ItemCheck fires before the check state changes, so selecting e.Index here makes the clicked
    ''' item current at once.
    ''' </summary>
    Private Sub OnDescriptorsItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles DescriptorsList.ItemCheck
        'Aggiorna L'index prima che termini la deselezione o Selezione
        ' in modo da non dover aspettare il click successivo

        If DescriptorsList.Enabled = False Then Exit Sub
        If DescriptorsList.Items.Count <= 0 Then Exit Sub

        ' Disabling the list is also a reentrancy guard: any ItemCheck raised by
        ' MutuallyExclusiveCheck hits the Enabled test above and returns.
        DescriptorsList.Enabled = False

        DescriptorsList.SelectedIndex = e.Index
        CalneZa.MessageModule.MessageBoxHelper.MutuallyExclusiveCheck(DescriptorsList)

        DescriptorsList.Enabled = True

        ' Tables are redrawn only after the list is re-enabled and the exclusive check has
        ' settled.
        ConnectionServices.ConnectionManager.RedrawTables(DescriptorsList)
    End Sub

    ''' <summary>
    ''' Same guard and exclusive-check pattern as OnDescriptorsItemCheck, applied to the source tab
    ''' list.
    ''' </summary>
    Private Sub OnSourceTabItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListaSourcetab.ItemCheck
        'Aggiorna L'index prima che termini la deselezione o Selezione
        ' in modo da non dover aspettare il click successivo

        If ListaSourcetab.Enabled = False Then Exit Sub
        If ListaSourcetab.Items.Count <= 0 Then Exit Sub

        ListaSourcetab.Enabled = False

        ListaSourcetab.SelectedIndex = e.Index
        CalneZa.MessageModule.MessageBoxHelper.MutuallyExclusiveCheck(ListaSourcetab)

        ListaSourcetab.Enabled = True

        ConnectionServices.ConnectionManager.RedrawTables(ListaSourcetab)
    End Sub

    Private Sub OnUpdateTick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The F5 key is polled on every tick only when CheckDev is False; a non-zero key state
        ' raises FlagSeven for the main menu.
        If Not CheckDev() AndAlso JalriRia.MainFormController.GetAsyncKeyState(Keys.F5) <> 0 Then
            SuperDebugPrint("F5 premuto")
            App.Notifications.MainMenuNotifier.FlagSeven = True
        End If

        ' The interval is adjusted on every tick before the status item is evaluated.
        PriteVia.StartupModule.AdjustTimerInterval(MyTimer)
        If info.Items.Count > 0 Then
            ' All three conditions are evaluated because And does not short-circuit. The first
            ' status item is shown only for a device with no children, ConsistencyCheckEnabled
            ' equal to 1 and StatusFlagOne False; otherwise it is hidden.
            If _hasNoChildren And PriteVia.StartupModule.ConsistencyCheckEnabled = 1 And Not App.Notifications.MainMenuNotifier.StatusFlagOne Then
                Try
                    ' Errors from setting visibility are swallowed so the timer keeps ticking.
                    info.Items(0).Visible = True
                Catch
                End Try
                JalriRia.MainFormController.UpdateDeviceStatusBar(info, PriteVia.StartupModule.CurrentDeviceId)
                Exit Sub
            End If
            Try
                info.Items(0).Visible = False
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Ends the busy state that OnTreeCollapsing starts, restoring the cursor and input once the
    ''' node has collapsed.
    ''' </summary>
    Private Sub OnTreeCollapsed(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsedEventArgs) Handles ListaDevice.NodeCollapsed
        _isBusy = False
        Me.Cursor = Cursors.Default
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Blocks input and shows a wait cursor while the node collapses; OnTreeCollapsed undoes all
    ''' three settings.
    ''' </summary>
    Private Sub OnTreeCollapsing(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsingEventArgs) Handles ListaDevice.NodeCollapsing
        _isBusy = True
        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor
    End Sub

    ''' <summary>
    ''' Settings run first because they rebuild ListaSourcetab, and the descriptor reload then reads
    ''' its checked index. Events raised while the grid is disabled are ignored.
    ''' </summary>
    Private Sub OnDeviceListUpdate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaDevice.SelectionChanged
        If (ListaDevice.Enabled) Then
            Gestione_frmReceive_aggiorna_settaggi()
            Gestione_frmReceive_aggiorna_lista_descrittori()
            ConnectionServices.ConnectionManager.Scroll_Lista_Devices_All_Desired_CurrentCondition(ListaDevice)
            DeviceGridUtilities.DeviceGridHelper.AttachGridAndApply(ListaDevice)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the descriptor list for the current device row and the checked source tab, without
    ''' touching the tab list itself.
    ''' </summary>
    Public Sub Gestione_frmReceive_aggiorna_lista_descrittori()
        Dim RowIndex As Integer = -1
        If ListaDevice.SelectedRows.Count <> 0 Then
            RowIndex = ListaDevice.SelectedRows(0).Index
        End If

        ' The method exits whenever the grid has no displayed row, even if a row is selected;
        ' otherwise it uses the selected row, falling back to the first displayed one.
        If ListaDevice.FirstDisplayedScrollingRowIndex < 0 Then Exit Sub

        If RowIndex = -1 Then
            If ListaDevice.FirstDisplayedScrollingRowIndex < 0 Then Exit Sub
            RowIndex = ListaDevice.FirstDisplayedScrollingRowIndex
        End If


        Dim GenIndex As Integer
        ' The grid row index is not the Devices table index. For example, grid row 2 whose
        ' DeviceIndexColumn holds 5 reads row 5 of Devices.
        GenIndex = CInt(ListaDevice.Rows(RowIndex).Cells("DeviceIndexColumn").Value)

        Dim NChildren As Integer
        NChildren = CInt(PriteVia.StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(GenIndex).Item("ChildrenCount"))
        ' A ChildrenCount of 0 or less marks the device as childless; the timer tick and panel
        ' layout read this flag.
        _hasNoChildren = (NChildren <= 0)

        Dim FILENAME As String = PriteVia.StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, RowIndex)
        Dim dstab As New DataSet
        Dim bError As Boolean
        Dim bMemberFlag As Boolean
        ' The variable in the thirteenth argument position is the one forwarded to
        ' LoadDeviceProperties; here that is bMemberFlag.
        If PriteVia.StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode, dstab, FILENAME, bError, 0, False, False, 0, 0, True, bMemberFlag, False, False) Then
            Dim ErrorStr As String = ""
            DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(dstab, bMemberFlag, FILENAME, ErrorStr)

            ' Str gives non-negative numbers a leading space, so type 2 yields "CalibrationType=
            ' 2", which the DataTable filter accepts.
            Dim ListSelectFilter As String = "CalibrationType=" & Str(DeviceGridUtilities.DeviceGridHelper.LastByteValue)

            Dim MemoryMapRows() As DataRow = dstab.Tables("MemoryMap").Select(ListSelectFilter, "Counter ASC")
            ' The four sets start as zero-length arrays and are filled by RicavaInsiemi from the
            ' filtered rows.
            Dim rowsdownload() As DataRow = New DataRow(-1) {}
            Dim rowsupload() As DataRow = New DataRow(-1) {}
            Dim rowsexportable() As DataRow = New DataRow(-1) {}
            Dim rowseditable() As DataRow = New DataRow(-1) {}
            PriteVia.StartupModule.SharedData.RicavaInsiemi_download_upload_editable_exportable(MemoryMapRows, DeviceGridUtilities.DeviceGridHelper.LastByteValue, rowsdownload, rowsupload, rowseditable, rowsexportable)

            Dim DescMainTabElements As Integer
            ' Each download row counts as one source tab, so an empty download set means there is
            ' no main table and no descriptors are loaded.
            DescMainTabElements = rowsdownload.Length
            Dim MainTablPresente As Boolean
            MainTablPresente = DescMainTabElements > 0
            'CARICA DESCRITTORI ATTIVI se è Tab

            If MainTablPresente Then
                If ListaSourcetab.CheckedItems.Count > 0 Then
                    Dim NSourceTab As Integer
                    NSourceTab = Me.ListaSourcetab.CheckedIndices(0)
                    ' CheckedIndices is zero-based but CARICA_DESCRITTORI takes a one-based tab
                    ' number; checked index 0 loads tab 1. Nothing is loaded when no tab is
                    ' checked.
                    CARICA_DESCRITTORI(dstab, ErrorStr, DeviceGridUtilities.DeviceGridHelper.LastByteValue, NSourceTab + 1)
                    CalneZa.MessageModule.MessageBoxHelper.MutuallyExclusiveCheck(Me.DescriptorsList)
                End If
            End If
        End If
        dstab.Dispose()
    End Sub

    ''' <summary>
    ''' Saves the typed address into the path history, then rebuilds the source tab list and panel
    ''' layout from the current device's file.
    ''' </summary>
    Public Sub Gestione_frmReceive_aggiorna_settaggi()
        Dim Address As String = indirizzo.Text

        ' The address is saved under "Directory". The "DirectoryH" history is loaded,
        ' AddPathToHistory merges the address in, and the joined result is saved back and shown in
        ' the address box.
        PriteVia.StartupModule.SharedData.Salva_Settaggi(PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _addressText, "Directory", Address, False, False)
        Dim Addressh As List(Of String) = ConnectionServices.ConnectionManager.AddPathToHistory(PriteVia.StartupModule.SharedData.Carica_Settaggi(PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _addressText, "DirectoryH", False), Address)

        Dim sDirHUpd As String
        sDirHUpd = ConnectionServices.ConnectionManager.JoinPathHistory(Addressh)
        PriteVia.StartupModule.SharedData.Salva_Settaggi(PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _addressText, "DirectoryH", sDirHUpd, False, False)


        ConnectionServices.ConnectionManager.FillPathHistory(indirizzo, Addressh)

        DeviceProgramming.ProgrammingConstants.ClearSettings(_addressText, "Device")

        CalneZa.MessageModule.MessageBoxHelper.MutuallyExclusiveCheck(Me.DescriptorsList)

        Dim RowIndex As Integer = -1
        If ListaDevice.SelectedRows.Count <> 0 Then
            RowIndex = ListaDevice.SelectedRows(0).Index
        End If

        If ListaDevice.FirstDisplayedScrollingRowIndex < 0 Then Exit Sub

        If RowIndex = -1 Then
            If ListaDevice.FirstDisplayedScrollingRowIndex < 0 Then Exit Sub
            RowIndex = ListaDevice.FirstDisplayedScrollingRowIndex
        End If

        Dim GenIndex As Integer
        GenIndex = CInt(ListaDevice.Rows(RowIndex).Cells("DeviceIndexColumn").Value)

        Dim NChildren As Integer
        NChildren = CInt(PriteVia.StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(GenIndex).Item("ChildrenCount"))
        _hasNoChildren = (NChildren <= 0)

        Dim FILENAME As String = PriteVia.StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, RowIndex)
        Dim dstab As New DataSet
        Dim MemberCount As Boolean
        Dim bError As Boolean

        ' In this reader the variable in the thirteenth argument position is bError, and it is the
        ' one forwarded to LoadDeviceProperties.
        If PriteVia.StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode, dstab, FILENAME, MemberCount, 0, False, False, 0, 0, True, bError, False, False) Then
            Dim ErrorStr As String = ""
            DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(dstab, bError, FILENAME, ErrorStr)

            Dim ListSelectFilter As String = "CalibrationType=" & Str(DeviceGridUtilities.DeviceGridHelper.LastByteValue)

            Dim MemoryMapRows() As DataRow = dstab.Tables("MemoryMap").Select(ListSelectFilter, "Counter ASC")
            Dim rowsdownload() As DataRow = New DataRow(-1) {}
            Dim rowsupload() As DataRow = New DataRow(-1) {}
            Dim rowsexportable() As DataRow = New DataRow(-1) {}
            Dim rowseditable() As DataRow = New DataRow(-1) {}
            PriteVia.StartupModule.SharedData.RicavaInsiemi_download_upload_editable_exportable(MemoryMapRows, DeviceGridUtilities.DeviceGridHelper.LastByteValue, rowsdownload, rowsupload, rowseditable, rowsexportable)


            'AGGIORNA LISTA SOURCE TAB SE TAB
            Dim DescMainTabElements As Integer
            Dim NTabs As Integer
            NTabs = rowsdownload.Length
            DescMainTabElements = NTabs
            Dim MainTabPresent As Boolean
            MainTabPresent = (DescMainTabElements > 0)
            'CARICA DESCRITTORI ATTIVI se è Tab

            If MainTabPresent Then
                Dim SelectedTab As Integer
                ' The checked tab is remembered before the list is cleared so it can be rechecked
                ' afterwards.
                SelectedTab = CalneZa.MessageModule.MessageBoxHelper.TabSelectedIndex(Me.ListaSourcetab)
                Me.ListaSourcetab.Items.Clear()
                ' _entries holds the labels in parallel with ListaSourcetab, so both are cleared
                ' and filled together and index i in one matches index i in the other.
                Me._entries.Clear()
                Dim sNumber As String
                Dim sLabel As String
                If NTabs = 1 Then
                    sLabel = ""
                    Try
                        ' The label column depends on the language, for example "DescL2" for
                        ' language 2. A missing column is logged and leaves the label empty, but
                        ' the tab is still added.
                        sLabel = StringaNonNull(rowsdownload(0).Item("DescL" + Trim(Str(PriteVia.StartupModule.DefaultLanguageId))))
                    Catch Excm As Exception
                        SuperDebugPrint(Excm.Message)
                    End Try
                    ' Items read "#1", "#2" and so on; Trim removes the leading space that Str
                    ' adds.
                    sNumber = "#" + Str(1).Trim
                    Me.ListaSourcetab.Items.Add(sNumber)
                    Me._entries.Add(sLabel)
                Else
                    ' The loop gives the same result as the single-tab branch when NTabs is 1,
                    ' numbering tabs from 1 while reading rows from index 0.
                    For i As Integer = 1 To NTabs
                        sLabel = ""
                        Try
                            sLabel = StringaNonNull(rowsdownload(i - 1).Item("DescL" + Trim(Str(PriteVia.StartupModule.DefaultLanguageId))))
                        Catch Excm As Exception
                            SuperDebugPrint(Excm.Message)
                        End Try
                        sNumber = "#" + Str(i).Trim
                        Me.ListaSourcetab.Items.Add(sNumber)
                        Me._entries.Add(sLabel)
                    Next
                End If

                ' The source tab panel is shown only when there is more than one tab to choose
                ' from.
                Me.ListeSplitContainer.Panel2Collapsed = (Me.ListaSourcetab.Items.Count <= 1)
                If SelectedTab >= 0 Then
                    ' The previous choice is restored only if it still exists. If tab index 3 was
                    ' checked and the new device has 2 tabs, no tab is checked.
                    If Me.ListaSourcetab.Items.Count > SelectedTab Then
                        Me.ListaSourcetab.SetItemChecked(SelectedTab, True)
                    End If
                End If

                SelectedTab = CalneZa.MessageModule.MessageBoxHelper.TabSelectedIndex(Me.ListaSourcetab)
                ReceiveCommand.Visible = True
                ReceiveCommand.Enabled = True
            Else
                ListeSplitContainer.Panel2Collapsed = True
                ReceiveCommand.Visible = True
                ReceiveCommand.Enabled = True
            End If

            ' The second panel is shown only for a childless device that also has a main table;
            ' any other combination collapses it.
            MainSplitContainer.Panel2Collapsed = Not (_hasNoChildren) Or Not (MainTabPresent)
        Else
            ' When the device file cannot be read, the panel is collapsed and the tab list and
            ' Receive button are left as they were.
            MainSplitContainer.Panel2Collapsed = True
        End If
        dstab.Dispose()
    End Sub


End Class
End Namespace
