' Declares the module-wide state shared by the startup routines and the forms: the command-line
' argument fields read by Main, the user and language fields filled during initialization, the
' calibration tables built by LoadCalibrationTables, and the service objects that ReleaseResources
' disposes.
Namespace Startup
Partial Module StartupModule
    ''' <summary>
    ''' Passed by Main as the last argument of LoadDeviceList.
    ''' </summary>
    Public ConnectOnStart As Boolean = False
    ''' <summary>
    ''' When True, Main runs one job and leaves through Environment.Exit instead of showing the
    ''' device list.
    ''' </summary>
    Public IsCommandLineMode As Boolean
    Public DeviceNameArg As String = ""
    Public IsDryRun As Boolean = False
    Public DeviceIdentifierArg As String = ""
    Public DeviceXmlArg As String = ""
    Public VariantArg As String = ""
    Public ProjectFileArg As String = ""
    ''' <summary>
    ''' -1 tells Main to use the current language for the project export.
    ''' </summary>
    Public LanguageCode As Integer = -1
    ''' <summary>
    ''' Passed together with IncludeAllFlag to ExportProject.
    ''' </summary>
    Public ExcludedItems As New List(Of String)
    Public OutputFolderArg As String = ""
    Public ReportFileArg As String = ""
    Public IncludeAllFlag As Boolean = False
    Public DeviceFileArg As String = ""
    ''' <summary>
    ''' Passed together with DeviceFileFilter to ProcessDeviceFile.
    ''' </summary>
    Public DeviceFileFormat As Byte
    Public DeviceFileFilter As String = ""
    Public DeviceNameFilterArg As String = ""
    Public LastSavedPath As String = ""
    Public LastOpenedPath As String = ""
    Public MainForm As System.Windows.Forms.Form
    Public WindowMessaging As IxdeLio.ClsWindowMessaging
    Public ScaleFactor As Double = 1
    Public PendingRequestCount As Integer
    Public RetryCount As Integer
    Public TimeoutSeconds As Integer
    Public MaxRows As Integer
    ''' <summary>
    ''' Set by ResolveUserName and used as the user key when reading and saving settings.
    ''' </summary>
    Public CurrentUserName As String
    Public ConfigurationData As DataSet
    Public ActiveNavigatorOwner As NavigatorOwnerLibrary.NavigatorOwner
    Public ArgumentLabels(5) As String
    Public ShowSplash As Boolean
    Public ProductVersionText As String
    Public SelectedIndex As Integer
    Public AllowEdit As Boolean
    Public IsEcuConnected As Boolean
    Public ShowHiddenItems As Boolean
    Public UseCompactView As Boolean
    Public ExtendedMode As Boolean
    Public ConfirmOnExit As Boolean
    Public EnableLogging As Boolean
    Public AutoSave As Boolean
    Public ReadOnlyMode As Boolean
    Public ShowErrors As Boolean
    Public UseDefaultFont As Boolean
    Public ExportEnabled As Boolean
    Public ValidateOnLoad As Boolean
    Public ShowGridLines As Boolean
    Public AllowMultiSelect As Boolean
    Public IsInitialized As Boolean
    Public HasChanges As Boolean
    Public IsRemoteSession As Boolean
    Public UseHexFormat As Boolean
    Public ShowTooltips As Boolean
    Public ClearOnStart As Boolean
    Public KeepBackups As Boolean
    Public CompressOutput As Boolean
    Public ShowWarnings As Boolean
    Public IsNewDevice As Boolean
    Public VariablesTable As New DataTable
    Public ChannelsTable As New DataTable
    Public TypesTable As New DataTable
    Public ScalingsTable As New DataTable
    Public GroupsTable As New DataTable
    Public LimitsTable As New DataTable
    Public FormulasTable As New DataTable
    Public ValuesTable As New DataTable
    Public MemoryTable As New DataTable
    Public IncrementsTable As New DataTable

    ''' <summary>
    ''' Has eleven slots, of which FillMenuLanguageNames fills only 0 and 1.
    ''' </summary>
    Public MenuLanguageNames(10) As String
    ''' <summary>
    ''' Created by LoadCalibrationTables; FilterTable reads its first table, so the Lists copy must
    ''' be added first.
    ''' </summary>
    Public ListsDataSet As DataSet
    ''' <summary>
    ''' These instances are replaced by FilterTable copies, and the initial empty tables remain only
    ''' when the menu has no Lists table.
    ''' </summary>
    Public CalibrationRangeTable As New DataTable
    Public CalibrationIdTable As New DataTable
    Public CalibrationSetTable As New DataTable
    Public CalibrationShortTable As New DataTable
    Public CalibrationAltTable As New DataTable
    Public CalibrationAltShortTable As New DataTable
    ''' <summary>
    ''' Set to 1 by SetLanguage.
    ''' </summary>
    Public DisplayMode As Short
    Public ReadCount As Integer
    Public IsFirstRun As Boolean
    Public AboutForm As CalneZa.AboutBox
    Public AppLevelSettings As CalneZa.ECTGPSettings
    Public SharedData As DorroLio.EvmeLor
    ''' <summary>
    ''' Element 0 must exist before InitializeApplication runs, and ReleaseResources disposes each
    ''' node.
    ''' </summary>
    Public ServerNodes As List(Of TalvaLor.ECTServerNode)
    Public DeviceScanner As TalvaLor.ECTScanForDevice
    Public RemoteManagerStarter As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
    Public RemoteManager As RemotableInterfaceLib.RemoteDeviceManagementInterface
    Public ElfReader As IxdeLio.ElfClass
    Public ElfPath As String
End Module
End Namespace
