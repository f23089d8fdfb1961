' A user control that lists devices in a grid and, for the selected device, offers the external
' tools found under that device's Tools folder. Load2 stores the caller key, fills the grid,
' refreshes the tool list for the selected row and starts the timer, in that order. Selecting a
' row runs AggiornaSettaggiDevicefrmCustomTools, which calls AggiornaCustomTools. The Execute
' button runs the chosen tool, passing the selected device file path. ListaDevice.Enabled acts as
' a re-entrancy guard: code that changes the selection disables the grid first, so the
' SelectionChanged handler ignores those changes. ChiusuraControllo records the selected device
' and raises CloseMe.
Imports System.IO
Imports CalneZa
Imports CalneZa.FormAndControlModule
Imports CalneZa.ProcessAndWindowModule
Imports CalneZa.CommonModuleAC
Imports CalneZa.EvneZa
Imports DorroLio
Imports PriteVia
Imports JalriRia
Imports DeviceGridUtilities
Imports DeviceProgramming
Imports ConnectionServices
Imports MessageTexts
Imports ApplicationContext
Imports App.Notifications

Namespace ZenteVex

Partial Public Class frmCustomTools
    Inherits UserControl

#Region "EVENTI VERSO IL FORM PADRE"
    ''' <summary>
    ''' Raised as the last step of ChiusuraControllo, after the selection has been recorded and the
    ''' timer stopped.
    ''' </summary>
    Public Event CloseMe()
#End Region

#Region "Campi"
    ''' <summary>
    ''' Empty when the device has no usable tools. Once a tool is found it holds the device file's
    ''' directory, not the Tools folder, because ExecuteCommand_Click appends "\Tools\&lt;name&gt;\"
    ''' itself.
    ''' </summary>
    Dim DevicePath As String = ""
    ''' <summary>
    ''' Key passed to ClearSettings, SelectRowByValue and ResetCallbackMenuBack, so it must be set
    ''' before the grid is filled.
    ''' </summary>
    Dim FullDevicePath As String
    ''' <summary>
    ''' Read only by the timer, where True shows the first Info item as a connection error.
    ''' </summary>
    Private ConnectionError As Boolean
#End Region

#Region "Metodi pubblici"
    ''' <summary>
    ''' FullDevicePath is set before ImpostaFrmCustomTools because that method preselects the row
    ''' stored under this key. The timer is enabled last so ticks never run against an empty grid.
    ''' </summary>
    Public Overloads Sub Load2(ByVal id_menu As String)

        'Setta il caller
        FullDevicePath = EFIDbModule.Trasforma_CallerName(id_menu)

        ImpostaFrmCustomTools()
        Carico_lingua_form(DialogTexts.AppMenuFile, StartupModule.LanguageCode, Me, Me.Name, False)

        AppForms.AppContext.MainFormContainer.frmMDI.Title.Text = DeviceGridHelper.GetLocalizedMenuText("frmMainMenu", id_menu, Nothing)

        'Faccio partire il timer dopo il caricamento dell'utc
        MyTimer.Enabled = True
    End Sub

    Public Sub ChiusuraControllo()
        ' Stops the main form's watcher from raising file events while the control is closing.
        AppForms.AppContext.MainFormContainer.frmMDI.MyFileSystemWatcher.EnableRaisingEvents = False

        ProgrammingConstants.ClearSettings(FullDevicePath, "Device")

        ' Only a selected row is written back through ResetCallbackMenuBack, so the menu can
        ' return to the same device. With no selection, only the cleared settings remain.
        If ListaDevice.SelectedRows.Count > 0 Then
            Dim currentRow As Integer = ListaDevice.SelectedRows(0).Index
            Dim DeviceName As String = ListaDevice.Rows(currentRow).Cells.Item("ValueColumn").Value
            Dim DeviceMainFullPath As String = StartupModule.SharedData.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(DeviceName)

            Dim DeviceIndex As Integer = StartupModule.SharedData.GetDevice_Index(DeviceMainFullPath)

            ConfigLocations.ResetCallbackMenuBack(FullDevicePath, "Device", DeviceMainFullPath, DeviceIndex)
        End If

        ' Disabling the grid makes the SelectionChanged handler exit early during teardown.
        ListaDevice.Enabled = False
        MyTimer.Enabled = False

        ' Re-enables the main bar in case a tool run left it disabled.
        If AppForms.AppContext.MainFormContainer.frmMDI.MainBarLayout.Enabled = False Then
            AppForms.AppContext.MainFormContainer.frmMDI.MainBarLayout.Enabled = True
        End If
        RaiseEvent CloseMe()
    End Sub

    'Ritorna l'indice della lista selezionata.
    Public Function GetIndiceListaSelezionato(ByRef Lista As ListBox) As Integer
        ' With no selection on a non-empty list, the first item is selected and 0 is returned. An
        ' empty list returns -1.
        Dim index As Integer = Lista.SelectedIndex

        If index = -1 AndAlso Lista.Items.Count > 0 Then
            Lista.SelectedIndex = 0
            index = 0
        End If

        Return index
    End Function

    Public Sub AggiornaSettaggiDevicefrmCustomTools()
        ' Disabled so the selection changes below do not re-enter this method through
        ' SelectionChanged. It is re-enabled on both exits.
        ListaDevice.Enabled = False

        ProgrammingConstants.ClearSettings(FullDevicePath, "Device")

        Dim i As Integer
        Dim CurrentRowIndex As Integer
        ' The current row is the first selected row. If there is none, the first displayed row is
        ' made current and used instead.
        If ListaDevice.SelectedRows.Count <> 0 Then
            If ListaDevice.SelectedRows(0).Index >= 0 Then
                ListaDevice.SelectedRows(0).Selected = True
            End If
            CurrentRowIndex = ListaDevice.SelectedRows(0).Index
        ElseIf ListaDevice.FirstDisplayedScrollingRowIndex >= 0 Then
            ListaDevice.CurrentCell = ListaDevice.Rows(ListaDevice.FirstDisplayedScrollingRowIndex).Cells(ListaDevice.FirstDisplayedScrollingColumnIndex)
            ListaDevice.SelectedRows(0).Selected = True

            CurrentRowIndex = ListaDevice.SelectedRows(0).Index
        End If

        ' Nothing selectable means an empty grid, so the tool list is left as it was.
        If ListaDevice.SelectedRows.Count = 0 Then
            ListaDevice.Enabled = True
            Exit Sub
        Else
            ' Under multi-selection, every selected row except CurrentRowIndex is deselected, so
            ' exactly one device drives the tool list.
            For Each dgrSel As DataGridViewRow In ListaDevice.SelectedRows
                i = dgrSel.Index
                If i <> CurrentRowIndex Then
                    ListaDevice.Rows(i).Selected = False
                End If
            Next
        End If

        AggiornaCustomTools(CurrentRowIndex)

        CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)

        ListaDevice.Enabled = True
    End Sub
#End Region

#Region "AggiornaCustomTools"
    ''' <summary>
    ''' Rebuilds the Tools list for the grid row at IndListControl. The row's device name is
    ''' resolved to its main file path, and the sibling Tools folder is scanned.
    ''' </summary>
    Public Sub AggiornaCustomTools(ByVal IndListControl As Integer)
        Dim RowIndex As Integer
        Dim EeyDevID As Integer
        Dim EeyDevName As String
        Dim EeyDevFullPath As String

        ' Reset first, so any early exit leaves an empty list, a disabled button and an empty
        ' DevicePath.
        DevicePath = ""
        ExecuteCommand.Enabled = False
        Tools.Items.Clear()

        RowIndex = IndListControl
        EeyDevID = ListaDevice.Rows.Item(RowIndex).Cells.Item("DeviceIndexColumn").Value
        EeyDevName = ListaDevice.Rows.Item(RowIndex).Cells.Item("ValueColumn").Value
        EeyDevFullPath = StartupModule.SharedData.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(EeyDevName)

        ' For example, a device file at D\main.cfg gives D\Tools. If that folder is missing or has
        ' no subfolders, the method stops there.
        DevicePath = Path.GetDirectoryName(EeyDevFullPath) & "\Tools"
        If Not Directory.Exists(DevicePath) Then
            DevicePath = ""
            Exit Sub
        End If


        Dim dirs As String() = Directory.GetDirectories(DevicePath)

        If dirs.Length = 0 Then
            DevicePath = ""
            Exit Sub
        End If

        ' A subfolder counts as a tool only if it holds an .exe or an .exe.lnk with the folder's
        ' own name. For example, Tools\Calib\Calib.exe is listed as "Calib.exe". When both files
        ' exist, both entries are listed.
        For k = 0 To dirs.Length - 1
            Dim dir = dirs(k)
            Dim dir2 As String = System.IO.Path.GetFileName(dir)

            dir = dir & "\" & dir2 & ".exe"
            If IO.File.Exists(dir) Then
                ' Points DevicePath back at the device folder, so the execute path becomes
                ' DevicePath\Tools\Calib\Calib.exe. If no subfolder qualifies, DevicePath keeps
                ' the Tools path, but the list stays empty and the button disabled.
                DevicePath = Path.GetDirectoryName(EeyDevFullPath)
                Tools.Items.Add(dir2 & ".exe")
            End If

            dir = dirs(k) & "\" & dir2 & ".exe.lnk"
            If IO.File.Exists(dir) Then
                DevicePath = Path.GetDirectoryName(EeyDevFullPath)
                Tools.Items.Add(dir2 & ".exe.lnk")
            End If
        Next

        ' Selects the first tool so the Execute button always has a SelectedItem to run.
        If Tools.Items.Count > 0 AndAlso Tools.SelectedIndex = -1 Then
            Tools.SelectedIndex = 0
        End If
        ExecuteCommand.Enabled = Tools.Items.Count > 0
    End Sub
#End Region

#Region "Esecuzione tool"
    Private Sub ExecuteCommand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExecuteCommand.Click

        ProgrammingConstants.ClearSettings(FullDevicePath, "Device")

        If ListaDevice.SelectedRows.Count > 0 Then

            Dim currentRow As Integer = ListaDevice.SelectedRows(0).Index
            Dim DeviceIndex As Integer = ListaDevice.Rows.Item(currentRow).Cells.Item("DeviceIndexColumn").Value



            Dim DeviceName As String = ListaDevice.Rows.Item(currentRow).Cells.Item("ValueColumn").Value
            Dim DeviceMainFullPath As String = StartupModule.SharedData.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(DeviceName)

            ' The multi-device path is both the callback target and, after CleanMultiDeviceSuffix,
            ' the argument passed to the tool.
            Dim DeviceMultiDeviceFullPath As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, currentRow)
            ConfigLocations.ResetCallbackMenuBack(FullDevicePath, "Device", DeviceMultiDeviceFullPath, DeviceIndex)

            ' The control, main bar and timer are all disabled while ExecProcess runs, then
            ' restored afterwards.
            Me.Enabled = False
            AppForms.AppContext.MainFormContainer.frmMDI.MainBarLayout.Enabled = False

            MyTimer.Enabled = False

            Try
                Dim CommmandName As String = Tools.SelectedItem.ToString
                Dim CommmandName2 As String = ""
                ' A shortcut name carries two extensions. For example, "Calib.exe.lnk" is stripped
                ' twice to "Calib" to find its folder, while "Calib.exe" needs one strip.
                If CommmandName.EndsWith(".exe.lnk") Then
                    CommmandName2 = Path.GetFileNameWithoutExtension(Path.GetFileNameWithoutExtension(CommmandName))
                Else
                    CommmandName2 = Path.GetFileNameWithoutExtension(CommmandName)
                End If


                ' Rebuilds the full path from the device folder, tool folder and item text, as
                ' located by AggiornaCustomTools.
                ExecProcess(DevicePath & "\Tools\" & CommmandName2 & "\" & CommmandName, StartupModule.SharedData.CleanMultiDeviceSuffix(DeviceMultiDeviceFullPath), True)

            Catch ex As Exception

            End Try

            ' Any exception in the Try is swallowed, so these restore steps run whether or not the
            ' tool started.
            MyTimer.Enabled = True
            AppForms.AppContext.MainFormContainer.frmMDI.MainBarLayout.Enabled = True
            Me.Enabled = True
            Me.BringToFront()
        End If

    End Sub
#End Region

#Region "ImpostaFrmCustomTools"
    ''' <summary>
    ''' Returns True when no device rows were added. In that case the grid stays disabled and no
    ''' tool list is built.
    ''' </summary>
    Public Function ImpostaFrmCustomTools() As Boolean
        Dim Errore As Boolean = False

        ListaDevice.Enabled = False

        ListaDevice.Columns.Item("ValueColumn").HeaderText = DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_NAME", Nothing)
        ListaDevice.Columns.Item("ELF").HeaderText = DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_ELF_NAME", Nothing)
        ListaDevice.Columns.Item("DeviceDescription").HeaderText = DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing)


        Dim DevicesDataTable As New DataTable
        ' The device table is expanded with multi-device entries. Each row with a ChildrenCount of
        ' zero becomes one grid row, keyed by ID in DeviceIndexColumn.
        DevicesDataTable = StartupModule.SharedData.ExpandWithMultiDevice(StartupModule.SharedData.DevicesDataSet.Tables("Devices"))

        Dim numrows As Integer = 0

        For i = 0 To DevicesDataTable.Rows.Count - 1
            Dim DeviceID As Integer = CType(DevicesDataTable.Rows(i)("ID"), Integer)
            Dim DeviceName As String = CType(DevicesDataTable.Rows(i)("DeviceName"), String)
            Dim ElfName As String = CType(DevicesDataTable.Rows(i)("ELFName"), String)
            Dim DeviceDesc As String = CType(DevicesDataTable.Rows(i)("Description"), String)
            Dim ChildCount As Integer = CType(DevicesDataTable.Rows(i)("ChildrenCount"), Integer)

            ' A zero count takes the first branch, which leaves the ELF cell empty. The second
            ' branch fills ELF and needs both a count of zero or less and Main set to True.
            If ChildCount = 0 Then
                numrows += 1
                Dim rowIndex As Integer = ListaDevice.Rows.Add(1)
                ListaDevice.Rows(rowIndex).Cells("DeviceIndexColumn").Value = DeviceID
                ListaDevice.Rows(rowIndex).Cells("ValueColumn").Value = DeviceName
                ListaDevice.Rows(rowIndex).Cells("DeviceDescription").Value = DeviceDesc
            ElseIf ChildCount <= 0 AndAlso (CType(DevicesDataTable.Rows(i)("Main"), Boolean)) Then
                numrows += 1
                Dim rowIndex As Integer = ListaDevice.Rows.Add(1)
                ListaDevice.Rows(rowIndex).Cells("DeviceIndexColumn").Value = DeviceID
                ListaDevice.Rows(rowIndex).Cells("ValueColumn").Value = DeviceName
                ListaDevice.Rows(rowIndex).Cells("ELF").Value = ElfName
                ListaDevice.Rows(rowIndex).Cells("DeviceDescription").Value = DeviceDesc
            End If
        Next

        If numrows = 0 Then
            Errore = True
        Else

            'Setto lo schermo attivo
            ProgrammingConstants.SelectRowByValue(ListaDevice, FullDevicePath, "Device")

            ' The grid is enabled before the refresh call, which disables it again while it works.
            CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)

            ListaDevice.Enabled = True

            AggiornaSettaggiDevicefrmCustomTools()
        End If

        ImpostaFrmCustomTools = Errore

    End Function
#End Region

#Region "Evento MyTimer"
    ''' <summary>
    ''' Each tick first polls F5 when CheckDev is False; a press sets FlagSeven to simulate an
    ''' update message. Then it adjusts the interval and shows or hides the connection error item.
    ''' </summary>
    Private Sub MyTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyTimer.Tick

        If CheckDev() = False Then
            If MainFormController.GetAsyncKeyState(Keys.F5) <> 0 Then
                SuperDebugPrint("F5 premuto")
                MainMenuNotifier.FlagSeven = True  'simula il messaggio di aggiornamento
            End If
        End If


        StartupModule.AdjustTimerInterval(MyTimer)
        If Info.Items.Count > 0 Then

            ' The error item shows only when there is a connection error, the consistency check
            ' equals 1 and StatusFlagOne is False. The Try blocks ignore failures when setting
            ' visibility on item 0.
            If ConnectionError = True And StartupModule.ConsistencyCheckEnabled = 1 And Not MainMenuNotifier.StatusFlagOne Then
                Try
                    Info.Items(0).Visible = True  'Errore collegamento
                Catch
                End Try

                MainFormController.UpdateDeviceStatusBar(Info, StartupModule.CurrentDeviceId)

            Else
                Try
                    Info.Items(0).Visible = False  'Errore collegamento
                Catch

                End Try

            End If
        End If
    End Sub
#End Region

#Region "Costruttore"
    ''' <summary>
    ''' Sets the grid row height from a StartupModule setting after the designer has built the
    ''' controls.
    ''' </summary>
    Public Sub New()
        ' La chiamata è richiesta da Progettazione
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

        ListaDevice.RowTemplate.Height = StartupModule.WriteRetryCount

    End Sub
#End Region

#Region "DataGridListaDevice_MouseUp"
    Private Sub DataGridListaDevice_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ListaDevice.MouseUp
        DeviceGridHelper.ShowGridContextMenu(ListaDevice, e)
    End Sub
#End Region

#Region "Info_ItemClicked"
    Private Sub Info_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles Info.ItemClicked
        ' Only strip items with tooltip text start ConfirmAndScanDevices.
        If e.ClickedItem.ToolTipText <> "" Then
            MainFormController.ConfirmAndScanDevices(e.ClickedItem)
        End If
    End Sub
#End Region

    Private Sub ListaDevice_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ListaDevice.CellContentClick

    End Sub

#Region "Aggiorna_Device"
    Private Sub AggiorraCustonTools(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tools.SelectedIndexChanged
    End Sub
#End Region

#Region "ListaDevice_SelectionChanged"
    Private Sub AggiornaSettaggiDevice(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaDevice.SelectionChanged
        ' Skips selection changes made while the grid is disabled, such as programmatic selection
        ' during loading, refreshing or closing.
        If Not ListaDevice.Enabled Then Exit Sub
        AggiornaSettaggiDevicefrmCustomTools()
        ' Runs after the tool list is refreshed, for every user-driven selection change.
        ConnectionManager.GenericControlEnableColumnListWithSortButton(ListaDevice)
    End Sub
#End Region

End Class
End Namespace
