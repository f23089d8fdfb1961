' Selects an ASAP3 device, loads its configuration, channels and calibrations, and builds the
' read-only grids that show variable and emulator LUN values. SelectDevice fills the module-level
' Device and SelectedDeviceCount, either by matching a given name and description or through an
' operator dialog. EnsureDeviceLoaded must run after it: it loads the selected device once and
' tracks success in _loadedDeviceCount. Both read the device list from
' DeviceSession.AppContext.SharedData and use the communication object of the first entry of
' CommChannels. CreateVariableGrid and CreateLunGrid build empty grids, and FillGridFromMatrix
' later gives a row a nested panel, rebuilt only when its content changes.
Imports Asap3ClassLibrary
Imports DeviceSession
Imports TalvaLor, DorroLio
Imports MessageDialogs
Imports SecurityProvider

Namespace Asap3ChannelSync
Partial Module AsapDataSync

    Public IsSessionOpen As Boolean

    Public LastCheckTick As Long

    Public CheckIntervalTicks As Long

    Private WithEvents EvaluatorTest As CalneZa.Evaluator = New CalneZa.Evaluator()

    Private DeviceFileName As String

    Private CsiData As String

    Public IsReceiving As Boolean

    Private IsRefreshing As Boolean

    Private IsUpdatingLuns As Boolean

    Private _emulatorLuns As List(Of Asap3EmulatorLUN)

    Private LoopReadChannels As Dictionary(Of String, AsapValueEntry)

    Private WriteChannels As Dictionary(Of String, AsapValueEntry)

    Private LoopReadCalibrations As Dictionary(Of String, CalibrationSnapshot)

    Private WriteCalibrations As Dictionary(Of String, CalibrationSnapshot)

    ''' <summary>
    ''' Number of selected devices whose load fully succeeded. EnsureDeviceLoaded compares it with
    ''' SelectedDeviceCount, and SelectDevice resets both to 0 before a new choice.
    ''' </summary>
    Private _loadedDeviceCount As Integer

    Private _logFileHandle As Integer

    Private StartTickCount As Long

    Private _isAutoRefresh As Boolean

    ''' <summary>
    ''' Device chosen by SelectDevice, or Nothing when no row matched or the operator chose none.
    ''' EnsureDeviceLoaded reads it without a null check, so it depends on SelectedDeviceCount being
    ''' above 0 only when Device has been set.
    ''' </summary>
    Public Device As Asap3Device

    ''' <summary>
    ''' Set to 1 on a name match, or to the dialog's selected count; in both paths only the first
    ''' selected device is turned into Device.
    ''' </summary>
    Public SelectedDeviceCount As Integer

    Public DebugFileEnabled As Boolean

    Public DeviceBaseName As String

    Public BaudRateIndex As Short

    Private TcpWorker As System.ComponentModel.BackgroundWorker

    Private SerialWorker As System.ComponentModel.BackgroundWorker


    ''' <summary>
    ''' Win32 import from kernel32 that returns the address of a named export in a loaded module, or
    ''' zero when the name is not exported; a Declare without a charset modifier passes the name as
    ''' an ANSI string.
    ''' </summary>
    Public Declare Function GetProcAddress Lib "kernel32" (ByVal hModule As IntPtr, ByVal lpProcName As String) As IntPtr


    ''' <summary>
    ''' Shows the message matching the reason the last authorization read failed, as recorded on the
    ''' communication object. Each of the five listed reasons selects its own message code for
    ''' ShowDataSetMessage, passing the same caller, grids, title and optional macro. A reason
    ''' outside these cases shows no message at all.
    ''' </summary>
    Public Sub ShowAuthorizationFailure(ByVal caller As Form, ByVal PreloadpGrid As DataSet, ByVal pGrid As DataSet, _
                                        ByVal title As String, Optional ByVal Macro As String() = Nothing)
        Dim ReasonOfFailure As TalvaLor.SyneBex.RAGIONE_FALLIMENTO
        ' The reason is always read from the first entry of DeviceSession.AppContext.CommChannels.
        ReasonOfFailure = DeviceSession.AppContext.CommChannels(0).ECTCommObj.RisultatoLetturaAutorizzazioni_RagioneFallimento
        Select Case ReasonOfFailure
            Case SyneBex.RAGIONE_FALLIMENTO.NESSUNA
                Utilities.AppHelpers.ShowDataSetMessage(caller, PreloadpGrid, pGrid, title, MsgBoxStyle.OkOnly, 1400, Macro)
            Case SyneBex.RAGIONE_FALLIMENTO.COMUNICAZIONE
                Utilities.AppHelpers.ShowDataSetMessage(caller, PreloadpGrid, pGrid, title, MsgBoxStyle.OkOnly, 1401, Macro)
            Case SyneBex.RAGIONE_FALLIMENTO.SERVER
                Utilities.AppHelpers.ShowDataSetMessage(caller, PreloadpGrid, pGrid, title, MsgBoxStyle.OkOnly, 1402, Macro)
            Case SyneBex.RAGIONE_FALLIMENTO.CHECKSUM_ERRATA
                Utilities.AppHelpers.ShowDataSetMessage(caller, PreloadpGrid, pGrid, title, MsgBoxStyle.OkOnly, 1403, Macro)
            Case SyneBex.RAGIONE_FALLIMENTO.DLL
                Utilities.AppHelpers.ShowDataSetMessage(caller, PreloadpGrid, pGrid, title, MsgBoxStyle.OkOnly, 1404, Macro)
        End Select
    End Sub


    ''' <summary>
    ''' With both name and description given, it looks the pair up in the Devices table without
    ''' showing anything. Otherwise it lists the eligible devices in a single-choice dialog and
    ''' preselects the base device read from the registry. The XML path is built as the device
    ''' folder plus the name plus .XML, and the whole path is upper-cased.
    ''' </summary>
    Public Sub SelectDevice(ByVal DeviceName As String, _
                            ByVal Description As String)
        'The procedure loads in Device the device having name and description corresponding to the values contained
        'in the parameters DeviceName and Description.
        'If they are empty, the device is chosen by the operator from the list of the available devices.
        _loadedDeviceCount = 0
        SelectedDeviceCount = 0
        Device = Nothing
        ' Refreshes DevicesDataSet before either branch reads it; the row indexes used below are
        ' positions in that table.
        DeviceSession.AppContext.SharedData.LoadDeviceList(Asap3MainForm, DeviceSession.AppContext.RemoteInterface, AppGlobals.IDDeviceToAlter, Asap3.ClsWindowMessaging.ManagerName, False, True, False)

        Dim CurrentDeviceName As String
        Dim CurrentDeviceDescription As String

        ' Both values must be non-empty to take the lookup path; if only one of them is empty, the
        ' operator dialog is shown instead.
        If DeviceName <> "" And Description <> "" Then

            Dim Index_DevicesDataSet As Integer
            'The following loop checks if the name of a device and its description correspond to those 
            'passed in the parameters DeviceName and Description.
            For Index_DevicesDataSet = 0 To DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows.Count - 1
                If DeviceName = CStr(DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows(Index_DevicesDataSet)("DeviceName")) And _
                    Description = CStr(DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows(Index_DevicesDataSet)("Description")) Then

                    ' The first row with that name and description ends the search. If no row
                    ' matches, the sub returns with Device Nothing and SelectedDeviceCount 0.
                    SelectedDeviceCount = 1
                    Device = New Asap3Device(UCase(DeviceSession.AppContext.SharedData.GetDevice_Path_DaStringa(DeviceName) & "\" & DeviceName & ".XML"), DeviceName, _
                                             DeviceSession.AppContext.CommChannels(0).ECTCommObj)

                    Exit Sub
                End If
            Next
        Else

            Dim DeviceListContainer As Asap3.ListContainer
            Dim PartNum As String
            ' Checked-list dialog limited to one choice, cleared before any item is added.
            DeviceListContainer = New Asap3.ListContainer()
            DeviceListContainer.SetTitle("Device")
            DeviceListContainer.ListContainer_Style = DeviceListContainer.CHECKED_LIST
            DeviceListContainer.MultiSelect = False
            DeviceListContainer.ClearList()

            Dim IndexDevicesDataSet As Integer

            Dim defDevice As String = DeviceSession.AppContext.SharedData.LeggiDeviceBaseDaRegistro().Trim().ToUpper()
            For IndexDevicesDataSet = 0 To DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows.Count - 1
                ' And binds tighter than Or, so a row is listed when ChildrenCount is 0, or when
                ' it is negative and the row is marked Main. For example, ChildrenCount -1 with
                ' Main False is skipped, and a positive count is always skipped.
                If CInt(DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows(IndexDevicesDataSet).Item("ChildrenCount")) = 0 _
                   Or _
                   CInt(DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows(IndexDevicesDataSet).Item("ChildrenCount")) < 0 _
                   And _
                   CBool(DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows(IndexDevicesDataSet).Item("Main")) Then

                    CurrentDeviceName = CStr(DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows(IndexDevicesDataSet).Item("DeviceName"))
                    CurrentDeviceDescription = CStr(DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows(IndexDevicesDataSet).Item("Description"))

                    ' A row that passes the filter but has an empty name aborts the whole listing.
                    ' The dialog is discarded and nothing is selected, even if valid rows were
                    ' already added.
                    If CurrentDeviceName <> "" Then
                        Dim DeviceFilePath As String

                        DeviceFilePath = UCase(DeviceSession.AppContext.SharedData.GetDevice_PathAndCompleteName(IndexDevicesDataSet))

                        ' Only rows for which DtbHaAsap returns True reach the list.
                        If DeviceSession.AppContext.SharedData.DtbHaAsap(IndexDevicesDataSet) Then
                            DeviceListContainer.AddItem(CurrentDeviceName, 0, CurrentDeviceDescription)
                        End If
                    Else
                        DeviceListContainer.Close()
                        DeviceListContainer.Dispose()
                        SelectedDeviceCount = 0
                        Device = Nothing
                        Exit Sub
                    End If

                End If
            Next
            ' With no device to offer, the dialog is never shown and the selection stays empty.
            If DeviceListContainer.ListaG.Rows.Count = 0 Then
                DeviceListContainer.Close()
                DeviceListContainer.Dispose()
                SelectedDeviceCount = 0
                Device = Nothing
                Exit Sub
            End If

            'Evidenzia la riga del device base letto dal registro
            For Each ListRow As DataGridViewRow In DeviceListContainer.ListaG.Rows
                ' Cell 1 is trimmed and upper-cased like defDevice before the comparison; if
                ' several rows match, the last one becomes the first selected index.
                PartNum = CStr(ListRow.Cells(1).Value).Trim().ToUpper()
                If PartNum = defDevice Then
                    DeviceListContainer.ListContainer_FirstSelectedIndex = ListRow.Index
                End If
            Next

            Dim OldListVisible As Boolean
            ' enableTimer is forced True while the modal dialog is open, then set back to the
            ' value it had before.
            OldListVisible = Globals.SessionState.enableTimer
            Globals.SessionState.enableTimer = True
            DeviceListContainer.ShowDialog(Asap3MainForm)
            Globals.SessionState.enableTimer = OldListVisible


            If DeviceListContainer.ListContainer_SelectedCount = 0 Then
                SelectedDeviceCount = 0
                Device = Nothing
            Else
                ' Only the first selected entry is used: the loop exits after building Device from
                ' it. The entry is trimmed and upper-cased before the path is formed.
                SelectedDeviceCount = CShort(DeviceListContainer.ListContainer_SelectedCount)

                Dim IndexDevices As Integer
                For IndexDevices = 0 To SelectedDeviceCount - 1
                    CurrentDeviceName = Trim(DeviceListContainer.ListContainer_SelectedString(IndexDevices))
                    CurrentDeviceName = UCase(CurrentDeviceName)
                    Device = New Asap3Device(UCase(DeviceSession.AppContext.SharedData.GetDevice_Path_DaStringa(CurrentDeviceName) & "\" & CurrentDeviceName & ".XML"), CurrentDeviceName, _
                                             DeviceSession.AppContext.CommChannels(0).ECTCommObj)
                    Exit For
                Next
            End If
            DeviceListContainer.Dispose()
        End If

    End Sub


    ''' <summary>
    ''' Returns True when every selected device is loaded; the early return also covers an empty
    ''' selection, since 0 equals 0. Otherwise a device not yet fully defined is read from its XML
    ''' options and its per-device communication data is prepared. Then its channels and, if
    ''' enabled, its calibrations are loaded. A device already fully defined is not reloaded, so the
    ''' result then depends only on the two counts.
    ''' </summary>
    Public Function EnsureDeviceLoaded(ByVal callerform As Form) As Boolean
        'This function loads the configuration, the channels and the calibrations of the device
        'selected by SelectDevice().

        If _loadedDeviceCount = SelectedDeviceCount Then
            Return True
        End If

        'The device is loaded only the first time.
        If Device.fullydefined = False Then
            Dim RealIndex As Integer
            ' Maps the device path to its row in the device list. The same index drives the
            ' options file path, the base name and the property lookup below.
            RealIndex = DeviceSession.AppContext.SharedData.GetDevice_MainIndex(Device.fullpath)

            Dim Device_Options As New System.Data.DataSet
            Dim CurrentDeviceIsEncrypted As Boolean = False
            Dim ReadFlagA As Boolean = False
            Dim ReadFlagB As Boolean = False
            Dim ReadFlagC As Boolean = False
            Dim OverwriteMacro As Boolean = False
            Dim CurrentDeviceName As String

            ' When this read fails, nothing else is loaded and the count stays unchanged, so the
            ' function returns False.
            If DeviceSession.AppContext.SharedData.MyReadXML_device_MACRO(callerform, DeviceSession.AppContext.RemoteInterface, AppGlobals.IDDeviceToAlter, Device_Options, _
                                                  DeviceSession.AppContext.SharedData.GetDevice_PathAndCompleteName(RealIndex), ReadFlagA, 0, ReadFlagB, _
                                                  ReadFlagC, 0, 0, True, CurrentDeviceIsEncrypted, _
                                                  OverwriteMacro, False) Then

                CurrentDeviceName = DeviceSession.AppContext.SharedData.GetDevice_BaseName(RealIndex)
                ' Communication data is keyed by base device name and created once. A new entry's
                ' static table address is reset with Initialize before first use, and IsOK below
                ' decides whether it must still be fetched.
                If Not DeviceSession.AppContext.CommChannels(0).ECTCommObj.DevIDVAR.ContainsKey(CurrentDeviceName) Then
                    Dim newDevIDData As New CalneZa.DeviceMapClass()
                    DeviceSession.AppContext.CommChannels(0).ECTCommObj.DevIDVAR.Add(CurrentDeviceName, newDevIDData)
                    DeviceSession.AppContext.CommChannels(0).ECTCommObj.DevIDVAR(CurrentDeviceName).StaticTableStartAddress.Initialize()
                End If

                Device.deviceIsEncrypted = CurrentDeviceIsEncrypted

                Dim msg_abort As Boolean
                DeviceProperties.GetMainDevicePropertiesByDeviceIndex(DeviceSession.AppContext.SharedData, DeviceSession.AppContext.CommChannels(0).ECTCommObj, PossibleLines, DeviceSession.AppContext.blockLayout, msg_abort, True, _
                                                                      True, Device_Options, CurrentDeviceIsEncrypted, CurrentDeviceName, RealIndex)
                ' The answer id from the device properties is registered only when AnswerIdIndex
                ' returns -1 for this name, so a second load does not add it again.
                If AnswerIdIndex(CurrentDeviceName) = -1 Then
                    RegisterAnswerId(CurrentDeviceName, DeviceSession.AppContext.CommChannels(0).ECTCommObj.DevIDVAR(CurrentDeviceName).AnswerBaseCANId_Application)
                End If
                ' The start address is queried only while it is not yet valid, which keeps an
                ' address obtained on an earlier load.
                If Not DeviceSession.AppContext.CommChannels(0).ECTCommObj.DevIDVAR(CurrentDeviceName).StaticTableStartAddress.IsOK() Then
                    DeviceSession.AppContext.CommChannels(0).ECTCommObj.DevIDVAR(CurrentDeviceName).StaticTableStartAddress = DeviceSession.AppContext.CommChannels(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(DeviceSession.AppContext.blockLayout, CurrentDeviceName, True)
                End If

                ' CurrentIndex starts at 0 and RealCardIndex at True; both are handed to the
                ' loaders and checked after them.
                Dim CurrentIndex As Integer = 0
                Dim RealCardIndex As Boolean = True

                LoadChannels(Device_Options, CurrentDeviceName, CurrentIndex, RealCardIndex)

                ' Calibrations are loaded only when GlobalVariables.CalibrationEnabled is 1; channels are always loaded.
                If GlobalVariables.CalibrationEnabled = 1 Then
                    LoadCalibrations(callerform, Device_Options, CurrentDeviceName, CurrentIndex, RealCardIndex)
                End If


                ' Success needs all three conditions: a valid static table address, CurrentIndex
                ' above 0 and RealCardIndex still True. For example, if CurrentIndex is still 0
                ' here, the device is not counted and the function returns False.
                If DeviceSession.AppContext.CommChannels(0).ECTCommObj.DevIDVAR(CurrentDeviceName).StaticTableStartAddress.IsOK() And _
                    CurrentIndex > 0 And RealCardIndex Then
                    _loadedDeviceCount += 1
                End If
            End If
        End If

        If _loadedDeviceCount = SelectedDeviceCount Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Maps a serial speed index to a baud rate: 0 to 5 give 9600, 19200, 28800, 38400, 57600 and
    ''' 115200. Any other value, such as 6 or -1, falls back to 9600. The argument is ByRef but
    ''' never changed.
    ''' </summary>
    Public Function GetBaudRate(ByRef SerialSpeed As Short) As Integer
        Select Case SerialSpeed
            Case 0
                Return 9600
            Case 1
                Return 19200
            Case 2
                Return 28800
            Case 3
                Return 38400
            Case 4
                Return 57600
            Case 5
                Return 115200
        End Select
        Return 9600
    End Function

    Public Sub CreateVariableGrid(ByRef dataGridTree As DevComponents.DotNetBar.SuperGrid.SuperGridControl, ByVal isReadAuthorization As Boolean)
        '***************************************************************************************************************************
        'Name: CreateVariableGrid()
        'Inputs: 
        ' ByRef dataGridTree: grid object that is returned by the function.
        ' ByVal isReadAuthorization: True for the read time column header, False for the write time column header
        'Action: The function creates a read-only grid with the columns Time, Name, Value, Unit and Emulator_LUN.
        '***************************************************************************************************************************

        Dim ShowTimeColumn As Integer = 1

        ' Inizializzazione datagrid
        dataGridTree = New DevComponents.DotNetBar.SuperGrid.SuperGridControl()
        dataGridTree.LicenseKey = "YOUR-SUPERGRID-LICENSE-KEY"
        ' The caller's variable now refers to a new control, so any grid passed in is not reused.
        ' ReadOnly on the primary grid keeps every cell from being edited.
        dataGridTree.PrimaryGrid.ReadOnly = True
        dataGridTree.Dock = DockStyle.Fill

        'inserimento colonne
        If ShowTimeColumn <> 0 Then
            ' ShowTimeColumn is fixed at 1, so the Time column is always added first; its header
            ' text depends on isReadAuthorization.
            Dim columTimeStamp As New DevComponents.DotNetBar.SuperGrid.GridColumn("Time")
            If isReadAuthorization Then
                columTimeStamp.HeaderText = DeviceSession.AppContext.Lng("frmWinEditor", "ASAP3_READTIME", Nothing)
            Else
                columTimeStamp.HeaderText = DeviceSession.AppContext.Lng("frmWinEditor", "ASAP3_WRITETIME", Nothing)
            End If
            columTimeStamp.FillWeight = 35
            columTimeStamp.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.AllCells
            dataGridTree.PrimaryGrid.Columns.Add(columTimeStamp)
        End If

        Dim columName As New DevComponents.DotNetBar.SuperGrid.GridColumn("Name")
        ' Each header is looked up by its ASAP3_ key in the frmWinEditor section of the language
        ' table. Every column sizes itself to the contents of all its cells.
        columName.HeaderText = DeviceSession.AppContext.Lng("frmWinEditor", "ASAP3_VARIABLENAME", Nothing)
        columName.FillWeight = 40
        columName.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.AllCells
        dataGridTree.PrimaryGrid.Columns.Add(columName)

        Dim columValue As New DevComponents.DotNetBar.SuperGrid.GridColumn("Value")
        columValue.HeaderText = DeviceSession.AppContext.Lng("frmWinEditor", "ASAP3_VARIABLEVALUE", Nothing)
        columValue.FillWeight = 20
        columValue.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.AllCells
        dataGridTree.PrimaryGrid.Columns.Add(columValue)

        Dim columUnit As New DevComponents.DotNetBar.SuperGrid.GridColumn("Unit")
        columUnit.HeaderText = DeviceSession.AppContext.Lng("frmWinEditor", "ASAP3_VARIABLEUNIT", Nothing)
        columUnit.FillWeight = 10
        columUnit.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.AllCells
        dataGridTree.PrimaryGrid.Columns.Add(columUnit)

        Dim columEmulatorLUN As New DevComponents.DotNetBar.SuperGrid.GridColumn("Emulator_LUN")
        columEmulatorLUN.HeaderText = DeviceSession.AppContext.Lng("frmWinEditor", "ASAP3_EMULATORLUN", Nothing)
        columEmulatorLUN.FillWeight = 30
        columEmulatorLUN.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.AllCells
        dataGridTree.PrimaryGrid.Columns.Add(columEmulatorLUN)

        dataGridTree.Visible = True

    End Sub

    ''' <summary>
    ''' Built like CreateVariableGrid but without the Value and Unit columns. Tree buttons and lines
    ''' are shown so that rows can expand to the nested panels that FillGridFromMatrix adds.
    ''' </summary>
    Public Sub CreateLunGrid(ByRef dataGridTree As DevComponents.DotNetBar.SuperGrid.SuperGridControl, ByVal isReadAuthorization As Boolean)
        '***************************************************************************************************************************
        'Name: CreateLunGrid()
        'Inputs: 
        ' ByRef DataGridTree: tree grid object that is returned to the calling function.
        ' isReadAuthorization: True for the read time column header, False for the write time column header
        'Action: The function creates a read-only tree grid with the columns Time, Name and Emulator_LUN.
        '***************************************************************************************************************************

        Dim ShowTimeColumn As Integer = 1

        ' Inizializzazione datagrid
        dataGridTree = New DevComponents.DotNetBar.SuperGrid.SuperGridControl()
        dataGridTree.LicenseKey = "YOUR-SUPERGRID-LICENSE-KEY"
        dataGridTree.PrimaryGrid.ShowTreeButtons = True
        dataGridTree.PrimaryGrid.ShowTreeLines = True
        dataGridTree.PrimaryGrid.ReadOnly = True
        dataGridTree.Dock = DockStyle.Fill

        If ShowTimeColumn <> 0 Then
            Dim columTimeStamp As New DevComponents.DotNetBar.SuperGrid.GridColumn("Time")
            If isReadAuthorization Then
                columTimeStamp.HeaderText = DeviceSession.AppContext.Lng("frmWinEditor", "ASAP3_READTIME", Nothing)
            Else
                columTimeStamp.HeaderText = DeviceSession.AppContext.Lng("frmWinEditor", "ASAP3_WRITETIME", Nothing)
            End If
            columTimeStamp.FillWeight = 35
            columTimeStamp.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.AllCells
            dataGridTree.PrimaryGrid.Columns.Add(columTimeStamp)
        End If

        Dim columName As New DevComponents.DotNetBar.SuperGrid.GridColumn("Name")
        columName.HeaderText = DeviceSession.AppContext.Lng("frmWinEditor", "ASAP3_VARIABLENAME", Nothing)
        columName.FillWeight = 40
        columName.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.AllCells
        dataGridTree.PrimaryGrid.Columns.Add(columName)

        Dim columEmulatorLUN As New DevComponents.DotNetBar.SuperGrid.GridColumn("Emulator_LUN")
        columEmulatorLUN.HeaderText = DeviceSession.AppContext.Lng("frmWinEditor", "ASAP3_EMULATORLUN", Nothing)
        columEmulatorLUN.FillWeight = 30
        columEmulatorLUN.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.AllCells
        dataGridTree.PrimaryGrid.Columns.Add(columEmulatorLUN)

        dataGridTree.Visible = True

    End Sub

    ''' <summary>
    ''' Compares before rebuilding, so repeated calls with unchanged data leave the existing panel
    ''' and its cells alone. Dati is indexed (row, column). The panel is compared cell by cell only
    ''' when it has UBound(Dati, 1) + 1 rows and UBound(Dati, 2) + 1 columns.
    ''' </summary>
    Public Sub FillGridFromMatrix(ByVal DataGrid As DevComponents.DotNetBar.SuperGrid.GridRow, _
                                  ByVal Dati As String(,))
        '***************************************************************************************************************************
        'Name: FillGridFromMatrix()
        'Inputs: 
        ' DataGrid: row element of the tree grid that is updated
        ' Dati: matrix of strings whose content should be shown under the row
        'Action: If the panel under the row does not already hold exactly the content of the matrix, the function
        ' replaces it with a new panel built from the matrix.
        '***************************************************************************************************************************

        ' Controllo che la struttura dei dati sia simile
        Dim ControlloOK As Boolean = True
        Dim Tabella As DevComponents.DotNetBar.SuperGrid.GridPanel

        ' A row with no child panel is always rebuilt.
        If DataGrid.Rows.Count = 0 Then
            ControlloOK = False
        Else
            ' The first child of the row must be a GridPanel, as this method itself adds; CType
            ' raises an InvalidCastException for any other row type.
            Tabella = CType(DataGrid.Rows(0), DevComponents.DotNetBar.SuperGrid.GridPanel)

            'Se la tabella preesistente e la matrice in ingresso sono grandi uguale allora 
            '      controllo il contenuto
            'Altrimenti la considero non simile 
            If Tabella.Columns.Count <> UBound(Dati, 2) + 1 Or _
                Tabella.Rows.Count <> UBound(Dati, 1) + 1 Then
                ' Example: a 3 by 2 matrix gives UBound(Dati, 1) = 2 and UBound(Dati, 2) = 1. Only
                ' a panel with exactly 3 rows and 2 columns is compared; any other size is
                ' rebuilt.
                ControlloOK = False
            Else

                'Nella tabella preesistente verifico se il contenuto desiderato è gia presente
                For RRig As Integer = 0 To UBound(Dati, 1)
                    ' Cell values are compared as text through CStr. The walk stops at the first
                    ' differing cell, and the outer loop then stops as well.
                    Dim Riga As DevComponents.DotNetBar.SuperGrid.GridRow = CType(Tabella.Rows(RRig), DevComponents.DotNetBar.SuperGrid.GridRow)
                    For RCol As Integer = 0 To UBound(Dati, 2)
                        'Se anche una sola cella non presenta il contenuto desiderato ....
                        If CStr(Riga.Cells(RCol).Value) <> Dati(RRig, RCol) Then
                            '......imposto ControlloOK a False
                            ControlloOK = False
                            Exit For
                        End If
                    Next
                    'Se anche una sola riga non presenta il contenuto desiderato, perdo l'interesse alle righe successive
                    If ControlloOK = False Then
                        Exit For
                    End If
                Next

            End If
        End If

        'Se la struttura o il contenuto sono diversi
        If ControlloOK = False Then
            'Aggiorno la tabella preesistente ...
            DataGrid.Rows.Clear()

            ' Rows.Clear ran first, so the row now holds this panel as its only child, which is
            ' what the next call's check on Rows(0) expects.
            Dim ColonnaAuth As New DevComponents.DotNetBar.SuperGrid.GridPanel
            ColonnaAuth.ReadOnly = True
            ColonnaAuth.ColumnAutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
            ColonnaAuth.AllowRowResize = False
            ColonnaAuth.AllowRowHeaderResize = False
            ' Column and panel headers are hidden, so the header texts taken from row 0 are not
            ' displayed. Row 0 still appears as an ordinary data row, because the row loop below
            ' starts at 0.
            ColonnaAuth.ColumnHeader.Visible = False
            ColonnaAuth.Header.Visible = False

            For RCol As Integer = 0 To UBound(Dati, 2)
                'Each column takes as header text the value of the first row of the matrix
                Dim columEmulatorLUN As New DevComponents.DotNetBar.SuperGrid.GridColumn("col" & RCol.ToString().Trim())
                columEmulatorLUN.HeaderText = Dati(0, RCol)
                ColonnaAuth.Columns.Add(columEmulatorLUN)
            Next

            'Create the rows and set the cell values
            For RRig As Integer = 0 To UBound(Dati, 1)
                ' Each matrix row becomes one GridRow with its cells added in column order. Cell
                ' RCol therefore holds Dati(RRig, RCol), the same position the comparison above
                ' reads.
                Dim Lun As New DevComponents.DotNetBar.SuperGrid.GridRow

                For RCol As Integer = 0 To UBound(Dati, 2)
                    'Assign the value of the respective matrix cell to a column
                    Lun.Cells.Add(New DevComponents.DotNetBar.SuperGrid.GridCell(Dati(RRig, RCol)))
                Next

                ColonnaAuth.Rows.Add(Lun)

            Next

            DataGrid.Rows.Add(ColonnaAuth)

        End If

    End Sub


End Module


End Namespace
