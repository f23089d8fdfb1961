' Holds the program's shared state as public module fields and runs its startup sequence, reading
' feature switches from the user settings file and wiring up the dongle and the main window.
' StartApplication runs first: it checks prerequisites, then either shows frmMDI and loads the
' device list, or takes the service-mode path. EnableMainForm later finishes whichever path
' IsServiceMode selected. SyncSettings and the status-bar helpers read and write through
' SharedData, RemoteDeviceManagement and ConfigLocations.UserFileName, so those must be set before
' they run. AdjustPollingInterval changes a timer's interval based on the state of the current
' device on the first server node.
Imports CalneZa.Debug
Imports CalneZa.ResourceAlert_Interface
Imports CalneZa.MakeItemPositionedModule
Imports TalvaLor, DorroLio
Imports CalneZa.RegistryUtilityModule
Imports CalneZa.MessageModule
Imports CalneZa.VersionModule
Imports CalneZa.BriraLix
Imports CalneZa.EvneZa
Imports CalneZa.FileModule
Imports CalneZa.StringModule

Namespace AppRoot
	Module StartupModule

		#Region "Variabili"
		#Region "Altre VAR"
		''' <summary>
		''' Set to True only at the end of InitializeDongleSupport, after the dongle fields and
		''' LastDongleStatus have been assigned.
		''' </summary>
		Public IsInitialized As Boolean = False
		Public ScaleFactor As Double = 1
		Public RetryCount As Integer
		Public ScanTimeout As Integer
		Public PollCount As Integer
		''' <summary>
		''' Chooses the startup path. When True, StartApplication skips frmMDI and the device list,
		''' and EnableMainForm only re-enables StartupTimer.
		''' </summary>
		Public IsServiceMode As Boolean = False
		Public IsFormShown As Boolean = False
		''' <summary>
		''' Key into DevIDVAR of the first server node. AdjustPollingInterval normalises it with
		''' StringaNonNull before every lookup.
		''' </summary>
		Public CurrentDeviceId As String
		Public IsRefreshPending As Boolean
		Public IsLoading As Boolean
		Public LastStatusText As String
		Public IsLicenseChecked As Boolean
		Public IsProfileLoaded As Boolean
		''' <summary>
		''' Built by SyncSettings as "L" plus DefaultLanguage, for example "L0", and passed to
		''' WS4_MsgBox for the startup error boxes.
		''' </summary>
		Public LanguageCode As String
		Public DefaultLanguage As Integer
		''' <summary>
		''' Holds 0 or 1 after SyncSettings. Anything else stored in the file is replaced by 1, so
		''' the default is visible.
		''' </summary>
		Public EncryptionVisible As Integer
		Public IsBusy As Boolean
		Public IsTraceEnabled As Boolean
		Public IsAutoSaveOn As Boolean
		Public IsOfflineMode As Boolean
		Public IsReadOnly As Boolean
		Public IsLegacyMode As Boolean
		Public IsPreviewMode As Boolean
		Public SlotIndex As Integer
		Public BankIndex As Integer
		Public ChannelIndex As Integer
		Public GroupIndex As Integer
		Public IsDiagnosticsOn As Boolean
		Public IsStatusBarShown As Boolean
		''' <summary>
		''' This and the following Integer and Short switches hold 0 or 1 once SyncSettings has run.
		''' Each comes from the "Enabled" entry of its own section in the user file.
		''' </summary>
		Public LearnEnabled As Integer
		Public SetupMapEnabled As Integer
		Public CustomToolsEnabled As Integer
		Public CalculateMd5Enabled As Integer
		Public Md5CheckCommandEnabled As Integer
		Public IsVerboseLog As Boolean
		Public LastDeviceName As String
		Public MaxRetries As Integer
		Public HdpCrpEnabled As Short
		Public HdpCrpShowDeviceNameEnabled As Short
		Public HdpCrpIncludeDeviceNameEnabled As Short
		Public NkftEnabled As Short
		Public CrpOutputEnabled As Short
		Public HdrCrpEnabled As Short
		Public ResetDiagEnabled As Short
		Public OutputDiagnosisEnabled As Short
		Public CounterResetEnabled As Short
		''' <summary>
		''' Unlike most switches, this one and NameAndDateConfirmationEnabled default to 1 when the
		''' file has no value.
		''' </summary>
		Public NameAndDateChangeEnabled As Integer
		Public NameAndDateConfirmationEnabled As Integer
		Public ConsistencyCheckEnabled As Integer
		Public ResetFlag As Integer
		Public MemoryAreasReadingEnabled As Integer
		Public RemovableDrivesDetectionEnabled As Integer
		Public NetworkDrivesDetectionEnabled As Integer
		Public LastSettingName As String
		Public LastSettingValue As String
		Public IsSettingsDirty As Boolean
		#End Region

		#Region "Variabili DLL"
		Public AboutBox As CalneZa.AboutBox
		''' <summary>
		''' Only the first node, ServerNodes(0), is read by AdjustPollingInterval, so the list must
		''' hold at least one node before polling starts.
		''' </summary>
		Public ServerNodes As List(Of ECTServerNode)
		Public DeviceScanner As ECTScanForDevice
		Public SharedData As EvmeLor
		Public RemoteDeviceStartStop As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
		''' <summary>
		''' Passed as the first argument to every Carica_Settaggi, Salva_Settaggi and
		''' Cancella_Settaggi call in SyncSettings and to LoadDeviceList.
		''' </summary>
		Public RemoteDeviceManagement As RemotableInterfaceLib.RemoteDeviceManagementInterface
		Public Calibration As CalibrationModifier
		#End Region

		#Region "Dongle"
		Public LastErrorMessage As String
		Public BingenDllExists As Boolean
		''' <summary>
		''' Stays at its previous value (False by default) when bingen.dll is absent, because it is
		''' only assigned inside the existence check.
		''' </summary>
		Public DongleApiAvailable As Boolean
		Public IsDongleChecked As Boolean
		#End Region

		#End Region

		#Region "Sub Statistica"
		''' <summary>
		''' Loads each feature switch from the user file and coerces it to 0 or 1. When a value is
		''' empty, it writes the default back so the file becomes complete. Each setting reads the
		''' file twice: once to test for an empty string and once to convert.
		''' </summary>
		Public Sub SyncSettings()
			Dim Control_Flag As Boolean
			' The first group of sections only writes to the file when the value is empty. An
			' out-of-range value such as "5" becomes 0 in memory, but the file keeps "5".
			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "Learn", "Enabled", False) <> "" Then
				' Val reads the leading number and ignores trailing text, so "1x" gives 1. CShort
				' then rounds, so "0.6" gives 1 and "2.6" gives 3, which the range check below
				' turns into 0.
				LearnEnabled = CShort(Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "Learn", "Enabled", False)))
				' Uses And, not AndAlso, but both sides are simple comparisons with no side
				' effects, so only values outside {0, 1} are reset.
				If LearnEnabled <> 0 And LearnEnabled <> 1 Then
					LearnEnabled = 0
				End If
			Else
				LearnEnabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "Learn", "Enabled", LearnEnabled, False, False)
			End If

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "SetupMap", "Enabled", False) <> "" Then
				SetupMapEnabled = CShort(Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "SetupMap", "Enabled", False)))
				If SetupMapEnabled <> 0 And SetupMapEnabled <> 1 Then
					SetupMapEnabled = 0
				End If
			Else
				SetupMapEnabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "SetupMap", "Enabled", SetupMapEnabled, False, False)
			End If

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "CustomTools", "Enabled", False) <> "" Then
				CustomToolsEnabled = CShort(Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "CustomTools", "Enabled", False)))
				If CustomToolsEnabled <> 0 And CustomToolsEnabled <> 1 Then
					CustomToolsEnabled = 0
				End If
			Else
				CustomToolsEnabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "CustomTools", "Enabled", CustomToolsEnabled, False, False)
			End If

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "CalculateMD5", "Enabled", False) <> "" Then
				CalculateMd5Enabled = CShort(Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "CalculateMD5", "Enabled", False)))
				If CalculateMd5Enabled <> 0 And CalculateMd5Enabled <> 1 Then
					CalculateMd5Enabled = 0
				End If
			Else
				CalculateMd5Enabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "CalculateMD5", "Enabled", CalculateMd5Enabled, False, False)
			End If

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "MD5CheckCommand", "Enabled", False) <> "" Then
				Md5CheckCommandEnabled = CShort(Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "MD5CheckCommand", "Enabled", False)))
				If Md5CheckCommandEnabled <> 0 And Md5CheckCommandEnabled <> 1 Then
					Md5CheckCommandEnabled = 0
				End If
			Else
				Md5CheckCommandEnabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "MD5CheckCommand", "Enabled", Md5CheckCommandEnabled, False, False)
			End If

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "HDP_CRP", "Enabled", False) <> "" Then
				' Assigning Val's Double straight to a Short field relies on implicit narrowing
				' with rounding. For example, "1.4" gives 1 and "1.6" gives 2, which then resets
				' to 0.
				HdpCrpEnabled = Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "HDP_CRP", "Enabled", False))
				If HdpCrpEnabled <> 0 And HdpCrpEnabled <> 1 Then
					HdpCrpEnabled = 0
				End If
			Else
				' When HDP_CRP is empty, a value under the older HDR_CRP section is moved across:
				' it is deleted there and copied here as raw text before being validated.
				HdpCrpEnabled = 0
				If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "HDR_CRP", "Enabled", False) <> "" Then
					Dim TempValue As String
					TempValue = SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "HDR_CRP", "Enabled", False)
					SharedData.Cancella_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "HDR_CRP", "Enabled", False)
					SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "HDP_CRP", "Enabled", TempValue, False, False)
					' IsNumeric guards the CType below, so non-numeric text leaves HdpCrpEnabled
					' at 0 instead of raising an exception.
					If IsNumeric(TempValue) Then
						Dim Enabled_Value As Double
						Enabled_Value = Val(TempValue)
						If Enabled_Value = 0 OrElse Enabled_Value = 1 Then
							HdpCrpEnabled = CType(TempValue, Short)
						End If
					End If
				End If
				' Overwrites the raw text copied a few lines above with the validated number. For
				' example, an HDR_CRP of "7" is first copied as "7" and then replaced by 0.
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "HDP_CRP", "Enabled", HdpCrpEnabled, False, False)
			End If

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "HDP_CRP_ShowDeviceName", "Enabled", False) <> "" Then
				HdpCrpShowDeviceNameEnabled = Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "HDP_CRP_ShowDeviceName", "Enabled", False))
				If HdpCrpShowDeviceNameEnabled <> 0 And HdpCrpShowDeviceNameEnabled <> 1 Then
					HdpCrpShowDeviceNameEnabled = 0
				End If
			Else
				HdpCrpShowDeviceNameEnabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "HDP_CRP_ShowDeviceName", "Enabled", HdpCrpShowDeviceNameEnabled, False, False)
			End If

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "HDP_CRP_IncludeDeviceNameInCRP", "Enabled", False) <> "" Then
				HdpCrpIncludeDeviceNameEnabled = Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "HDP_CRP_IncludeDeviceNameInCRP", "Enabled", False))
				If HdpCrpIncludeDeviceNameEnabled <> 0 And HdpCrpIncludeDeviceNameEnabled <> 1 Then
					HdpCrpIncludeDeviceNameEnabled = 0
				End If
			Else
				HdpCrpIncludeDeviceNameEnabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "HDP_CRP_IncludeDeviceNameInCRP", "Enabled", HdpCrpIncludeDeviceNameEnabled, False, False)
			End If

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "NKFT", "Enabled", False) <> "" Then
				NkftEnabled = Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "NKFT", "Enabled", False))
				If NkftEnabled <> 0 And NkftEnabled <> 1 Then
					NkftEnabled = 0
				End If
			Else
				NkftEnabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "NKFT", "Enabled", NkftEnabled, False, False)
			End If

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "CRPOutput", "Enabled", False) <> "" Then
				CrpOutputEnabled = Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "CRPOutput", "Enabled", False))
				If CrpOutputEnabled <> 0 And CrpOutputEnabled <> 1 Then
					CrpOutputEnabled = 0
				End If
			Else
				CrpOutputEnabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "CRPOutput", "Enabled", CrpOutputEnabled, False, False)
			End If

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "MemoryAreasReading", "Enabled", False) <> "" Then
				MemoryAreasReadingEnabled = CShort(Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "MemoryAreasReading", "Enabled", False)))
				If MemoryAreasReadingEnabled <> 0 And MemoryAreasReadingEnabled <> 1 Then
					MemoryAreasReadingEnabled = 0
				End If
			Else
				MemoryAreasReadingEnabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "MemoryAreasReading", "Enabled", MemoryAreasReadingEnabled, False, False)
			End If


			' From this section on, an out-of-range value is also written back as 0, so the file
			' is corrected as well as the field. Control_Flag is never assigned, so it passes its
			' default False, the same as the literal used elsewhere.
			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "ResetDiag", "Enabled", Control_Flag) <> "" Then
				ResetDiagEnabled = Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "ResetDiag", "Enabled", False))
				If ResetDiagEnabled <> 0 And ResetDiagEnabled <> 1 Then
					ResetDiagEnabled = 0
					SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "Resetdiag", "Enabled", ResetDiagEnabled, False, False)
				End If
			Else
				ResetDiagEnabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "Resetdiag", "Enabled", ResetDiagEnabled, False, False)
			End If

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "OutputDiagnosis", "Enabled", Control_Flag) <> "" Then
				OutputDiagnosisEnabled = Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "OutputDiagnosis", "Enabled", False))
				If OutputDiagnosisEnabled <> 0 And OutputDiagnosisEnabled <> 1 Then
					OutputDiagnosisEnabled = 0
					SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "OutputDiagnosis", "Enabled", OutputDiagnosisEnabled, False, False)
				End If
			Else
				OutputDiagnosisEnabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "OutputDiagnosis", "Enabled", OutputDiagnosisEnabled, False, False)
			End If

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "CounterReset", "Enabled", Control_Flag) <> "" Then
				CounterResetEnabled = Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "CounterReset", "Enabled", False))
				If CounterResetEnabled <> 0 And CounterResetEnabled <> 1 Then
					CounterResetEnabled = 0
					SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "CounterReset", "Enabled", CounterResetEnabled, False, False)
				End If
			Else
				CounterResetEnabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "CounterReset", "Enabled", CounterResetEnabled, False, False)
			End If

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "NameAndDateChange", "Enabled", False) <> "" Then
				' CType is used here instead of Val, so text that is not a number, such as "yes",
				' raises a conversion exception rather than becoming 0.
				NameAndDateChangeEnabled = CType(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "NameAndDateChange", "Enabled", False), Short)
				If NameAndDateChangeEnabled <> 0 And NameAndDateChangeEnabled <> 1 Then
					NameAndDateChangeEnabled = 0
					SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "NameAndDateChange", "Enabled", NameAndDateChangeEnabled, False, False)
				End If
			Else
				' An empty value defaults to 1 and is saved, so this switch starts enabled on a
				' new user file.
				NameAndDateChangeEnabled = 1
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "NameAndDateChange", "Enabled", NameAndDateChangeEnabled, False, False)
			End If

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "ConsistencyCheckDeviceFirmware", "Enabled", False) <> "" Then
				ConsistencyCheckEnabled = CType(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "ConsistencyCheckDeviceFirmware", "Enabled", False), Short)
				If ConsistencyCheckEnabled <> 0 And ConsistencyCheckEnabled <> 1 Then
					ConsistencyCheckEnabled = 0
					SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "ConsistencyCheckDeviceFirmware", "Enabled", ConsistencyCheckEnabled, False, False)
				End If
			Else
				ConsistencyCheckEnabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "ConsistencyCheckDeviceFirmware", "Enabled", ConsistencyCheckEnabled, False, False)
			End If

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "RemovableDrivesDetection", "Enabled", False) <> "" Then
				RemovableDrivesDetectionEnabled = CType(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "RemovableDrivesDetection", "Enabled", False), Short)
				If RemovableDrivesDetectionEnabled <> 0 And RemovableDrivesDetectionEnabled <> 1 Then
					RemovableDrivesDetectionEnabled = 0
					SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "RemovableDrivesDetection", "Enabled", RemovableDrivesDetectionEnabled, False, False)
				End If
			Else
				RemovableDrivesDetectionEnabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "RemovableDrivesDetection", "Enabled", RemovableDrivesDetectionEnabled, False, False)
			End If


			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "NetworkDrivesDetection", "Enabled", False) <> "" Then
				NetworkDrivesDetectionEnabled = CType(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "NetworkDrivesDetection", "Enabled", False), Short)
				If NetworkDrivesDetectionEnabled <> 0 And NetworkDrivesDetectionEnabled <> 1 Then
					NetworkDrivesDetectionEnabled = 0
					SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "NetworkDrivesDetection", "Enabled", NetworkDrivesDetectionEnabled, False, False)
				End If
			Else
				NetworkDrivesDetectionEnabled = 0
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "NetworkDrivesDetection", "Enabled", NetworkDrivesDetectionEnabled, False, False)
			End If

			' Cleared on every call, regardless of the file contents.
			ResetFlag = 0

			If SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "NameAndDateChangeConfirmationRequest", "Enabled", False) <> "" Then
				NameAndDateConfirmationEnabled = CType(SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "NameAndDateChangeConfirmationRequest", "Enabled", False), Short)
				If NameAndDateConfirmationEnabled <> 0 And NameAndDateConfirmationEnabled <> 1 Then
					NameAndDateConfirmationEnabled = 0
					SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "NameAndDateChangeConfirmationRequest", "Enabled", NameAndDateConfirmationEnabled, False, False)
				End If
			Else
				NameAndDateConfirmationEnabled = 1
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "NameAndDateChangeConfirmationRequest", "Enabled", NameAndDateConfirmationEnabled, False, False)
			End If

			' Runs before the registry read below, so the default language is only determined
			' after this call.
			SessionHost.SessionState.word_selected_language()
			'READ CLIENT LANGUAGE
			Try
				' Any failure while reading or converting the registry value, including a
				' non-numeric one, falls back to language 0.
				DefaultLanguage = CShort(CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Default Language", 0))
			Catch ex As Exception
				DefaultLanguage = 0
			End Try

			' Str adds a leading space for non-negative numbers, and Trim removes it. For example,
			' 3 becomes " 3", then "3", giving "L3".
			LanguageCode = "L" & Trim(Str(DefaultLanguage))

			Dim appoggio As String
			appoggio = SharedData.Carica_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "Encryption", "Visible", False)
			' Exact text match: an empty value, "01" or " 1" all count as invalid, so
			' EncryptionVisible becomes 1 and "1" is saved.
			If appoggio <> "1" And appoggio <> "0" Then
				EncryptionVisible = 1
				SharedData.Salva_Settaggi(RemoteDeviceManagement, ConfigLocations.UserFileName, "Encryption", "Visible", Trim(Str(EncryptionVisible)), False, False)
			Else
				EncryptionVisible = CType(Val(appoggio), Short)
			End If
		End Sub

		#End Region

		#Region "Sub Dongle"
		''' <summary>
		''' Detects the optional dongle library and which of its exports exist, then marks the
		''' module as initialised.
		''' </summary>
		Public Sub InitializeDongleSupport()
			' Looks only in the system directory returned by GetSystemDirectoryVB, not on the
			' search path.
			BingenDllExists = System.IO.File.Exists(GetSystemDirectoryVB() & "\bingen.dll")
			' Both exports must be present. If either is missing, the dongle API is reported
			' unavailable even though the file exists.
			If BingenDllExists Then DongleApiAvailable = FunctionExists_in_DLL("bingen.dll", "dongleIsConnected") And FunctionExists_in_DLL("bingen.dll", "dongleContainKeys")

			' Resets the last recorded dongle status to -1 on every call, before IsInitialized is
			' raised.
			DongleSupport.DongleState.LastDongleStatus = -1

			IsInitialized = True
		End Sub
		#End Region

		#Region "Sub USR"
		''' <summary>
		''' Shows the active user file name in the left user-file pane of frmMDI's status bar,
		''' prefixed by the caption text from frmMDI._testo_0.
		''' </summary>
		Public Sub UpdateStatusBarUser()
			Dim nomefile As String
			Dim nomeshort As String
			Dim nomelong As String

			' The path appends ".USR" itself, so UserFileName must not already carry the
			' extension. StripUsrExtension keeps it in that form. Only the third output, nomelong,
			' is used below.
			dividi_nome_file(Directory_Base_ECT() & "\USER\" & ConfigLocations.UserFileName & ".USR", nomefile, nomeshort, nomelong)

			' The leading and trailing spaces pad the label inside its pane. AutoSize lets the
			' pane grow to fit long names.
			frmMDI.StatusBar.Items.Item(iMsgPosition.LeftUSRFile_StatusBarPane).Text = " " & Trim(frmMDI._testo_0.Text) & ": " & nomelong & " "
			frmMDI.StatusBar.Items.Item(iMsgPosition.LeftUSRFile_StatusBarPane).AutoSize = True
			frmMDI.StatusBar.Items.Item(iMsgPosition.LeftUSRFile_StatusBarPane).Visible = True
		End Sub

		''' <summary>
		''' Removes a trailing ".USR" from ConfigLocations.UserFileName in any letter case. For
		''' example, "Shop.usr" becomes "Shop".
		''' </summary>
		Public Sub StripUsrExtension()
			' The length test leaves a name that is exactly ".USR" unchanged, so the name is never
			' reduced to an empty string.
			If Len(ConfigLocations.UserFileName) > Len(".USR") AndAlso UCase(ConfigLocations.UserFileName).EndsWith(".USR") Then
				ConfigLocations.UserFileName = Left(ConfigLocations.UserFileName, Len(ConfigLocations.UserFileName) - Len(".USR"))
			End If
		End Sub
		#End Region

		#Region "Sub Hook"
		''' <summary>
		''' Startup sequence. Each failed check ends the process immediately with End, and the
		''' numbered "Mem" debug messages mark how far startup got.
		''' </summary>
		Public Sub StartApplication()
			' Records the tick count at startup, before any check runs.
			AppStateHost.StartupState.StartTickCount = My.Computer.Clock.TickCount
			SendDebugMessage(5, "Mem 10")
			IsLoading = False
			AppStateHost.StartupState.StartupCancelled = False
			SendDebugMessage(5, "Mem 11")
			' End terminates the process immediately, without showing anything here, when the
			' prerequisite check fails.
			If Not Protocol.CommandIds.CheckStartupPrerequisites() Then End

			'CONTROLLO SE LA @ECT RILEVA IL SERVER ECSERVER TCPIP
			If GetEcuComServerRegistryValue("Class") = "" Then
				' Reached when the "Class" registry value of the communication server is empty.
				MsgBox("Can't find 'ECServer TCP/IP'!" & vbCrLf & "Install ECServer TCP/IP application.", vbCritical, "Error")
				End
			Else
				If VersioneMaggioreOUguale_Main(DeviceDatabaseEvolutionVersion(), New MyVersion With {.Major = 4, .Minor = 12, .Build = 0, .Revision = 0}) Then
					' Probes EcbClientDll.dll for the interface-settings export and ends startup
					' when it is missing.
					If Not FunctionExists_in_DLL("EcbClientDll.dll", "ecbObj_setCommIntefaceSettings") Then
						MsgBox("This version of ECT requires the ECServer TCP/IP 2.7.0 or higher.", vbCritical, "Error")
						End
					End If
				End If
			End If

			SendDebugMessage(5, "Mem 12")
			StartupSupport.StartupResources.InitializeFaultMonitor()
			SendDebugMessage(5, "Mem 13")
			SessionHost.SessionState.DeviceDetailFile = ""
			SendDebugMessage(5, "Mem 14")
			AppStateHost.StartupState.CaricaDati_StrumentoDefault()
			SendDebugMessage(5, "Mem 15")
			' Normal mode shows frmMDI before loading the device list, because LoadDeviceList
			' receives frmMDI and the error boxes use it as owner.
			If IsServiceMode = False Then
				frmMDI.Show()
				SendDebugMessage(5, "Mem 16")
				SharedData.LoadDeviceList(frmMDI, RemoteDeviceManagement, UiState.MainFormState.IsSamplingEnabled(), False, True, False)
				SendDebugMessage(5, "Mem 17")

				' These three checks run in order because each guards the next: the data set must
				' exist before Tables is read, and it must have at least one table before the
				' "Devices" table's rows are counted.
				If SharedData.DevicesDataSet Is Nothing Then Messaging.MessageBoxes.WS4_MsgBox(frmMDI, StartupSupport.StartupResources.ErrorTitle, StartupSupport.StartupResources.DeviceListErrorText, LanguageCode, MsgBoxStyle.OkOnly, 12) : End
				'*** Controllo devices caricati *** 26/04/07
				If SharedData.DevicesDataSet.Tables.Count = 0 Then Messaging.MessageBoxes.WS4_MsgBox(frmMDI, StartupSupport.StartupResources.ErrorTitle, StartupSupport.StartupResources.DeviceListErrorText, LanguageCode, MsgBoxStyle.OkOnly, 12) : End
				'*** Controllo devices caricati *** 26/04/07
				If SharedData.DevicesDataSet.Tables("Devices").Rows.Count = 0 Then Messaging.MessageBoxes.WS4_MsgBox(frmMDI, StartupSupport.StartupResources.ErrorTitle, StartupSupport.StartupResources.DeviceListErrorText, LanguageCode, MsgBoxStyle.OkOnly, 10, Nothing) : End

				' Runs only once the device table is known to have at least one row.
				DeviceLoading.DeviceListLoader.InitializeDeviceList()
				SendDebugMessage(5, "Mem 18")
			Else
				' Service mode skips frmMDI and the device list and uses the variable setup that
				' needs no user file.
				AppStateHost.StartupState.Caricadivariabili_dainiziare_onload_senzausr()
			End If

			SendDebugMessage(5, "Mem 19")
			' Runs on both the normal and service paths, after the path-specific loading.
			AppStateHost.StartupState.StartupPreliminarOperations()

			SendDebugMessage(5, "Mem 20")

		End Sub
		#End Region

		#Region "Sub Gestione Startup"
		''' <summary>
		''' Completes startup after StartApplication. In normal mode it initialises objects and may
		''' auto-connect, then enables frmMDI. In service mode it only restarts StartupTimer.
		''' </summary>
		Public Sub EnableMainForm()
			If Not IsServiceMode Then
				' The initialisation block runs only while StartupTimer is disabled. frmMDI is
				' enabled in either case.
				If Not Protocol.CommandIds.StartupTimer.Enabled Then
					SendDebugMessage(5, "Mem 21")
					AppStateHost.StartupState.Initializeobject()
					SendDebugMessage(5, "Mem 22")
					' Auto-connect happens only after Initializeobject, and only when the main
					' form state requests it.
					If UiState.MainFormState.AutoConnectEnabled Then DeviceConnection.AutoConnector.ConnectAtStartup()

					SendDebugMessage(5, "Mem 23")
					' Only phase 1 moves to 2. Any other phase value is left unchanged.
					If UiState.MainFormState.StartupPhase = 1 Then UiState.MainFormState.StartupPhase = 2
					SendDebugMessage(5, "Mem 24")
				End If
				frmMDI.Enabled = True
				SendDebugMessage(5, "Mem 25")
			ElseIf Not AppStateHost.StartupState.StartupCancelled Then
				' Service mode re-arms StartupTimer unless startup was marked cancelled.
				' StartApplication clears that flag at the start.
				Protocol.CommandIds.StartupTimer.Enabled = True
			End If

			SendDebugMessage(5, "Mem 30")
		End Sub

		#End Region

		#Region "Sub Polling"
		''' <summary>
		''' Switches the timer between 500 ms and 2100 ms depending on BitRateState_Application of
		''' the current device. Any other interval is never changed.
		''' </summary>
		Public Sub AdjustPollingInterval(e As System.Windows.Forms.Timer)
			CurrentDeviceId = StringaNonNull(CurrentDeviceId)

			' AndAlso ensures the dictionary lookup only happens for a non-empty ID. An unknown ID
			' leaves the interval unchanged.
			If CurrentDeviceId <> "" AndAlso ServerNodes(0).ECTCommObj.DevIDVAR.ContainsKey(CurrentDeviceId) Then
				If ServerNodes(0).ECTCommObj.DevIDVAR(CurrentDeviceId).BitRateState_Application = False Then
					' With BitRateState_Application False, a 500 ms timer slows to 2100 ms. A
					' timer already at 2100 stays there.
					If e.Interval = 500 Then
						e.Interval = 2100
					End If
				Else
					' With BitRateState_Application True, a 2100 ms timer speeds back up to 500
					' ms.
					If e.Interval = 2100 Then
						e.Interval = 500
					End If
				End If
			End If

		End Sub
		#End Region

	End Module
End Namespace
