' Holds calibration-panel helpers that work on per-page state in MelriZaCommonModule.FormStates,
' indexed by page. LoadCalibrationRecord takes the first calibration row of a DataSet, resolves
' its device through DeviceCatalog (asking the user to pick one when it is unknown), and writes
' device, descriptor, index and category into the page's Base. BuildCalibrationEntry reads those
' Base fields into a PassaggioDatiEditazioneCalibrazione and, when they differ from the stored
' record, notifies the main menu about the old record and then the new one. ConfirmPendingChanges
' resets workspace and selection and may ask before stopping active logging, tracing or recording.
' The remaining functions handle window placement, path normalisation, tab and page lookup,
' smoothing and file listing.
Imports System.IO
Imports TalvaLor
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports DorroLio
Imports MelriZaCommon

Namespace App.DeviceStatus
Partial Module CalibrationTools

	''' <summary>
	''' Read only by ConfirmPendingChanges; while False, active logging, tracing and recording are
	''' left running without any prompt.
	''' </summary>
	Public AskBeforeStopping As Boolean

#Region " COMANDI PANNELLO DI CONTROLLO --------------------------------------------------"
	''' <summary>
	''' Compares the snapshot with the stored CalibrazionePassaggio on six fields: device name,
	''' descriptor, start address, size, byte update delay and page size. A change in
	''' CalibrationType or CalibrationIndex1based alone therefore sends nothing.
	''' </summary>
	Public Sub BuildCalibrationEntry(ByVal pageIndex As Integer)

		Dim calibrationInfo As EvneZa.PassaggioDatiEditazioneCalibrazione

		calibrationInfo = New EvneZa.PassaggioDatiEditazioneCalibrazione

		' When the file exists, only the bare name is kept, e.g. "C:\DEV\ABC.elf" gives "ABC".
		' Otherwise the name is blank.
		If System.IO.File.Exists(AppContext.AppContext.DeviceCatalog.CleanMultiDeviceSuffix(MelriZaCommonModule.FormStates(pageIndex).Base.DeviceCompleFileName_full)) Then
			Dim str As String
			str = MelriZaCommonModule.FormStates(pageIndex).Base.DeviceCompleFileName_full
			calibrationInfo.FullDeviceNameWithMultiIDAndElf = System.IO.Path.GetFileNameWithoutExtension(str)
		Else
			calibrationInfo.FullDeviceNameWithMultiIDAndElf = ""
		End If

		calibrationInfo.CalibrationType = MelriZaCommonModule.FormStates(pageIndex).Base.DescriptorCategory
		calibrationInfo.Descriptor = MelriZaCommonModule.FormStates(pageIndex).Base.Descriptor
		calibrationInfo.CalibrationIndex1based = MelriZaCommonModule.FormStates(pageIndex).Base.Calibration1BasedIndex
		calibrationInfo.CalibrationStartAddress = MelriZaCommonModule.FormStates(pageIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue
		calibrationInfo.CalibrationSize = MelriZaCommonModule.FormStates(pageIndex).Base.num_bytes_tabella
		calibrationInfo.DD_ByteUpdateDelay = MelriZaCommonModule.FormStates(pageIndex).Base.DD_ByteUpdateDelay
		calibrationInfo.DD_PageSize = MelriZaCommonModule.FormStates(pageIndex).Base.DD_PageSize

		' this is for handling the case of multiple simultaneous instances.
		' the same layer file would be handled differently
		' (solid file opened by 2 or more managing engines)
		calibrationInfo.ECTObjectGUID = System.Guid.NewGuid.ToString

		' A non-blank GUID already stored for the page is reused, so repeated rebuilds keep the
		' same object identity. A new GUID is made only when none is stored.
		If (CStr(MelriZaCommonModule.FormStates(pageIndex).CalibrazionePassaggio.ECTObjectGUID).Trim = "") Then
			calibrationInfo.ECTObjectGUID = System.Guid.NewGuid.ToString
		Else
			calibrationInfo.ECTObjectGUID = MelriZaCommonModule.FormStates(pageIndex).CalibrazionePassaggio.ECTObjectGUID
		End If
		calibrationInfo.ECTModifierClientID = 3

		calibrationInfo.StartTick = 0
		calibrationInfo.Index = 0

		' Strings are trimmed before comparing, so whitespace-only differences do not trigger a
		' send. Or (not OrElse) evaluates all six conditions.
		If (CStr(MelriZaCommonModule.FormStates(pageIndex).CalibrazionePassaggio.FullDeviceNameWithMultiIDAndElf).Trim <> CStr(calibrationInfo.FullDeviceNameWithMultiIDAndElf).Trim) _
		Or (CStr(MelriZaCommonModule.FormStates(pageIndex).CalibrazionePassaggio.Descriptor).Trim <> CStr(calibrationInfo.Descriptor).Trim) _
		Or MelriZaCommonModule.FormStates(pageIndex).CalibrazionePassaggio.CalibrationStartAddress <> calibrationInfo.CalibrationStartAddress _
		Or MelriZaCommonModule.FormStates(pageIndex).CalibrazionePassaggio.CalibrationSize <> calibrationInfo.CalibrationSize _
		Or MelriZaCommonModule.FormStates(pageIndex).CalibrazionePassaggio.DD_ByteUpdateDelay <> calibrationInfo.DD_ByteUpdateDelay _
		Or MelriZaCommonModule.FormStates(pageIndex).CalibrazionePassaggio.DD_PageSize <> calibrationInfo.DD_PageSize _
		Then
			' trasmetti la linea se applicabile

			If CStr(MelriZaCommonModule.FormStates(pageIndex).CalibrazionePassaggio.ECTObjectGUID).Trim <> "" Then
				' The previous record is announced with code 1100 only when it carries a GUID. A
				' page whose stored record was never filled skips this step.
				CalibrationMessaging.CalibrationNotifier.SendCalibrationDataToMainMenu(MelriZaCommonModule.FormStates(pageIndex).CalibrazionePassaggio, 1100, Nothing)
			End If

			' invia la modifica
			MelriZaCommonModule.FormStates(pageIndex).CalibrazionePassaggio = New EvneZa.PassaggioDatiEditazioneCalibrazione
			' The stored record becomes a new instance filled from calibrationInfo's byte form, so
			' it is not the same object as the local calibrationInfo.
			Dim c() As Byte = calibrationInfo.ToByteArray		 ' caricamento memoria

			MelriZaCommonModule.FormStates(pageIndex).CalibrazionePassaggio.FromByteArray( _
			c)	 'copia la memoria nella struttura

			' Sent with code 1000 only after the page state has been replaced, so the notification
			' carries the new values.
			CalibrationMessaging.CalibrationNotifier.SendCalibrationDataToMainMenu(MelriZaCommonModule.FormStates(pageIndex).CalibrazionePassaggio, 1000, Nothing)

		End If

	End Sub
#End Region

	''' <summary>
	''' UI reset steps run first. Then each of the three captures is checked on its own, so up to
	''' three prompts can appear in sequence.
	''' </summary>
	Public Sub ConfirmPendingChanges(ByVal pageIndex As Integer)

		DisplayWorkspace.WorkspaceModule.BuildExportWorkspace()
		ActiveWindowProvider.ResetActiveWindow()
		ActiveWindowProvider.SetSelectionActive(False)
		ResetCalibrationStateIfInactive()
		UpdateCommandVisibility()

		If LogService.IsLoggingActive Then
			' A prompt appears only when AskBeforeStopping is True and option flag 0 is zero. Yes
			' stops logging; No leaves it running.
			If AskBeforeStopping And LogService.GetOptionFlag(0) = 0 Then
				Dim noArgs As String() = New String() {}
				If DialogService.MessageBoxHelper.xMsgBox(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.YesNo, 200, noArgs) = MsgBoxResult.Yes Then
					LogService.StopLogging()
				End If
			End If
		End If

		If LogService.IsTracingActive Then
			' Same rule for tracing, checked against option flag 1.
			If AskBeforeStopping And LogService.GetOptionFlag(1) = 0 Then
				Dim noArgs As String() = New String() {}
				If DialogService.MessageBoxHelper.xMsgBox(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.YesNo, 200, noArgs) = MsgBoxResult.Yes Then
					LogService.StopTracing()
				End If
			End If
		End If

		If LogService.IsRecordingActive Then
			' Recording is checked against option flag 4 and uses message 202 instead of 200.
			If AskBeforeStopping And LogService.GetOptionFlag(4) = 0 Then
				Dim noArgs As String() = New String() {}
				If DialogService.MessageBoxHelper.xMsgBox(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.YesNo, 202, noArgs) = MsgBoxResult.Yes Then
					LogService.StopRecording()
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' Linear scan of TabContainers with an exact, case-sensitive key match. Returns the first
	''' match, or Nothing when no container has the key.
	''' </summary>
	Public Function FindPageByKey(ByVal pageKey As String) As MelriZa.UserControlTabContainer

		For Each container As MelriZa.UserControlTabContainer In MelriZaCommonModule.TabContainers
			If container.PageKey = pageKey Then
				Return container
			End If
		Next

		Return Nothing

	End Function

	''' <summary>
	''' Both sides are uppercased, so the project-root test ignores case, and the result is always
	''' uppercase. Example: root "C:\Proj" and "c:\proj\dev\a.sus" become "C:\PROJ\DEV\A", then
	''' "\DEV\A" after the prefix is cut, then "DEV\A" after the backslashes are trimmed.
	''' </summary>
	Public Function NormalizeDevicePath(ByVal devicePath As String) As String

		devicePath = devicePath.ToUpper()
		devicePath = System.IO.Path.GetDirectoryName(devicePath) & "\" & System.IO.Path.GetFileNameWithoutExtension(devicePath)

		' The length check keeps a path equal to the root from being cut down to an empty string.
		If devicePath.StartsWith(ActiveWindowProvider.GetProjectRootPath().ToUpper()) And devicePath.Length > ActiveWindowProvider.GetProjectRootPath().Length Then
			devicePath = devicePath.Substring(ActiveWindowProvider.GetProjectRootPath().Length, devicePath.Length - ActiveWindowProvider.GetProjectRootPath().Length)
			devicePath = devicePath.Trim(New Char() {"\"c})
			StringModule.SostituisciStringa(devicePath, ".SUS", "")
			Dim winFolder As String = System.IO.Path.GetFileNameWithoutExtension(devicePath) & ".WIN"
			StringModule.SostituisciStringa(devicePath, winFolder & "\", "")
			Dim cwdFolder As String = System.IO.Path.GetFileNameWithoutExtension(devicePath) & ".CWD"
			StringModule.SostituisciStringa(devicePath, cwdFolder & "\", "")
		End If

		Return devicePath

	End Function

	''' <summary>
	''' Uses the custom title when it is non-empty; otherwise falls back to the factory name of the
	''' variable's source.
	''' </summary>
	Public Function GetWindowTitle(ByVal ctrlWin As CtrlWinClass) As String

		If ctrlWin.CustomTitle <> "" Then
			Return ctrlWin.CustomTitle
		Else
			Return ctrlWin.VarAddressAndSize.VarSource.FactoryName
		End If

	End Function

	''' <summary>
	''' Names are trimmed on both sides and compared case-sensitively. An exception while reading a
	''' tab is logged and that tab is skipped. With no match the result is 0, which looks the same
	''' as a match on the first tab.
	''' </summary>
	Public Function FindTabIndexByName(ByVal tabName As String) As Integer

		For tabIndex As Integer = 0 To AppContext.AppContext.MainForm.PagesTabStrip.Tabs.Count - 1
			Try
				If Trim(AppContext.AppContext.MainForm.PagesTabStrip.Tabs(tabIndex).Name) = Trim(tabName) Then
					Return tabIndex
				End If
			Catch ex As Exception
				CommonModuleAC.SuperDebugPrint(ex.Message)
			End Try
		Next

		Return 0

	End Function

	''' <summary>
	''' Order matters: the level is stored in page state and pushed to the main window before the
	''' graphs are redrawn.
	''' </summary>
	Public Sub SetSmoothingLevel(ByVal pageIndex As Integer, ByVal level As Integer)

		MelriZaCommonModule.FormStates(pageIndex).SmoothingLevel = level
		MainWindow.MainWindowModule.SetSmoothingLevel(level, pageIndex)
		MelriZaCommonModule.ItemControllers(pageIndex).RefreshCalibrationGraphs()

	End Sub

	''' <summary>
	''' The pattern is the folder's own name without extension, then the suffix, then "*". For
	''' example, "D:\Data\RUN.DIR" with "_A" searches "RUN_A*" inside that folder. Files whose
	''' extension ends in JPEG in any case are dropped (".jpg" is kept), and full paths are
	''' returned.
	''' </summary>
	Public Function ListNonJpegFiles(ByVal folderPath As String, ByVal nameSuffix As String) As List(Of String)

		Dim result As New List(Of String)
		Dim folder As New System.IO.DirectoryInfo(folderPath)
		Dim files As System.IO.FileInfo() = folder.GetFiles(System.IO.Path.GetFileNameWithoutExtension(folderPath) & nameSuffix & "*")

		For Each foundFile As System.IO.FileInfo In files
			If Not System.IO.Path.GetExtension(foundFile.Name).ToUpper().EndsWith("JPEG") Then
				result.Add(foundFile.FullName)
			End If
		Next

		Return result

	End Function

	' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' functions to read windows cfg files
	' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	''' <summary>
	''' This function reads the window size and position from cfg files
	''' </summary>
	''' <param name="DBFileName"></param>
	''' <param name="Top"></param>
	''' <param name="Left"></param>
	''' <param name="Height"></param>
	''' <param name="Width"></param>
	Public Function ReadWindowPlacement(ByVal DBFileName As String, ByRef Left As Integer, ByRef Top As Integer,
	ByRef Width As Integer, ByRef Height As Integer) As Boolean

		' initialize the return value
		Dim ReturnValue As Boolean = False

		' check file type
		DBFileName = EvneZa.GetLastVersionDb(DBFileName)

		' Used only in the XML branch.
		Dim WinDimDS As DataSet

		' The branch is chosen by the extension of the resolved file name: ".WDB" (any case) is
		' opened as a database, and anything else is parsed as an XML DataSet.
		If System.IO.Path.GetExtension(DBFileName).ToUpper = ".WDB" Then

			Dim winDB As New EFITBaseNET
			' open db
			If EFIDbModule.EFIDbOpen(winDB, DBFileName, False, "", False, False) Then

				' open the table
				winDB.EFIDtbSetActiveTable("WinCfgInfo", 0, False)

				' Stored values are divided by the screen scale: ScaleY for Top and Height, ScaleX
				' for Left and Width. For example, a stored 300 with ScaleY 1.5 gives 200, and
				' CInt rounds the quotient to an integer.
				Top = CInt(CInt(winDB.EFIDtbTableRecordSet("Top")) / AppContext.AppContext.ScaleY)
				Left = CInt(CInt(winDB.EFIDtbTableRecordSet("Left")) / AppContext.AppContext.ScaleX)
				Height = CInt(CInt(winDB.EFIDtbTableRecordSet("Height")) / AppContext.AppContext.ScaleY)
				Width = CInt(CInt(winDB.EFIDtbTableRecordSet("Width")) / AppContext.AppContext.ScaleX)

				' True only when the database opened. Otherwise the ByRef outputs keep the
				' caller's values.
				ReturnValue = True

			End If

			' Disposed on both paths, whether or not the open succeeded.
			winDB.Dispose()

		Else

			' create object

			WinDimDS = New DataSet
			' Reads the first row of table "Main" with no scaling. Any exception (missing file,
			' table, row or column) is swallowed and gives False. Outputs assigned before the
			' failure point keep their new values.
			Try
				WinDimDS.ReadXml(DBFileName)

				Top = WinDimDS.Tables("Main").Rows(0).Item("Top")
				Left = WinDimDS.Tables("Main").Rows(0).Item("Left")
				Height = WinDimDS.Tables("Main").Rows(0).Item("Height")
				Width = WinDimDS.Tables("Main").Rows(0).Item("Width")

				ReturnValue = True

			Catch ex As Exception

			End Try

			WinDimDS.Dispose()

		End If

		Return ReturnValue

	End Function
	''' <summary>
	''' This function tries to open a file stream
	''' </summary>
	''' <param name="FileName"></param>
	''' <param name="fsLocalFileStram"></param>
	''' <param name="FsModeOpen"></param>
	''' <param name="faAccessMode"></param>
	''' <returns>True if the file is busy</returns>
	Private Function TryOpenFileStream(ByVal FileName As String, ByRef fsLocalFileStram As FileStream,
							   ByVal FsModeOpen As IO.FileMode, ByVal faAccessMode As IO.FileAccess _
							   ) As Boolean

		' True means the constructor threw, for any reason, not only because the file was locked.
		' On success the caller owns the opened stream and must close it.
		Dim isBusy As Boolean

		Try
			fsLocalFileStram = New FileStream(FileName, FsModeOpen, faAccessMode)

			isBusy = False

		Catch ex As Exception
			CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)

			' occupato
			isBusy = True

		End Try

		Return isBusy

	End Function
	''' <summary>
	''' Return True if Data Valid
	''' </summary>
	''' <param name="dsLocalDataSet"></param>
	''' <param name="indexVariableCalibrationDetails"></param>
	''' <returns></returns>
	Public Function LoadCalibrationRecord(ByVal dsLocalDataSet As DataSet, ByVal indexVariableCalibrationDetails As Integer) As Boolean

		' Takes only the first row of the first of CalibrationValue, CalibrationCurve and
		' CalibrationMap that yields a device name. That choice sets list type 103, 104 or 105 and
		' the matching list name.
		Dim localDeviceNameBase As String
		Dim localDecriptorBase As String
		Dim localCalibrationNumber_0Based As Integer
		Dim localCategory As Integer
		Dim localListType As Integer
		Dim localListName As String

		localDeviceNameBase = ""
		localDecriptorBase = ""
		localListName = ""

		' single calibration value

		If localDeviceNameBase = "" Then
			For Each CalibrationInfo As DataRow In dsLocalDataSet.Tables("CalibrationValue").Rows
				localDeviceNameBase = CalibrationInfo("DeviceName")
				localDecriptorBase = CalibrationInfo("Descriptor")
				localCalibrationNumber_0Based = CalibrationInfo("CalibrationNumber")
				localCategory = CalibrationInfo("Category")
				localListType = 103
				localListName = "CalibrationValues"

				' only one line read first available one 
				Exit For
			Next
		End If

		' single calibration curve
		If localDeviceNameBase = "" Then
			' Reached only when the value table gave no row or an empty device name.
			For Each CalibrationInfo As DataRow In dsLocalDataSet.Tables("CalibrationCurve").Rows
				localDeviceNameBase = CalibrationInfo("DeviceName")
				localDecriptorBase = CalibrationInfo("Descriptor")
				localCalibrationNumber_0Based = CalibrationInfo("CalibrationNumber")
				localCategory = CalibrationInfo("Category")
				localListType = 104
				localListName = "CalibrationCurves"

				' only one line read first available one
				Exit For
			Next
		End If

		' calibration map
		If localDeviceNameBase = "" Then
			For Each CalibrationInfo As DataRow In dsLocalDataSet.Tables("CalibrationMap").Rows
				localDeviceNameBase = CalibrationInfo("DeviceName")
				localDecriptorBase = CalibrationInfo("Descriptor")
				localCalibrationNumber_0Based = CalibrationInfo("CalibrationNumber")
				localCategory = CalibrationInfo("Category")
				localListType = 105
				localListName = "CalibrationMaps"

				' only one line read first available one
				Exit For
			Next
		End If


		' An empty cleaned name skips all device checks, and Base is then filled with an empty
		' device name.
		Dim DevBaseName As String = AppContext.AppContext.DeviceCatalog.CleanMultiDeviceSuffix(localDeviceNameBase)

		Dim iIndicePerElaborarectDevice As Integer

		Dim DeviceCompleFileName_full As String
		Dim DeviceBaseFileName_base As String
		Dim DeviceBaseDescription As String

		Dim DeviceCompleFileNameNoExt As String

		If DevBaseName = "" Then

			' is an alphanumeric variable 

		Else

			iIndicePerElaborarectDevice = AppContext.AppContext.DeviceCatalog.GetDevice_Index(localDeviceNameBase)

			' An index of -1 means the catalog does not know the device, which leads to the
			' selection dialog below.
			If iIndicePerElaborarectDevice > -1 Then

				' For an unsupported device, the name is shown in message 147. The modified and
				' loaded flags are then cleared so the page can be loaded again.
				If AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(iIndicePerElaborarectDevice)("Unsupported") Then

					DialogService.MessageBoxHelper.xMsgBox(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 147, New String() {localDeviceNameBase})

					' ensure to be fresh enough to allow a new load action
					MelriZaCommonModule.FormStates(indexVariableCalibrationDetails).StatoDatiModificati = False
					MelriZaCommonModule.FormStates(indexVariableCalibrationDetails).Loaded = False

					Return False

				End If
			Else

				' Only Yes continues to the device picker. Any other answer resets the page flags
				' and returns False.
				Dim answer As MsgBoxResult = DialogService.MessageBoxHelper.xMsgBox(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.YesNo, 18, New String() {localDeviceNameBase})

				If answer = MsgBoxResult.Yes Then

					' Prepares the picker: the selection is cleared, and the calibration's
					' descriptor, 0-based number, category and list name are passed on so the
					' dialog can match them.
					MelriZaCommonModule.CurrentConfig.NewDevice_DeviceFilter = ""
					MelriZaCommonModule.CurrentConfig.NewDevice_RestFilter = 0
					MelriZaCommonModule.CurrentConfig.NewDevice_hTabelle = ""
					MelriZaCommonModule.CurrentConfig.NewDevice_iIndex_0_Based = 0
					MelriZaCommonModule.CurrentConfig.NewDevice_Descriptor = ""
					MelriZaCommonModule.CurrentConfig.NewDevice_SelectedDevice = ""
					MelriZaCommonModule.CurrentConfig.NewDevice_BaseDescription = ""
					MelriZaCommonModule.CurrentConfig.NewDevice_MainDevice = False
					MelriZaCommonModule.CurrentConfig.NewDevice_Abort = True
					MelriZaCommonModule.CurrentConfig.NewDevice_Descriptor_TabellaImmagine = localDecriptorBase
					MelriZaCommonModule.CurrentConfig.NewDevice_NextIndex_0BasedForMultipleSameNameCalibration = localCalibrationNumber_0Based
					MelriZaCommonModule.CurrentConfig.NewDevice_RestCategory = localCategory
					MelriZaCommonModule.CurrentConfig.NewDevice_ListName = localListName
					MelriZaCommonModule.CurrentConfig.NewDevice_NeedToBePrepared = False

					' FindDevSelectOnlyOpen is forced True only while the modal dialog is shown,
					' then restored to its earlier value.
					Dim previousOnlyOpen As Boolean = AppContext.AppContext.FindDevSelectOnlyOpen
					AppContext.AppContext.FindDevSelectOnlyOpen = True
					MelriZaCommonModule.DeviceChannelWindowIndex = indexVariableCalibrationDetails

					' visualizza i device desiderati
					My.Forms.frmDeviceChannel.ShowDialog(My.Forms.frmMDI)

					AppContext.AppContext.FindDevSelectOnlyOpen = previousOnlyOpen

					' A blank selection after the dialog counts as cancel and takes the same
					' reset-and-return path.
					If MelriZaCommonModule.CurrentConfig.NewDevice_SelectedDevice = "" Then
						' ensure to be fresh enough to allow a new load action
						MelriZaCommonModule.FormStates(indexVariableCalibrationDetails).StatoDatiModificati = False
						MelriZaCommonModule.FormStates(indexVariableCalibrationDetails).Loaded = False

						Return False
					End If

					MelriZaCommonModule.CurrentConfig.NewDevice_hTabelle = ""
					MelriZaCommonModule.CurrentConfig.NewDevice_iIndex_0_Based = 0
					' The user's chosen device replaces the name read from the DataSet for the
					' rest of the load.
					localDeviceNameBase = MelriZaCommonModule.CurrentConfig.NewDevice_SelectedDevice

				Else

					' ensure to be fresh enough to allow a new load action
					MelriZaCommonModule.FormStates(indexVariableCalibrationDetails).StatoDatiModificati = False
					MelriZaCommonModule.FormStates(indexVariableCalibrationDetails).Loaded = False

					Return False

				End If

			End If

		End If

		' main device info read phase
		DeviceCompleFileName_full = ""
		DeviceBaseFileName_base = ""
		DeviceBaseDescription = ""

		' The catalog fills the base name, full file name and description through ByRef arguments;
		' they start blank in case it leaves them unset.
		AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(localDeviceNameBase, DeviceBaseFileName_base, DeviceCompleFileName_full, DeviceBaseDescription)

		DeviceCompleFileNameNoExt = System.IO.Path.GetFileNameWithoutExtension(DeviceCompleFileName_full)

		MelriZaCommonModule.FormStates(indexVariableCalibrationDetails).Base.DeviceShortName_base = localDeviceNameBase
		MelriZaCommonModule.FormStates(indexVariableCalibrationDetails).Base.DeviceCompleFileName_full = DeviceCompleFileName_full

		MelriZaCommonModule.FormStates(indexVariableCalibrationDetails).Base.Descriptor = localDecriptorBase

		' Converted from the file's 0-based number, e.g. 0 becomes 1. BuildCalibrationEntry later
		' copies this value into CalibrationIndex1based.
		MelriZaCommonModule.FormStates(indexVariableCalibrationDetails).Base.Calibration1BasedIndex = localCalibrationNumber_0Based + 1

		MelriZaCommonModule.FormStates(indexVariableCalibrationDetails).Base.DescriptorCategory = localCategory

		MelriZaCommonModule.FormStates(indexVariableCalibrationDetails).CalibrationListType = localListType


		' True means the page's Base fields and CalibrationListType were updated.
		Return True

	End Function

End Module
End Namespace
