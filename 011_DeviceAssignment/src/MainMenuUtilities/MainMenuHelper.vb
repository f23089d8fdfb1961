' Startup and user-interface helpers for the main menu. The presence checks look for an external
' communication server executable and two native DLLs, show a message box for each missing item
' and return False. SyncMenuSettings reads the current profile's stored 0/1 flags into
' MainMenuStartup fields, writes corrected values back, and applies them to toolbar buttons on
' MainMenuForm. The toast methods style DotNetBar notifications using the module-wide FontScale.
' PowerOff first enables the shutdown privilege in the process token and then asks Windows to
' power off.
Imports TalvaLor
Imports DorroLio
Imports CalneZa
Imports System.Runtime.InteropServices
Imports DevComponents.DotNetBar
Imports System.IO
Imports CalneZa.FileModule
Imports CalneZa.VersionModule
Imports RemoteDeviceManagementInterface
Imports CalneZa.RegistryUtilityModule
Imports EctMain

Namespace MainMenuUtilities
Module MainMenuHelper
    ''' <summary>
    ''' Module-wide scale passed to GetCustomFontSize by both toast methods. It starts at 1, and a
    ''' change affects only toasts shown after it.
    ''' </summary>
    Public FontScale As Single = 1
#Region "EcomServer Registry_Value"
    ''' <summary>
    ''' The result depends only on whether the path stored under "FileName" exists as a file. When
    ''' it does not, the user is told before False is returned.
    ''' </summary>
    Public Function IsEfiCommServerInstalled() As Boolean
        Dim classNameRegistryValue As String = CalneZa.RegistryUtilityModule.GetEcuComServerRegistryValue("Class")
        Dim winNameRegistryValue As String = CalneZa.RegistryUtilityModule.GetEcuComServerRegistryValue("WinName")
        Dim InstallDirRegistryValue As String = CalneZa.RegistryUtilityModule.GetEcuComServerRegistryValue("FileName")

        ' File.Exists returns False for an empty or Nothing path, so a missing registry value
        ' counts as not installed.
        Dim exist As Boolean = File.Exists(InstallDirRegistryValue)

        If Not exist Then
            MsgBox("Can't find 'EFI Communication Server'!" & Environment.NewLine & Environment.NewLine & "Install it first and launch ECT later", , "ECT Main Menu")
        End If
        Return exist
    End Function
#End Region
#Region "File.Exists_in_DLL"
    ''' <summary>
    ''' Both checks always run, even after the first fails, so the user sees one message per missing
    ''' DLL. The result is True only when FunctionExists_in_DLL finds both named exports.
    ''' </summary>
    Public Function AreRequiredDllsPresent() As Boolean
        Dim esito As Boolean

        esito = True

        If Not FunctionExists_in_DLL("ecbclientdll.dll", "ecbObj_isConnected") Then
            MsgBox("Can't find 'EcbClientDLL.dll'!", , "ECT Main Menu")
            esito = False
        End If

        If Not FunctionExists_in_DLL("BinGen.dll", "binaryGenerator") Then
            MsgBox("Can't find 'BinGen.dll'!", , "ECT Main Menu")
            esito = False
        End If

        Return esito
    End Function
#End Region

    ''' <summary>
    ''' Copies the four parts of the assembly version, as given by My.Application.Info, into the
    ''' MyVersion fields one by one.
    ''' </summary>
    Public Function GetAppVersion() As CalneZa.VersionModule.MyVersion
        Dim result As CalneZa.VersionModule.MyVersion
        result.Major = My.Application.Info.Version.Major
        result.Minor = My.Application.Info.Version.Minor
        result.Build = My.Application.Info.Version.Build
        result.Revision = My.Application.Info.Version.Revision
        Return result
    End Function

    Public Sub LoadProxySettings()
        Dim proxyURI As String = MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_HTTPPROXYURI", "").settingValue
        Dim proxyPort As Integer = CInt(MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_HTTPPROXYPort", 0).settingValue)
    End Sub

    ''' <summary>
    ''' Needs RemoteDeviceManager, DeviceAlterMode and CurrentProfileName set on MainMenuStartup
    ''' beforehand, because every read and write is keyed by them. Each of the five settings is
    ''' reduced to 0 or 1. Any other stored value becomes 0 and is saved, so later runs read a valid
    ''' flag.
    ''' </summary>
    Public Sub SyncMenuSettings()
        'Rename
        If MainMenuStartup.SharedData.Carica_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "NameAndDateChange", "Enabled", False) <> "" Then
            ' CShort on non-empty, non-numeric text throws InvalidCastException. Example: a stored
            ' "2" becomes 2, which the next check resets to 0 and saves as "0". A stored "1" is
            ' kept unchanged.
            MainMenuStartup.RetryCount = CShort(MainMenuStartup.SharedData.Carica_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "NameAndDateChange", "Enabled", False))
            If MainMenuStartup.RetryCount <> 0 And Not (MainMenuStartup.RetryCount = 1) Then
                MainMenuStartup.RetryCount = 0
                MainMenuStartup.SharedData.Salva_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "NameAndDateChange", "Enabled", CStr(MainMenuStartup.RetryCount), False, False)
            End If
        Else
            ' An empty value means the setting was never stored, so it defaults to 1 and is saved
            ' at once.
            MainMenuStartup.RetryCount = 1
            MainMenuStartup.SharedData.Salva_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "NameAndDateChange", "Enabled", CStr(MainMenuStartup.RetryCount), False, False)
        End If

        If MainMenuStartup.SharedData.Carica_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "NameAndDateChangeConfirmationRequest", "Enabled", False) <> "" Then
            ' Same reconciliation as above, applied to the confirmation-request flag held in
            ' DelayCount: empty defaults to 1, and anything but 0 or 1 is forced to 0.
            MainMenuStartup.DelayCount = CShort(MainMenuStartup.SharedData.Carica_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "NameAndDateChangeConfirmationRequest", "Enabled", False))
            If MainMenuStartup.DelayCount <> 0 And Not (MainMenuStartup.DelayCount = 1) Then
                MainMenuStartup.DelayCount = 0
                MainMenuStartup.SharedData.Salva_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "NameAndDateChangeConfirmationRequest", "Enabled", CStr(MainMenuStartup.DelayCount), False, False)
            End If
        Else
            MainMenuStartup.DelayCount = 1
            MainMenuStartup.SharedData.Salva_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "NameAndDateChangeConfirmationRequest", "Enabled", CStr(MainMenuStartup.DelayCount), False, False)
        End If

        'ASAP
        MainMenuStartup.AsapToolbarState = CShort(Val(MainMenuStartup.SharedData.Carica_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "ASAPMenu", "Enabled", False)))
        ' Unlike the rename flags, these three use Val, so empty or non-numeric text yields 0 and
        ' no write happens. Example: "3" gives 3, which is reset to 0 and saved, while "abc" gives
        ' 0 and is left as stored.
        If MainMenuStartup.AsapToolbarState <> 0 And Not (MainMenuStartup.AsapToolbarState = 1) Then
            MainMenuStartup.AsapToolbarState = 0
            MainMenuStartup.SharedData.Salva_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "ASAPMenu", "Enabled", CStr(CInt(MainMenuStartup.AsapToolbarState)), False, False)
        End If
        ' The toolbar button is shown only when the flag is exactly 1.
        My.Forms.MainMenuForm.ASAP3T.Visible = (MainMenuStartup.AsapToolbarState = 1)

        'OSCILLOSCOPE
        MainMenuStartup.OscilloscopeToolbarState = CShort(Val(MainMenuStartup.SharedData.Carica_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "OSCILLOSCOPEMenu", "Enabled", False)))
        If MainMenuStartup.OscilloscopeToolbarState <> 0 And Not (MainMenuStartup.OscilloscopeToolbarState = 1) Then
            MainMenuStartup.OscilloscopeToolbarState = 0
            MainMenuStartup.SharedData.Salva_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "OSCILLOSCOPEMenu", "Enabled", CStr(CInt(MainMenuStartup.OscilloscopeToolbarState)), False, False)
        End If
        My.Forms.MainMenuForm.ECTOscilloscopeT.Visible = (MainMenuStartup.OscilloscopeToolbarState = 1)

        'ECU_LOGGER
        MainMenuStartup.EcuLoggerToolbarState = CShort(Val(MainMenuStartup.SharedData.Carica_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "ECULOGGERMenu", "Enabled", False)))
        If MainMenuStartup.EcuLoggerToolbarState <> 0 And Not (MainMenuStartup.EcuLoggerToolbarState = 1) Then
            MainMenuStartup.EcuLoggerToolbarState = 0
            MainMenuStartup.SharedData.Salva_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "ECULOGGERMenu", "Enabled", CStr(CInt(MainMenuStartup.EcuLoggerToolbarState)), False, False)
        End If
        ' The ECU logger button also requires EcuLoggerFound. When that is False, the button is
        ' hidden and disabled even though a stored 1 stays in the settings.
        My.Forms.MainMenuForm.ECU_LoggerT.Visible = (MainMenuStartup.EcuLoggerToolbarState = 1) And MainMenuStartup.EcuLoggerFound
        My.Forms.MainMenuForm.ECU_LoggerT.Enabled = (MainMenuStartup.EcuLoggerToolbarState = 1) And MainMenuStartup.EcuLoggerFound
    End Sub

#Region "ProgressBars"
    ''' <summary>
    ''' An empty string shows nothing. Display time is 50 ms per character, so a 20-character
    ''' message stays for 1000 ms. The icon is the "green_check_32" resource.
    ''' </summary>
    Public Sub ShowSuccessToast(ByVal T_Str As String) 'Green
        If T_Str = "" Then Exit Sub

        ' These ToastNotification properties are shared, not per toast. Each toast method sets all
        ' of them before calling Show, so the previous toast's colours and font do not carry over.
        ToastNotification.CustomGlowColor = Color.FromArgb(48, Color.Red)
        Dim glowColor As eToastGlowColor = eToastGlowColor.Blue
        ToastNotification.ToastBackColor = Color.LightGreen
        ToastNotification.ToastForeColor = Color.Black
        ToastNotification.ToastFont = New System.Drawing.Font("Microsoft Sans Serif", CalneZa.FontModule.GetCustomFontSize(FontScale))
        Dim position As eToastPosition = eToastPosition.MiddleCenter
        ToastNotification.Show(My.Forms.MainMenuForm, T_Str, My.Resources.ResourceManager.GetObject("green_check_32"), Len(T_Str) * 50, glowColor, position)
    End Sub
    ''' <summary>
    ''' A Delay_MS of 0 means the time is derived from the text length, while any other value is
    ''' used as given. Example: "Saved" with no delay shows for 5 × 50 = 250 ms. This toast has no
    ''' icon.
    ''' </summary>
    Public Sub ShowWarningToast(ByVal T_Str As String, Optional ByVal Delay_MS As Integer = 0) 'Orange
        If T_Str = "" Then Exit Sub

        ToastNotification.CustomGlowColor = Color.FromArgb(48, Color.Red)
        Dim glowColor As eToastGlowColor = eToastGlowColor.Blue
        ToastNotification.ToastBackColor = Color.Orange
        ToastNotification.ToastForeColor = Color.DarkBlue
        ToastNotification.ToastFont = New System.Drawing.Font("Microsoft Sans Serif", CalneZa.FontModule.GetCustomFontSize(FontScale))
        Dim position As eToastPosition = eToastPosition.MiddleCenter
        If Delay_MS = 0 Then Delay_MS = Len(T_Str) * 50
        ToastNotification.Show(My.Forms.MainMenuForm, T_Str, Nothing, Delay_MS, glowColor, position)

    End Sub
    Public Sub NoOp()
    End Sub
#End Region
#Region "Shutdown"
    ''' <summary>
    ''' The privilege has to be enabled first, because ExitWindowsEx needs SeShutdownPrivilege
    ''' enabled in the calling process's token. EWX_POWEROFF asks for the machine to be turned off,
    ''' not just for the user to be logged off.
    ''' </summary>
    Public Sub PowerOff()
        EnableShutdownPrivilege()
        ExitWindowsEx(EWX_POWEROFF, 0)
    End Sub

    Private Declare Function ExitWindowsEx Lib "user32" (ByVal dwOptions As Integer, ByVal dwReserved As Integer) As Integer
    ''' <summary>
    ''' Opens the current process token with adjust and query rights, then looks up the LUID for
    ''' SeShutdownPrivilege. It builds a one-entry TokenPrivileges marked enabled and passes it to
    ''' AdjustTokenPrivileges with DisableAllPrivileges False, so other privileges are left as they
    ''' are. The prior state is written into udtPrevTokenPrivs, sized by Len of the structure.
    ''' </summary>
    Private Sub EnableShutdownPrivilege()
        Dim lhProcess As IntPtr
        Dim lhToken As Integer
        Dim udtTokenPrivs As TokenPrivileges
        Dim udtPrevTokenPrivs As TokenPrivileges
        Dim lngBufferNeeded As Integer
        Dim tmpLuid As Luid
        ' Process.Handle gives the handle that OpenProcessToken takes as its first argument.
        lhProcess = System.Diagnostics.Process.GetCurrentProcess().Handle

        'Obtain a handle to the current process
        OpenProcessToken(lhProcess, TOKEN_ADJUST_PRIVILEGES + TOKEN_QUERY, lhToken)

        'Get the LUID for shutdown privilege
        LookupPrivilegeValue("", "SeShutdownPrivilege", tmpLuid)

        'Setup the privilege array
        udtTokenPrivs.PrivilegeCount = 1
        ' tmpLuid was filled in by LookupPrivilegeValue through its ByRef parameter.
        udtTokenPrivs.PrivilegeLuid = tmpLuid
        ' SE_PRIVILEGE_ENABLED turns the single listed privilege on.
        udtTokenPrivs.Attributes = SE_PRIVILEGE_ENABLED

        'Enable the process to shutdown
        AdjustTokenPrivileges(lhToken, False, udtTokenPrivs, Len(udtPrevTokenPrivs), udtPrevTokenPrivs, lngBufferNeeded)
    End Sub
#End Region
#Region "Shutdown_API_Declarations"
    '*****************************************
    '* Shutdown API Declarations
    '*****************************************
    ''source: MSDN
    Private Const EWX_POWEROFF As Integer = &H8
    ''' <summary>
    ''' The two access rights are combined with +, giving &amp;H20 + &amp;H8 = &amp;H28. That equals
    ''' Or here only because the bits do not overlap.
    ''' </summary>
    Private Const TOKEN_ADJUST_PRIVILEGES As Integer = &H20
    Private Const TOKEN_QUERY As Integer = &H8
    Private Const SE_PRIVILEGE_ENABLED As Integer = &H2

    ''' <summary>
    ''' NewState and PreviousState are passed ByRef, so the structures are marshalled by address, as
    ''' the native call expects pointers.
    ''' </summary>
    Private Declare Function AdjustTokenPrivileges Lib "advapi32" _
                           (ByVal TokenHandle As Integer,
                            ByVal DisableAllPrivileges As Boolean,
                            ByRef NewState As TokenPrivileges,
                            ByVal BufferLength As Integer,
                            ByRef PreviousState As TokenPrivileges,
                            ByRef ReturnLength As Integer) As Integer

    ''' <summary>
    ''' Bound to the ANSI entry point. A Declare with no charset modifier marshals strings as ANSI,
    ''' which matches that entry point.
    ''' </summary>
    Private Declare Function LookupPrivilegeValue Lib "advapi32" _
                           Alias "LookupPrivilegeValueA" (ByVal lpSystemName As String,
                           ByVal lpName As String,
                            ByRef lpLuid As Luid) As Integer

    ''' <summary>
    ''' The token handle comes back through the ByRef Integer and is then passed to
    ''' AdjustTokenPrivileges in that same form.
    ''' </summary>
    Private Declare Function OpenProcessToken Lib "advapi32" _
                           (ByVal ProcessHan As IntPtr,
                            ByVal DesiredAccess As Integer,
                            ByRef TokenHandle As Integer) As Integer

    ''' <summary>
    ''' Mirrors the native TOKEN_PRIVILEGES with exactly one LUID-and-attributes entry stored
    ''' inline. PrivilegeCount must stay 1 to match, and the field order must not change.
    ''' </summary>
    Private Structure TokenPrivileges
        Dim PrivilegeCount As Integer
        Dim PrivilegeLuid As Luid
        Dim Attributes As Integer
    End Structure

    ''' <summary>
    ''' The 64-bit locally unique identifier split into two 32-bit halves. The low half must come
    ''' first to match the native layout.
    ''' </summary>
    Private Structure Luid
        Dim LowPart As Integer
        Dim HighPart As Integer
    End Structure

    '*****************************************
    '*End of : Shutdown API Declarations
    '*****************************************

#End Region
#Region "object vb6"
    ''' <summary>
    ''' Takes a Keys value as the virtual-key code. The most significant bit of the returned Short
    ''' is set while that key is down.
    ''' </summary>
    Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As System.Windows.Forms.Keys) As Short
#End Region

End Module
End Namespace
