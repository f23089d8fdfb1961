' Holds the program's shared state as public module fields, together with the routines that fill
' that state at startup. SyncDeviceSettings reads each feature switch from the user settings file
' through SharedData. It forces each switch to 0 or 1 (KeyField to 0–2) and writes a default back
' when the key is empty, so other code can read the fields directly. InitializeDongleCheck looks
' for the ECServer executable and the dongle exports of bingen.dll. RunStartup validates the
' installation and loads the device list, ending the process on any fatal check, and
' ApplyEnabledState either enables the main window or starts tmrStartup, depending on SilentMode.
' The USR helpers tidy and display the user file name, and AdjustTimerInterval switches a timer
' between 500 ms and 2100 ms.
Imports CalneZa.AboutBox
Imports CalneZa.EvneZa
Imports GallaNor.CommessaModule
Imports CalneZa.MessageModule
Imports GallaNor.ZipModule
Imports CalneZa.FileModule
Imports CalneZa.VersionModule
Imports CalneZa.StringModule
Imports CalneZa.BriraLix
Imports TalvaLor.UnionListModule
Imports System.Threading
Imports CalneZa.RegistryUtilityModule
Imports DorroLio.EvmeLor
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Security.Cryptography

Namespace PriteVia
Module StartupModule
#Region "Variabili globali"
    ''' <summary>
    ''' Kept by SyncDeviceSettings within the values 0 to 2; anything else falls back to FactoryName
    ''' and is written back to the file.
    ''' </summary>
    Public KeyField As TalvaLor.Calibration.KeyFieldEnum
    Public AboutDialog As CalneZa.AboutBox
    ''' <summary>
    ''' Every settings read, write and delete goes through this object, and so does LoadDeviceList,
    ''' so it must be assigned before SyncDeviceSettings or RunStartup run.
    ''' </summary>
    Public SharedData As DorroLio.EvmeLor
    ''' <summary>
    ''' Only element 0 is read here, by AdjustTimerInterval, which needs at least one node once a
    ''' device id is set.
    ''' </summary>
    Public ServerNodes As List(Of TalvaLor.ECTServerNode)
    ''' <summary>
    ''' Passed with RemoteDeviceManager to every settings call below; it starts as CanAlterDevice.
    ''' </summary>
    Public DeviceAlterMode As DorroLio.EvmeLor.AlterDeviceEnum = DorroLio.EvmeLor.AlterDeviceEnum.CanAlterDevice
    Public DeviceScanner As TalvaLor.ECTScanForDevice
    Public RemoteDeviceManagementStarter As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
    Public RemoteDeviceManager As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
    ''' <summary>
    ''' Set to True only at the end of InitializeDongleCheck.
    ''' </summary>
    Public Initialized As Boolean = False
    Public ScaleFactor As Double = 1.0
    Public CalibrationModifier As TalvaLor.CalibrationModifier
    Public ReadRetryCount As Integer
    ''' <summary>
    ''' Chooses between the windowed and the headless branches in RunStartup and ApplyEnabledState.
    ''' </summary>
    Public SilentMode As Boolean = False
    Public WriteRetryCount As Integer
    Public ConnectionTimeout As Integer
    Public IsUpdateAvailable As Boolean
    Public LastUsedPath As String
    Public DebugMode As Boolean = False
    ''' <summary>
    ''' Used as the key into DevIDVAR by AdjustTimerInterval, which does nothing while it is empty.
    ''' </summary>
    Public CurrentDeviceId As String
    Public EcuComServerPresent As Boolean
    ''' <summary>
    ''' Assigned only when EcuComServerPresent is True; otherwise it keeps its previous value, False
    ''' by default.
    ''' </summary>
    Public IsDongleLibraryValid As Boolean
    Public HasEcuCom As Boolean
    Public IsLoading As Boolean
    Public IsAccessAllowed As Boolean
    Public LastErrorMessage As String
    Public IsLicensed As Boolean
    Public IsLicenseValid As Boolean
    Public IsOnline As Boolean
    ''' <summary>
    ''' Built by SyncDeviceSettings as "L" followed by DefaultLanguageId, and passed to the message
    ''' boxes in RunStartup.
    ''' </summary>
    Public LanguageCode As String
    Public DefaultLanguageId As Integer
    ''' <summary>
    ''' Becomes 1 unless the Encryption/Visible key holds exactly "0" or "1".
    ''' </summary>
    Public EncryptionVisible As Integer
    Public IsRegistered As Boolean
    Public IsConfigured As Boolean
    Public IsAutoDetect As Boolean
    Public IsCalibrated As Boolean
    Public IsAlarmActive As Boolean
    Public IsPolling As Boolean
    Public IsSaving As Boolean
    Public LastStatus As Integer
    Public ReadTimeout As Integer
    Public WriteTimeout As Integer
    Public PortNumber As Integer
    Public IsTracing As Boolean
    Public IsDebugLogEnabled As Boolean
    ''' <summary>
    ''' This and the following Enabled switches hold 0 or 1 once SyncDeviceSettings completes,
    ''' whatever text the file held.
    ''' </summary>
    Public LearnEnabled As Integer
    Public SetupMapEnabled As Integer
    Public CustomToolsEnabled As Integer
    Public Md5CalculationEnabled As Integer
    Public Md5CheckCommandEnabled As Integer
    Public IsBusy As Boolean
    Public SelectedDeviceName As String
    ''' <summary>
    ''' The HDP/CRP group and the diagnosis flags are Short, while most other switches are Integer;
    ''' both kinds receive CShort results.
    ''' </summary>
    Public HdpCrpEnabled As Short
    Public HdpCrpShowDeviceNameEnabled As Short
    Public HdpCrpIncludeDeviceNameEnabled As Short
    Public NkftEnabled As Short
    Public CrpOutputEnabled As Short
    Public ReservedOptionFlag As Short
    Public ResetDiagEnabled As Short
    Public OutputDiagnosisEnabled As Short
    Public CounterResetEnabled As Short
    Public NameAndDateChangeEnabled As Integer
    Public NameAndDateChangeConfirmationEnabled As Integer
    Public ConsistencyCheckEnabled As Integer
    Public ResetOptionFlag As Integer
    Public MemoryAreasReadingEnabled As Integer
    Public RemovableDrivesDetectionEnabled As Integer
    Public NetworkDrivesDetectionEnabled As Integer
    Public DeviceIdentifier As String
    Public ServerAddress As String
    Public IsServerConnected As Boolean
#End Region
    ''' <summary>
    ''' Loads every feature switch from the user settings file named by
    ''' ConfigLocations.UserFileName, one section per switch, under the key Enabled or Visible. Most
    ''' blocks read the key twice: once to test for empty text and once to convert it. An empty
    ''' value stores the default, so the file gains the key. Values other than 0 and 1 are forced to
    ''' 0 in memory, but only some blocks also rewrite the corrected value to the file.
    ''' </summary>
    Public Sub SyncDeviceSettings()
        ' Never assigned, so it stays False; a few reads pass it as their last argument where the
        ' others pass the literal False.
        Dim deviceAvailableAndEnabled As Boolean
        'KeyField
        If SharedData.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CDFX", "KeyField", False) = "" Then
            ' An empty key defaults to FactoryName, which is saved at once, so the next call takes
            ' the other branch.
            KeyField = TalvaLor.Calibration.KeyFieldEnum.FactoryName
            With SharedData
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CDFX", "KeyField", CStr(KeyField), False, False)
            End With
        Else
            ' CInt works on the raw text, so the stored value must be numeric text. The range
            ' check follows: "2" is kept, while "5" becomes FactoryName and is saved.
            KeyField = CInt(SharedData.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CDFX", "KeyField", deviceAvailableAndEnabled))
            If KeyField < 0 Or KeyField > 2 Then
                KeyField = TalvaLor.Calibration.KeyFieldEnum.FactoryName
                With SharedData
                    .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CDFX", "KeyField", CStr(KeyField), False, False)
                End With
            End If
        End If
        'Learn
        With SharedData
            ' Non-empty text is parsed with Val, which reads a leading number and ignores the
            ' rest, so "1abc" gives 1 and "abc" gives 0; the following blocks repeat this pattern.
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "Learn", "Enabled", False) <> "" Then
                ' CShort rounds the Val result: "0.4" gives 0 and "1.7" gives 2, which the next
                ' check then turns into 0.
                LearnEnabled = CShort(Val(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "Learn", "Enabled", False)))
                ' An invalid value is corrected in memory only; the file keeps its text, so the
                ' same correction repeats on every call.
                If LearnEnabled <> 0 And LearnEnabled <> 1 Then LearnEnabled = 0
            Else
                LearnEnabled = 0
                ' Writes the default so the key exists on the next run.
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "Learn", "Enabled", CStr(LearnEnabled), False, False)
            End If
        End With
        'SetupMap
        With SharedData
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "SetupMap", "Enabled", False) <> "" Then
                SetupMapEnabled = CShort(Val(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "SetupMap", "Enabled", False)))
                If SetupMapEnabled <> 0 And SetupMapEnabled <> 1 Then SetupMapEnabled = 0
            Else
                SetupMapEnabled = 0
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "SetupMap", "Enabled", CStr(SetupMapEnabled), False, False)
            End If
        End With
        'CustomTools
        With SharedData
            ' Same read, parse and clamp steps as Learn; the default 0 is saved only when the key
            ' is empty.
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CustomTools", "Enabled", False) <> "" Then
                CustomToolsEnabled = CShort(Val(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CustomTools", "Enabled", False)))
                If CustomToolsEnabled <> 0 And CustomToolsEnabled <> 1 Then CustomToolsEnabled = 0
            Else
                CustomToolsEnabled = 0
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CustomTools", "Enabled", CStr(CustomToolsEnabled), False, False)
            End If
        End With
        'CalculateMD5
        With SharedData
            ' Same steps as Learn: an out-of-range value such as "3" becomes 0 in memory, while
            ' the file keeps "3".
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CalculateMD5", "Enabled", False) <> "" Then
                Md5CalculationEnabled = CShort(Val(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CalculateMD5", "Enabled", False)))
                If Md5CalculationEnabled <> 0 And Md5CalculationEnabled <> 1 Then Md5CalculationEnabled = 0
            Else
                Md5CalculationEnabled = 0
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CalculateMD5", "Enabled", CStr(Md5CalculationEnabled), False, False)
            End If
        End With
        'MD5CheckCommand
        With SharedData
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "MD5CheckCommand", "Enabled", False) <> "" Then
                Md5CheckCommandEnabled = CShort(Val(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "MD5CheckCommand", "Enabled", False)))
                If Md5CheckCommandEnabled <> 0 And Md5CheckCommandEnabled <> 1 Then Md5CheckCommandEnabled = 0
            Else
                Md5CheckCommandEnabled = 0
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "MD5CheckCommand", "Enabled", CStr(Md5CheckCommandEnabled), False, False)
            End If
        End With
        ' 1) Carica valore Enable/Disable per protocollo HDP/CRP
        With SharedData
            ' HDP_CRP takes priority; the legacy HDR_CRP section is consulted only when this key
            ' is empty.
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDP_CRP", "Enabled", False) <> "" Then
                HdpCrpEnabled = CShort(Val(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDP_CRP", "Enabled", False)))
                If HdpCrpEnabled <> 0 And HdpCrpEnabled <> 1 Then
                    HdpCrpEnabled = 0
                End If
            Else
                ' The starting default, replaced only when the legacy value is exactly 0 or 1. The
                ' save at the end of this branch always writes the clamped value, so a copied
                ' legacy "7" ends up in the file as "0".
                HdpCrpEnabled = 0
                ' 2) Migration from [HDR_CRP/Enabled] to [HDP_CRP/Enabled]
                'If the key [HDP_CRP/Enabled] is not present
                'move [HDR_CRP/Enabled] to [HDP_CRP/Enabled]
                If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDR_CRP", "Enabled", False) <> "" Then
                    ' The legacy key is read and then deleted before the new key is written, so
                    ' after this branch only HDP_CRP/Enabled remains.
                    Dim value As String = .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDR_CRP", "Enabled", False)
                    ' Delete the key [HDR_CRP/Enabled] 
                    .Cancella_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDR_CRP", "Enabled", False)
                    ' Assign value to the key [HDP_CRP/Enabled]
                    .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDP_CRP", "Enabled", value, False, False)
                    ' Conversion for old [HDR_CRP/Enabled] to [HDP_CRP/Enabled]
                    If IsNumeric(value) Then
                        ' IsNumeric protects the CShort below from non-numeric text, and Val then
                        ' confirms 0 or 1; for example, "1" is adopted, while "7" or "abc" leaves
                        ' HdpCrpEnabled at 0.
                        Dim newValue As Double = Val(value)
                        If newValue = 0 OrElse newValue = 1 Then
                            HdpCrpEnabled = CShort(value)
                        End If
                    End If
                End If
                ' 3) Memorizza valore Enable/Disable per protocollo HDP/CRP
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDP_CRP", "Enabled", CStr(HdpCrpEnabled), False, False)
            End If
        End With
        'ShowDeviceName
        With SharedData
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDP_CRP_ShowDeviceName", "Enabled", False) <> "" Then
                HdpCrpShowDeviceNameEnabled = CShort(Val(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDP_CRP_ShowDeviceName", "Enabled", False)))
                If HdpCrpShowDeviceNameEnabled <> 0 And HdpCrpShowDeviceNameEnabled <> 1 Then HdpCrpShowDeviceNameEnabled = 0
            Else
                HdpCrpShowDeviceNameEnabled = 0
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDP_CRP_ShowDeviceName", "Enabled", CStr(HdpCrpShowDeviceNameEnabled), False, False)
            End If
        End With
        'IncludeDeviceNameInCRP
        With SharedData
            ' Same pattern as Learn; an invalid value is corrected in memory but not rewritten.
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDP_CRP_IncludeDeviceNameInCRP", "Enabled", False) <> "" Then
                HdpCrpIncludeDeviceNameEnabled = CShort(Val(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDP_CRP_IncludeDeviceNameInCRP", "Enabled", False)))
                If HdpCrpIncludeDeviceNameEnabled <> 0 And HdpCrpIncludeDeviceNameEnabled <> 1 Then HdpCrpIncludeDeviceNameEnabled = 0
            Else
                HdpCrpIncludeDeviceNameEnabled = 0
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDP_CRP_IncludeDeviceNameInCRP", "Enabled", CStr(HdpCrpIncludeDeviceNameEnabled), False, False)
            End If
        End With
        'NKFT
        With SharedData
            ' Same pattern as Learn, with default 0 saved only for an empty key.
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NKFT", "Enabled", False) <> "" Then
                NkftEnabled = CShort(Val(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NKFT", "Enabled", False)))
                If NkftEnabled <> 0 And NkftEnabled <> 1 Then NkftEnabled = 0
            Else
                NkftEnabled = 0
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NKFT", "Enabled", CStr(NkftEnabled), False, False)
            End If
        End With
        'CRPOutput
        With SharedData
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CRPOutput", "Enabled", False) <> "" Then
                CrpOutputEnabled = CShort(Val(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CRPOutput", "Enabled", False)))
                If CrpOutputEnabled <> 0 And CrpOutputEnabled <> 1 Then CrpOutputEnabled = 0
            Else
                CrpOutputEnabled = 0
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CRPOutput", "Enabled", CStr(CrpOutputEnabled), False, False)
            End If
        End With
        'MemoryAreasReading
        With SharedData
            ' Same pattern as Learn; any value other than 0 or 1 reads as disabled.
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "MemoryAreasReading", "Enabled", False) <> "" Then
                MemoryAreasReadingEnabled = CShort(Val(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "MemoryAreasReading", "Enabled", False)))
                If MemoryAreasReadingEnabled <> 0 And MemoryAreasReadingEnabled <> 1 Then MemoryAreasReadingEnabled = 0
            Else
                MemoryAreasReadingEnabled = 0
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "MemoryAreasReading", "Enabled", CStr(MemoryAreasReadingEnabled), False, False)
            End If
        End With
        ' Carica valore per ResetDiag/Enabled
        With SharedData
            ' Unlike the blocks above, an out-of-range value is also written back here, so a
            ' stored "4" becomes "0" in the file as well as in memory.
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "ResetDiag", "Enabled", deviceAvailableAndEnabled) <> "" Then
                ResetDiagEnabled = CShort(Val(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "ResetDiag", "Enabled", False)))
                If ResetDiagEnabled <> 0 And ResetDiagEnabled <> 1 Then
                    ResetDiagEnabled = 0
                    ' Memorizza valore per Resetdiag/Enabled
                    .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "ResetDiag", "Enabled", CStr(ResetDiagEnabled), False, False)
                End If
            Else
                ResetDiagEnabled = 0
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "ResetDiag", "Enabled", CStr(ResetDiagEnabled), False, False)
            End If
        End With
        ' Carica valore per OutputDiagnosis/Enabled
        With SharedData
            ' Same as ResetDiag: out-of-range values are corrected both in memory and in the file.
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "OutputDiagnosis", "Enabled", deviceAvailableAndEnabled) <> "" Then
                OutputDiagnosisEnabled = CShort(Val(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "OutputDiagnosis", "Enabled", False)))
                If OutputDiagnosisEnabled <> 0 And OutputDiagnosisEnabled <> 1 Then
                    OutputDiagnosisEnabled = 0
                    ' Memorizza valore per OutputDiagnosis/Enabled
                    .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "OutputDiagnosis", "Enabled", CStr(OutputDiagnosisEnabled), False, False)
                End If
            Else
                OutputDiagnosisEnabled = 0
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "OutputDiagnosis", "Enabled", CStr(OutputDiagnosisEnabled), False, False)
            End If
        End With
        ' Carica valore per CounterReset/Enabled
        With SharedData
            ' Same as ResetDiag; a valid 0 or 1 is left untouched in the file.
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CounterReset", "Enabled", deviceAvailableAndEnabled) <> "" Then
                CounterResetEnabled = CShort(Val(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CounterReset", "Enabled", False)))
                If CounterResetEnabled <> 0 And CounterResetEnabled <> 1 Then
                    CounterResetEnabled = 0
                    ' Memorizza valore per CounterReset/Enabled
                    .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CounterReset", "Enabled", CStr(CounterResetEnabled), False, False)
                End If
            Else
                CounterResetEnabled = 0
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CounterReset", "Enabled", CStr(CounterResetEnabled), False, False)
            End If
        End With
        ' 5) read NameAndDateChange/Enabled
        With SharedData
            ' NameAndDateChange
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NameAndDateChange", "Enabled", False) <> "" Then
                ' Converted with CShort directly instead of through Val, so the stored text must
                ' be a number. "1" stays 1, while "3" becomes 0 and is saved.
                NameAndDateChangeEnabled = CShort(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NameAndDateChange", "Enabled", False))
                If NameAndDateChangeEnabled <> 0 And NameAndDateChangeEnabled <> 1 Then
                    ' The content of the key is incorrect.
                    ' Set default value
                    NameAndDateChangeEnabled = 0
                    .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NameAndDateChange", "Enabled", CStr(NameAndDateChangeEnabled), False, False)
                End If
            Else
                ' A missing key defaults to 1 here, whereas an invalid value falls back to 0.
                NameAndDateChangeEnabled = 1
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NameAndDateChange", "Enabled", CStr(NameAndDateChangeEnabled), False, False)
            End If
        End With
        ' 6) read ConsistencyCheckDeviceFirmware
        ' Load Value for ConsistencyCheckDeviceFirmware
        With SharedData
            ' ConsistencyCheckDeviceFirmware
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "ConsistencyCheckDeviceFirmware", "Enabled", False) <> "" Then
                ' Defaults to 0 both when the key is missing and when its value is invalid, and
                ' the file is corrected in both cases.
                ConsistencyCheckEnabled = CShort(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "ConsistencyCheckDeviceFirmware", "Enabled", False))
                If ConsistencyCheckEnabled <> 0 And ConsistencyCheckEnabled <> 1 Then
                    ' The content of the key is incorrect.
                    ' Set default value
                    ConsistencyCheckEnabled = 0
                    .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "ConsistencyCheckDeviceFirmware", "Enabled", CStr(ConsistencyCheckEnabled), False, False)
                End If
            Else
                ConsistencyCheckEnabled = 0
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "ConsistencyCheckDeviceFirmware", "Enabled", CStr(ConsistencyCheckEnabled), False, False)
            End If
        End With
        ' 7) read RemovableDrivesDetection
        ' Load Value for RemovableDrivesDetection
        With SharedData
            ' Same rules as ConsistencyCheckDeviceFirmware: default 0, with invalid values
            ' rewritten.
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "RemovableDrivesDetection", "Enabled", False) <> "" Then
                RemovableDrivesDetectionEnabled = CShort(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "RemovableDrivesDetection", "Enabled", False))
                If RemovableDrivesDetectionEnabled <> 0 And RemovableDrivesDetectionEnabled <> 1 Then
                    ' The content of the key is incorrect.
                    ' Set default value
                    RemovableDrivesDetectionEnabled = 0
                    .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "RemovableDrivesDetection", "Enabled", CStr(RemovableDrivesDetectionEnabled), False, False)
                End If
            Else
                RemovableDrivesDetectionEnabled = 0
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "RemovableDrivesDetection", "Enabled", CStr(RemovableDrivesDetectionEnabled), False, False)
            End If
        End With
        ' 8) read NetworkDrivesDetection
        ' Load Value for NetworkDrivesDetection
        With SharedData
            ' Same rules as RemovableDrivesDetection.
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NetworkDrivesDetection", "Enabled", False) <> "" Then
                NetworkDrivesDetectionEnabled = CShort(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NetworkDrivesDetection", "Enabled", False))
                If NetworkDrivesDetectionEnabled <> 0 And NetworkDrivesDetectionEnabled <> 1 Then
                    ' The content of the key is incorrect.
                    ' Set default value
                    NetworkDrivesDetectionEnabled = 0
                    .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NetworkDrivesDetection", "Enabled", CStr(NetworkDrivesDetectionEnabled), False, False)
                End If
            Else
                NetworkDrivesDetectionEnabled = 0
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NetworkDrivesDetection", "Enabled", CStr(NetworkDrivesDetectionEnabled), False, False)
            End If
        End With
        ' 9) read NameAndDateChangeConfirmationRequest/Enabled
        ResetOptionFlag = 0
        With SharedData
            ' NameAndDateChangeConfirmationRequest
            If .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NameAndDateChangeConfirmationRequest", "Enabled", False) <> "" Then
                ' Like NameAndDateChange: a missing key defaults to 1 and an invalid value to 0,
                ' and both are saved.
                NameAndDateChangeConfirmationEnabled = CShort(.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NameAndDateChangeConfirmationRequest", "Enabled", False))
                If NameAndDateChangeConfirmationEnabled <> 0 And NameAndDateChangeConfirmationEnabled <> 1 Then
                    ' The content of the key is incorrect.
                    ' Set default value
                    NameAndDateChangeConfirmationEnabled = 0
                    .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NameAndDateChangeConfirmationRequest", "Enabled", CStr(NameAndDateChangeConfirmationEnabled), False, False)
                End If
            Else
                NameAndDateChangeConfirmationEnabled = 1
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NameAndDateChangeConfirmationRequest", "Enabled", CStr(NameAndDateChangeConfirmationEnabled), False, False)
            End If
        End With
        ' -----------------------------------------------
        ' Parametri utente
        ' -----------------------------------------------
        Call DeviceUiServices.BusyIndicator.CaricaParametriUtente()
        'Legge il parametro di lingua di default per l'applicazione
        Try
            ' Any failure in reading or converting the registry value falls back to language 0.
            DefaultLanguageId = CShort(GetJalriRiaSettingRegistryValue(False, "Default Language", 0))
        Catch
            DefaultLanguageId = 0
        End Try
        ' Str puts a leading space before non-negative numbers, and Trim removes it: id 3 gives
        ' "L3" and id 0 gives "L0".
        LanguageCode = "L" & Trim(Str(DefaultLanguageId))
        'Encryption
        With SharedData
            ' Only the exact texts "1" and "0" are accepted; empty text or a padded value such as
            ' " 1" resets to 1 and is saved.
            Dim configurazione As String = .Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "Encryption", "Visible", False)
            If configurazione <> "1" And configurazione <> "0" Then
                EncryptionVisible = 1
                ' Trim(Str(1)) yields "1", the same form the check above accepts.
                .Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "Encryption", "Visible", Trim(Str(EncryptionVisible)), False, False)
            Else
                EncryptionVisible = CShort(Val(configurazione))
            End If
        End With
    End Sub

#Region "Controllo presenza ECComServer"
    ''' <summary>
    ''' Checks whether the executable named by the ECServer registry value exists. Only when it
    ''' does, it checks that bingen.dll exports both dongleIsConnected and dongleContainKeys; both
    ''' lookups run because And does not short-circuit. The dongle status is then set to -1 and the
    ''' module is marked Initialized, whether or not the server was found.
    ''' </summary>
    Public Sub InitializeDongleCheck()
        'ECServer
        'verifica presenza di ecComServer
        EcuComServerPresent = System.IO.File.Exists(CalneZa.RegistryUtilityModule.GetEcuComServerRegistryValue("FileName"))
        If EcuComServerPresent Then
            IsDongleLibraryValid = CalneZa.FileModule.FunctionExists_in_DLL("bingen.dll", "dongleIsConnected") And CalneZa.FileModule.FunctionExists_in_DLL("bingen.dll", "dongleContainKeys")
        End If
        DongleStartup.CommandFlags.DongleStatus = -1
        Initialized = True
    End Sub
#End Region
#Region "Metodi relativi al nome del file USR"
    ''' <summary>
    ''' Shows the user settings file name in the first status bar panel, after the caption of
    ''' frmMDI._testo_0. The path is rebuilt as the data directory, the USER subfolder, UserFileName
    ''' and ".USR", then split by dividi_nome_file, and only the name part is displayed.
    ''' UserFileName is expected without its extension, otherwise the rebuilt path ends in
    ''' ".USR.USR".
    ''' </summary>
    Public Sub ShowUserFileStatus()
        'stringa dove ricevere il path del file
        Dim path As String = ""
        'stringa dove ricevere il file senza path né ext
        Dim file As String = ""
        'stringa dove ricevere l'ext del file
        Dim ext As String = ""
        'chiama la funzione dividi_nome_file
        dividi_nome_file(GET_Directory_Data_ECT("") & "\" & "USER" & "\" & ApplicationContext.ConfigLocations.UserFileName & ".USR", path, file, ext)
        'ToolStrip manage Usr file name
        frmMDI.StatusBar.Items(0).Text = " " & Trim(frmMDI._testo_0.Text) & ": " & file & " "
        ' AutoSize lets the panel widen to fit the new text, and Visible makes sure it is shown.
        frmMDI.StatusBar.Items(0).AutoSize = True
        frmMDI.StatusBar.Items(0).Visible = True
    End Sub
    ''' <summary>
    ''' Removes a trailing .USR from UserFileName in place, comparing case-insensitively; for
    ''' example, "Shop.usr" becomes "Shop". The length test leaves a name that is only ".USR", or
    ''' shorter, unchanged, so this routine never empties the name.
    ''' </summary>
    Public Sub StripUsrExtension()
        If Len(ApplicationContext.ConfigLocations.UserFileName) > Len(".USR") Then
            If UCase(ApplicationContext.ConfigLocations.UserFileName).EndsWith(".USR") Then
                'tolgo l'ext .USR
                ApplicationContext.ConfigLocations.UserFileName = Strings.Left(ApplicationContext.ConfigLocations.UserFileName, Len(ApplicationContext.ConfigLocations.UserFileName) - Len(".USR"))
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Runs the startup sequence. It checks the startup conditions and the ECServer installation,
    ''' loads texts and language, then initialises the main controller and loads the device list,
    ''' either with the main window or headless when SilentMode is set. Each fatal check shows a
    ''' message and calls End, which terminates the process at once. The SendDebugMessage markers
    ''' "Mem 10" to "Mem 20" trace how far the sequence got.
    ''' </summary>
    Public Sub RunStartup()
        ' Stores the current tick count, in milliseconds, as the controller's last communication
        ' check time.
        JalriRia.MainFormController._lastCommCheckTime = My.Computer.Clock.TickCount
        Call SendDebugMessage(5, "Mem 10")
        IsLoading = False
        JalriRia.MainFormController._isDeviceMode = False
        SendDebugMessage(5, "Mem 11")
        ' End stops the whole process, skipping all of the startup that follows.
        If ApplicationContext.ConfigLocations.CheckStartupConditions() = False Then End
        ' An empty Class value means the ECServer is not registered, which is fatal.
        If GetEcuComServerRegistryValue("Class") = "" Then
            MsgBox("Can't find 'ECServer TCP/IP'!" & vbCrLf & "Install ECServer TCP/IP application.", MsgBoxStyle.Critical, "Error")
            End
        Else
            If VersioneMaggioreOUguale_Main(CalneZa.BriraLix.DeviceDatabaseEvolutionVersion(), New MyVersion With {.Major = 4, .Minor = 12, .Build = 0, .Revision = 0}) Then
                If Not FunctionExists_in_DLL("EcbClientDll.dll", "ecbObj_setCommIntefaceSettings") Then
                    MsgBox("This version of ECT requires the ECServer TCP/IP 2.7.0 or higher.", MsgBoxStyle.Critical, "Error")
                    End
                End If
            End If
        End If
        SendDebugMessage(5, "Mem 12")
        ' Dialog texts are loaded before any of the message boxes below can use them.
        MessageTexts.DialogTexts.LoadTexts()
        SendDebugMessage(5, "Mem 13")
        DeviceUiServices.BusyIndicator.StatusText = ""
        SendDebugMessage(5, "Mem 14")
        JalriRia.MainFormController.LoadDefaultLanguage()
        SendDebugMessage(5, "Mem 15")
#If FANTASMA = 0 Then
        ' FANTASMA is a compile-time constant; when it is not 0, both branches are left out and
        ' only ResumeCommunication runs.
        If SilentMode = False Then
            JalriRia.MainFormController.InitializeApplication()
            frmMDI.Show()
            SendDebugMessage(5, "Mem 16")
            ' frmMDI is passed as the owner here, while the silent branch passes Nothing.
            SharedData.LoadDeviceList(frmMDI, RemoteDeviceManager, DeviceAlterMode, App.Notifications.MainMenuNotifier.ProgrammerMessageManagerName(), False, True, False)
            SendDebugMessage(5, "Mem 17")
            ' The three checks run in this order because each one dereferences what the previous
            ' one confirmed: the dataset, then at least one table, then rows in Devices. An empty
            ' Devices table shows message 10, and the other two cases show 12.
            If SharedData.DevicesDataSet Is Nothing Then
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, LanguageCode, MsgBoxStyle.OkOnly, 12)
                End
            End If
            If SharedData.DevicesDataSet.Tables.Count = 0 Then
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, LanguageCode, MsgBoxStyle.OkOnly, 12)
                End
            End If
            If SharedData.DevicesDataSet.Tables("Devices").Rows.Count = 0 Then
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, LanguageCode, MsgBoxStyle.OkOnly, 10, Nothing)
                End
            End If
            App.MenuNavigation.MenuNavigator.UpdateMenuVisibility()
            SendDebugMessage(5, "Mem 18")
        Else
            ' Headless path: no window is shown, the device list loads with no owner, and its
            ' contents are not checked.
            JalriRia.MainFormController.InitializeApplication()
            SendDebugMessage(5, "Mem 16")
            SharedData.LoadDeviceList(Nothing, RemoteDeviceManager, DeviceAlterMode, App.Notifications.MainMenuNotifier.ProgrammerMessageManagerName(), False, True, False)
            SendDebugMessage(5, "Mem 17")
        End If
#End If
        SendDebugMessage(5, "Mem 19")
        ' Reached in both modes, and also when FANTASMA leaves out the block above.
        JalriRia.MainFormController.ResumeCommunication()
        SendDebugMessage(5, "Mem 20")
    End Sub

    ''' <summary>
    ''' Finishes startup according to SilentMode. With a window, the startup page, the optional
    ''' window state and the ShortValueFour step run only while tmrStartup is stopped, and frmMDI is
    ''' enabled in either case. Without a window, tmrStartup is started unless the controller is in
    ''' device mode.
    ''' </summary>
    Public Sub ApplyEnabledState()
        If SilentMode = False Then
            If ApplicationContext.ConfigLocations.tmrStartup.Enabled = False Then
                SendDebugMessage(5, "Mem 21")
                Call JalriRia.MainFormController.LoadStartupPage()
                SendDebugMessage(5, "Mem 22")
                ' The window state is imported only when FlagTwelve is set.
                If App.Notifications.MainMenuNotifier.FlagTwelve = True Then
                    App.MemoryInterface.MemoryInterfaceStore.ImportWindowState()
                End If
                SendDebugMessage(5, "Mem 23")
                ' Moves ShortValueFour from 1 to 2; any other value is left alone.
                If App.Notifications.MainMenuNotifier.ShortValueFour = 1 Then
                    App.Notifications.MainMenuNotifier.ShortValueFour = 2
                End If
                SendDebugMessage(5, "Mem 24")
            End If
            ' Enabled whether or not the startup page was loaded above.
            frmMDI.Enabled = True
            SendDebugMessage(5, "Mem 25")
        Else
            ' In device mode nothing is started here.
            If JalriRia.MainFormController._isDeviceMode = False Then
                ApplicationContext.ConfigLocations.tmrStartup.Enabled = True
            End If
        End If
        SendDebugMessage(5, "Mem 30")
    End Sub

    ''' <summary>
    ''' Switches the timer between 500 ms and 2100 ms according to the current device's
    ''' BitRateState_Application in the first server node. False turns 500 into 2100, and True turns
    ''' 2100 back into 500. Any other interval, an empty device id, or an id unknown to DevIDVAR
    ''' leaves the timer unchanged.
    ''' </summary>
    Public Sub AdjustTimerInterval(ByVal e As System.Windows.Forms.Timer)
        CurrentDeviceId = StringaNonNull(CurrentDeviceId)
        If CurrentDeviceId <> "" Then
            If ServerNodes(0).ECTCommObj.DevIDVAR.ContainsKey(CurrentDeviceId) Then
                If ServerNodes(0).ECTCommObj.DevIDVAR.Item(CurrentDeviceId).BitRateState_Application = False Then
                    ' Only exactly 500 is raised, so an interval set to another value elsewhere is
                    ' not overwritten.
                    If e.Interval = 500 Then e.Interval = 2100
                ElseIf e.Interval = 2100 Then
                    e.Interval = 500
                End If
            End If
        End If
    End Sub
End Module
End Namespace
