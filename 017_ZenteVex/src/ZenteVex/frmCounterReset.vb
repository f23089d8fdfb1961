' A user control that lists devices in a tree grid, keeps only the leaf devices whose file has
' counters to reset, and zeroes those counters on the selected device. The host calls Load2 first:
' it builds the preference key from the menu id, fills and filters the grid, restores the last
' selected device and starts MyTimer. CMD1_Click checks the selection, connection and import, then
' runs ResetCounters with the control disabled. ChiusuraControllo stops the timer, stores the
' selected device under the same key and raises CloseMe. The key and the grid are the state these
' methods share.
Namespace ZenteVex
''' <summary>
''' The reset-counters page (menu "resetcountersmenu"): the devices whose file has a
''' TabCounterReset table, and a command that writes zero into each counter the table lists (one
''' row a counter: XA_Address and Size in bytes) of the selected device, then reads the counters
''' back. Laid out like the diagnostic-reset page.
''' </summary>
Public Class frmCounterReset
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised only by ChiusuraControllo, after the timer is stopped and the selection is saved.
    ''' </summary>
    Public Event CloseMe()

    Friend WithEvents ListaDevice As New AdvancedDataGridView.TreeGridView
    Friend WithEvents CMD1 As New Button
    ''' <summary>
    ''' Its Tick only adjusts its own interval; CMD1_Click passes it to BusyIndicator for the length
    ''' of a reset.
    ''' </summary>
    Friend WithEvents MyTimer As New Timer With {.Interval = 500}

    ''' <summary>
    ''' Built from id_menu in Load2, and used as the settings key to restore the selection on load
    ''' and to clear and save it on close; it is Nothing until Load2 runs.
    ''' </summary>
    Private OldComando2_tag As String

    Public Sub New()
        Name = "frmCounterReset"
        ListaDevice.Name = "ListaDevice"
        ListaDevice.Dock = DockStyle.Fill
        ListaDevice.AllowUserToAddRows = False
        ListaDevice.AllowUserToDeleteRows = False
        ListaDevice.RowHeadersVisible = False
        ListaDevice.MultiSelect = False
        ListaDevice.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ListaDevice.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        ' Cells cannot be edited by the user; the grid only serves to select a device.
        ListaDevice.EditMode = DataGridViewEditMode.EditProgrammatically
        CMD1.Name = "CMD1"
        CMD1.Text = "Reset"
        CMD1.Dock = DockStyle.Bottom
        CMD1.Height = 32
        ' The button is added after the grid, so it is docked first and takes the bottom 32
        ' pixels; the filled grid then takes what remains. Adding them in the other order would
        ' let the grid cover the button.
        Controls.Add(ListaDevice)
        Controls.Add(CMD1)
    End Sub

    Public Sub Load2(ByVal id_menu As String)

        OldComando2_tag = DorroLio.EFIDbModule.Trasforma_CallerName(id_menu)

        CalneZa.EvneZa.Carico_lingua_form(MessageTexts.DialogTexts.AppMenuFile, PriteVia.StartupModule.LanguageCode, Me, Me.Name, False)

        AppForms.AppContext.MainFormContainer.frmMDI.Title.Text = DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("frmMainMenu", id_menu, Nothing)

        ' The grid stays disabled while it is filled, filtered and reselected; it is enabled again
        ' at the end of this method.
        ListaDevice.Enabled = False

        PriteVia.StartupModule.SharedData.CaricaListDeviceInExpandableDataGridView(AppForms.AppContext.MainFormContainer.frmMDI, PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode, App.Notifications.MainMenuNotifier.ProgrammerMessageManagerName(), ListaDevice, 0, DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_NAME", Nothing), DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_ACTIVE", Nothing), DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing), New String() {"CounterReset"}, New Object() {False}, False, Nothing)
        CMD1.Enabled = True

        ' Leaf devices stay visible only when their file has counters to reset.
        For i As Integer = 0 To ListaDevice.Rows.Count - 1
            ' DeviceIndexColumn holds the row number in the Devices table, which is used to read
            ' ChildrenCount.
            Dim DeviceIndex As Integer = CInt(ListaDevice.Rows(i).Cells("DeviceIndexColumn").Value)
            ' Rows with children (groups) are never hidden here. For example, a group with two
            ' leaves, only one of which has a TabCounterReset table, keeps the group and that one
            ' leaf.
            If CInt(PriteVia.StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(DeviceIndex).Item("ChildrenCount")) <= 0 Then
                ListaDevice.Rows(i).Visible = PriteVia.StartupModule.SharedData.DtbHaCounterReset(DeviceIndex)
            End If
        Next
        ' Removes the rows hidden above, so later row indexes refer only to listed devices.
        PriteVia.StartupModule.SharedData.EliminaNodiRigheInvisibili(ListaDevice)
        ' With nothing left, message 99 is shown and Reset is disabled, but the grid is still
        ' enabled and the timer still started.
        If Global.ApplicationContext.ConfigLocations.CountRows(ListaDevice) = 0 Then
            CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 99, Nothing)
            CMD1.Enabled = False
        End If

        DeviceProgramming.ProgrammingConstants.SelectDeviceRow(ListaDevice, OldComando2_tag, "Device")
        ListaDevice.Enabled = True
        MyTimer.Enabled = True

    End Sub

    ''' <summary>
    ''' Keeps the selected device for the next opening, then asks the host to close the page.
    ''' </summary>
    Public Sub ChiusuraControllo()
        ' Stopped first, so no tick runs while the page closes.
        MyTimer.Enabled = False
        DeviceProgramming.ProgrammingConstants.ClearSettings(OldComando2_tag, "Device")
        ' The saved device is cleared above, then written again only when a row is selected in a
        ' non-empty grid; otherwise the next opening selects no stored device.
        If ListaDevice.SelectedRows.Count > 0 AndAlso Global.ApplicationContext.ConfigLocations.CountRows(ListaDevice) > 0 Then
            Dim i As Integer = ListaDevice.SelectedRows(0).Index
            Dim DeviceIndex As Integer = CInt(ListaDevice.Rows(i).Cells("DeviceIndexColumn").Value)
            Global.ApplicationContext.ConfigLocations.ResetCallbackMenuBack(OldComando2_tag, "Device", PriteVia.StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, i), PriteVia.StartupModule.SharedData.GetIdUnicoDaRiga(DeviceIndex))
        End If
        ' Turns the main window's timer back on if it was off.
        If AppForms.AppContext.MainFormContainer.frmMDI.MainTime.Enabled = False Then
            AppForms.AppContext.MainFormContainer.frmMDI.MainTime.Enabled = True
        End If
        RaiseEvent CloseMe()
    End Sub

    Private Sub CMD1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD1.Click
        If ListaDevice.SelectedRows.Count = 0 Then Exit Sub
        Dim i As Integer = ListaDevice.SelectedRows(0).Index
        Dim DeviceIndex As Integer = CInt(ListaDevice.Rows(i).Cells("DeviceIndexColumn").Value)
        ' Only leaf devices hold counters.
        If CInt(PriteVia.StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(DeviceIndex).Item("ChildrenCount")) > 0 Then Exit Sub
        ' Each check that fails ends the click before the control is disabled.
        If JalriRia.MainFormController.ConnectToServer(False) = MsgBoxResult.Cancel Then Exit Sub
        If Not DeviceAccess.DeviceHelpers.ImportSelectedDevice(ListaDevice, False) Then Exit Sub

        ' The reset runs synchronously; the control is disabled for that time so the user cannot
        ' start a second reset or change the selection.
        Me.Enabled = False
        DeviceUiServices.BusyIndicator.Start(MyTimer)
        ' The Boolean result is not used here; ResetCounters shows its own messages.
        ResetCounters(PriteVia.StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, i))
        DeviceUiServices.BusyIndicator.Stop(MyTimer)
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes zero into each counter of the device's TabCounterReset; True when every counter
    ''' reads back zero. The user confirms first; the counters that did not read back zero are
    ''' listed (message 97, as the diagnostic reset lists its items).
    ''' </summary>
    Public Function ResetCounters(ByVal DeviceFileFullPath As String) As Boolean
        ' Any answer but Yes returns False before the device is touched.
        If CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.YesNo, 96, Nothing) <> MsgBoxResult.Yes Then
            Return False
        End If

        Dim ds As New DataSet
        Dim presaInCarico As Boolean
        Dim readFromDevice As Boolean
        Dim DeviceName As String = ""
        Dim failed As New List(Of String)
        ' The first server node's communication object handles every read and write below.
        Dim comm As TalvaLor.SyneBex = PriteVia.StartupModule.ServerNodes(0).ECTCommObj

        If Not PriteVia.StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode, ds, DeviceFileFullPath, presaInCarico, 0, False, False, 0, 0, True, readFromDevice, False, False) Then
            Return False
        End If
        ' ds is disposed at the end of the block, including on the early Returns inside it.
        Using ds
            DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(ds, readFromDevice, DeviceFileFullPath, DeviceName)
            ' The static table's start address must be resolved before any XA_Address can be made
            ' absolute; on failure the communication problem is reported and nothing is written.
            If Not comm.SCO_get_indirizzo_inizio_tab_statica(JalriRia.MainFormController._isDeviceMode, DeviceName, False, True).IsOK Then
                comm.MessaggioProblemaComunicazione(DeviceName, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.DefaultLanguageId, "", False)
                Return False
            End If
            ' A file without the table returns False with no message.
            If Not ds.Tables.Contains("TabCounterReset") Then Return False
            For index As Integer = 0 To ds.Tables("TabCounterReset").Rows.Count - 1
                Dim counter As DataRow = ds.Tables("TabCounterReset").Rows(index)
                Dim addressResult As Integer
                Dim address As CalneZa.AddressS = comm.IndirizzoSToAssoluto(JalriRia.MainFormController._isDeviceMode, DeviceName, "", "", counter, "XA_Address", addressResult)
                ' Non-numeric text gives 0 through Val, so that row counts as failed, just like an
                ' address that cannot be resolved.
                Dim size As Integer = CInt(Val(CStr(counter("Size"))))
                If Not address.IsOK OrElse size <= 0 Then
                    ' Failures are recorded as the 0-based row number in TabCounterReset, as text.
                    failed.Add(CStr(index))
                    Continue For
                End If
                ' Writes the value 0 over size bytes, in the device's byte order.
                comm.WriteCAN_numero_versioni(DeviceName, address.ReadOnlyAddressValue, 0, size, comm.DevIDVAR(DeviceName).LSBMSB)
                Dim readBack(-1) As Byte
                Dim readError As Boolean
                ' The read buffer is 1-based, so index 0 is skipped. With size 2, readBack(1) and
                ' readBack(2) must both be 0, and the read must return 2. readError is not checked
                ' on its own.
                If comm.SCO_ReadCAN_versioni(JalriRia.MainFormController._isDeviceMode, DeviceName, address.ReadOnlyAddressValue, size, readBack, readError) <> size OrElse
                   readBack.Skip(1).Take(size).Any(Function(b) b <> 0) Then
                    failed.Add(CStr(index))
                End If
            Next
        End Using
        If failed.Count > 0 Then
            ' The failed rows are joined for message 97, for example "0,3".
            CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 97, String.Join(",", failed))
        End If
        ' An empty TabCounterReset leaves failed empty, so the result is True.
        Return failed.Count = 0
    End Function

    Private Sub MyTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyTimer.Tick
        PriteVia.StartupModule.AdjustTimerInterval(MyTimer)
    End Sub

End Class
End Namespace
