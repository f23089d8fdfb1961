' Saves and restores the calibration editor's session. The export file in the workspace directory
' holds the main window's placement and online flag, plus the open calibrations. The matching
' import file is read back to place the window again and to reopen each listed calibration. Next
' to the export it keeps a per-user recent list of calibrations stamped with their last-use time,
' trimmed to ten entries when it is full, which HasRecentWorkspaces and
' CountCalibrationsByCategory only read. ImportWorkspace reopens entries through
' AddCalibrationEntry, and a successful LoadCalibrationEntry calls ExportWorkspace again.
' ExportPending gates the export, and DeleteTempWorkspaceFiles clears it and removes both
' temporary files.
Imports CalneZa


Namespace CalibrationWorkspace
Module WorkspaceStorage
    ''' <summary>
    ''' Gate for ExportWorkspace: while it is False, every export call returns without writing
    ''' anything. Nothing in this module sets it True; DeleteTempWorkspaceFiles clears it.
    ''' </summary>
    Public ExportPending As Boolean
    ''' <summary>
    ''' Used both as the ID value of the single Tools row and as the suffix of both temporary file
    ''' names. Changing it changes which files are written, read and deleted, and which Tools row
    ''' ImportWorkspace accepts.
    ''' </summary>
    Private ToolId As String = "CalibrationEditor"
    Private ScratchBuffer() As Byte = New Byte(100) {}
    ''' <summary>
    ''' Writes the current session to the export file and, while any editor window is loaded, merges
    ''' the open calibrations into the per-user recent list. Nothing happens in silent mode, when
    ''' ExportPending is False, or when the workspace directory does not exist. Both files go
    ''' through MyWriteXML_general with the schema embedded and code page 1252.
    ''' </summary>
    Public Sub ExportWorkspace()

        ' Silent mode suppresses all export work, the recent list included.
        If DorroLio.EvmeLor.SilentMode = False Then

            If ExportPending = True Then
                Dim ioError As Boolean
                Dim hasChanges As Boolean

                Dim workspaceDir = EvneZa.GetWorkspaceDirectory()
                If System.IO.Directory.Exists(workspaceDir) = True Then
                    ' DeleteTempWorkspaceFiles deletes this same path, so the two must build it
                    ' the same way.
                    Dim exportFile As String = workspaceDir & "\~Export_" & ToolId


                    '- DataSet Inizialization for workspace
                    Dim Dset As New System.Data.DataSet
                    ' ImportWorkspace reads these Tools column names back by name, so renaming a
                    ' column here breaks the window restore.
                    Dset.DataSetName = "CalibrationEditor_WorkSpace"
                    Dset.Tables.Add("Tools")
                    Dim X As Integer
                    With Dset.Tables("Tools")
                        .Columns.Add("ID", GetType(String))
                        .Columns.Add("OnLine", GetType(Boolean))
                        .Columns.Add("WindowState", GetType(Integer))
                        .Columns.Add("Left", GetType(Integer))
                        .Columns.Add("Top", GetType(Integer))
                        .Columns.Add("Right", GetType(Integer))
                        .Columns.Add("Bottom", GetType(Integer))

                    End With
                    ' Each CalibrationContents column maps to one parameter that
                    ' AddCalibrationEntry needs to reopen a calibration during import.
                    Dset.Tables.Add("CalibrationContents")
                    With Dset.Tables("CalibrationContents")

                        .Columns.Add("Category", GetType(Integer))
                        .Columns.Add("DeviceName", GetType(String))
                        .Columns.Add("DeviceDescription", GetType(String))
                        .Columns.Add("Mode", GetType(Integer))

                        .Columns.Add("CalibrationName", GetType(String))
                        .Columns.Add("CalibrationType", GetType(String))
                        .Columns.Add("CalibrationIndex", GetType(Integer))
                        .Columns.Add("CalibrationObjectIndex", GetType(Integer))
                    End With
                    With Dset.Tables("Tools")
                        Dim nR As System.Data.DataRow
                        ' The Tools table is new here, so it ends with exactly one row, for this
                        ' tool.
                        .Rows.Clear()
                        nR = .NewRow
                        nR("ID") = ToolId
                        nR("OnLine") = AppState2.CalibrationEditorModule.IsOnline
                        ' Stored as a number through WindowStateInNumero. ImportWorkspace converts
                        ' it back with NumeroInWindowState, so the two conversions must stay
                        ' inverse.
                        nR("WindowState") = ProcessAndWindowModule.WindowStateInNumero(AppForms.AppRoot.MainForms.MainWindow.WindowState)
                        ' The right and bottom edges are stored instead of width and height. The
                        ' import derives the size as Right minus Left and Bottom minus Top.
                        nR("Left") = AppForms.AppRoot.MainForms.MainWindow.Left
                        nR("Right") = AppForms.AppRoot.MainForms.MainWindow.Right
                        nR("Top") = AppForms.AppRoot.MainForms.MainWindow.Top
                        nR("Bottom") = AppForms.AppRoot.MainForms.MainWindow.Bottom
                        .Rows.Add(nR)

                    End With

                    With Dset.Tables("CalibrationContents")
                        Dim nR As System.Data.DataRow
                        .Rows.Clear()
                        ' UBound walks every slot of the Calibrations array; the FormLoaded test
                        ' below skips slots with no open form.
                        For X = 0 To UBound(AppState.CalibrationGlobals.Calibrations)
                            ' A calibration still flagged NewToBeSaved, or one of the reference
                            ' type, is left out, so a later import never tries to reopen it.
                            If (AppState.CalibrationGlobals.Calibrations(X).FormLoaded = True And AppState.CalibrationGlobals.Calibrations(X).NewToBeSaved = False And AppState.CalibrationGlobals.Calibrations(X).ReferenceCalibrationType = False) Then
                                ' A failure while filling one row is logged and only that
                                ' calibration is skipped; the loop and the file write still run.
                                Try
                                    nR = .NewRow
                                    nR("Category") = AppState.CalibrationGlobals.Calibrations(X).Requested_Calibration_Type
                                    nR("DeviceName") = AppState.CalibrationGlobals.Calibrations(X).Device_selezionato_DeviceKey
                                    nR("DeviceDescription") = AppState.CalibrationGlobals.Calibrations(X).device_selezionato_descrizione_IDSymbol
                                    nR("Mode") = AppState.CalibrationGlobals.Calibrations(X).BasicCalibrationInfo.TabelType
                                    nR("CalibrationName") = AppState.CalibrationGlobals.Calibrations(X).file_tabella
                                    nR("CalibrationType") = AppState.CalibrationGlobals.Calibrations(X).nome_descrittore
                                    nR("CalibrationIndex") = AppState.CalibrationGlobals.Calibrations(X).BasicCalibrationInfo.Calibration1BasedIndex
                                    nR("CalibrationObjectIndex") = AppState.CalibrationGlobals.Calibrations(X).indice_oggetto
                                    .Rows.Add(nR)
                                Catch ex As Exception
                                    SuperDebugPrint(ex.Message)
                                End Try

                            End If
                        Next
                    End With

                    ' Written even when no calibration qualified, so the window placement is
                    ' always recorded.
                    CalibrationEditor.ApplicationModule.SharedData.MyWriteXML_general(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, Dset, exportFile, System.Data.XmlWriteMode.WriteSchema, ioError, 1252)
                    Dset.Dispose()
                    ' Reset before the recent-list work. It is passed to MyReadXML_general, then
                    ' set True by every qualifying calibration below, and the recent file is
                    ' rewritten only if it ends True.
                    hasChanges = False
                    ' The recent list is touched only while at least one editor window is loaded.
                    If (ApplicationState.CalibrationWindowModule.CountLoadedEditorWindows() > 0) Then
                        ' Per-user folder is the data directory plus USER\<user>.USR;
                        ' HasRecentWorkspaces and CountCalibrationsByCategory build the same path,
                        ' so all three must agree.
                        Dim userFolder As String = EvneZa.GET_Directory_Data_ECT() & "\USER\" & FileChangeNotifier.AppSettingsKeys.CurrentUserName & ".USR"
                        Dim userWorkspaceDir As String = EvneZa.GetWorkspaceDirectory(userFolder)
                        ' If the per-user directory cannot be created the sub ends here. The
                        ' export file is already written by then, so only the recent-list update
                        ' is lost.
                        If System.IO.Directory.Exists(userWorkspaceDir) = False Then
                            Try
                                System.IO.Directory.CreateDirectory(userWorkspaceDir)
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                                Exit Sub
                            End Try

                        End If

                        Dim recentSet As New System.Data.DataSet
                        recentSet.DataSetName = "CalibrationEditorRecentWorkspaces"
                        ' Fixed file name without extension; HasRecentWorkspaces and
                        ' CountCalibrationsByCategory open the same path.
                        Dim recentFile As String = userWorkspaceDir & "\CalibrationEditorRecentWorkspaces"

                        ' An existing file is read with its embedded schema; otherwise the table
                        ' is built from scratch. In a table built here CalibrationIndex and
                        ' CalibrationObjectIndex are String columns, unlike the Integer columns of
                        ' the export table.
                        If System.IO.File.Exists(recentFile) Then
                            CalibrationEditor.ApplicationModule.SharedData.MyReadXML_general(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, recentSet, recentFile, ioError, hasChanges)
                        Else
                            recentSet.Tables.Add("CalibrationContents")
                            With recentSet.Tables("CalibrationContents")
                                .Columns.Add("Date", GetType(DateTime))
                                .Columns.Add("Category", GetType(Integer))
                                .Columns.Add("DeviceName", GetType(String))
                                .Columns.Add("DeviceDescription", GetType(String))
                                .Columns.Add("Mode", GetType(Integer))

                                .Columns.Add("CalibrationName", GetType(String))
                                .Columns.Add("CalibrationType", GetType(String))
                                .Columns.Add("CalibrationIndex", GetType(String))
                                .Columns.Add("CalibrationObjectIndex", GetType(String))

                            End With
                        End If


                        ' Adds any column an older recent file lacks, so the Select filter and the
                        ' row fill below never meet a missing column. Columns already present keep
                        ' the type the file's schema gave them.
                        With recentSet.Tables("CalibrationContents")
                            If (Not .Columns.Contains("Date")) Then
                                .Columns.Add("Date", GetType(DateTime))
                            End If
                            If (Not .Columns.Contains("Category")) Then
                                .Columns.Add("Category", GetType(Integer))
                            End If
                            If (Not .Columns.Contains("DeviceName")) Then
                                .Columns.Add("DeviceName", GetType(String))
                            End If
                            If (Not .Columns.Contains("DeviceDescription")) Then
                                .Columns.Add("DeviceDescription", GetType(String))
                            End If
                            If (Not .Columns.Contains("Mode")) Then
                                .Columns.Add("Mode", GetType(Integer))

                            End If
                            If (Not .Columns.Contains("CalibrationName")) Then
                                .Columns.Add("CalibrationName", GetType(String))
                            End If
                            If (Not .Columns.Contains("CalibrationType")) Then
                                .Columns.Add("CalibrationType", GetType(String))
                            End If
                            If (Not .Columns.Contains("CalibrationIndex")) Then
                                .Columns.Add("CalibrationIndex", GetType(String))
                            End If
                            If (Not .Columns.Contains("CalibrationObjectIndex")) Then
                                .Columns.Add("CalibrationObjectIndex", GetType(String))
                            End If


                        End With
                        Dim datetabella As System.Data.DataTable
                        ' The existing rows are sorted by Date ascending and copied back into the
                        ' same table. The trimming step below relies on row 0 then being the least
                        ' recently used entry.
                        If recentSet.Tables("CalibrationContents").Rows.Count > 0 Then
                            datetabella = recentSet.Tables("CalibrationContents")
                            SortDataTable(datetabella, "Date", " ASC")
                            CopyTables(datetabella, recentSet.Tables("CalibrationContents"))
                        End If

                        ' Taken once, so every calibration stamped in this pass gets the same
                        ' time.
                        Dim LocalDateTime As DateTime = Now()

                        With recentSet.Tables("CalibrationContents")
                            Dim nR As System.Data.DataRow
                            For X = 0 To UBound(AppState.CalibrationGlobals.Calibrations)
                                If (AppState.CalibrationGlobals.Calibrations(X).FormLoaded = True) Then
                                    If (AppState.CalibrationGlobals.Calibrations(X).CalibrazioneCaricata = True) Then
                                        ' Same exclusions as the export table, and
                                        ' CalibrazioneCaricata must also be True. Each calibration
                                        ' that passes marks the list for rewriting, even if its
                                        ' row only gets a new Date.
                                        If (AppState.CalibrationGlobals.Calibrations(X).NewToBeSaved = False And AppState.CalibrationGlobals.Calibrations(X).ReferenceCalibrationType = False) Then
                                            hasChanges = True
                                            Try
                                                ' Matches on every identifying column except
                                                ' CalibrationObjectIndex, so reopening the same
                                                ' calibration at another object updates its row
                                                ' instead of adding one. Single quotes in text
                                                ' values are doubled to fit the DataTable expression
                                                ' syntax, so a key A'B becomes 'A''B'. Numeric
                                                ' values are inserted as they are.
                                                Dim findrows() As System.Data.DataRow = .Select("Category = " & AppState.CalibrationGlobals.Calibrations(X).Requested_Calibration_Type & " And DeviceName = '" & Replace(AppState.CalibrationGlobals.Calibrations(X).Device_selezionato_DeviceKey, "'", "''") & "' AND DeviceDescription = '" & Replace(AppState.CalibrationGlobals.Calibrations(X).device_selezionato_descrizione_IDSymbol, "'", "''") & "' AND Mode = " & AppState.CalibrationGlobals.Calibrations(X).BasicCalibrationInfo.TabelType & " AND CalibrationName = '" & Replace(AppState.CalibrationGlobals.Calibrations(X).file_tabella, "'", "''") & "' AND CalibrationType = '" & Replace(AppState.CalibrationGlobals.Calibrations(X).nome_descrittore, "'", "''") & "' AND CalibrationIndex = " & AppState.CalibrationGlobals.Calibrations(X).BasicCalibrationInfo.Calibration1BasedIndex)
                                                ' Found: only Date is refreshed, and the table is
                                                ' sorted again by Date ascending, so the refreshed
                                                ' entry becomes the most recent.
                                                If findrows.Length > 0 Then
                                                    findrows(0)("Date") = LocalDateTime
                                                    .AcceptChanges()
                                                    Dim datetabella1 As System.Data.DataTable
                                                    If recentSet.Tables("CalibrationContents").Rows.Count > 0 Then
                                                        datetabella1 = recentSet.Tables("CalibrationContents")
                                                        SortDataTable(datetabella1, "Date", " ASC")
                                                        CopyTables(datetabella1, recentSet.Tables("CalibrationContents"))
                                                    End If
                                                    .AcceptChanges()
                                                Else
                                                    ' Full list: after the ascending sort, row 0 is the
                                                    ' oldest entry. It is deleted and committed before
                                                    ' the new row goes in. Example: ten rows stamped t1
                                                    ' (oldest) to t10 and an unmatched calibration: t1
                                                    ' is removed, the new row stamped now is added, and
                                                    ' ten rows remain.
                                                    If (.Rows.Count = 10) Then
                                                        Dim datetabella1 As System.Data.DataTable
                                                        datetabella1 = recentSet.Tables("CalibrationContents")
                                                        SortDataTable(datetabella1, "Date", " ASC")
                                                        CopyTables(datetabella1, recentSet.Tables("CalibrationContents"))
                                                        .Rows(0).Delete()
                                                        .AcceptChanges()
                                                    End If
                                                    nR = .NewRow
                                                    nR("Date") = LocalDateTime
                                                    nR("Category") = AppState.CalibrationGlobals.Calibrations(X).Requested_Calibration_Type

                                                    nR("DeviceName") = AppState.CalibrationGlobals.Calibrations(X).Device_selezionato_DeviceKey
                                                    nR("DeviceDescription") = AppState.CalibrationGlobals.Calibrations(X).device_selezionato_descrizione_IDSymbol
                                                    nR("Mode") = AppState.CalibrationGlobals.Calibrations(X).BasicCalibrationInfo.TabelType
                                                    nR("CalibrationName") = AppState.CalibrationGlobals.Calibrations(X).file_tabella

                                                    nR("CalibrationType") = AppState.CalibrationGlobals.Calibrations(X).nome_descrittore
                                                    ' In a table built by this sub these two numbers
                                                    ' land in String columns; ImportWorkspace converts
                                                    ' them back with CType.
                                                    nR("CalibrationIndex") = AppState.CalibrationGlobals.Calibrations(X).BasicCalibrationInfo.Calibration1BasedIndex
                                                    nR("CalibrationObjectIndex") = AppState.CalibrationGlobals.Calibrations(X).indice_oggetto

                                                    .Rows.Add(nR)
                                                    ' AcceptChanges after each change commits deletions
                                                    ' and additions. A row removed with Delete stays in
                                                    ' Rows until it is committed, so Rows.Count and
                                                    ' Rows(0) would otherwise be wrong on the next pass.
                                                    .AcceptChanges()
                                                End If
                                            Catch ex As Exception
                                                SuperDebugPrint(ex.Message)
                                            End Try
                                        End If
                                    End If
                                    ' Enabled for every slot with a loaded form, whether or not
                                    ' that calibration was recorded above. CalibrationMenus is
                                    ' indexed with the same X as Calibrations.
                                    AppState.CalibrationGlobals.CalibrationMenus(X).Reloadmenu.Enabled = True
                                End If
                            Next
                        End With
                        If hasChanges = True Then
                            CalibrationEditor.ApplicationModule.SharedData.MyWriteXML_general(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, recentSet, recentFile, System.Data.XmlWriteMode.WriteSchema, ioError, 1252)
                        End If
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns True when the per-user recent file exists and its CalibrationContents table has at
    ''' least one row. As a side effect it creates the per-user workspace directory, returning False
    ''' if that fails; a missing file also gives False.
    ''' </summary>
    Public Function HasRecentWorkspaces() As Boolean
        Dim readError As Boolean
        Dim readFlag As Boolean
        Dim found As Boolean = False
        Dim userFolder As String = EvneZa.GET_Directory_Data_ECT() & "\USER\" & FileChangeNotifier.AppSettingsKeys.CurrentUserName & ".USR"
        Dim workspaceDir = EvneZa.GetWorkspaceDirectory(userFolder)
        If System.IO.Directory.Exists(workspaceDir) = False Then
            Try
                System.IO.Directory.CreateDirectory(workspaceDir)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Exit Function
            End Try
        End If
        Dim Dset As New System.Data.DataSet
        Dset.DataSetName = "CalibrationEditorRecentWorkspaces"
        Dim recentFile As String = workspaceDir & "\CalibrationEditorRecentWorkspaces"


        If System.IO.File.Exists(recentFile) Then
            CalibrationEditor.ApplicationModule.SharedData.MyReadXML_general(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, Dset, recentFile, readError, readFlag)

            With Dset.Tables("CalibrationContents")
                If (.Rows.Count > 0) Then
                    found = True
                End If
            End With

        End If

        Return found
    End Function
    ''' <summary>
    ''' Restores a session from the import file in the workspace directory. It first restores the
    ''' main window from the Tools row whose ID equals ToolId, then reopens each CalibrationContents
    ''' row through AddCalibrationEntry. An exception anywhere in the restore is logged and stops
    ''' the remaining rows.
    ''' </summary>
    Public Sub ImportWorkspace()

        Dim readError As Boolean
        Dim readFlag As Boolean


        Dim workspaceDir = EvneZa.GetWorkspaceDirectory()
        If System.IO.Directory.Exists(workspaceDir) = True Then
            Dim importFile As String = workspaceDir & "\~Import_" & ToolId
            If System.IO.File.Exists(importFile) = True Then

                ' The device list is loaded once, before the file is read and before any row is
                ' reopened.
                CalibrationEditor.ApplicationModule.SharedData.LoadDeviceList(AppForms.AppRoot.MainForms.MainWindow, CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, AppWindowState.CalibrationProgressMonitor.GetProgressBar(), False, True, False)

                Dim Dset As New System.Data.DataSet

                ' If the read reports failure, the whole restore is skipped and the import file
                ' stays where it is.
                If CalibrationEditor.ApplicationModule.SharedData.MyReadXML_general(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, Dset, importFile, readError, readFlag) = True Then
                    Try


                        If (Dset.Tables.Contains("Tools")) Then
                            If (Dset.Tables("Tools").Rows.Count > 0) Then
                                With Dset.Tables("Tools")
                                    For Each row As System.Data.DataRow In .Rows
                                        If CStr(row("ID")) = ToolId Then
                                            ' When offline: the status timer is paused around
                                            ' SetBusyState(True). If the editor then reports
                                            ' online, the timer interval is set to 60, the server
                                            ' status is updated and online windows are refreshed
                                            ' with mode 1. Line and the timer are enabled again
                                            ' either way. LoadCalibrationEntry repeats the same
                                            ' sequence.
                                            If AppState2.CalibrationEditorModule.IsOnline = False Then
                                                AppForms.AppRoot.MainForms.MainWindow.GetStatusTimer().Enabled = False
                                                AppState2.CalibrationEditorModule.SetBusyState(True)
                                                If (AppState2.CalibrationEditorModule.IsOnline = True) Then

                                                    If Not (AppForms.AppRoot.MainForms.MainWindow.GetStatusTimer().Interval = 60) Then
                                                        AppForms.AppRoot.MainForms.MainWindow.GetStatusTimer().Interval = 60
                                                    End If
                                                    ServerStatus.StatusBarUpdater.UpdateServerIpStatus()
                                                    Dim refreshMode As Integer = 1
                                                    ApplicationState.CalibrationWindowModule.RefreshOnlineWindows(refreshMode)
                                                End If

                                                AppForms.AppRoot.MainForms.MainWindow.Line.Enabled = True
                                                AppForms.AppRoot.MainForms.MainWindow.GetStatusTimer().Enabled = True
                                            End If

                                            ' Bounds come back as position plus size. Example:
                                            ' Left 100, Right 900, Top 50, Bottom 650 gives an 800
                                            ' by 600 window at (100, 50). A DBNull in any of these
                                            ' makes CShort or CInt throw, which the outer Catch
                                            ' logs.
                                            AppForms.AppRoot.MainForms.MainWindow.WindowState = ProcessAndWindowModule.NumeroInWindowState(CShort(row("WindowState")))
                                            AppForms.AppRoot.MainForms.MainWindow.Left = CInt(row("Left"))
                                            AppForms.AppRoot.MainForms.MainWindow.Width = CInt(row("Right")) - CInt(row("Left"))
                                            AppForms.AppRoot.MainForms.MainWindow.Top = CInt(row("Top"))
                                            AppForms.AppRoot.MainForms.MainWindow.Height = CInt(row("Bottom")) - CInt(row("Top"))
                                            ' Only the presence of a SilentMode column counts; its
                                            ' value is never read.
                                            If Dset.Tables("Tools").Columns.Contains("SilentMode") = True Then
                                                CalibrationEditor.ApplicationModule.IsDirty = True
                                                CalibrationEditor.ApplicationModule.SharedData.DisableSettingWriteProperty = True
                                            End If
                                            If Dset.Tables("Tools").Columns.Contains("CommandList") = True Then
                                                ' Split on semicolons into a new Warnings list,
                                                ' replacing any previous one. Example: "a;b;;c"
                                                ' gives four entries, the third of them empty.
                                                CalibrationEditor.ApplicationModule.Warnings = New List(Of String)(Split(CType(row("CommandList"), String), ";", , CompareMethod.Binary))
                                            End If
                                            ' Only the first Tools row with a matching ID is
                                            ' applied.
                                            Exit For
                                        End If
                                    Next
                                End With
                            End If
                        End If


                        Dim folderName As String = EvneZa.GET_Directory_Data_ECT() & "\USER\" & FileChangeNotifier.AppSettingsKeys.CurrentUserName & ".USR"
                        If Right(folderName, 1) = "\" Then folderName = Left(folderName, Len(folderName) - 1)

                        ' Without a CalibrationContents table only the window is restored.
                        If Dset.Tables.Contains("CalibrationContents") = True Then
                            With Dset.Tables("CalibrationContents")
                                If (.Rows.Count > 0) Then
                                    For Each row As System.Data.DataRow In .Rows
                                        ' The loaded-window count is read again for each row. Once
                                        ' two editor windows are loaded, the remaining rows are
                                        ' skipped.
                                        If ApplicationState.CalibrationWindowModule.CountLoadedEditorWindows() < 2 Then
                                            ' Files without a CalibrationIndex column give 0; a
                                            ' missing or null CalibrationObjectIndex gives -1.
                                            Dim calibrationIndex As Integer = 0
                                            If .Columns.Contains("CalibrationIndex") Then
                                                calibrationIndex = CType(row("CalibrationIndex"), Integer)
                                            End If
                                            Dim objectIndex As Integer = -1
                                            If .Columns.Contains("CalibrationObjectIndex") Then
                                                If Not IsDBNull(row("CalibrationObjectIndex")) Then
                                                    objectIndex = CType(row("CalibrationObjectIndex"), Integer)
                                                End If

                                            End If

                                            ' Index -1 makes LoadCalibrationEntry open a fresh
                                            ' window for the row's category instead of reusing a
                                            ' slot.
                                            AddCalibrationEntry(-1, CStr(row("CalibrationName")), CStr(row("DeviceName")), CStr(row("DeviceDescription")), CType(row("Category"), Integer), CType(row("Mode"), Integer), CStr(row("CalibrationType")), calibrationIndex, objectIndex)
                                        End If
                                    Next
                                End If
                            End With
                        End If

                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try


                End If
                ' Disposed whether or not the read succeeded.
                Dset.Dispose()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Holds IsCalibrationLocked True while LoadCalibrationEntry runs. The Finally clears it even
    ''' if loading throws, and the exception still reaches the caller.
    ''' </summary>
    Public Function AddCalibrationEntry(ByVal Index As Integer, ByVal FileCalibratioName As String, ByVal DeviceName As String, ByVal DeviceDescription As String, ByVal Category As Integer, ByVal Mode As Integer, ByVal CalibrationType As String, ByVal CalibrationIndex As Integer, ByVal CalibrationObjectIndex As Integer) As Boolean
        ApplicationState.CalibrationWindowModule.IsCalibrationLocked = True
        Dim result As Boolean
        Try
            result = LoadCalibrationEntry(Index, FileCalibratioName, DeviceName, DeviceDescription, Category, Mode, CalibrationType, CalibrationIndex, CalibrationObjectIndex)
        Finally
            ApplicationState.CalibrationWindowModule.IsCalibrationLocked = False
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Reopens one calibration. It finds the device, saves the device and Mode settings, and picks
    ''' or opens a window slot. It then fills that slot's calibration fields and loads the data:
    ''' from a file when Mode is 0, or by switching the table for any other Mode, which needs the
    ''' editor online. Returns True only when the load itself succeeded. An unknown device, no slot,
    ''' a missing file or staying offline all return False.
    ''' </summary>
    Public Function LoadCalibrationEntry(ByVal Index As Integer, ByVal FileCalibratioName As String, ByVal DeviceName As String, ByVal DeviceDescription As String, ByVal Category As Integer, ByVal Mode As Integer, ByVal CalibrationType As String, ByVal CalibrationIndex As Integer, ByVal CalibrationObjectIndex As Integer) As Boolean
        Dim loaded As Boolean = False
        Dim deviceIndex As Integer = -1
        ' Normalised first; the multi-device ID is later extracted from this normalised key and
        ' put into the device path.
        DeviceName = CalibrationEditor.ApplicationModule.SharedData.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(DeviceName)
        Dim devicesTable As New System.Data.DataTable
        ' The expanded table supplies ChildrenCount, DeviceName, Description and
        ' OriginalDeviceIndex for each row.
        devicesTable = CalibrationEditor.ApplicationModule.SharedData.ExpandWithMultiDevice(CalibrationEditor.ApplicationModule.SharedData.DevicesDataSet.Tables("Devices"))
        For X As Integer = 0 To devicesTable.Rows.Count - 1
            If CInt(devicesTable.Rows(X)("ChildrenCount")) <= 0 Then ' Voglio solo i riferimenti ad un dispositivo perché i multi devices hanno già i loro rami autonomi

                ' The name comparison ignores case. A row whose ChildrenCount is exactly 0 is
                ' accepted on the name alone. A negative ChildrenCount also needs the description
                ' to match, trimmed and ignoring case. The first accepted row wins.
                If CStr(devicesTable.Rows(X)("DeviceName")).ToUpper = DeviceName.ToUpper Then
                    If CInt(devicesTable.Rows(X)("ChildrenCount")) = 0 Or (CStr(devicesTable.Rows(X)("Description")).Trim.ToUpper = DeviceDescription.Trim.ToUpper) Then
                        ' OriginalDeviceIndex is kept rather than X; GetDevice_PathAndCompleteName
                        ' and the ELFName lookup below both take it as the device index.
                        deviceIndex = CInt(devicesTable.Rows(X)("OriginalDeviceIndex"))
                        Exit For
                    End If

                End If
            End If
        Next
        ' No matching device: no setting is written, no window is opened, and False is returned.
        If (deviceIndex > -1) Then
            Dim devicePath As String = CalibrationEditor.ApplicationModule.SharedData.GetDevice_PathAndCompleteName(deviceIndex)
            devicePath = CalibrationEditor.ApplicationModule.SharedData.InsertMultiDeviceId(devicePath, CalibrationEditor.ApplicationModule.SharedData.ExtractMultiDeviceID(DeviceName))
            ' The device path and Mode are saved as Editor settings before any window is opened.
            FileChangeNotifier.AppSettingsKeys.WriteSetting("Editor", "Device", devicePath)
            Dim tableIndex As Integer
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor", "Mode", CStr(Mode))
            tableIndex = -1
            ' An Index below 0 opens a new window for Category 1, 2 or 3, each with its own fixed
            ' numeric argument. Any other category leaves tableIndex at -1 and skips everything
            ' below. A non-negative Index reuses that slot as it is.
            If Index < 0 Then
                Select Case Category
                    Case 1
                        tableIndex = ApplicationState.CalibrationWindowModule.OpenCalibrationWindow(400601, 1, False)
                    Case 3
                        tableIndex = ApplicationState.CalibrationWindowModule.OpenCalibrationWindow(400602, 3, False)
                    Case 2
                        tableIndex = ApplicationState.CalibrationWindowModule.OpenCalibrationWindow(400603, 2, False)
                End Select
            Else
                tableIndex = Index
            End If


            ' All identifying fields are written into the slot before the load, so the loader
            ' works on the requested file, type, mode and index.
            If (tableIndex > -1) Then
                AppState.CalibrationGlobals.Calibrations(tableIndex).Requested_Calibration_Type_assignment = Category
                AppState.CalibrationGlobals.Calibrations(tableIndex).device_selezionato_descrizione_IDSymbol = DeviceDescription
                AppState.CalibrationGlobals.Calibrations(tableIndex).BasicCalibrationInfo.TabelType = Mode
                AppState.CalibrationGlobals.Calibrations(tableIndex).file_tabella = FileCalibratioName

                AppState.CalibrationGlobals.Calibrations(tableIndex).nome_descrittore = CalibrationType

                AppState.CalibrationGlobals.Calibrations(tableIndex).BasicCalibrationInfo.Calibration1BasedIndex = CalibrationIndex
                AppState.CalibrationGlobals.Calibrations(tableIndex).Device_selezionato_fullPathDeviceName = devicePath
                ' ELFName is read from the slot's own device data set at row deviceIndex, so that
                ' table must share row order with the one OriginalDeviceIndex refers to.
                AppState.CalibrationGlobals.Calibrations(tableIndex).device_selezionato_nomeELF = UCase$(Trim(CType(AppState.CalibrationGlobals.Calibrations(tableIndex).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(deviceIndex)("ELFName"), String)))
                If (Mode = 0) Then 'Odl and Updated Mode
                    ' File mode does nothing unless FileCalibratioName exists on disk; otherwise
                    ' the function returns False with the slot's fields already filled.
                    If System.IO.File.Exists(FileCalibratioName) Then
                        ' The slot's load state is cleared first: file name emptied, loaded and
                        ' descriptor-tree flags False, not modified. OpenCalibrationFile then
                        ' starts from an empty slot, and the file name travels as its argument
                        ' instead.
                        Dim OldDAta = CalibrationType
                        AppState.CalibrationGlobals.Calibrations(tableIndex).MEMO_indice_oggetto_modificato = 0
                        AppState.CalibrationGlobals.Calibrations(tableIndex).file_tabella = ""
                        AppState.CalibrationGlobals.Calibrations(tableIndex).CalibrazioneCaricata = False
                        AppState.CalibrationGlobals.Calibrations(tableIndex).AlberoDescrittoreCaricato = False

                        AppState.CalibrationGlobals.SetTableModified(tableIndex, False)

                        ' On success the slot's menus and labels are set, the grid moves to
                        ' CalibrationObjectIndex, and ExportWorkspace records the newly opened
                        ' calibration in the export file and recent list.
                        If (CalibrationFiles.CalibrationLoader.OpenCalibrationFile(tableIndex, OldDAta, False, FileCalibratioName)) Then
                            AppState.CalibrationGlobals.CalibrationMenus(tableIndex).CalibrationIndex.Text = "-"
                            AppState.CalibrationGlobals.CalibrationMenus(tableIndex).DeviceName.Text = System.IO.Path.GetFileNameWithoutExtension(AppState.CalibrationGlobals.Calibrations(tableIndex).Device_selezionato_fullPathDeviceName)
                            AppState.CalibrationGlobals.CalibrationMenus(tableIndex).DEVICESCELTO.Visible = True
                            AppState.CalibrationGlobals.CalibrationMenus(tableIndex).INFOTABELLACARICATA.Visible = True
                            AppState.CalibrationGlobals.CalibrationMenus(tableIndex).Savetofilemenu2.Enabled = Not AppState.CalibrationGlobals.Calibrations(tableIndex).NewToBeSaved

                            AppState.CalibrationGlobals.CalibrationMenus(tableIndex).Closemenu2.Visible = True
                            CalibrationGridEditor.BreakpointGridEditor.ReviewObjectPlacement(tableIndex, True, True)
                            AppState.CalibrationGlobals.CalibrationMenus(tableIndex).RicercaVariabilePerIndice(CalibrationObjectIndex)
                            AppState.CalibrationGlobals.CalibrationMenus(tableIndex).ValutaCompare()
                            ExportWorkspace()
                            MainMenuUi.MainMenuManager.UpdateCalibrationMenus()
                            MainMenuUi.MainMenuManager.UpdateMainMenuState()
                            loaded = True
                        End If
                        ' These grid, read-only and menu refresh steps run whether or not the file
                        ' opened.
                        App.Calibration.CalibrationGridHelper.SetLayoutMode(tableIndex, False)
                        App.Calibration.CalibrationGridHelper.RefreshGrid()
                        CalibrationFiles.CalibrationLoader.SetInputsReadOnly(tableIndex)
                        MainMenuUi.MainMenuManager.UpdateMainMenuState()
                        MainMenuUi.MainMenuManager.UpdateCalibrationMenus()
                        App.Calibration.CalibrationGridHelper.UpdateNameDateFields(tableIndex)

                    End If
                Else ' DB MODE MODEA OR MODEB

                    ' Same online attempt as in ImportWorkspace.
                    If (AppState2.CalibrationEditorModule.IsOnline = False) Then
                        AppForms.AppRoot.MainForms.MainWindow.GetStatusTimer().Enabled = False
                        AppState2.CalibrationEditorModule.SetBusyState(True)
                        If (AppState2.CalibrationEditorModule.IsOnline = True) Then

                            If Not (AppForms.AppRoot.MainForms.MainWindow.GetStatusTimer().Interval = 60) Then
                                AppForms.AppRoot.MainForms.MainWindow.GetStatusTimer().Interval = 60
                            End If
                            ServerStatus.StatusBarUpdater.UpdateServerIpStatus()
                            Dim refreshMode As Integer = 1
                            ApplicationState.CalibrationWindowModule.RefreshOnlineWindows(refreshMode)
                        End If

                        AppForms.AppRoot.MainForms.MainWindow.Line.Enabled = True
                        AppForms.AppRoot.MainForms.MainWindow.GetStatusTimer().Enabled = True
                    End If

                    ' Still offline: returns False, with the slot's identifying fields already
                    ' written above.
                    If (AppState2.CalibrationEditorModule.IsOnline) = False Then
                        Exit Function
                    End If
                    Dim descriptorName As String = CalibrationType

                    ' Reset as in file mode. SwitchCalibrationTable then loads the table at
                    ' CalibrationIndex, using the editable count for this category and device.
                    AppState.CalibrationGlobals.Calibrations(tableIndex).MEMO_indice_oggetto_modificato = 0
                    AppState.CalibrationGlobals.Calibrations(tableIndex).file_tabella = ""
                    AppState.CalibrationGlobals.Calibrations(tableIndex).CalibrazioneCaricata = False
                    AppState.CalibrationGlobals.Calibrations(tableIndex).AlberoDescrittoreCaricato = False

                    AppState.CalibrationGlobals.SetTableModified(tableIndex, False)

                    Dim editableCount As Integer = App.Calibration.CalibrationGridHelper.GetEditableCalibrationCount(tableIndex, Category, deviceIndex)
                    If (CalibrationFiles.CalibrationLoader.SwitchCalibrationTable(tableIndex, CalibrationIndex, editableCount, FileCalibratioName, True)) Then
                        ' On success the same menu, grid and export steps as file mode run, but
                        ' the device-name and info labels are not set here.
                        AppState.CalibrationGlobals.CalibrationMenus(tableIndex).Savetofilemenu2.Enabled = Not AppState.CalibrationGlobals.Calibrations(tableIndex).NewToBeSaved
                        AppState.CalibrationGlobals.CalibrationMenus(tableIndex).Closemenu2.Visible = True
                        CalibrationGridEditor.BreakpointGridEditor.ReviewObjectPlacement(tableIndex, True, True)
                        AppState.CalibrationGlobals.CalibrationMenus(tableIndex).RicercaVariabilePerIndice(CalibrationObjectIndex)
                        AppState.CalibrationGlobals.CalibrationMenus(tableIndex).ValutaCompare()
                        ExportWorkspace()
                        MainMenuUi.MainMenuManager.UpdateCalibrationMenus()
                        MainMenuUi.MainMenuManager.UpdateMainMenuState()
                        loaded = True

                    End If

                End If


            End If

        End If
        Return loaded
    End Function
    ''' <summary>
    ''' Clears ExportPending first, so later ExportWorkspace calls write nothing. It then deletes
    ''' both temporary files if they exist; the per-user recent list is left alone.
    ''' </summary>
    Public Sub DeleteTempWorkspaceFiles()
        ExportPending = False
        Dim workspaceDir As String = ""
        workspaceDir = EvneZa.GetWorkspaceDirectory()
        If System.IO.Directory.Exists(workspaceDir) = True Then

            Dim tempFile As String = workspaceDir & "\~Export_" & ToolId

            If System.IO.File.Exists(tempFile) Then
                System.IO.File.Delete(tempFile)
            End If
            tempFile = workspaceDir & "\~Import_" & ToolId

            If System.IO.File.Exists(tempFile) Then
                System.IO.File.Delete(tempFile)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Counts the recent-list rows whose Category equals by_Category; for example 3 builds the
    ''' filter "Category = 3". Returns 0 when the file is missing. Unlike HasRecentWorkspaces, it
    ''' does not create the directory.
    ''' </summary>
    Public Function CountCalibrationsByCategory(ByVal by_Category As Byte) As Integer
        Dim recentSet As New System.Data.DataSet
        recentSet.DataSetName = "CalibrationEditorRecentWorkspaces"
        Dim userFolder As String = EvneZa.GET_Directory_Data_ECT() & "\USER\" & FileChangeNotifier.AppSettingsKeys.CurrentUserName & ".USR"
        Dim workspaceDir = EvneZa.GetWorkspaceDirectory(userFolder)
        Dim recentFile As String = workspaceDir & "\CalibrationEditorRecentWorkspaces"

        If System.IO.File.Exists(recentFile) Then
            Dim readError, readFlag As Boolean
            CalibrationEditor.ApplicationModule.SharedData.MyReadXML_general(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, recentSet, recentFile, readError, readFlag)

            Dim contents As System.Data.DataTable = recentSet.Tables("CalibrationContents")

            Dim filter As String
            filter = "Category = " & by_Category

            Return contents.Select(filter).Length

        End If
        Return 0
    End Function
End Module
End Namespace
