' Holds the editor's process-wide state as module fields, along with the routines that fill that
' state at start-up. StartApplication checks the communication server's registry entry and the
' version it needs, shows the main window, and restores a workspace or opens the editor or the
' start panel. After that it exports the workspace. LoadSettings reads each per-user option
' through SharedData and checks it against its allowed values, writing a default back when a value
' is missing or out of range. It then chains into Carica_PermettiRampe and
' Carica_PermetteEditSoftPoints for the grid and chart options. UpdateUiState reruns that whole
' chain, and ResetCalibrationState rebuilds the grid value container that VectorView returns.
Imports System.Globalization
Imports DevComponents.TreeGX
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports Nevron.Chart.WinForm.Controls

Namespace CalibrationEditor
''' <summary>
''' As a Module, every member here is shared, and code can reach it without the module name wherever
''' the namespace is in scope, so any form can read or change these fields directly.
''' </summary>
Module ApplicationModule

#Region "Dichiarazione Variabili Moduli"

  ''' <summary>
  ''' Three labels at indexes 0 to 2, which is the same range LoadSettings allows for both KeyField
  ''' settings.
  ''' </summary>
  Public FieldLabels As New List(Of String)({"Factory name", "Display name", "ASAP name"})

  ''' <summary>
  ''' Passed with RemoteDeviceManagement and the current user name into every settings read and
  ''' write in this module, so it is set before LoadSettings or either Carica_ routine runs.
  ''' </summary>
  Public CurrentAlterDevice As DorroLio.EvmeLor.AlterDeviceEnum
  Public IsDirty As Boolean = False
  Public Warnings As New List(Of String)

  ''' <summary>
  ''' Stays Nothing until ResetCalibrationState creates it, and VectorView returns this same
  ''' reference, so callers see the replacement after each reset.
  ''' </summary>
  Public ContentArray As TalvaLor.ContenutoArray

  ''' <summary>
  ''' Its colours and horizontal line thickness are filled by Carica_PermetteEditSoftPoints, and
  ''' colours are kept as the integer form that QBColor returns.
  ''' </summary>
  Public GraphSettings As CalneZa.EvneZa.Graph_variables

  ''' <summary>
  ''' Set by Carica_PermetteEditSoftPoints: when the stored value is missing or unknown, the 3D flag
  ''' defaults to True and the 2D flag defaults to False.
  ''' </summary>
  Public Vertical3DAlignment As Boolean
  Public Vertical2DAlignment As Boolean

  Public PendingCount As Integer

  ''' <summary>
  ''' Filled by InitializeImages, where each image's index is its position in the add order, so the
  ''' indexes other code uses depend on that order.
  ''' </summary>
  Public ToolbarImages As ImageList
  Public CompareCheckImages As ImageList

  Public AboutDialog As CalneZa.AboutBox

  Public GpsSettings As CalneZa.ECTGPSettings

  ''' <summary>
  ''' The object through which all settings in this module are read, written and deleted
  ''' (Carica_Settaggi, Salva_Settaggi, Cancella_Settaggi).
  ''' </summary>
  Public SharedData As DorroLio.EvmeLor
  Public DeviceScanner As TalvaLor.ECTScanForDevice

  Public CalibrationEditor As TalvaLor.CalibrationModifier

  Public RemoteDeviceStarter As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
  ''' <summary>
  ''' Passed as the first argument of every settings call here, together with CurrentAlterDevice.
  ''' </summary>
  Public RemoteDeviceManagement As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface

  Public RemoteChartStarter As RemotableChartValueGetSetStartStop.RemotableChartValueGetSetStartStopClass
  Public RemoteChartValues As RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface

  Public LocalSharedData As DorroLio.EvmeLor

  ''' <summary>
  ''' Set by InitializeImages to a clone of the control default font, so later changes to this font
  ''' object do not touch Control.DefaultFont.
  ''' </summary>
  Public DefaultFont As Font

  Public CurrentUser As String

  Public IsBusy As Boolean

  Public SettingsDataSet As DataSet

  Public CalibrationDataSet As DataSet

#End Region

#Region "Metodi pubblici"
  Public Sub ReservedHook()
  End Sub

  ''' <summary>
  ''' Registers the chart library license, then builds both image lists and the default font. The
  ''' image lists are rebuilt from scratch on each call, which replaces any list assigned earlier.
  ''' </summary>
  Public Sub InitializeImages()
    ' The license is handed to the chart library's license manager and the manager is locked right
    ' after, before any chart work in the rest of the program.
    Dim myLicense As New Nevron.NLicense("NEVRON-LICENSE-KEY")
    Nevron.NLicenseManager.Instance.SetLicense(myLicense)
    Nevron.NLicenseManager.Instance.LockLicense = True

    ' The trailing numbers are the indexes. The same picture sits at several indexes (graph at 10
    ' to 12, disable at 14 to 19, linearizzazione at 2 and 26), so inserting or removing an entry
    ' shifts every later index.
    ToolbarImages = New ImageList

    ToolbarImages.Images.Add(My.Resources.piu) '0
    ToolbarImages.Images.Add(My.Resources.meno) '1
    ToolbarImages.Images.Add(My.Resources.linearizzazione) '2
    ToolbarImages.Images.Add(My.Resources.breakpoint) '3
    ToolbarImages.Images.Add(My.Resources.breakpoint_aggiungi) '4
    ToolbarImages.Images.Add(My.Resources.breakpoint_aggiungi_n) '5
    ToolbarImages.Images.Add(My.Resources.BreakPoint_delete) '6
    ToolbarImages.Images.Add(My.Resources.record) '7
    ToolbarImages.Images.Add(My.Resources.undo) '8
    ToolbarImages.Images.Add(My.Resources.spreadsheet_16x16) '9
    ToolbarImages.Images.Add(My.Resources.graph) '10
    ToolbarImages.Images.Add(My.Resources.graph) '11
    ToolbarImages.Images.Add(My.Resources.graph) '12
    ToolbarImages.Images.Add(My.Resources._3d_gr) '13
    ToolbarImages.Images.Add(My.Resources.disable) '14
    ToolbarImages.Images.Add(My.Resources.disable) '15
    ToolbarImages.Images.Add(My.Resources.disable) '16
    ToolbarImages.Images.Add(My.Resources.disable) '17
    ToolbarImages.Images.Add(My.Resources.disable) '18
    ToolbarImages.Images.Add(My.Resources.disable) '19
    ToolbarImages.Images.Add(My.Resources.export_icon_16) '20
    ToolbarImages.Images.Add(My.Resources.print_printer_32x32) '21
    ToolbarImages.Images.Add(My.Resources.reload) '22
    ToolbarImages.Images.Add(My.Resources.back_16x16) '23
    ToolbarImages.Images.Add(My.Resources.emptyimage) '24
    ToolbarImages.Images.Add(My.Resources.Table_Selection_Coloumn) '25
    ToolbarImages.Images.Add(My.Resources.linearizzazione) '26

    ' Three images at indexes 0, 1 and 2, in the order they are added.
    CompareCheckImages = New ImageList

    CompareCheckImages.Images.Add(My.Resources.CompareCheck3_disabled)
    CompareCheckImages.Images.Add(My.Resources.CompareCheck3_ING)
    CompareCheckImages.Images.Add(My.Resources.CompareCheck3_BB)

    ' Clone returns a new Font object, which the CType narrows from Object back to Font.
    DefaultFont = CType(Control.DefaultFont.Clone, Font)

  End Sub

  ''' <summary>
  ''' Every option follows one pattern. The stored string is read, and if it is non-empty it is
  ''' converted and checked against its allowed set; an out-of-set value is replaced by the default
  ''' and written back. A missing value gets the default written so the next read finds it. For
  ''' example, a stored Learn value of "2" becomes 0 and "0" is saved. Non-numeric text makes CInt
  ''' or CShort throw, and nothing in this method catches that.
  ''' </summary>
  Public Sub LoadSettings()
    ' One flag shared by the KeyField reads and the SortedColumn0 read below, so its value at the
    ' sort test comes from the last call that received it.
    Dim ee As Boolean = False
    'Carica impostazione CDFX
    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "CDFX", "KeyField", False) <> "") Then
      ' Allowed values are 0 to 2, so a stored "3" is reset to 0 and "0" is written back.
      AppState.CalibrationGlobals.PrimaryKeyField = CInt(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "CDFX", "KeyField", ee))
      If (AppState.CalibrationGlobals.PrimaryKeyField < 0 Or AppState.CalibrationGlobals.PrimaryKeyField > 2) Then
        AppState.CalibrationGlobals.PrimaryKeyField = 0
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "CDFX", "KeyField", CStr(CInt(AppState.CalibrationGlobals.PrimaryKeyField)), , False)
      End If
    Else
      ' Missing key: 0 is both used and persisted.
      AppState.CalibrationGlobals.PrimaryKeyField = 0
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "CDFX", "KeyField", CStr(CInt(AppState.CalibrationGlobals.PrimaryKeyField)), , False)
    End If

    'Carica impostazione ECSX
    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ECSX", "KeyField", False) <> "") Then
      ' Same rule as the CDFX key, with the number cast to KeyFieldEnum before the 0 to 2 range
      ' test.
      AppState.CalibrationGlobals.SecondaryKeyField = CType(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ECSX", "KeyField", ee), TalvaLor.Calibration.KeyFieldEnum)
      If (AppState.CalibrationGlobals.SecondaryKeyField < 0 Or AppState.CalibrationGlobals.SecondaryKeyField > 2) Then
        AppState.CalibrationGlobals.SecondaryKeyField = 0
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ECSX", "KeyField", CStr(CInt(AppState.CalibrationGlobals.SecondaryKeyField)), , False)
      End If
    Else
      AppState.CalibrationGlobals.SecondaryKeyField = 0
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ECSX", "KeyField", CStr(CInt(AppState.CalibrationGlobals.SecondaryKeyField)), , False)
    End If

    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorChildContainer", "Type", False) <> "") Then
      ' Only 0 and 1 are kept; for example "4" becomes 0 and is saved.
      ApplicationState.CalibrationWindowModule.CalibrationLayoutMode = CShort(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorChildContainer", "Type", False))
      If (ApplicationState.CalibrationWindowModule.CalibrationLayoutMode <> 0 And ApplicationState.CalibrationWindowModule.CalibrationLayoutMode <> 1) Then
        ApplicationState.CalibrationWindowModule.CalibrationLayoutMode = 0
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorChildContainer", "Type", CStr(ApplicationState.CalibrationWindowModule.CalibrationLayoutMode), , False)
      End If
    Else
      ApplicationState.CalibrationWindowModule.CalibrationLayoutMode = 0
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorChildContainer", "Type", CStr(ApplicationState.CalibrationWindowModule.CalibrationLayoutMode), , False)
    End If

    'Carica impostazione che forza la modalità alternate array
    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorAlwaysAlternateTreeArray", "Enabled", False) <> "") Then
      ' The alternate tree array option is stored in PendingCalibrationIndex, again limited to 0
      ' or 1.
      ApplicationState.CalibrationWindowModule.PendingCalibrationIndex = CInt(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorAlwaysAlternateTreeArray", "Enabled", False))
      If (ApplicationState.CalibrationWindowModule.PendingCalibrationIndex <> 0 And ApplicationState.CalibrationWindowModule.PendingCalibrationIndex <> 1) Then
        ApplicationState.CalibrationWindowModule.PendingCalibrationIndex = 0
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorAlwaysAlternateTreeArray", "Enabled", CStr(ApplicationState.CalibrationWindowModule.PendingCalibrationIndex), , False)
      End If
    Else
      ApplicationState.CalibrationWindowModule.PendingCalibrationIndex = 0
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorAlwaysAlternateTreeArray", "Enabled", CStr(ApplicationState.CalibrationWindowModule.PendingCalibrationIndex), , False)
    End If
    ' The menu check mirrors the value just loaded, so it is checked only when the value is 1.
    ' Accessing My.Forms.MainWindow creates the default form instance if it does not exist yet.
    My.Forms.MainWindow.alternatetreearrayviewmenu2.Checked = (ApplicationState.CalibrationWindowModule.PendingCalibrationIndex = 1)

    ' The returned string is dropped here; only ee is tested afterwards.
    SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor", "SortedColumn0", ee)
    If (ee = False) Then
      ' One-off sort reset, run only when EditorSortEnable is stored as 1.
      If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorSortEnable", "Enabled", False) <> "") Then
        Dim lst As Short = CShort(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorSortEnable", "Enabled", False))
        If (lst = 1) Then
          Dim oste As SortOrder = SortOrder.Ascending
          ' CStr(0).Trim gives "0", so the key is SortMode0. Its value is
          ' CInt(SortOrder.Ascending), which is 1, so "1" is written here and for SortMode1 below.
          SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor", "SortMode" + CStr(0).Trim, CStr(CInt(oste)), , False)

          SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor", "SortMode" + CStr(1).Trim, CStr(CInt(oste)), , False)


          Dim sortvalint As Integer = 0
          ' Both SortedColumn0 and SortedColumn1 are set to "0".
          SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor", "SortedColumn" + CStr(0).Trim, CStr(sortvalint), , False)

          SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor", "SortedColumn" + CStr(1).Trim, CStr(sortvalint), , False)
          lst = 0
          ' Deleting the EditorSortEnable key makes the next load find it empty, so the reset
          ' happens only once; resetting lst has no effect outside this block.
          SharedData.Cancella_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorSortEnable", "Enabled", False)
        End If
      End If
    End If

    ' The same 0 or 1 rule with default 0 applies to Learn, SetupMap, CompareAlways, ShowInfoArea,
    ' ShowArrayInfo, SwapCurveAxes and SwapMapAxes. Each one fills its own CalibrationGlobals
    ' field.
    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Learn", "Enabled", False) <> "") Then
      AppState.CalibrationGlobals.NewMapLearnCount = CShort(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Learn", "Enabled", False))
      If (AppState.CalibrationGlobals.NewMapLearnCount <> 0 And AppState.CalibrationGlobals.NewMapLearnCount <> 1) Then
        AppState.CalibrationGlobals.NewMapLearnCount = 0
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Learn", "Enabled", CStr(AppState.CalibrationGlobals.NewMapLearnCount), , False)
      End If
    Else
      AppState.CalibrationGlobals.NewMapLearnCount = 0
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Learn", "Enabled", CStr(AppState.CalibrationGlobals.NewMapLearnCount), , False)
    End If

    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "SetupMap", "Enabled", False) <> "") Then
      AppState.CalibrationGlobals.NewMapSetupCount = CShort(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "SetupMap", "Enabled", False))
      If (AppState.CalibrationGlobals.NewMapSetupCount <> 0 And AppState.CalibrationGlobals.NewMapSetupCount <> 1) Then
        AppState.CalibrationGlobals.NewMapSetupCount = 0
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "SetupMap", "Enabled", CStr(AppState.CalibrationGlobals.NewMapSetupCount), , False)
      End If
    Else
      AppState.CalibrationGlobals.NewMapSetupCount = 0
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "SetupMap", "Enabled", CStr(AppState.CalibrationGlobals.NewMapSetupCount), , False)
    End If

    'carica mostra allarme storico cambio nome e data
    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "NameAndDateChange", "Enabled", False) <> "") Then
      ' The name and date change option is stored in ExportCount.
      AppState.CalibrationGlobals.ExportCount = CShort(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "NameAndDateChange", "Enabled", False))
      If (AppState.CalibrationGlobals.ExportCount <> 0 And AppState.CalibrationGlobals.ExportCount <> 1) Then
        AppState.CalibrationGlobals.ExportCount = 0
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "NameAndDateChange", "Enabled", CStr(AppState.CalibrationGlobals.ExportCount), , False)
      End If
    Else
      ' Unlike the others, a missing value here defaults to 1, while an invalid stored value still
      ' falls back to 0. So an empty key gives 1 and "7" gives 0.
      AppState.CalibrationGlobals.ExportCount = 1
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "NameAndDateChange", "Enabled", CStr(AppState.CalibrationGlobals.ExportCount), , False)
    End If

    'carica mostra richiesta conferma prima del trasferimento allarme storico cambio nome e data
    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "NameAndDateChangeConfirmationRequest", "Enabled", False) <> "") Then
      ' The confirmation request option is stored in SavedCount.
      AppState.CalibrationGlobals.SavedCount = CShort(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "NameAndDateChangeConfirmationRequest", "Enabled", False))
      If (AppState.CalibrationGlobals.SavedCount <> 0 And AppState.CalibrationGlobals.SavedCount <> 1) Then
        AppState.CalibrationGlobals.SavedCount = 0
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "NameAndDateChangeConfirmationRequest", "Enabled", CStr(AppState.CalibrationGlobals.SavedCount), , False)
      End If
    Else
      ' Same asymmetry as above: missing gives 1 and is saved as "1".
      AppState.CalibrationGlobals.SavedCount = 1
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "NameAndDateChangeConfirmationRequest", "Enabled", CStr(AppState.CalibrationGlobals.SavedCount), , False)
    End If

    'carica mostra Compareall
    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "CompareAlways", "Enabled", False) <> "") Then
      AppState.CalibrationGlobals.OffsetValue = CShort(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "CompareAlways", "Enabled", False))
      If (AppState.CalibrationGlobals.OffsetValue <> 0 And AppState.CalibrationGlobals.OffsetValue <> 1) Then
        AppState.CalibrationGlobals.OffsetValue = 0
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "CompareAlways", "Enabled", CStr(AppState.CalibrationGlobals.OffsetValue), , False)
      End If
    Else
      AppState.CalibrationGlobals.OffsetValue = 0
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "CompareAlways", "Enabled", CStr(AppState.CalibrationGlobals.OffsetValue), , False)
    End If

    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ShowInfoArea", "Enabled", False) <> "") Then
      AppState.CalibrationGlobals.TimeoutSeconds = CShort(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ShowInfoArea", "Enabled", False))
      If (AppState.CalibrationGlobals.TimeoutSeconds <> 0 And AppState.CalibrationGlobals.TimeoutSeconds <> 1) Then
        AppState.CalibrationGlobals.TimeoutSeconds = 0
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ShowInfoArea", "Enabled", CStr(AppState.CalibrationGlobals.TimeoutSeconds), , False)
      End If
    Else
      AppState.CalibrationGlobals.TimeoutSeconds = 0
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ShowInfoArea", "Enabled", CStr(AppState.CalibrationGlobals.TimeoutSeconds), , False)
    End If

    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ShowArrayInfo", "Enabled", False) <> "") Then
      AppState.CalibrationGlobals.MaxRetries = CShort(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ShowArrayInfo", "Enabled", False))
      If (AppState.CalibrationGlobals.MaxRetries <> 0 And AppState.CalibrationGlobals.MaxRetries <> 1) Then
        AppState.CalibrationGlobals.MaxRetries = 0
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ShowArrayInfo", "Enabled", CStr(AppState.CalibrationGlobals.MaxRetries), , False)
      End If
    Else
      AppState.CalibrationGlobals.MaxRetries = 0
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ShowArrayInfo", "Enabled", CStr(AppState.CalibrationGlobals.MaxRetries), , False)
    End If

    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "SwapCurveAxes", "Enabled", False) <> "") Then
      AppState.CalibrationGlobals.RowCount = CShort(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "SwapCurveAxes", "Enabled", False))
      If (AppState.CalibrationGlobals.RowCount <> 0 And AppState.CalibrationGlobals.RowCount <> 1) Then
        AppState.CalibrationGlobals.RowCount = 0
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "SwapCurveAxes", "Enabled", CStr(AppState.CalibrationGlobals.RowCount), , False)
      End If
    Else
      AppState.CalibrationGlobals.RowCount = 0
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "SwapCurveAxes", "Enabled", CStr(AppState.CalibrationGlobals.RowCount), , False)
    End If

    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "SwapMapAxes", "Enabled", False) <> "") Then
      AppState.CalibrationGlobals.ColumnCount = CShort(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "SwapMapAxes", "Enabled", False))
      If (AppState.CalibrationGlobals.ColumnCount <> 0 And AppState.CalibrationGlobals.ColumnCount <> 1) Then
        AppState.CalibrationGlobals.ColumnCount = 0
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "SwapMapAxes", "Enabled", CStr(AppState.CalibrationGlobals.ColumnCount), , False)
      End If
    Else
      AppState.CalibrationGlobals.ColumnCount = 0
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "SwapMapAxes", "Enabled", CStr(AppState.CalibrationGlobals.ColumnCount), , False)
    End If

    ' The zoom level is reset to 1 on every call, including each rerun through UpdateUiState.
    AppState.CalibrationGlobals.ZoomLevel = 1

    ' The chart initializer runs before the grid and chart colour options are loaded by the
    ' chained Carica_ calls.
    ChartState.ChartInitializer.Initialize()
    ' This call also runs Carica_PermetteEditSoftPoints at its end, so one call covers both
    ' groups.
    Carica_PermettiRampe()

    Try
      ' The registry read is given 0 as its default argument. Any exception, including a failed
      ' CShort conversion, is printed and the language falls back to 0.
      AppState.CalibrationGlobals.LanguageId = CShort(CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue(False, "Default Language", 0))
    Catch ex As Exception
      CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
      AppState.CalibrationGlobals.LanguageId = 0
    End Try
    ' Language 0 selects mode 1, and any other id selects mode 0.
    If (AppState.CalibrationGlobals.LanguageId = 0) Then
      AppState.CalibrationGlobals.LanguageMode = 1
    Else
      AppState.CalibrationGlobals.LanguageMode = 0
    End If

    ' Str puts a leading space before a non-negative number, so Trim is needed: id 2 gives " 2"
    ' and then "L2", and id 0 gives "L0".
    AppState.CalibrationGlobals.LanguageCode = "L" + Trim(Str(AppState.CalibrationGlobals.LanguageId))

    Dim wwhotoclc As String

    ' Only exactly "1" or "0" is accepted. Anything else, the empty string included, turns hidden
    ' nodes off and saves "0".
    wwhotoclc = SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor_Collector_Groups", "Enabled", False)
    Select Case wwhotoclc
      Case "1"
        App.Calibration.CalibrationGridHelper.ShowHiddenNodes = True
      Case "0"
        App.Calibration.CalibrationGridHelper.ShowHiddenNodes = False
      Case Else
        App.Calibration.CalibrationGridHelper.ShowHiddenNodes = False
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor_Collector_Groups", "Enabled", "0", , False)
    End Select
  End Sub


  ''' <summary>
  ''' Loads the grid editing options and then the chart options. LoadSettings calls it after the
  ''' chart initializer, and it can also be called alone to reload only these groups.
  ''' </summary>
  Public Sub Carica_PermettiRampe()
    'Gestione SHOWALLBP
    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorShowAllBP", "Enabled", False) <> "") Then
      ' Kept to 0 or 1, defaulting to 0 when missing or invalid.
      App.Calibration.CalibrationGridHelper.CalibrationModeFlags = CShort(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorShowAllBP", "Enabled", False))
      If (App.Calibration.CalibrationGridHelper.CalibrationModeFlags <> 0 And App.Calibration.CalibrationGridHelper.CalibrationModeFlags <> 1) Then
        App.Calibration.CalibrationGridHelper.CalibrationModeFlags = 0
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorShowAllBP", "Enabled", CStr(App.Calibration.CalibrationGridHelper.CalibrationModeFlags), , False)
      End If
    Else
      App.Calibration.CalibrationGridHelper.CalibrationModeFlags = 0
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorShowAllBP", "Enabled", CStr(App.Calibration.CalibrationGridHelper.CalibrationModeFlags), , False)
    End If

    Dim readed As String
    ' "1" enables and "0" disables; any other text, or nothing, disables the option and saves "0".
    readed = SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor_Dynamic_Edit_Point", "Enabled", False)
    If (readed = "1") Then
      App.Calibration.CalibrationGridHelper.DynamicEditPointEnabled = True
    ElseIf (readed = "0") Then
      App.Calibration.CalibrationGridHelper.DynamicEditPointEnabled = False
    Else
      App.Calibration.CalibrationGridHelper.DynamicEditPointEnabled = False
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor_Dynamic_Edit_Point", "Enabled", "0", False, False)
    End If

    'Gestione abilitazione e disabilitazione CONFIRM FOR CALIBRATION CHANING IN ARRAY
    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ConfirmCalibrationArrayChange_Online", "Enabled", False) <> "") Then
      ' Index 1 holds the online confirm flag. Any non-empty value other than "1" reads as False
      ' and is left stored as it is, with no rewrite.
      App.Calibration.CalibrationGridHelper.ColumnEnabledFlags(1) = (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ConfirmCalibrationArrayChange_Online", "Enabled", False) = "1")
    Else
      ' A missing key gives True, and the flag, converted by BoolToInt01, is then saved.
      App.Calibration.CalibrationGridHelper.ColumnEnabledFlags(1) = True
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ConfirmCalibrationArrayChange_Online", "Enabled", CStr(CInt(CalneZa.MathModule.BoolToInt01(App.Calibration.CalibrationGridHelper.ColumnEnabledFlags(1)))), , False)
    End If
    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ConfirmCalibrationArrayChange_Offline", "Enabled", False) <> "") Then
      ' Index 0 holds the offline flag, with the same rules as the online one.
      App.Calibration.CalibrationGridHelper.ColumnEnabledFlags(0) = (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ConfirmCalibrationArrayChange_Offline", "Enabled", False) = "1")
    Else
      App.Calibration.CalibrationGridHelper.ColumnEnabledFlags(0) = True
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "ConfirmCalibrationArrayChange_Offline", "Enabled", CStr(CInt(CalneZa.MathModule.BoolToInt01(App.Calibration.CalibrationGridHelper.ColumnEnabledFlags(0)))), , False)
    End If

    ' Chains into the chart colour and alignment options.
    Carica_PermetteEditSoftPoints()
  End Sub

  ''' <summary>
  ''' Fills GraphSettings and the two chart alignment flags, writing a default for each key that is
  ''' missing. Unlike LoadSettings, the colour values are not range checked.
  ''' </summary>
  Public Sub Carica_PermetteEditSoftPoints()

    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "BackColor", False) <> "") Then
      ' Val reads only the leading numeric part and returns 0 for text without one, so "12abc"
      ' gives 12 and "abc" gives black (0) rather than an exception. A number beyond the Integer
      ' range still overflows in CInt.
      GraphSettings.background_color = CInt(Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "BackColor", False)))
    Else
      ' QBColor(15) is 16777215, so a new profile stores "16777215" for the background.
      GraphSettings.background_color = QBColor(15)
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "BackColor", CStr(GraphSettings.background_color), , False)
    End If

    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "GridColor", False) <> "") Then
      GraphSettings.Grid_color = CInt(Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "GridColor", False)))
    Else
      GraphSettings.Grid_color = QBColor(7)
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "GridColor", CStr(GraphSettings.Grid_color), , False)
    End If

    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "LinesColor", False) <> "") Then
      GraphSettings.llines_color = CInt(Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "LinesColor", False)))
    Else
      GraphSettings.llines_color = QBColor(9)
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "LinesColor", CStr(GraphSettings.llines_color), , False)
    End If

    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "HLineColor", False) <> "") Then
      GraphSettings.hline_color = CInt(Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "HLineColor", False)))
    Else
      GraphSettings.hline_color = QBColor(12)
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "HLineColor", CStr(GraphSettings.hline_color), , False)
    End If

    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "HLineThickness", False) <> "") Then
      ' This value is converted with CShort and not Val, so non-numeric text throws here, unlike
      ' the colour reads.
      GraphSettings.hline_thickness = CShort(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "HLineThickness", False))
    Else
      ' The default thickness is 2.
      GraphSettings.hline_thickness = 2
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "HLineThickness", CStr(GraphSettings.hline_thickness), , False)
    End If

    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "CursorColor", False) <> "") Then
      GraphSettings.cursor_color = CInt(Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "CursorColor", False)))
    Else
      GraphSettings.cursor_color = QBColor(9)
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "CursorColor", CStr(GraphSettings.cursor_color), , False)
    End If

    If (SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "CurrentValueColor", False) <> "") Then
      GraphSettings.currentvalue_color = CInt(Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "CurrentValueColor", False)))
    Else
      GraphSettings.currentvalue_color = QBColor(12)
      SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "EditorGraph", "CurrentValueColor", CStr(GraphSettings.currentvalue_color), , False)
    End If

    Dim bbread As String

    bbread = SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor_3DChart_Alignment", "Vertical", False)
    Select Case bbread
      Case "1"
        Vertical3DAlignment = True
      Case "0"
        Vertical3DAlignment = False
      Case Else
        ' A missing or unknown value turns the 3D alignment vertical and saves "1".
        Vertical3DAlignment = True
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor_3DChart_Alignment", "Vertical", "1", False, False)
    End Select

    bbread = SharedData.Carica_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor_2DChart_Alignment", "Vertical", False)
    Select Case bbread
      Case "1"
        Vertical2DAlignment = True
      Case "0"
        Vertical2DAlignment = False
      Case Else
        ' For 2D the fallback is the opposite: False, saved as "0".
        Vertical2DAlignment = False
        SharedData.Salva_Settaggi(RemoteDeviceManagement, CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor_2DChart_Alignment", "Vertical", "0", False, False)
    End Select

  End Sub

  ''' <summary>
  ''' Clears the connection state and cursor selection, re-enables the XML formats, and replaces the
  ''' grid container and colour grid, so any data held in them is dropped.
  ''' </summary>
  Public Sub ResetCalibrationState()
    ApplicationState.CalibrationWindowModule.LastConnectionState = 0
    ApplicationState.CalibrationWindowModule.LastServerAccessible = True
    FeatureAccess.CursorManager.SelectedIndex = -1
    CalibrationFiles.CalibrationLoader.XmlFormatsEnabled = True
    ' A new object, so earlier references obtained through VectorView keep pointing at the old
    ' container.
    ContentArray = New TalvaLor.ContenutoArray(4)
    ' VB upper bounds are inclusive, so this gives 5 by 3 by 3, which is 45 elements. Without
    ' Preserve, all previous entries are lost.
    ReDim AppState.CalibrationGlobals.ColorGrid(4, 2, 2)

  End Sub

  Public Sub UpdateStatusBarUser()

    ' Builds " <label>: <user> " from the localized STATUSBAR_USER text, so a label "User" and
    ' user "op1" give " User: op1 ". Items(0) has to exist on the status bar.
    My.Forms.MainWindow.StatusBar.Items(0).Text = " " + Localization.LanguageStrings.GetLocalizedString("frmMDI", "STATUSBAR_USER", Nothing).Trim + ": " + FileChangeNotifier.AppSettingsKeys.CurrentUserName + " "
    My.Forms.MainWindow.StatusBar.Items(0).AutoSize = True
    My.Forms.MainWindow.StatusBar.Items(0).Visible = True

  End Sub

  ''' <summary>
  ''' The start-up sequence. The order matters: the server checks come first and can end the
  ''' process, the window is shown before fonts and the start control are set, and the main menu is
  ''' enabled only after the workspace export.
  ''' </summary>
  Public Sub StartApplication()

    Dim nfi As NumberFormatInfo
    nfi = New CultureInfo("", True).NumberFormat

    ' The tick count at start-up is stored in LastStandbyCheckTime.
    AppState2.CalibrationEditorModule.LastStandbyCheckTime = My.Computer.Clock.TickCount

    Dim readedstring As String
    readedstring = CalneZa.RegistryUtilityModule.GetEcuComServerRegistryValue("Class")

    ' With no registry Class value, the user is told and End stops the process at once, so nothing
    ' after this runs.
    If (readedstring = "") Then

      MsgBox("Can't find 'ECServer TCP/IP'!" + vbCrLf + "Install ECServer TCP/IP application.", MsgBoxStyle.Critical, "Error")
      End

    Else

      Dim currecs As CalneZa.VersionModule.MyVersion
      currecs = CalneZa.BriraLix.DeviceDatabaseEvolutionVersion()

      Dim devl As CalneZa.VersionModule.MyVersion
      devl.Major = 4
      devl.Minor = 12
      devl.Build = 0
      devl.Revision = 0
      ' The extra check applies only when the device database version is at least 4.12.0.0. Older
      ' versions skip it.
      If (CalneZa.VersionModule.VersioneMaggioreOUguale_Main(currecs, devl)) Then

        ' The DLL has to export the named function. If it does not, the user is told and the
        ' process ends.
        If Not (CalneZa.FileModule.FunctionExists_in_DLL("EcbClientDll.dll", "ecbObj_setCommIntefaceSettings")) Then
          MsgBox("This version of ECT requires the ECServer TCP/IP 2.7.0 or higher.", MsgBoxStyle.Critical, "Error")
          End
        End If
      End If

    End If

    My.Forms.MainWindow.Show()

    ' Menu fonts are applied after Show, with the display scale held in CalibrationGlobals.
    CalneZa.FormAndControlModule.SettaFontMenu(My.Forms.MainWindow, False, AppState.CalibrationGlobals.DisplayScale)

    My.Forms.MainWindow.Start1.SetText()

    ' With restore on, the workspace is imported first, and the editor or start panel is opened
    ' only when the import leaves no editor window loaded.
    If (AppWindowState.CalibrationProgressMonitor.WorkspaceRestoreEnabled) Then

      CalibrationWorkspace.WorkspaceStorage.ImportWorkspace()

      If (ApplicationState.CalibrationWindowModule.CountLoadedEditorWindows() = 0) Then

        If Not (CalibrationFiles.CalibrationLoader.ShowCalibrationEditor()) Then ShowStartPanel()

      End If
    Else
      ' When ShowCalibrationEditor returns False, the start panel is shown in its place.
      If Not (CalibrationFiles.CalibrationLoader.ShowCalibrationEditor()) Then ShowStartPanel()
    End If

    My.Forms.MainWindow.Enabled = True
    ' The main timer serves the other tools' requests and tells the main menu the editor runs.
    My.Forms.MainWindow.GetMainTimer().Enabled = True
    ' Close mode 1 is moved on to 2 once start-up has reached this point.
    If (AppWindowState.CalibrationProgressMonitor.CloseMode = 1) Then
      AppWindowState.CalibrationProgressMonitor.CloseMode = 2
    End If

    ' A close that came while the Opener was up (the main menu's) ends the editor through the end
    ' timer and FormClosing: nothing is written through the main menu's server, which is going.
    If My.Forms.MainWindow.GetEndTimer().Enabled Then Exit Sub
    ' ExportPending is set before ExportWorkspace is called.
    CalibrationWorkspace.WorkspaceStorage.ExportPending = True
    CalibrationWorkspace.WorkspaceStorage.ExportWorkspace()
    ' Reached only when the end timer is off, so after a pending close the main menu stays
    ' disabled.
    My.Forms.MainWindow.GetMainMenu().Enabled = True

  End Sub

  ''' <summary>
  ''' Collapses rows 0 and 1 of the container to height 0 and gives row 2 a height of 100, making
  ''' the start control the row that shows.
  ''' </summary>
  Public Sub ShowStartPanel()

    My.Forms.MainWindow.ContainerSContainer.RowStyles(0).Height = 0
    My.Forms.MainWindow.ContainerSContainer.RowStyles(1).Height = 0
    My.Forms.MainWindow.Start1.Visible = True
    My.Forms.MainWindow.Start1.SelectionLayout.Visible = True
    My.Forms.MainWindow.Start1.SetOptions(-1)
    My.Forms.MainWindow.ContainerSContainer.RowStyles(2).Height = 100
    My.Forms.MainWindow.ContainerSContainer.Refresh()
    ' DoEvents processes pending window messages so the panel paints now. Other event handlers can
    ' run during this call too.
    My.Application.DoEvents()

  End Sub

  ''' <summary>
  ''' Applies an across-first tab order to the given control through a TabOrderManager built on it.
  ''' </summary>
  Public Sub ApplyTabOrder(ByVal Pare As Control)
    Dim sceme As SMcMaster.TabOrderManager.TabScheme
    sceme = SMcMaster.TabOrderManager.TabScheme.AcrossFirst
    Dim tom As New SMcMaster.TabOrderManager(Pare)
    tom.SetTabOrder(sceme)
  End Sub

#End Region

  ''' <summary>The grid values of the calibration windows, as the grid code also calls them.</summary>
  Public ReadOnly Property VectorView As TalvaLor.ContenutoArray
    Get
      ' Returns the live ContentArray reference, which is Nothing before the first
      ' ResetCalibrationState.
      Return ContentArray
    End Get
  End Property

  ''' <summary>Another tool changed the common editor settings: they are read again.</summary>
  Public Sub UpdateUiState()
    ' Reruns the whole settings chain. That includes resetting the zoom level to 1, running the
    ' chart initializer again, re-reading the language, and writing defaults for any key still
    ' missing.
    LoadSettings()
  End Sub

End Module
End Namespace
