' Lets the user choose a device from a tree grid and reset its diagnostic data by writing to
' device memory and reading it back through the communication object of the first server node.
' Load2 fills the grid, hides leaf devices whose DiagReset flag is off, and restores the previous
' selection. SelectionChanged loads the chosen leaf device's properties and sets isLast, which the
' timer reads to drive the status strip. CMD1_Click connects and imports the device, then
' ResetDiag_Main reads its configuration and dispatches on the TabDiagReset Mode value to
' ResetDiag_012, ResetDiag_X or ResetDiag_Euro96. ChiusuraControllo must run on close: it stops
' the timers, stores the selected device under the caller key and raises CloseMe.
Namespace ZenteVex
Public Class frmResetDiagnostica
    ''' <summary>
    ''' Raised as the last step of ChiusuraControllo, after the selection has been stored, so the
    ''' host learns the form is done.
    ''' </summary>
    Public Event CloseMe()

    ''' <summary>
    ''' Caller key derived from id_menu in Load2. Paired with "Device", it restores the selected row
    ''' on load and is cleared and rewritten on close.
    ''' </summary>
    Dim OldComando2_tag As String

    ''' <summary>
    ''' True only while the selected row is a leaf (ChildrenCount &lt;= 0). SelectionChanged resets
    ''' it to False at every change, and tmrRT_Tick uses it to decide whether the first status item
    ''' is shown.
    ''' </summary>
    Dim isLast As Boolean

    ''' <summary>
    ''' Must run before the form is used: it builds the grid, decides row visibility, restores the
    ''' selection and only then starts MyTimer, so ticks never see a half-filled grid.
    ''' </summary>
    Public Sub Load2(ByVal id_menu As String)

        OldComando2_tag = DorroLio.EFIDbModule.Trasforma_CallerName(id_menu)

        CalneZa.EvneZa.Carico_lingua_form(MessageTexts.DialogTexts.AppMenuFile, PriteVia.StartupModule.LanguageCode, Me, Me.Name, False)

        AppForms.AppContext.MainFormContainer.frmMDI.Title.Text = DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("frmMainMenu", id_menu, Nothing)

        ' The grid stays disabled while rows are built, hidden and reselected, and is enabled
        ' again only after all of that is settled.
        ListaDevice.Enabled = False 'QUESTO PROVOCA UN EVENTO

        ' Builds the device tree from the shared device list. The extra "DiagReset" name and False
        ' value go in as parallel arrays, and the loop below reads the DiagReset field of the
        ' Devices table for each row.
        PriteVia.StartupModule.SharedData.CaricaListDeviceInExpandableDataGridView(AppForms.AppContext.MainFormContainer.frmMDI, PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode, App.Notifications.MainMenuNotifier.ProgrammerMessageManagerName(), ListaDevice, 0, DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_NAME", Nothing), DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_ACTIVE", Nothing), DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing), New String() {"DiagReset"}, New Object() {False}, False, Nothing)
        ' Enabled by default; it is turned off further down only when the grid ends up with no
        ' counted rows.
        CMD1.Enabled = True

        Dim DeviceIndex As Integer
        Dim i As Integer, i1 As Integer, i0 As Integer
        ' i1 is the last row index. With an empty grid it is -1, so the loop body never runs.
        i1 = ListaDevice.Rows.Count - 1
        For i = 0 To i1
            ' DeviceIndexColumn maps a grid row to its row in the shared Devices table, which
            ' holds ChildrenCount and DiagReset.
            DeviceIndex = CInt(ListaDevice.Rows(i).Cells("DeviceIndexColumn").Value)
            i0 = CInt(PriteVia.StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(DeviceIndex).Item("ChildrenCount"))
            ' The two tests together mean ChildrenCount <= 0, a leaf device. A leaf shows only if
            ' its DiagReset is True. A parent stays visible whatever its flag: ChildrenCount 3
            ' gives True, while a leaf with DiagReset False is hidden.
            If i0 = 0 Or i0 < 0 Then
                ListaDevice.Rows(i).Visible = CType(PriteVia.StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(DeviceIndex).Item("DiagReset"), Boolean)
            Else
                ListaDevice.Rows(i).Visible = True
            End If
        Next
        ' Runs only after every row's visibility is set, since it works on the rows left
        ' invisible.
        PriteVia.StartupModule.SharedData.EliminaNodiRigheInvisibili(ListaDevice)
        ' With nothing left to list, message 99 is shown and CMD1 is disabled. CMD1_Click reads
        ' SelectedRows(0) without checking, so it must not be reachable on an empty grid.
        If Global.ApplicationContext.ConfigLocations.CountRows(ListaDevice) = 0 Then
            CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 99, Nothing)
            CMD1.Enabled = False
        End If

        ' Reselects the row stored earlier for this caller key. It runs while the grid is still
        ' disabled.
        DeviceProgramming.ProgrammingConstants.SelectDeviceRow(ListaDevice, OldComando2_tag, "Device")

        ' Adjusts the grid's vertical scroll bar after rows were hidden and the selection moved.
        CalneZa.FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)
        ListaDevice.Enabled = True 'QUESTO PROVOCA UN EVENTO

        Gestione_frmResetDiagnostica_aggiorna_settaggi()
        ' Starting the timer is the last step, so tmrRT_Tick sees the finished grid and the isLast
        ' value set by the restored selection.
        MyTimer.Enabled = True

    End Sub


    Private Sub Misc_CheckedListBox1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs)
        Gestione_frmResetDiagnostica_aggiorna_settaggi()
    End Sub


    ''' <summary>
    ''' Teardown that must run on close. The file watcher and MyTimer are stopped first so no tick
    ''' or file event reaches the form while its state is stored.
    ''' </summary>
    Public Sub ChiusuraControllo()
        ' Free the resources
        AppForms.AppContext.MainFormContainer.frmMDI.MyFileSystemWatcher().EnableRaisingEvents = False
        MyTimer.Enabled = False

        ' Clears the stored settings for the caller key. A new entry is written below only when a
        ' row is selected.
        DeviceProgramming.ProgrammingConstants.ClearSettings(OldComando2_tag, "Device")

        Dim DeviceIndex As Integer
        Dim i As Integer
        Dim MyDevice_Path As String
        ' Nothing is stored when no row is selected or when the grid has no counted rows. The main
        ' timer is still re-enabled and CloseMe still raised.
        If ListaDevice.SelectedRows.Count > 0 Then
            i = ListaDevice.SelectedRows(0).Index
            DeviceIndex = CInt(ListaDevice.Rows(i).Cells("DeviceIndexColumn").Value)

            ' The path may carry a multi-device suffix. The same helper gives the path used by
            ' CMD1_Click and SelectionChanged.
            MyDevice_Path = PriteVia.StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, i)

            If Global.ApplicationContext.ConfigLocations.CountRows(ListaDevice) > 0 Then

                ' Records the selected device's path and unique id under the same caller key and
                ' "Device" pair that Load2 uses to reselect a row.
                Global.ApplicationContext.ConfigLocations.ResetCallbackMenuBack(OldComando2_tag, "Device", MyDevice_Path, PriteVia.StartupModule.SharedData.GetIdUnicoDaRiga(DeviceIndex))

            End If
        End If

        ' Turns the main form's MainTime timer back on if it is off, without touching it when it
        ' already runs.
        If AppForms.AppContext.MainFormContainer.frmMDI.MainTime.Enabled = False Then
            AppForms.AppContext.MainFormContainer.frmMDI.MainTime.Enabled = True
        End If

        RaiseEvent CloseMe()
    End Sub

    ''' <summary>
    ''' Reads the device configuration, then picks a reset procedure from the Mode field of the
    ''' first TabDiagReset row. Nothing runs when the read fails or the table is missing or empty.
    ''' Each chosen procedure asks for confirmation and reads the configuration again itself.
    ''' </summary>
    Function ResetDiag_Main(ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String) As Boolean
        Dim MyPresaInCarico As Boolean
        Dim MyReadFromDevice As Boolean
        Dim res As Boolean
        Dim ds As DataSet
        Dim Modo As String = ""

        res = False
        ds = New DataSet

        ' Loads the device XML into ds and reports through MyReadFromDevice whether the data came
        ' from the device. LoadDeviceProperties then receives that flag.
        If PriteVia.StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode, ds, DeviceFileFullPathWithMultiDeviceIDIFRequired, MyPresaInCarico, 0, False, False, 0, 0, True, MyReadFromDevice, False, False) Then
            DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(ds, MyReadFromDevice, DeviceFileFullPathWithMultiDeviceIDIFRequired, "")

            If ds.Tables.Contains("TabDiagReset") Then
                Dim mytab As DataTable = ds.Tables("TabDiagReset")
                If mytab.Rows.Count > 0 Then
                    If mytab.Columns.Contains("Mode") Then
                        ' Without a Mode column, Modo stays "". Example: Mode "012" goes to
                        ' ResetDiag_012 and "X" to ResetDiag_X, while "", "96" or any other text
                        ' goes to ResetDiag_Euro96.
                        Modo = CType(mytab.Rows(0)("Mode"), String)
                    End If
                    Select Case Modo
                        Case "012"
                            ResetDiag_012(DeviceFileFullPathWithMultiDeviceIDIFRequired)
                        Case "X"
                            ResetDiag_X(DeviceFileFullPathWithMultiDeviceIDIFRequired)
                        Case Else
                            ResetDiag_Euro96(DeviceFileFullPathWithMultiDeviceIDIFRequired)
                    End Select
                End If
            End If

        End If

        ' Disposed here because each reset procedure builds and disposes its own DataSet.
        ds.Dispose()

        Return res
    End Function


    ''' <summary>
    ''' Acts only on a leaf device. It then needs the server connection not to be cancelled and the
    ''' selected device to import successfully before the reset runs.
    ''' </summary>
    Private Sub CMD1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD1.Click
        Dim i As Integer
        Dim DeviceIndex As Integer
        ' Assumes a selected row exists. Load2 disables CMD1 when the grid has no counted rows.
        i = ListaDevice.SelectedRows(0).Index
        DeviceIndex = CInt(ListaDevice.Rows(i).Cells("DeviceIndexColumn").Value)

        ' Parent rows (ChildrenCount > 0) have nothing to reset, so the click does nothing.
        If CInt(PriteVia.StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(DeviceIndex).Item("ChildrenCount")) <= 0 Then
            ' ConnectToServer may return another result than Cancel. Only Cancel stops the reset.
            If JalriRia.MainFormController.ConnectToServer(False) <> MsgBoxResult.Cancel Then
                If DeviceAccess.DeviceHelpers.ImportSelectedDevice(ListaDevice, False) Then

                    Dim MyDevice_Path As String
                    MyDevice_Path = PriteVia.StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, i)

                    ' The reset runs synchronously on the UI thread. The form is disabled and the
                    ' busy indicator runs on MyTimer until it returns.
                    Me.Enabled = False
                    DeviceUiServices.BusyIndicator.Start(MyTimer)
                    ResetDiag_Main(MyDevice_Path)
                    DeviceUiServices.BusyIndicator.Stop(MyTimer)
                    Me.Enabled = True

                End If

            End If
        End If

    End Sub


    Public Sub Gestione_frmResetDiagnostica_aggiorna_settaggi()
    End Sub


    ''' <summary>
    ''' Checks the F5 key on each tick outside CheckDev mode, retunes the timer interval, and shows
    ''' or hides the first status item.
    ''' </summary>
    Private Sub tmrRT_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyTimer.Tick
        If Not CalneZa.CommonModuleAC.CheckDev Then
            ' GetAsyncKeyState returns nonzero when the key is down or was pressed since the last
            ' call. Such a press sets FlagSeven.
            If JalriRia.MainFormController.GetAsyncKeyState(Keys.F5) <> 0 Then
                CalneZa.CommonModuleAC.SuperDebugPrint("F5 premuto")
                App.Notifications.MainMenuNotifier.FlagSeven = True
            End If
        End If

        ' AdjustTimerInterval may change MyTimer's interval on every tick.
        PriteVia.StartupModule.AdjustTimerInterval(MyTimer)
        ' The first Info item is shown and the status bar refreshed only when a leaf is selected,
        ' ConsistencyCheckEnabled equals 1 and StatusFlagOne is False. In any other case it is
        ' hidden. The empty Catch blocks ignore errors from setting its visibility.
        If Info.Items.Count > 0 Then
            If isLast And (PriteVia.StartupModule.ConsistencyCheckEnabled = 1) And (App.Notifications.MainMenuNotifier.StatusFlagOne = False) Then
                Try
                    Info.Items.Item(0).Visible = True
                Catch

                End Try
                JalriRia.MainFormController.UpdateDeviceStatusBar(Info, PriteVia.StartupModule.CurrentDeviceId)
            Else
                Try
                    Info.Items.Item(0).Visible = False
                Catch

                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Ends the wait state that NodeCollapsing began: the flag is cleared, the default cursor
    ''' restored and the form re-enabled.
    ''' </summary>
    Private Sub ListaDevice_NodeCollapsed(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsedEventArgs) Handles ListaDevice.NodeCollapsed
        VaJinCaricamento = False
        Cursor = Cursors.Default
        Enabled = True
    End Sub

    ''' <summary>
    ''' True only between NodeCollapsing and NodeCollapsed.
    ''' </summary>
    Dim VaJinCaricamento As Boolean

    ''' <summary>
    ''' Blocks input and shows a wait cursor while a node collapses. NodeCollapsed undoes all three
    ''' steps.
    ''' </summary>
    Private Sub ListaDevice_NodeCollapsing(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsingEventArgs) Handles ListaDevice.NodeCollapsing
        VaJinCaricamento = True
        Enabled = False
        Cursor = Cursors.WaitCursor
    End Sub

    ''' <summary>
    ''' Keeps isLast current and, for a leaf device, loads its properties so later steps work on
    ''' that device. A parent row sets isLast to False and returns before anything is loaded or
    ''' scrolled.
    ''' </summary>
    Private Sub ListaDevice_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaDevice.SelectionChanged

        Dim DeviceIndex As Integer
        Dim ChildrenCount As Integer
        Dim i As Integer


        isLast = False

        If ListaDevice.SelectedRows.Count = 0 Then
            Exit Sub
        Else
            If Global.ApplicationContext.ConfigLocations.CountRows(ListaDevice) > 0 Then
                ' The existing note states the index is never negative because a selected row
                ' exists at this point.
                i = ListaDevice.SelectedRows(0).Index 'sempre positivo

                DeviceIndex = CInt(ListaDevice.Rows(i).Cells("DeviceIndexColumn").Value)
                ChildrenCount = CInt(PriteVia.StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(DeviceIndex).Item("ChildrenCount"))
                ' Example: ChildrenCount 0 gives isLast True and the device is loaded.
                ' ChildrenCount 2 gives False, and the handler returns before AttachGridAndApply.
                isLast = (ChildrenCount <= 0)
                If ChildrenCount > 0 Then
                    Exit Sub
                End If

                Dim temp_DeviceName As String
                temp_DeviceName = PriteVia.StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, i) 'gestisci i105/1

                ' The file exists check uses the path with the multi-device suffix removed, while
                ' the read below uses the full name with the suffix. A missing file skips loading
                ' but still scrolls the grid.
                If System.IO.File.Exists(PriteVia.StartupModule.SharedData.CleanMultiDeviceSuffix(temp_DeviceName)) Then
                    Dim ds As New DataSet
                    Dim DevicePresaInCarico As Boolean
                    Dim MyReadFromDevice As Boolean
                    ' The DataSet is only a carrier. LoadDeviceProperties takes what it needs, and
                    ' ds is disposed whether or not the read succeeded.
                    If PriteVia.StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode, ds, temp_DeviceName, DevicePresaInCarico, 0, False, False, 0, 0, True, MyReadFromDevice, False, False) Then
                        DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(ds, MyReadFromDevice, temp_DeviceName, "")
                    End If
                    ds.Dispose()
                End If

                ConnectionServices.ConnectionManager.Scroll_Lista_Devices_All_Desired_CurrentCondition(ListaDevice)
            End If
            ' Reached for a leaf row, and also when the selection exists but CountRows is 0.
            DeviceGridUtilities.DeviceGridHelper.AttachGridAndApply(ListaDevice)
        End If
    End Sub


    ''' <summary>
    ''' For each of ItemCount items it writes zeros to the item's 48-unit block, waits, and reads
    ''' the block back. An item that reads back any nonzero byte is written again. Items that keep
    ''' failing are listed to the user in message 97.
    ''' </summary>
    Public Sub ResetDiag_Euro96(ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String)
        Dim MyPresaInCarico As Boolean
        Dim count As Integer
        Dim k As Integer
        Dim ItemSize As Integer
        Dim MyReadFromDevice As Boolean
        Dim AddressResult As Integer
        Dim OutErr As Boolean
        Dim DeviceName As String = ""
        Dim startAddress As New CalneZa.AddressS()
        Dim SliceIdx As Integer()
        Dim j As Integer
        Dim MyData As UInt64
        Dim MyMsgBoxTitle As String = ""
        Dim addr_vers As New CalneZa.AddressS()
        Dim VersionStatusB(-1) As Byte
        Dim BarForm1 As CalneZa.BarForm = Nothing

        ' Any runtime error from here on shows the error text and resumes at ExitSub, so the
        ' progress form is still closed.
        On Error GoTo err_

        ' Any answer but Yes to confirmation message 96 leaves without touching the device.
        If CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.YesNo, 96, Nothing) <> MsgBoxResult.Yes Then
            Exit Sub
        End If

        Dim add_numero_non_ancora_raggiunto As Boolean
        Dim ds As New DataSet
        Dim mytransc As DorroLio.EvmeLor = PriteVia.StartupModule.SharedData
        Dim myform As FormHost.MainForm = AppForms.AppContext.MainFormContainer.frmMDI
        Dim MydevComAut As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = PriteVia.StartupModule.RemoteDeviceManager

        If mytransc.MyReadXML_device_MACRO(myform, MydevComAut, PriteVia.StartupModule.DeviceAlterMode, ds, DeviceFileFullPathWithMultiDeviceIDIFRequired, MyPresaInCarico, 0, False, False, 0, 0, True, MyReadFromDevice, False, False) Then
            DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(ds, MyReadFromDevice, DeviceFileFullPathWithMultiDeviceIDIFRequired, DeviceName)
            Dim CpVersion = PriteVia.StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceName).CpVersion

            ' Without the static table start address the device cannot be reached. A communication
            ' problem message is shown and nothing is written.
            If Not PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(JalriRia.MainFormController._isDeviceMode, DeviceName, False, True).IsOK Then
                PriteVia.StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(DeviceName, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.DefaultLanguageId, "", False)
                Call ds.Dispose()
                Exit Sub
            End If

            Dim diagResetTable As DataTable = ds.Tables("TabDiagReset")
            If diagResetTable.Rows.Count = 0 Then
                Call ds.Dispose()
                Exit Sub
            End If

            ' XA_Address in the first TabDiagReset row is turned into an absolute address. It is
            ' the base of item 0.
            startAddress = PriteVia.StartupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssoluto(JalriRia.MainFormController._isDeviceMode, DeviceName, "", "", diagResetTable.Rows(0), "XA_Address", AddressResult)
            ' Val reads the leading number and CShort narrows it. Example: "12" gives 12 items.
            ' Non-numeric text gives 0, and the check below then exits. A value above the Short
            ' range raises an error, which goes to err_.
            ItemSize = CShort(Val(diagResetTable.Rows(0)("ItemCount")))
            If (Not startAddress.IsOK) Or (ItemSize <= 0) Then
                'Exit, campi obbligatori non presenti
                Call ds.Dispose()
                Exit Sub
            End If
        End If
        ' If the device configuration could not be read, ItemSize stays 0. The loop below then
        ' queries nothing and only the empty progress form is shown.
        Call ds.Dispose()
        ' The bar runs from 0 to ItemSize - 1, one step per item, and starts at count 0.
        BarForm1 = New CalneZa.BarForm("")
        BarForm1.Show()
        BarForm1.SetMax(ItemSize - 1, False)
        Call BarForm1.UpdateNumber(count, -1)
        BarForm1.Refresh()

        ' DoEvents lets the new progress form paint before the blocking loop starts.
        Application.DoEvents()
        add_numero_non_ancora_raggiunto = False
        ' SliceIdx(0) is a placeholder. Failed items are stored from index 1 on, so the summary
        ' below starts at 1 and runs only when UBound is above 0.
        ReDim SliceIdx(0)
        For count = 0 To ItemSize
            ' Retry rule: if the item before failed its check, count is stepped back so that item
            ' is queried again. After four such repeats (five failed queries in all), k reaches 5,
            ' the loop moves on and records the failing item, count - 1, in SliceIdx. The pass
            ' after the last item only retries or records it, then ends the loop.
            If add_numero_non_ancora_raggiunto Then
                ' k counts consecutive retries of one item. Since count -= 1 is undone by the
                ' For's own step, the same item is sent again.
                k += 1
                If k < 5 Then
                    count -= 1
                Else
                    k = 0
                    ReDim Preserve SliceIdx(UBound(SliceIdx) + 1)
                    SliceIdx(UBound(SliceIdx)) = count - 1
                End If
            Else
                k = 0
                'Verifica che numero sia arrivato da tutte le schede possibili
            End If
            If count = ItemSize Then Exit For
            'Chiede versioni
            MyData = startAddress.ReadOnlyAddressValue + 48 * count
            Call PriteVia.StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(DeviceName, MyData, 0, 1, PriteVia.StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceName).LSBMSB)
            For j = 0 To 15 'bisogna chiedere anche le ultime 8
                MyData = startAddress.ReadOnlyAddressValue + 48 * count + 8 + 2 * j
                Call PriteVia.StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(DeviceName, MyData, 0, 2, PriteVia.StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceName).LSBMSB)
            Next
            ' Gives the device 300 ms to apply the writes before they are read back.
            CalneZa.TimeModule.msPause(300)

            add_numero_non_ancora_raggiunto = False
            MyData = startAddress.ReadOnlyAddressValue + 48 * count
            ' The status byte at the item base must read back as one byte equal to 0, taken from
            ' VersionStatusB(1). A failed read or a nonzero value marks the item for a retry.
            If PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(JalriRia.MainFormController._isDeviceMode, DeviceName, MyData, 1, VersionStatusB, OutErr) <> 1 Or VersionStatusB(1) <> 0 Then
                add_numero_non_ancora_raggiunto = True
            End If

            'gestire il caso in cui le prime 8 versioni non sono coerenti: oltre all'ottava deve controllare che anche le seguenti siamo a 0
            For j = 0 To 7
                ' Reads the same 32 units that were zeroed, as eight 4-unit reads. Example: base
                ' 1096 reads 1104, 1108 … 1132. Reading stops at the first short read, or when the
                ' item has already failed.
                MyData = startAddress.ReadOnlyAddressValue + 48 * count + 8 + 4 * j
                If PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(JalriRia.MainFormController._isDeviceMode, DeviceName, MyData, 4, VersionStatusB, OutErr) <> 4 Or add_numero_non_ancora_raggiunto Then
                    Exit For
                End If
                ' All four bytes of each read, VersionStatusB(1) to (4), must be 0. Any nonzero
                ' byte marks the item failed.
                If VersionStatusB(1) <> 0 Or VersionStatusB(2) <> 0 Then
                    add_numero_non_ancora_raggiunto = True
                End If
                If VersionStatusB(3) <> 0 Or VersionStatusB(4) <> 0 Then
                    add_numero_non_ancora_raggiunto = True
                End If
            Next
            ' Advances the bar after each query, including one that will be retried.
            BarForm1.UpdateNumber(count, -1)
        Next
        If UBound(SliceIdx) > 0 Then
            For count = 1 To UBound(SliceIdx)
                ' Str puts a leading space before positive numbers. Example: SliceIdx {0, 3, 7}
                ' builds " 3, 7", which is passed to message 97.
                MyMsgBoxTitle &= Str(SliceIdx(count))
                If count < UBound(SliceIdx) Then MyMsgBoxTitle &= ","
            Next
            CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 97, New String() {MyMsgBoxTitle})
        End If

' Shared exit for normal completion and for errors, so the progress form is closed and disposed in
' both cases.
ExitSub:
        If BarForm1 IsNot Nothing Then
            BarForm1.Close()
            BarForm1.Dispose()
        End If
        Exit Sub

err_:
        ' Shows the runtime error text, then Resume ExitSub clears the error and runs the cleanup.
        CalneZa.MessageModule.MessageBoxHelper.MsgBoxFrm(AppForms.AppContext.MainFormContainer.frmMDI, "Error: '" & Err.Description & "' while resetting diagnostic data", MsgBoxStyle.OkOnly, "!")
        Resume ExitSub

    End Sub

    ''' <summary>
    ''' A one-shot handshake: after confirmation it writes 1 as a single unit to the XA_Address
    ''' location. It then polls that address for up to 2000 ms until it reads back 2, and shows
    ''' message 101 on a match or 102 on timeout.
    ''' </summary>
    Public Sub ResetDiag_012(ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String)
        Dim MyPresaInCarico As Boolean
        Dim AddressResult As Integer
        Dim MyReadFromDevice As Boolean
        Dim OutErr0 As Boolean
        Dim DeviceName As String = ""
        Dim AddressResp As New CalneZa.AddressS()
        Dim AddressRequest As New CalneZa.AddressS()
        Dim addr_vers As New CalneZa.AddressS()
        Dim OutErr As Boolean
        Dim MyData(-1) As Byte

        ' A runtime error anywhere shows the error text and ends through ExitSub.
        On Error GoTo err_

        If CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.YesNo, 96, Nothing) = MsgBoxResult.Yes Then
            Dim ds As New DataSet
            Dim mytransc As DorroLio.EvmeLor = PriteVia.StartupModule.SharedData
            Dim myform As FormHost.MainForm = AppForms.AppContext.MainFormContainer.frmMDI
            Dim MydevComAut As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = PriteVia.StartupModule.RemoteDeviceManager
            If mytransc.MyReadXML_device_MACRO(myform, MydevComAut, PriteVia.StartupModule.DeviceAlterMode, ds, DeviceFileFullPathWithMultiDeviceIDIFRequired, MyPresaInCarico, 0, False, False, 0, 0, True, MyReadFromDevice, False, False) Then
                DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(ds, MyReadFromDevice, DeviceFileFullPathWithMultiDeviceIDIFRequired, DeviceName)
                Dim CpVersion = PriteVia.StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceName).CpVersion
                If Not PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(JalriRia.MainFormController._isDeviceMode, DeviceName, False, True).IsOK Then
                    PriteVia.StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(DeviceName, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.DefaultLanguageId, "", False)
                    ds.Dispose()
                    Exit Sub
                End If

                Dim diagResetTable As DataTable = ds.Tables("TabDiagReset")
                If diagResetTable.Rows.Count = 0 Then
                    ds.Dispose()
                    Exit Sub
                End If

                ' XA_Address is both the request and the response location in this mode. An
                ' unresolved address ends the procedure silently.
                AddressRequest = PriteVia.StartupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssoluto(JalriRia.MainFormController._isDeviceMode, DeviceName, "", "", diagResetTable.Rows(0), "XA_Address", AddressResult)
                If Not AddressRequest.IsOK Then
                    ds.Dispose()
                    Exit Sub
                End If
            End If
            ds.Dispose()

            Call PriteVia.StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(DeviceName, AddressRequest.ReadOnlyAddressValue, 1, 1, PriteVia.StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceName).LSBMSB)

            ' Despite its name, OutErr ends up True only when the expected reply 2 was read, so
            ' True selects the success message 101.
            OutErr = False
            Dim sw = New Stopwatch()
            sw.Start()
            ' Busy polls with no pause between reads. The test sits at the bottom of the loop, so
            ' at least one read happens.
            Do
                If PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(JalriRia.MainFormController._isDeviceMode, DeviceName, AddressRequest.ReadOnlyAddressValue, 1, MyData, OutErr0) = 1 And MyData(1) = 2 Then
                    OutErr = True
                    Exit Do
                End If
            Loop Until sw.ElapsedMilliseconds >= 2000
            If OutErr Then
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 101, Nothing)
            Else
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 102, Nothing)
            End If
        End If
ExitSub:
        Exit Sub

err_:
        CalneZa.MessageModule.MessageBoxHelper.MsgBoxFrm(AppForms.AppContext.MainFormContainer.frmMDI, "Error: '" & Err.Description & "' while resetting diagnostic data", MsgBoxStyle.OkOnly, "!")
        Resume ExitSub


    End Sub

    ''' <summary>
    ''' A configurable handshake: TabDiagReset gives the request address, value and size, the
    ''' response address, value and size, and a timeout. Each field is checked with its own error
    ''' box before ReqValue is written. The response address is then polled until it holds RespValue
    ''' or TimeOut_ms passes.
    ''' </summary>
    Public Sub ResetDiag_X(ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String)
        Dim MyPresaInCarico As Boolean
        Dim DeviceName As String = ""
        Dim AddressRequest As New CalneZa.AddressS()
        Dim AddressResp As New CalneZa.AddressS()
        Dim addr_vers As New CalneZa.AddressS()
        Dim MyData(-1) As Byte
        Dim ReqValue As UInt32
        Dim ReqSize As Integer
        Dim RespValue As Integer
        Dim RespSize As Integer
        Dim ReadValue As UInt64
        Dim Timeout_ms As Long
        Dim AddressResult As Integer
        Dim ErrVal As Boolean
        Dim MyReadFromDevice As Boolean

        If CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.YesNo, 96, Nothing) = MsgBoxResult.Yes Then
            Dim ds As New DataSet
            Dim mytransc As DorroLio.EvmeLor = PriteVia.StartupModule.SharedData
            Dim myform As FormHost.MainForm = AppForms.AppContext.MainFormContainer.frmMDI
            Dim MydevComAut As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = PriteVia.StartupModule.RemoteDeviceManager
            If mytransc.MyReadXML_device_MACRO(myform, MydevComAut, PriteVia.StartupModule.DeviceAlterMode, ds, DeviceFileFullPathWithMultiDeviceIDIFRequired, MyPresaInCarico, 0, False, False, 0, 0, True, MyReadFromDevice, False, False) Then
                DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(ds, MyReadFromDevice, DeviceFileFullPathWithMultiDeviceIDIFRequired, DeviceName)
                Dim CpVersion = PriteVia.StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceName).CpVersion
                If Not PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(JalriRia.MainFormController._isDeviceMode, DeviceName, False, True).IsOK Then
                    PriteVia.StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(DeviceName, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.DefaultLanguageId, "", False)
                    Call ds.Dispose()
                    Exit Sub
                End If
                ' TabDiagReset is read as a table here. The "missing" message is shown when the
                ' table has no rows.
                Dim TareX As DataTable = ds.Tables("TabDiagReset")
                If TareX.Rows.Count = 0 Then
                    Call ds.Dispose()
                    MsgBox("TabDiagReset table is missing.", MsgBoxStyle.Exclamation, "Db Error!")
                    Exit Sub
                End If

                AddressRequest = PriteVia.StartupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssoluto(JalriRia.MainFormController._isDeviceMode, DeviceName, "", "", TareX.Rows(0), "XA_RequestAddress", AddressResult)
                If Not AddressRequest.IsOK Then
                    Call ds.Dispose()
                    MsgBox("Undefined request address.", MsgBoxStyle.Exclamation, "Db Error!")
                    Exit Sub
                End If
                If Not TareX.Columns.Contains("RequestValue") Then
                    Call ds.Dispose()
                    MsgBox("RequestValue field is missing.", MsgBoxStyle.Exclamation, "Db Error!")
                    Exit Sub
                Else
                    Try
                        ' The field text is parsed by ValTollerante_EsaDecSeparatori, which
                        ' reports failure through ErrVal. A negative or oversized result makes
                        ' CUInt throw, and the Catch also sets ErrVal.
                        ReqValue = CUInt(CalneZa.StringModule.ValTollerante_EsaDecSeparatori(CalneZa.StringModule.StringaNonNull(TareX.Rows(0), "RequestValue"), ErrVal))
                    Catch ex As Exception
                        ErrVal = True
                    End Try
                    If ErrVal Then
                        Call ds.Dispose()
                        MsgBox("Wrong value for RequestValue.", MsgBoxStyle.Exclamation, "Db Error!")
                        Exit Sub
                    End If
                End If
                If Not TareX.Columns.Contains("RequestSize") Then
                    Call ds.Dispose()
                    MsgBox("RequestSize field is missing.", MsgBoxStyle.Exclamation, "Db Error!")
                    Exit Sub
                Else
                    Try
                        ReqSize = CInt(CalneZa.StringModule.ValVirgole(CalneZa.StringModule.StringaNonNull(TareX.Rows(0), "RequestSize"), ErrVal))
                    Catch ex As Exception
                        ErrVal = True
                    End Try
                    ' The size must be a whole number from 1 to 4. Example: "2" passes, while "0"
                    ' or "5" is rejected, and so is text for which IsLong is False.
                    If (ReqSize < 1) Or (ReqSize > 4) Or (Not CalneZa.StringModule.IsLong(CalneZa.StringModule.StringaNonNull(TareX.Rows(0), "RequestSize"))) Or ErrVal Then
                        Call ds.Dispose()
                        MsgBox("Wrong value for RequestSize.", MsgBoxStyle.Exclamation, "Db Error!")
                        Exit Sub
                    End If
                End If

                ' An unresolved XA_ResponseAddress ends the procedure without a message, unlike
                ' the other field checks.
                Try
                    AddressResp = PriteVia.StartupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssoluto(JalriRia.MainFormController._isDeviceMode, DeviceName, "", "", TareX.Rows(0), "XA_ResponseAddress", AddressResult)
                Catch ex As Exception
                    ErrVal = True
                End Try
                If (Not AddressResp.IsOK) Or ErrVal Then
                    ds.Dispose()
                    Exit Sub
                End If
                If Not TareX.Columns.Contains("ResponseValue") Then
                    Call ds.Dispose()
                    MsgBox("ResponseValue field is missing.", MsgBoxStyle.Exclamation, "Db Error!")
                    Exit Sub
                Else
                    Try
                        ' RespValue is an Integer and is compared with the UInt64 ReadValue in the
                        ' polling loop. Example: ResponseValue 2 with ResponseSize 1 waits until
                        ' one unit reads back as 2.
                        RespValue = CInt(CalneZa.StringModule.ValTollerante_EsaDecSeparatori(CalneZa.StringModule.StringaNonNull(TareX.Rows(0), "ResponseValue"), ErrVal))
                    Catch ex As Exception
                        ErrVal = True
                    End Try
                    If ErrVal Then
                        Call ds.Dispose()
                        MsgBox("Wrong value for ResponseValue.", MsgBoxStyle.Exclamation, "Db Error!")
                        Exit Sub
                    End If
                End If
                If Not TareX.Columns.Contains("ResponseSize") Then
                    Call ds.Dispose()
                    MsgBox("ResponseSize field is missing.", MsgBoxStyle.Exclamation, "Db Error!")
                    Exit Sub
                Else
                    Try
                        RespSize = CInt(CalneZa.StringModule.ValVirgole(CalneZa.StringModule.StringaNonNull(TareX.Rows(0), "ResponseSize"), ErrVal))
                    Catch ex As Exception
                        ErrVal = True
                    End Try
                    If (RespSize < 1) Or (RespSize > 4) Or (Not CalneZa.StringModule.IsLong(CalneZa.StringModule.StringaNonNull(TareX.Rows(0), "ResponseSize"))) Or ErrVal Then
                        Call ds.Dispose()
                        MsgBox("Wrong value for ResponseSize.", MsgBoxStyle.Exclamation, "Db Error!")
                        Exit Sub
                    End If
                End If

                If Not TareX.Columns.Contains("TimeOut_ms") Then
                    Call ds.Dispose()
                    MsgBox("TimeOut_ms field is missing.", MsgBoxStyle.Exclamation, "Db Error!")
                    Exit Sub
                Else
                    Try
                        ' Timeout_ms bounds the polling loop. Since the loop tests at the bottom,
                        ' a value of 0 still allows one read.
                        Timeout_ms = CLng(CalneZa.StringModule.ValVirgole(CalneZa.StringModule.StringaNonNull(TareX.Rows(0), "TimeOut_ms"), ErrVal))
                    Catch ex As Exception
                        ErrVal = True
                    End Try
                    If ErrVal Then
                        Call ds.Dispose()
                        MsgBox("Wrong value for TimeOut_ms.", MsgBoxStyle.Exclamation, "Db Error!")
                        Exit Sub
                    End If
                End If

            End If
            Call ds.Dispose()

            Try
                ' Writes ReqValue as ReqSize units to the request address, using the device's
                ' LSBMSB byte order.
                Call PriteVia.StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(DeviceName, AddressRequest.ReadOnlyAddressValue, ReqValue, ReqSize, PriteVia.StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceName).LSBMSB)

                Dim OutErr As Boolean
                OutErr = False

                Dim sw = New Stopwatch()
                sw.Start()
                Do
                    ' A failed read is just polled again. Only a successful read equal to
                    ' RespValue ends the loop early.
                    If PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_get_valore_da_indirizzo_assoluto(JalriRia.MainFormController._isDeviceMode, DeviceName, AddressResp.ReadOnlyAddressValue, RespSize, ReadValue) Then
                        If ReadValue = RespValue Then
                            OutErr = True
                            Exit Do
                        End If
                    End If
                Loop Until sw.ElapsedMilliseconds >= Timeout_ms
                If OutErr Then
                    CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 101, Nothing)
                Else
                    CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 102, Nothing)
                End If
            Catch ex As Exception
                ' In VB a Catch also fills Err, so Err.Description holds this exception's message.
                CalneZa.MessageModule.MessageBoxHelper.MsgBoxFrm(AppForms.AppContext.MainFormContainer.frmMDI, "Error: '" & Err.Description & "' while resetting diagnostic data", MsgBoxStyle.OkOnly, "!")
            End Try

        End If
    End Sub

    ''' <summary>
    ''' After the designer setup, the grid row height is taken from StartupModule.WriteRetryCount.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ListaDevice.RowTemplate.Height = PriteVia.StartupModule.WriteRetryCount
    End Sub


    Private Sub ListaDevice_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListaDevice.MouseUp
        ' Opens the grid's context menu at the mouse position on every mouse up.
        DeviceGridUtilities.DeviceGridHelper.ShowGridContextMenu(ListaDevice, e)
    End Sub

    Private Sub StatusStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles Info.ItemClicked
        ' Only status items that carry tooltip text start a device scan. Items with empty tooltip
        ' text are ignored.
        If e.ClickedItem.ToolTipText <> "" Then
            JalriRia.MainFormController.ConfirmAndScanDevices(e.ClickedItem)
        End If
    End Sub
End Class
End Namespace
