' Saves and restores a workspace, meaning the active profile, the language, the docked-tabs
' setting and the state of four helper tools, as a multi-table XML DataSet. Saving builds empty
' tables, fills Main from current settings, then appends the rows each tool left in its
' "~Export_<tool>" file in the workspace directory. Loading first checks that every display form
' the file refers to can be resolved, then copies the file to "~Current", applies its profile,
' language and settings, and raises one flag per listed tool. StartWorkspaceTools then copies
' "~Current" to "~Import_<tool>" for each flagged tool and launches it. The import must therefore
' run before the tools are started.
Imports System.IO
Imports CalneZa
Imports EctMain
Imports ProfileManagement
Imports EctAppLauncher
Imports WindowStateNotifier
Imports MainMenuUtilities
Imports Resources2
Imports DisplayFiles

Namespace WorkspaceFiles
Module WorkspaceManager

	''' <summary>
	''' Reset to False by ClearWorkspaceTemp.
	''' </summary>
	Public ExportInProgress As Boolean
	''' <summary>
	''' Names the working copy "~" &amp; TempFileSuffix (by default "~Current") in the workspace
	''' directory. ImportWorkspaceData writes it, StartWorkspaceTool copies it and
	''' ClearWorkspaceTemp deletes it, so all three must use the same value.
	''' </summary>
	Public TempFileSuffix As String = "Current"

	''' <summary>
	''' Lets the user pick a workspace file and loads it only if ValidateWorkspaceFile accepts it.
	''' Nothing happens when the workspace directory does not exist.
	''' </summary>
	Public Sub OpenWorkspace()
		Dim multi_text As String = LanguageHelper.GetText("OPEN_EWS_TITLE", "STANDARD_OPEN")
		Dim Direct As String = CalneZa.GetWorkspaceDirectory()
		Dim tipoFileName As String
			
		If Directory.Exists(Direct) = False Then
			Exit Sub
		End If
		
		' Stripping the dot from ".XML" gives "XML", so the filter becomes "Workspace XML
		' (*.XML)|*.XML".
		tipoFileName = Replace(".XML", ".", "")
	
		With MainMenuForm.OpenDialog
			.FileName = ""
			.Title = multi_text
			.DefaultExt = tipoFileName
			.InitialDirectory = Direct
			.Filter = "Workspace " & tipoFileName & " (*." & tipoFileName & ")|*." & tipoFileName
			.RestoreDirectory = True
	              
			If .ShowDialog(MainMenuForm) = DialogResult.OK Then
				Dim filename As String = .FileName
				' Validation already shows its own message on failure, so a rejected file is
				' simply not loaded.
				If ValidateWorkspaceFile(filename) = True Then
					LoadWorkspaceFile(filename, False)
				End If
			End If
		End With
	End Sub
	
	''' <summary>
	''' Asks for a target name and writes the collected workspace there. The success toast is shown
	''' whenever the dialog returns OK.
	''' </summary>
	Public Sub SaveWorkspace()
		Dim multi_text As String = LanguageHelper.GetText("SAVE_EWS_TITLE", "STANDARD_SAVE")
		Dim Direct As String = CalneZa.GetWorkspaceDirectory()
		Dim tipoFileName As String
			
		If Directory.Exists(Direct) = False Then
			Exit Sub
		End If

		tipoFileName = Replace(".XML", ".", "")
			
		With MainMenuForm.SaveDialog
			.FileName = ""
			.Title = multi_text
			.DefaultExt = "XML"
			.InitialDirectory = Direct
			.Filter = "Workspace " & tipoFileName & " (*." & tipoFileName & ")|*." & tipoFileName
			.RestoreDirectory = True
			' Overwriting is allowed, but only after the user confirms it.
			.OverwritePrompt=True
			
			If .ShowDialog(MainMenuForm) = DialogResult.OK Then
				Dim filename As String = .FileName
				WriteWorkspace(filename)
				MainMenuHelper.ShowSuccessToast(filename)
			End If
		End With
	End Sub
	
	''' <summary>
	''' Hides the main menu while the workspace is applied. The import must come first, because it
	''' sets the flags that StartWorkspaceTools consumes. bNoMsgBox suppresses only the
	''' unknown-profile message.
	''' </summary>
	Public Sub LoadWorkspaceFile(ByVal file_name As String, Byval bNoMsgBox As Boolean)
		MainMenuForm.Visible = False		
		
		ImportWorkspaceData(file_name,bNoMsgBox)
		StartWorkspaceTools()
		
		MainMenuForm.Visible = True		
	End Sub

	''' <summary>
	''' Starts each tool the imported workspace names (the flags ImportWorkspaceData sets), with the
	''' workspace as the tool's "~Import_" file, which the tool reads at its start.
	''' </summary>
	Private Sub StartWorkspaceTools()
		StartWorkspaceTool("Display", MainMenuStartup.IsUpdating, Sub() ToolLauncher.LaunchDisplays(""))
		StartWorkspaceTool("CalibrationEditor", MainMenuStartup.DeviceListLoaded, Sub() ToolLauncher.LaunchCalibrationEditor(""))
		StartWorkspaceTool("MemoryInterface", MainMenuStartup.IsCalibrationEditing, Sub() ToolLauncher.LaunchMemInterface(""))
		StartWorkspaceTool("Asap3", MainMenuStartup.SplashShown, Sub() ToolLauncher.LaunchAsap3(""))
	End Sub

	''' <summary>
	''' Requested is passed ByRef so the flag can be cleared before the tool starts. A later load
	''' then relaunches the tool only if that workspace lists it again. Without the "~Current" copy
	''' from ImportWorkspaceData, nothing is launched and the flag stays set.
	''' </summary>
	Private Sub StartWorkspaceTool(ByVal ToolID As String, ByRef Requested As Boolean, ByVal Launch As Action)
		Dim SourceFile As String = CalneZa.GetWorkspaceDirectory() & "\~" & TempFileSuffix
		' VB's Or evaluates both sides, so File.Exists runs even when the tool was not requested.
		' The result is the same.
		If Requested = False Or File.Exists(SourceFile) = False Then Exit Sub
		Requested = False
		' The workspace is copied under the tool's own name, overwriting any earlier import file.
		' Each tool therefore gets the whole workspace and picks out its own tables.
		File.Copy(SourceFile, CalneZa.GetWorkspaceDirectory() & "\~Import_" & ToolID, True)
		Launch()
	End Sub
	
	''' <summary>
	''' Applies a workspace file to the running application. This switches the profile, sets the
	''' language, saves the docked-tabs and Memory Interface page settings, and raises the launch
	''' flags. Everything after the profile check happens only when a Main table with at least one
	''' row is present. Any exception is only logged, so steps already done stay done.
	''' </summary>
	Public Sub ImportWorkspaceData(ByVal file_name As String, Byval bNoMsgBox As Boolean)
		Dim dsWorkSpace As New DataSet
		Dim bDummy, bOldVersion As Boolean
		Dim Direct As String
		Dim SourceFile As String
		
		If File.Exists(file_name) = False Then Exit Sub

		Direct = CalneZa.GetWorkspaceDirectory()
		If Directory.Exists(Direct) = False Then
			Exit Sub
		End If
		' Any old working copy is deleted first because CopyFile without an overwrite argument
		' fails on an existing target. The copy then serves both this read and the later per-tool
		' "~Import_" copies.
		SourceFile = Direct & "\~" & TempFileSuffix
		If File.Exists(SourceFile) = True Then
			File.Delete(SourceFile)
		End If
		My.Computer.FileSystem.CopyFile(file_name, SourceFile)

		Try
            If MainMenuStartup.SharedData.MyReadXML_general(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, dsWorkSpace, SourceFile, bDummy, bOldVersion) = True Then
                    If dsWorkSpace.Tables.Contains("Main") = True Then
                        If dsWorkSpace.Tables("Main").Rows.Count > 0 Then
                            Dim dtWorkSpace As DataTable = dsWorkSpace.Tables("Main")
                            Dim Profile As String = CStr(dtWorkSpace.Rows(0).Item("Profile"))
                            ' If the profile named in the file cannot be selected, the import
                            ' stops before changing the language or any setting. No tool flag is
                            ' raised either, so StartWorkspaceTools launches nothing for this
                            ' file.
                            If ProfileModule.SelectUserProfile(Profile) = False Then
                                If bNoMsgBox = False Then
                                    CalneZa.Gestione_MsgBox(MainMenuForm, My.Application.Info.Title, LanguageHelper.MainMenuData, LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.OkOnly, 17, New String() {"'" & Profile & "'"})
                                End If
                                Exit Sub
                            End If
                            ProfileModule.InitializeCurrentUser()

                            MainMenuStartup.LanguageIndex = CShort(dtWorkSpace.Rows(0).Item("Language"))
                            ' Str prefixes a space for the sign, and Trim removes it. For example,
                            ' LanguageIndex 2 gives " 2", then "2", then ProductName "L2".
                            MainMenuStartup.ProductName = "L" & Trim(Str(MainMenuStartup.LanguageIndex))
                            CalneZa.SetJalriRiaSettingRegistryValue("Default Language", MainMenuStartup.LanguageIndex)

                            ' The language is saved to the registry before the settings are
                            ' reloaded and the menu texts are reapplied, so the reload sees the
                            ' new value.
                            ToolLauncher.LoadLanguageSetting()

                            MainMenuStartup.ApplyMenuTexts()

                            ' The DockedWindows column is optional, and a file without it leaves
                            ' the docked-tabs setting unchanged. True is stored as "1", and
                            ' anything else as "0".
                            If dtWorkSpace.Columns.Contains("DockedWindows") = True Then
                                If CBool(dtWorkSpace.Rows(0).Item("DockedWindows")) = True Then
                                    MainMenuStartup.SharedData.Salva_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "DockedTabs", "Enabled", "1", False)
                                Else
                                    MainMenuStartup.SharedData.Salva_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "DockedTabs", "Enabled", "0", False)
                                End If
                            End If

                        dtWorkSpace = Nothing

                        ' Only the first row's Page is kept, as the Memory Interface CurrentPage
                        ' setting of the profile just selected.
                        If dsWorkSpace.Tables.Contains("MemoryInterfaceContents") = True Then
                            If dsWorkSpace.Tables("MemoryInterfaceContents").Rows.Count > 0 Then
                                Dim dtMemoryInterfaceContents As DataTable = dsWorkSpace.Tables("MemoryInterfaceContents")
                                Dim rowMemoryInterfaceContents As DataRow = dtMemoryInterfaceContents.Rows(0)
                                Dim Page As String = CStr(rowMemoryInterfaceContents.Item("Page"))
                                MainMenuStartup.SharedData.Salva_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "MemoryInterface", "CurrentPage", Page, False)
                                dtMemoryInterfaceContents = Nothing
                            End If
                        End If

                        'Scan Tools
                        If dsWorkSpace.Tables.Contains("Tools") = True Then
                            If dsWorkSpace.Tables("tools").Rows.Count > 0 Then
                                Dim dt As DataTable = dsWorkSpace.Tables("Tools")
                                For Each r As DataRow In dt.Rows
                                    Dim ToolID As String = CStr(r.Item("ID"))
									Select Case ToolID
										Case "Display"
											MainMenuStartup.IsUpdating = True
                                        Case "CalibrationEditor"
                                            MainMenuStartup.DeviceListLoaded = True
                                        Case "MemoryInterface"
                                            MainMenuStartup.IsCalibrationEditing = True
                                        Case "Asap3"
											MainMenuStartup.SplashShown = True
									End Select
								Next
								dt = Nothing
							End If
						End If
					End If
				End If
			End If
		Catch objException As Exception
			' Errors from reading or converting values (for example a non-numeric Language) are
			' only logged. Flags raised before the error stay raised.
			SuperDebugPrint("catch: " & objException.Message)
		End Try
	End Sub
	
	''' <summary>
	''' Returns True when the file's profile can be selected and every form used by the displays it
	''' lists exists. A profile failure shows message 17 and returns at once. Missing forms are
	''' gathered per display and reported together in one message.
	''' </summary>
	Public Function ValidateWorkspaceFile(ByVal file_name As String) As Boolean
		Dim bResult As Boolean = False
		Dim dsWorkSpace As New DataSet
		Dim Direct As String

		If File.Exists(file_name) = False Then
			Return bResult
		End If

		Direct = CalneZa.GetWorkspaceDirectory()
		If Directory.Exists(Direct) = False Then
			Return bResult
		End If

		bResult = True
		Dim Profile As String = MainMenuStartup.CurrentProfileName
		Dim dctUnresolved As New Dictionary(Of String, List(Of String))
		Try

			Dim bDummy, bOldVersion As Boolean
            If MainMenuStartup.SharedData.MyReadXML_general(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, dsWorkSpace, file_name, bDummy, bOldVersion) = True Then
				If dsWorkSpace.Tables.Contains("Main") = True Then
					If dsWorkSpace.Tables("Main").Rows.Count > 0 Then
						Dim dtWorkSpace As DataTable = dsWorkSpace.Tables("Main")
						Dim Profile_ As String = CStr(dtWorkSpace.Rows(0).Item("Profile"))
                        ' Validation is not read-only: on success it selects the file's profile
                        ' and initialises it as the current user, even if the file is later
                        ' rejected.
                        If ProfileModule.SelectUserProfile(Profile_) = False Then
                            CalneZa.Gestione_MsgBox(MainMenuForm, My.Application.Info.Title, LanguageHelper.MainMenuData, LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.OkOnly, 17, New String() {"'" & Profile_ & "'"})
                            Return False
                        End If
						ProfileModule.InitializeCurrentUser()

						' The ".USR" path is used as a folder under which display databases are
						' looked up, not as a file.
						Dim PATH_DB As String = GET_Directory_Data_ECT() & "\USER\"
						Dim USR_File As String = Path.Combine(PATH_DB, MainMenuStartup.CurrentProfileName & ".USR")

						dtWorkSpace = Nothing

						If dsWorkSpace.Tables.Contains("DisplayContents") = True Then
							If dsWorkSpace.Tables("DisplayContents").Rows.Count > 0 Then
                                Dim dtDisplayContents As DataTable = dsWorkSpace.Tables("DisplayContents")
                                For Each r As DataRow In dtDisplayContents.Rows
                                    Dim DisplayName As String = CStr(r.Item("DisplayName"))
                                    Dim DisplayRelativePath As String = ""
                                    If dtDisplayContents.Columns.Contains("DisplayRelativePath") Then
                                        DisplayRelativePath = CStr(r.Item("DisplayRelativePath"))
                                    End If

                                    ' Path.Combine skips an empty relative path. For example,
                                    ' profile "P1" and display "Eng" give
                                    ' "<data>\USER\P1.USR\Eng.WIN\Eng.WDB", before
                                    ' GetLastVersionDb picks the version to use. A display whose
                                    ' database is not found is skipped, not counted as unresolved.
                                    Dim DisplayPath As String = Path.Combine(USR_File, DisplayRelativePath, DisplayName & ".WIN", DisplayName & ".WDB")
                                    DisplayPath = EvneZa.GetLastVersionDb(DisplayPath)

                                    If File.Exists(DisplayPath) = True Then
                                        Dim CurrentVideoFormsList As New List(Of String)
                                        FileListLoader.LoadFormsList(DisplayPath, CurrentVideoFormsList)
                                        Dim dctUnresolved_ As New List(Of String)
                                        For Index As Integer = 0 To CurrentVideoFormsList.Count - 1
                                            Dim FormName As String = Path.GetFileNameWithoutExtension(CurrentVideoFormsList(Index))

                                            ' Each form name is mapped to the main device's full
                                            ' form path and stripped of its multi-device suffix.
                                            ' It is recorded as unresolved when no file exists
                                            ' there.
                                            If Not File.Exists(MainMenuStartup.SharedData.CleanMultiDeviceSuffix(MainMenuStartup.SharedData.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(FormName))) Then
                                                dctUnresolved_.Add(FormName)
                                            End If
                                        Next

                                        If dctUnresolved_.Count > 0 Then
                                            ' Dictionary.Add throws on a duplicate key. A display
                                            ' name that recurs with missing forms, including
                                            ' across the three tables, ends the scan in the Catch
                                            ' below, while bResult is already False.
                                            dctUnresolved.Add(DisplayName, dctUnresolved_)
                                            bResult = False
                                        End If
                                    End If
                                Next
                                dtDisplayContents = Nothing
                            End If
                        End If

                        ' Floating displays are checked by the same rule as docked ones, using the
                        ' same folder layout.
                        If dsWorkSpace.Tables.Contains("DisplayFloatingContents") = True Then
                            If dsWorkSpace.Tables("DisplayFloatingContents").Rows.Count > 0 Then
                                Dim dtDisplayFloatingContents As DataTable = dsWorkSpace.Tables("DisplayFloatingContents")
                                For Each r As DataRow In dtDisplayFloatingContents.Rows
                                    Dim DisplayName As String = CStr(r.Item("DisplayName"))

                                    Dim DisplayRelativePath As String = ""
                                    If dtDisplayFloatingContents.Columns.Contains("DisplayRelativePath") Then
                                        DisplayRelativePath = CStr(r.Item("DisplayRelativePath"))
                                    End If
                                    Dim DisplayPath As String = Path.Combine(USR_File, DisplayRelativePath, DisplayName & ".WIN", DisplayName & ".WDB")
                                    DisplayPath = EvneZa.GetLastVersionDb(DisplayPath)

                                    If File.Exists(DisplayPath) = True Then
                                        Dim CurrentVideoFormsList As New List(Of String)
                                        FileListLoader.LoadFormsList(DisplayPath, CurrentVideoFormsList)
                                        Dim dctUnresolved_ As New List(Of String)
                                        For Index As Integer = 0 To CurrentVideoFormsList.Count - 1
                                            Dim FormName As String = Path.GetFileNameWithoutExtension(CurrentVideoFormsList(Index))
                                            If Not File.Exists(MainMenuStartup.SharedData.CleanMultiDeviceSuffix(MainMenuStartup.SharedData.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(FormName))) Then
                                                dctUnresolved_.Add(FormName)
                                            End If
                                        Next

                                        If dctUnresolved_.Count > 0 Then
                                            dctUnresolved.Add(DisplayName, dctUnresolved_)
                                            bResult = False
                                        End If
                                    End If
                                Next
                                dtDisplayFloatingContents = Nothing
                            End If
                        End If

                        ' Calibration displays use their own name columns and the ".CWD" folder
                        ' with a ".CDB" database. Otherwise they are checked the same way.
                        If dsWorkSpace.Tables.Contains("DisplayCalibrationContents") = True Then
                            If dsWorkSpace.Tables("DisplayCalibrationContents").Rows.Count > 0 Then
                                Dim dtDisplayCalibrationContents As DataTable = dsWorkSpace.Tables("DisplayCalibrationContents")
                                For Each r As DataRow In dtDisplayCalibrationContents.Rows
                                    Dim DisplayName As String = CStr(r.Item("DisplayCalibrationName"))

                                    Dim DisplayRelativePath As String = ""
                                    If dtDisplayCalibrationContents.Columns.Contains("DisplayCalibrationRelativePath") Then
                                        DisplayRelativePath = CStr(r.Item("DisplayCalibrationRelativePath"))
                                    End If
                                    Dim DisplayPath As String = Path.Combine(USR_File, DisplayRelativePath, DisplayName & ".CWD", DisplayName & ".CDB")
                                    DisplayPath = EvneZa.GetLastVersionDb(DisplayPath)

                                    If File.Exists(DisplayPath) = True Then
                                        Dim CurrentVideoFormsList As New List(Of String)
                                        FileListLoader.LoadFormsList(DisplayPath, CurrentVideoFormsList)
                                        Dim dctUnresolved_ As New List(Of String)
                                        For Index As Integer = 0 To CurrentVideoFormsList.Count - 1
                                            Dim FormName As String = Path.GetFileNameWithoutExtension(CurrentVideoFormsList(Index))
                                            If Not File.Exists(MainMenuStartup.SharedData.CleanMultiDeviceSuffix(MainMenuStartup.SharedData.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(FormName))) Then
                                                dctUnresolved_.Add(FormName)
                                            End If
                                        Next

                                        If dctUnresolved_.Count > 0 Then
                                            dctUnresolved.Add(DisplayName, dctUnresolved_)
                                            bResult = False
                                        End If
                                    End If
                                Next
                                dtDisplayCalibrationContents = Nothing
                            End If
                        End If
                    End If
                End If
            End If
        Catch objException As Exception
            SuperDebugPrint("catch: " & objException.Message)
        End Try

		' One line is built per display. For example, {"Eng": ["F1", "F2"]} becomes a newline
		' followed by "Eng: F1, F2" and another newline, which is passed as the single argument of
		' message &H55.
		If bResult = False Then
			Dim StrCmd As String = Environment.NewLine 
			For Each pair As KeyValuePair(Of String, List(Of String)) In dctUnresolved
				StrCmd = StrCmd & pair.Key & ": " & String.Join(", ",pair.Value.ToArray()) & Environment.NewLine
			Next
			Dim ss_local() As String = {StrCmd}
            CalneZa.Gestione_MsgBox(MainMenuForm, My.Application.Info.Title, LanguageHelper.MainMenuData, LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.OkOnly,  &H55, ss_local)
		End If
		Return bResult

	End Function
	
	''' <summary>
	''' Saving is delegated entirely to CollectAndWriteWorkspace.
	''' </summary>
	Public Sub WriteWorkspace(file_name As String)
		CollectAndWriteWorkspace(file_name)
	End Sub

	''' <summary>
	''' Builds the workspace DataSet and writes it with its schema. Main comes from current
	''' settings. The tool tables come from whichever "~Export_&lt;tool&gt;" files exist, so a tool
	''' that never exported contributes nothing. Only the Calibration Editor is asked to refresh its
	''' export here.
	''' </summary>
	Public Sub CollectAndWriteWorkspace(ByVal WorkspaceFileName As String)
		Dim Direct As String = CalneZa.GetWorkspaceDirectory()

		If Directory.Exists(Direct) = False Then
			Exit Sub
		End If

		' A zero handle means no window with that name was found, and the refresh step is skipped.
		Dim CalibrationManagerWindowHandle As IntPtr = CalneZa.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")
		Dim bDummy, bOldVersion As Boolean

		Dim fileCalibration As String
		Dim dsWorkSpace As DataSet

		If CalibrationManagerWindowHandle.ToInt32 <> 0 Then
			Dim ExportFileName As String = Direct & "\~Export_CalibrationEditor"
			' The stale export is removed first, so the wait below ends only when a new file
			' appears. A failed delete is ignored.
			If File.Exists(ExportFileName) = True Then
				Try
					File.Delete(ExportFileName)
				Catch objException As Exception
				End Try
			End If
			
			WindowNotifier.IsInitialized = False
			' WindowNotifier.IsInitialized is set to False on both sides of the request.
			SuperSendMessage(CalibrationManagerWindowHandle, CalneZa.CommonModuleAC.WM_ECTDN_SAVE_WORKSPACE, 0, 0)
			
			Dim sw As New Stopwatch
	        sw.Start()

	        ' This polls without sleeping for up to 5000 ms. If the file does not appear in time,
	        ' the code goes on and merges no Calibration Editor rows.
	        While True 
	        	If File.Exists(ExportFileName) = True Then 
					Exit While
				End If
				
				If sw.ElapsedMilliseconds > 5000 Then
					Exit While
				End If
			End While
			sw.Stop()

			WindowNotifier.IsInitialized = False
		End If

		Dim name As String = GetFileWithoutExt(WorkspaceFileName)
		
		' Every table and column is declared up front, so CopyTableRows always finds its
		' destination and a table no tool exported is still written empty.
		dsWorkSpace = New DataSet
		dsWorkSpace.DataSetName = "ECTWorkSpace"
		
		dsWorkSpace.Tables.Add("Main")
		With dsWorkSpace.Tables("Main")
			.Columns.Add("OnLine", GetType(Boolean))
			.Columns.Add("Profile", GetType(String))
			.Columns.Add("Language", GetType(Integer))
			.Columns.Add("DockedWindows", GetType(Boolean))
		End With

		dsWorkSpace.Tables.Add("Tools")
		With dsWorkSpace.Tables("Tools")
			.Columns.Add("ID", GetType(String))
			.Columns.Add("OnLine", GetType(Boolean))
			.Columns.Add("WindowState", GetType(Integer))
			.Columns.Add("Left", GetType(Integer))
			.Columns.Add("Top", GetType(Integer))
			.Columns.Add("Right", GetType(Integer))
			.Columns.Add("Bottom", GetType(Integer))
		End With

		dsWorkSpace.Tables.Add("DisplayPages")
		With dsWorkSpace.Tables("DisplayPages")
			.Columns.Add("PageName", GetType(String))
			.Columns.Add("Current", GetType(Boolean))
			.Columns.Add("Layout", GetType(String))
			.Columns.Add("BarCount", GetType(String))
		End With

		dsWorkSpace.Tables.Add("DisplayContents")
		With dsWorkSpace.Tables("DisplayContents")
			.Columns.Add("PageIndex", GetType(Integer))
			.Columns.Add("BarIndex", GetType(Integer))
			.Columns.Add("DisplayRelativePath", GetType(String))
			.Columns.Add("DisplayName", GetType(String))
			.Columns.Add("WindowState", GetType(Integer))
			.Columns.Add("Left", GetType(Integer))
			.Columns.Add("Top", GetType(Integer))
			.Columns.Add("Right", GetType(Integer))
			.Columns.Add("Bottom", GetType(Integer))
		End With

		dsWorkSpace.Tables.Add("DisplayFloatingContents")
		With dsWorkSpace.Tables("DisplayFloatingContents")
			.Columns.Add("DisplayRelativePath", GetType(String))
			.Columns.Add("DisplayName", GetType(String))
			.Columns.Add("WindowState", GetType(Integer))
			.Columns.Add("Left", GetType(Integer))
			.Columns.Add("Top", GetType(Integer))
			.Columns.Add("Right", GetType(Integer))
			.Columns.Add("Bottom", GetType(Integer))
		End With
		
		dsWorkSpace.Tables.Add("DisplayCalibrationContents")
		With dsWorkSpace.Tables("DisplayCalibrationContents")
			.Columns.Add("PageIndex", GetType(Integer))
			.Columns.Add("BarIndex", GetType(Integer))
			.Columns.Add("DisplayCalibrationRelativePath", GetType(String))
			.Columns.Add("DisplayCalibrationName", GetType(String))
			.Columns.Add("WindowState", GetType(Integer))
			.Columns.Add("Left", GetType(Integer))
			.Columns.Add("Top", GetType(Integer))
			.Columns.Add("Right", GetType(Integer))
			.Columns.Add("Bottom", GetType(Integer))
        End With
        
        dsWorkSpace.Tables.Add("CalibrationContents")
        With dsWorkSpace.Tables("CalibrationContents")
            .Columns.Add("Category", GetType(Integer))
            .Columns.Add("DeviceName", GetType(String))
            .Columns.Add("DeviceDescription", GetType(String))
            .Columns.Add("Mode", GetType(Integer))
            .Columns.Add("CalibrationName", GetType(String))
            .Columns.Add("CalibrationType", GetType(String))
            .Columns.Add("CalibrationIndex", GetType(String))
            .Columns.Add("CalibrationObjectIndex", GetType(String))
        End With

        dsWorkSpace.Tables.Add("MemoryInterfaceContents")
        With dsWorkSpace.Tables("MemoryInterfaceContents")
            .Columns.Add("Page", GetType(String))
        End With

        dsWorkSpace.Tables.Add("Asap3Contents")
        With dsWorkSpace.Tables("Asap3Contents")
            .Columns.Add("DeviceName", GetType(String))
            .Columns.Add("DeviceDescription", GetType(String))
        End With

        ' Main always holds exactly one row, which ImportWorkspaceData reads as row 0.
        With dsWorkSpace.Tables("Main")
            .Rows.Add()
            .Rows(0).Item("OnLine") = True
            .Rows(0).Item("Profile") = MainMenuStartup.CurrentProfileName
            .Rows(0).Item("Language") = MainMenuStartup.LanguageIndex
            Dim val As Integer = 0
            Try
                Dim szRead As String = MainMenuStartup.SharedData.Carica_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "DockedTabs", "Enabled", False)
                ' An empty setting counts as "0". A value CInt cannot convert leaves val at 0, and
                ' only "1" yields DockedWindows = True.
                If szRead = "" Then szRead = "0"
                val = CInt(szRead)
            Catch objException As Exception
            End Try
            .Rows(0).Item("DockedWindows") = (val = 1)
        End With

		'Verify if Display ReportTool ... has been previously ran
        fileCalibration = Direct & "\~Export_Display"
		' The exports are merged in the order Display, Calibration Editor, Memory Interface,
		' Asap3. That order fixes the order of the rows appended to the shared Tools table.
		If File.Exists(fileCalibration) Then
			Dim dsWorkSpaceTemp As New DataSet
            If MainMenuStartup.SharedData.MyReadXML_general(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, dsWorkSpaceTemp, fileCalibration, bDummy, bOldVersion) = True Then
				CopyTableRows(dsWorkSpaceTemp, dsWorkSpace, "Tools")
				CopyTableRows(dsWorkSpaceTemp, dsWorkSpace, "DisplayPages")
				CopyTableRows(dsWorkSpaceTemp, dsWorkSpace, "DisplayContents")
                CopyTableRows(dsWorkSpaceTemp, dsWorkSpace, "DisplayFloatingContents")
                CopyTableRows(dsWorkSpaceTemp, dsWorkSpace, "DisplayCalibrationContents")
			End If
			dsWorkSpaceTemp.Dispose()
		End If

        'Verify if GUI Calibration Editor has been previously ran
        fileCalibration = Direct & "\~Export_CalibrationEditor"
		If File.Exists(fileCalibration) Then
			Dim dsWorkSpaceTemp As New DataSet
            If MainMenuStartup.SharedData.MyReadXML_general(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, dsWorkSpaceTemp, fileCalibration, bDummy, bOldVersion) = True Then
				CopyTableRows(dsWorkSpaceTemp, dsWorkSpace, "Tools")
				CopyTableRows(dsWorkSpaceTemp, dsWorkSpace, "CalibrationContents")
			End If
			dsWorkSpaceTemp.Dispose()
		End If

        'Verify if GUI Memory Interface has been previously ran
        fileCalibration = Direct & "\~Export_MemoryInterface"
        If File.Exists(fileCalibration) Then
            Dim dsWorkSpaceTemp As New DataSet
            If MainMenuStartup.SharedData.MyReadXML_general(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, dsWorkSpaceTemp, fileCalibration, bDummy, bOldVersion) = True Then
                CopyTableRows(dsWorkSpaceTemp, dsWorkSpace, "Tools")
                CopyTableRows(dsWorkSpaceTemp, dsWorkSpace, "MemoryInterfaceContents")
            End If
            dsWorkSpaceTemp.Dispose()
        End If

        'Verify if Asap3 conversion tool has been previously ran
        fileCalibration = Direct & "\~Export_Asap3"
        If File.Exists(fileCalibration) Then
            Dim dsWorkSpaceTemp As New DataSet
            If MainMenuStartup.SharedData.MyReadXML_general(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, dsWorkSpaceTemp, fileCalibration, bDummy, bOldVersion) = True Then
                CopyTableRows(dsWorkSpaceTemp, dsWorkSpace, "Tools")
                CopyTableRows(dsWorkSpaceTemp, dsWorkSpace, "Asap3Contents")
            End If
            dsWorkSpaceTemp.Dispose()
        End If

        ' Written with XmlWriteMode.WriteSchema, so the column types travel with the file.
        MainMenuStartup.SharedData.MyWriteXML_general(MainMenuStartup.RemoteDeviceManager, dsWorkSpace, WorkspaceFileName, XmlWriteMode.WriteSchema, bDummy, 1252)
    End Sub

    ''' <summary>
    ''' Removes the "~Current" working copy left by ImportWorkspaceData. The "~Import_" and
    ''' "~Export_" files are left alone.
    ''' </summary>
    Public Sub ClearWorkspaceTemp()
		ExportInProgress = False
		Dim Direct As String = CalneZa.GetWorkspaceDirectory()
		If Directory.Exists(Direct) = False Then
			Exit Sub
		End If
		Dim SourceFile As String = Direct & "\~" & TempFileSuffix
		If File.Exists(SourceFile) = True Then
			File.Delete(SourceFile)
		End If
	End Sub

	''' <summary>
	''' Appends every row of the source table to the same-named destination table, matching columns
	''' by name. Source columns the destination lacks are dropped, and destination columns the
	''' source lacks keep their default value. For example, a Tools row carrying only ID and OnLine
	''' arrives with WindowState and the bounds unset. A missing source table copies nothing, but
	''' the destination table must exist.
	''' </summary>
	Public Sub CopyTableRows(ByVal dsSourceWorkSpace As DataSet, byVal dsDestinationWorkSpace As DataSet, ByVal TableName As String)
		If dsSourceWorkSpace.Tables.Contains(TableName) = True Then
			Dim SourceTable As DataTable = dsSourceWorkSpace.Tables(TableName)
			For Each srcRow As DataRow In SourceTable.Rows
				' Each row is a new row of the destination table, because a DataRow cannot be
				' added to a second table.
				Dim dstRow As DataRow = dsDestinationWorkSpace.Tables(TableName).NewRow
				For Each column As DataColumn In dsSourceWorkSpace.Tables(TableName).Columns
					If dsDestinationWorkSpace.Tables(TableName).Columns.Contains(column.ColumnName) = True Then
						dstRow.Item(column.ColumnName) = srcRow.Item(column.ColumnName)
					End If
				Next
				dsDestinationWorkSpace.Tables(TableName).Rows.Add(dstRow)
			Next
			SourceTable = Nothing
		End If
	End Sub

End Module
End Namespace
