' Saves and restores the calibration editor's workspace as XML DataSets, and keeps a per-user list
' of recently opened calibrations. ExportWorkspace writes the main window's placement and the
' loaded grids' calibrations to the ~Export_ file. It then merges the qualifying grids into the
' recent list, which is trimmed when it holds ten rows. ImportWorkspace reads the ~Import_ file,
' restores window placement, may switch online, and reopens each listed calibration through
' ApplyCalibrationEntry, which wraps ApplyCalibrationToDevice. Each successful apply calls
' ExportWorkspace again, so the export follows the open editors unless SilentMode is on or
' ExportRequested is False.
Imports CalneZa
Imports AppConstants.VectorDisplayHost
Imports MessageHelpers.MessageBoxer

Namespace CalibrationEditor
Module CalibrationWorkspace
    ''' <summary>
    ''' Gate for ExportWorkspace: while False the export returns at once. DeleteTemporaryFiles
    ''' clears it, and nothing in this module sets it to True, so it is switched on from outside.
    ''' </summary>
    Public ExportRequested As Boolean
    ''' <summary>
    ''' Suffix shared by the ~Export_ and ~Import_ file names, so ExportWorkspace, ImportWorkspace
    ''' and DeleteTemporaryFiles all address the same pair of files.
    ''' </summary>
    Private WorkspaceToolId As String = "CalibrationEditor"
    Private ReservedBuffer(100) As Byte
    ''' <summary>
    ''' Rebuilds the export DataSet from scratch on each call instead of reading the old file, so
    ''' the file reflects only the grids loaded now. After that, if any calibration is open, it
    ''' updates the per-user recent list.
    ''' </summary>
    Public Sub ExportWorkspace()
        Dim ExportWorkspaceName As String

        Dim ToolsDataTable As Data.DataTable
        Dim CalibrationListDataTable As Data.DataTable

        Dim WorkspaceNewrow As Data.DataRow

        ' SilentMode is checked first. ImportWorkspace sets it when the import file's Tools table
        ' carries a SilentMode column, which stops every later export.
        If SilentMode Then Exit Sub
        If ExportRequested = False Then Exit Sub

        ' The same GetWorkspaceDirectory call is made in ImportWorkspace and DeleteTemporaryFiles,
        ' so all three agree on where the ~ files live.
        Dim temppathIni As String = EvneZa.GetWorkspaceDirectory("")
        If Not System.IO.Directory.Exists(temppathIni) Then Exit Sub
        ' For example, a workspace directory C:\W yields C:\W\~Export_CalibrationEditor; the file
        ' name has no extension.
        ExportWorkspaceName = temppathIni & "\~Export_" & WorkspaceToolId

        'creazione file xml per workspacce: load e save dello stesso
        Dim CurrentWorkspace As New DataSet
        CurrentWorkspace.DataSetName = "CalibrationEditor_WorkSpace"
        CurrentWorkspace.Tables.Add("Tools")

        ' These column names are the keys ImportWorkspace reads back from the Tools row, so
        ' renaming one here breaks the restore.
        With CurrentWorkspace.Tables("Tools")
            .Columns.Add("ID", GetType(System.String))
            .Columns.Add("OnLine", GetType(System.Boolean))
            .Columns.Add("WindowState", GetType(System.Int32))
            .Columns.Add("Left", GetType(System.Int32))
            .Columns.Add("Top", GetType(System.Int32))
            .Columns.Add("Right", GetType(System.Int32))
            .Columns.Add("Bottom", GetType(System.Int32))
        End With

        CurrentWorkspace.Tables.Add("CalibrationContents")
        ' ImportWorkspace reads Category, DeviceName, DeviceDescription, Mode, CalibrationName and
        ' CalibrationType without checking that the columns exist. Those six must stay;
        ' CalibrationIndex and CalibrationObjectIndex are optional on import.
        With CurrentWorkspace.Tables("CalibrationContents")
            .Columns.Add("Category", GetType(System.Int32))
            .Columns.Add("DeviceName", GetType(System.String))
            .Columns.Add("DeviceDescription", GetType(System.String))
            .Columns.Add("Mode", GetType(System.Int32))
            .Columns.Add("CalibrationName", GetType(System.String))
            .Columns.Add("CalibrationType", GetType(System.String))
            .Columns.Add("CalibrationIndex", GetType(System.Int32))
            .Columns.Add("CalibrationObjectIndex", GetType(System.Int32))
        End With 'CurrentWorkspace.Tables("CalibrationContents")

        ToolsDataTable = CurrentWorkspace.Tables("Tools")
        ToolsDataTable.Rows.Clear()
        WorkspaceNewrow = ToolsDataTable.NewRow
        ' ID must equal the literal that ImportWorkspace looks for, or its Tools row is skipped.
        WorkspaceNewrow("ID") = "CalibrationEditor"
        WorkspaceNewrow("OnLine") = AppConfig.AppConfiguration.IsOnline
        ' The window state is stored as a number via WindowStateInNumero and turned back with
        ' NumeroInWindowState on import.
        WorkspaceNewrow("WindowState") = WindowStateInNumero(MainApp.AppShell.MainWindowHolder.frmMDI.WindowState)
        WorkspaceNewrow("Left") = MainApp.AppShell.MainWindowHolder.frmMDI.Left
        ' Right and Bottom are stored instead of Width and Height; import rebuilds the size by
        ' subtraction.
        WorkspaceNewrow("Right") = MainApp.AppShell.MainWindowHolder.frmMDI.Right
        WorkspaceNewrow("Top") = MainApp.AppShell.MainWindowHolder.frmMDI.Top
        WorkspaceNewrow("Bottom") = MainApp.AppShell.MainWindowHolder.frmMDI.Bottom

        ToolsDataTable.Rows.Add(WorkspaceNewrow)

        CalibrationListDataTable = CurrentWorkspace.Tables("CalibrationContents")
        CalibrationListDataTable.Rows.Clear()

        ' Only loaded forms that are neither unsaved new tables nor reference types are written.
        ' Unlike the recent-list loop below, this loop does not also require CalibrazioneCaricata.
        For i = 0 To UBound(AppContext.AppState.GridStates)
            With AppContext.AppState.GridStates(i)
                If .FormLoaded And Not .NewToBeSaved = True And .ReferenceCalibrationType = False Then
                    'Dati calibrazione
                    Try
                        ' A failure on one grid is logged and only that grid is skipped, so the
                        ' other grids are still exported.
                        WorkspaceNewrow = CalibrationListDataTable.NewRow
                        WorkspaceNewrow("Category") = .requested_Calibration_Type
                        WorkspaceNewrow("DeviceName") = .device_selezionato_nome
                        WorkspaceNewrow("DeviceDescription") = .device_selezionato_descrizione_IDSymbol
                        WorkspaceNewrow("Mode") = .Base.TabelType
                        WorkspaceNewrow("CalibrationName") = .file_tabella
                        WorkspaceNewrow("CalibrationType") = .nome_descrittore
                        WorkspaceNewrow("CalibrationIndex") = .Base.Calibration1BasedIndex
                        WorkspaceNewrow("CalibrationObjectIndex") = .indice_oggetto
                        CalibrationListDataTable.Rows.Add(WorkspaceNewrow)
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                End If
            End With
        Next i

        CalibrationListDataTable = Nothing

        Dim xmlResult As Boolean
        ' WriteSchema is requested so that column types are stored with the data, and Int32 and
        ' Boolean values come back typed when the file is read.
        SharedData.MyWriteXML_general(DeviceManager, CurrentWorkspace, ExportWorkspaceName, Data.XmlWriteMode.WriteSchema, xmlResult)
        CurrentWorkspace.Dispose()

        Dim found As Boolean = False
        ' The recent list is touched only while at least one calibration is open; otherwise the
        ' export ends after the workspace file is written.
        If CalibrationEvents.AppState.OpenCalibrationCount() > 0 Then
            Dim userdirectory As String
            'aggiornamento file xml workspaces utlmante aperti, per partizionare per utente

            userdirectory = EvneZa.Directory_Base_ECT & "\USER\" & ColourSectionName & ".USR"
            ' The recent list lives in a per-user folder keyed by ColourSectionName. The same path
            ' is rebuilt in HasRecentCalibrations and CountRecentCalibrations, so the three must
            ' stay in step.
            Dim temppath As String = EvneZa.GetWorkspaceDirectory(userdirectory)
            If Not System.IO.Directory.Exists(temppath) Then
                Try
                    System.IO.Directory.CreateDirectory(temppath)
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                    ' If the folder cannot be created the export stops here, after the workspace
                    ' file has already been written.
                    Exit Sub
                End Try 'Try
            End If 'If Not System.IO.Directory.Exists(temppath) Then

            'adesso è sicuramente existent
            Dim US_Workspace As New DataSet
            US_Workspace.DataSetName = "CalibrationEditorRecentWorkspaces"

            Dim Screp As String = temppath & "\CalibrationEditorRecentWorkspaces"
            If System.IO.File.Exists(Screp) Then
                ' An existing file is read as it is; missing columns are patched in below, so
                ' files written with fewer columns still fit the current layout.
                SharedData.MyReadXML_general(DeviceManager, US_Workspace, Screp, xmlResult, False)
            Else
                ' A new list adds a Date column for recency ordering; here CalibrationIndex and
                ' CalibrationObjectIndex are typed String.
                US_Workspace.Tables.Add("CalibrationContents")
                With US_Workspace.Tables("CalibrationContents")
                    .Columns.Add("Date", GetType(System.DateTime))
                    .Columns.Add("Category", GetType(System.Int32))
                    .Columns.Add("DeviceName", GetType(System.String))
                    .Columns.Add("DeviceDescription", GetType(System.String))
                    .Columns.Add("Mode", GetType(System.Int32))
                    .Columns.Add("CalibrationName", GetType(System.String))
                    .Columns.Add("CalibrationType", GetType(System.String))
                    .Columns.Add("CalibrationIndex", GetType(System.String))
                    .Columns.Add("CalibrationObjectIndex", GetType(System.String))
                End With
            End If
            With US_Workspace.Tables("CalibrationContents")
                ' Adds any column missing from an older or partial file, so the Select and the row
                ' writes below never refer to an absent column.
                If Not .Columns.Contains("Date") Then .Columns.Add("Date", GetType(System.DateTime))
                If Not .Columns.Contains("Category") Then .Columns.Add("Category", GetType(System.Int32))
                If Not .Columns.Contains("DeviceName") Then .Columns.Add("DeviceName", GetType(System.String))
                If Not .Columns.Contains("DeviceDescription") Then .Columns.Add("DeviceDescription", GetType(System.String))
                If Not .Columns.Contains("Mode") Then .Columns.Add("Mode", GetType(System.Int32))
                If Not .Columns.Contains("CalibrationName") Then .Columns.Add("CalibrationName", GetType(System.String))
                If Not .Columns.Contains("CalibrationType") Then .Columns.Add("CalibrationType", GetType(System.String))
                If Not .Columns.Contains("CalibrationIndex") Then .Columns.Add("CalibrationIndex", GetType(System.String))
                If Not .Columns.Contains("CalibrationObjectIndex") Then .Columns.Add("CalibrationObjectIndex", GetType(System.String))
                If .Rows.Count > 0 Then
                    Dim tempdt As Data.DataTable = US_Workspace.Tables("CalibrationContents")
                    ' Orders rows by Date, oldest first, so that Rows(0) is the oldest entry when
                    ' the list is trimmed further down.
                    DataSetUtilitiesModule.SortDataTable(tempdt, "Date", " ASC")
                    DataSetUtilitiesModule.CopyTables(tempdt, US_Workspace.Tables("CalibrationContents"), "")
                End If 'If .Rows.Count > 0 Then
            End With 'US_Workspace.Tables("CalibrationContents")

            Dim CopiedOrModifiedDateTime As DateTime
            ' One timestamp is shared by every grid written in this pass, so those grids sort as
            ' equally recent.
            CopiedOrModifiedDateTime = DateAndTime.Now

            'inserimento entry workspace corrente
            With US_Workspace.Tables("CalibrationContents")
                For i = 0 To UBound(AppContext.AppState.GridStates)
                    ' This is the export filter plus CalibrazioneCaricata, so a form whose
                    ' calibration is not loaded never enters the recent list.
                    If AppContext.AppState.GridStates(i).FormLoaded And AppContext.AppState.GridStates(i).CalibrazioneCaricata And Not AppContext.AppState.GridStates(i).NewToBeSaved = True And AppContext.AppState.GridStates(i).ReferenceCalibrationType = False Then
                        ' found is set before the Try, so the file is rewritten even when this
                        ' grid's row update fails.
                        found = True
                        Try
                            ' Matches on seven fields but not CalibrationObjectIndex, so reopening
                            ' the same calibration with another object index refreshes the
                            ' existing row. Quotes are doubled for the filter syntax: a name A'B
                            ' becomes 'A''B'. Numeric fields are concatenated unquoted.
                            Dim drr As Data.DataRow() = .Select("Category = " & AppContext.AppState.GridStates(i).requested_Calibration_Type & " And DeviceName = '" & Replace(AppContext.AppState.GridStates(i).device_selezionato_nome, "'", "''") & "'" & " AND DeviceDescription = '" & Replace(AppContext.AppState.GridStates(i).device_selezionato_descrizione_IDSymbol, "'", "''") & "'" & " AND Mode = " & AppContext.AppState.GridStates(i).Base.TabelType & " AND CalibrationName = '" & Replace(AppContext.AppState.GridStates(i).file_tabella, "'", "''") & "'" & " AND CalibrationType = '" & Replace(AppContext.AppState.GridStates(i).nome_descrittore, "'", "''") & "'" & " AND CalibrationIndex = " & AppContext.AppState.GridStates(i).Base.Calibration1BasedIndex)
                            If drr.Length > 0 Then
                                ' A match only refreshes Date. The resort that follows moves the
                                ' refreshed entry to the end of the ascending order.
                                drr(0)("Date") = CopiedOrModifiedDateTime
                                .AcceptChanges()
                                With US_Workspace.Tables("CalibrationContents")
                                    If .Rows.Count > 0 Then
                                        Dim tempdt As Data.DataTable = US_Workspace.Tables("CalibrationContents")
                                        DataSetUtilitiesModule.SortDataTable(tempdt, "Date", " ASC")
                                        DataSetUtilitiesModule.CopyTables(tempdt, US_Workspace.Tables("CalibrationContents"), "")
                                    End If 'If .Rows.Count > 0 Then
                                End With 'US_Workspace.Tables("CalibrationContents")
                                .AcceptChanges()
                            Else
                                ' This keeps the list at ten entries. When it holds exactly 10
                                ' rows, the table is sorted by Date ascending and its first row
                                ' is deleted before the new row is added. The test is "= 10", so a
                                ' file that already holds more rows is not trimmed here.
                                If .Rows.Count = 10 Then
                                    With US_Workspace.Tables("CalibrationContents")
                                        Dim tdt As Data.DataTable = US_Workspace.Tables("CalibrationContents")
                                        DataSetUtilitiesModule.SortDataTable(tdt, "Date", " ASC")
                                        DataSetUtilitiesModule.CopyTables(tdt, US_Workspace.Tables("CalibrationContents"), "")
                                    End With 'US_Workspace.Tables("CalibrationContents")
                                    .Rows(0).Delete()
                                    ' AcceptChanges commits the deletion, so Rows.Count drops from
                                    ' 10 to 9 before the new row is added.
                                    .AcceptChanges()
                                End If 'If .Rows.Count = 10 Then
                                Dim nrow As Data.DataRow
                                ' A new entry takes this pass's timestamp, so it sorts as the
                                ' newest.
                                nrow = .NewRow
                                nrow("Date") = CopiedOrModifiedDateTime
                                nrow("Category") = AppContext.AppState.GridStates(i).requested_Calibration_Type
                                nrow("DeviceName") = AppContext.AppState.GridStates(i).device_selezionato_nome
                                nrow("DeviceDescription") = AppContext.AppState.GridStates(i).device_selezionato_descrizione_IDSymbol
                                nrow("Mode") = AppContext.AppState.GridStates(i).Base.TabelType
                                nrow("CalibrationName") = AppContext.AppState.GridStates(i).file_tabella
                                nrow("CalibrationType") = AppContext.AppState.GridStates(i).nome_descrittore
                                nrow("CalibrationIndex") = AppContext.AppState.GridStates(i).Base.Calibration1BasedIndex
                                nrow("CalibrationObjectIndex") = AppContext.AppState.GridStates(i).indice_oggetto
                                .Rows.Add(nrow)
                                .AcceptChanges()
                            End If

                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try

                        ' This runs after the Try, so the Reload menu is enabled for each
                        ' qualifying editor even when its row update threw.
                        AppContext.AppState.CalibEditors(i).Reloadmenu.Enabled = True
                    End If
                Next

            End With 'US_Workspace.Tables("CalibrationContents")

            ' The file is written only when at least one grid qualified; otherwise the file on
            ' disk stays as it was, even if columns were added in memory.
            If found Then SharedData.MyWriteXML_general(DeviceManager, US_Workspace, Screp, System.Data.XmlWriteMode.WriteSchema, xmlResult)
        End If 'attivato WorkspacePopulation
    End Sub

    ''' <summary>
    ''' True only when the per-user recent list exists and its CalibrationContents table has at
    ''' least one row. It creates the user folder if missing, and returns False if that fails.
    ''' </summary>
    Public Function HasRecentCalibrations() As Boolean
        Dim found As Boolean = False
        Dim recentListPath As String
        Dim xmlResult As Boolean
        Dim US_Workspace As DataSet

        Dim userDirectory As String = EvneZa.Directory_Base_ECT & "\USER\" & ColourSectionName & ".USR"
        Dim tempPath As String = EvneZa.GetWorkspaceDirectory(userDirectory)

        If Not System.IO.Directory.Exists(tempPath) Then
            Try
                System.IO.Directory.CreateDirectory(tempPath)
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
                Exit Function
            End Try
        End If 'If Not System.IO.Directory.Exists(temppath) Then

        'adesso è sicuramente existent
        US_Workspace = New DataSet
        US_Workspace.DataSetName = "CalibrationEditorRecentWorkspaces"

        ' This is the same file name that ExportWorkspace writes and CountRecentCalibrations
        ' reads.
        recentListPath = tempPath & "\CalibrationEditorRecentWorkspaces"
        If System.IO.File.Exists(recentListPath) Then
            SharedData.MyReadXML_general(DeviceManager, US_Workspace, recentListPath, xmlResult, False)
            With US_Workspace.Tables("CalibrationContents")
                If .Rows.Count > 0 Then found = True
            End With 'US_Workspace.Tables("CalibrationContents")
        End If
        HasRecentCalibrations = found
    End Function


    ''' <summary>
    ''' Restores a workspace from the ~Import_ file, loading the device list before any calibration
    ''' is applied. It then applies the CalibrationEditor Tools row and reopens the listed
    ''' calibrations. It does nothing when the directory or file is missing. An exception anywhere
    ''' in the restore is logged, and the remaining steps are skipped.
    ''' </summary>
    Public Sub ImportWorkspace()
        Dim xmlResult As Boolean
        Dim temppathIni As String = EvneZa.GetWorkspaceDirectory("")
        If Not System.IO.Directory.Exists(temppathIni) Then Exit Sub
        ' Import reads its own ~Import_ file, not the ~Export_ file that ExportWorkspace writes;
        ' DeleteTemporaryFiles removes both.
        Dim workspacename As String = temppathIni & "\~Import_" & WorkspaceToolId
        If Not System.IO.File.Exists(workspacename) Then Exit Sub
        SharedData.LoadDeviceList(MainApp.AppShell.MainWindowHolder.frmMDI, DeviceManager, CommunicationPolling.CalibrationProgressService.GetProgressReporter(), False, True, False)
        Dim CurrentWorkspace As New DataSet
        ' Contents are processed only when the read call reports success.
        If SharedData.MyReadXML_general(DeviceManager, CurrentWorkspace, workspacename, xmlResult, False) Then

            'il toolsdatatable e' sempre ok
            Try
                If CurrentWorkspace.Tables.Contains("Tools") Then
                    If CurrentWorkspace.Tables("Tools").Rows.Count > 0 Then
                        With CurrentWorkspace.Tables("Tools")
                            For Each ToolRow As DataRow In .Rows
                                ' Only the first Tools row with this ID is applied; Exit For
                                ' ignores any later ones.
                                If CType(ToolRow("ID"), String) = "CalibrationEditor" Then
                                    ' When not yet online, a connection is attempted with the
                                    ' online timer disabled, and the timer is re-enabled
                                    ' afterwards. Acquisition starts only if the connection
                                    ' succeeded. ApplyCalibrationToDevice runs the same sequence.
                                    If Not AppConfig.AppConfiguration.IsOnline Then
                                        'disabilitato il timer online: attivato dopo apertura delle tabelle
                                        MainApp.AppShell.MainWindowHolder.frmMDI.TimerONLINE.Enabled = False
                                        'nuovo nel caso workspace on line:
                                        '1)forzatura ramo connessione in on-line  e lettura STI 
                                        '2)inserita forzatura acquisizione STI in ConnettiOnline (con lettura SE DONE SK GUI FORCING NO)
                                        'Attenzione:
                                        'connettionline dello STI deve impostare la variabili STI_flag_schermata_corrente a "ExecutionForm"
                                        AppConfig.AppConfiguration.ConnectOnline(True)
                                        'avvio acquisizione nel ConnettionLine dello STI
                                        If AppConfig.AppConfiguration.IsOnline Then
                                            If Not MainApp.AppShell.MainWindowHolder.frmMDI.TimerONLINE.Interval = 60 Then MainApp.AppShell.MainWindowHolder.frmMDI.TimerONLINE.Interval = 60
                                            CalibrationCloser.OnlineSession.Start()
                                            CalibrationEvents.AppState.StartAcquisition(1)
                                        End If
                                        MainApp.AppShell.MainWindowHolder.frmMDI.Line.Enabled = True
                                        'attivato il timer online: disabilitato dopo commissioning
                                        MainApp.AppShell.MainWindowHolder.frmMDI.TimerONLINE.Enabled = True
                                    End If
                                    MainApp.AppShell.MainWindowHolder.frmMDI.WindowState = NumeroInWindowState(CShort(ToolRow("WindowState")))
                                    MainApp.AppShell.MainWindowHolder.frmMDI.Left = CType(ToolRow("Left"), Int32)
                                    ' Size comes from the stored edges: for example, Left 100 and
                                    ' Right 900 give Width 800, and Top 50 and Bottom 650 give
                                    ' Height 600.
                                    MainApp.AppShell.MainWindowHolder.frmMDI.Width = CType(ToolRow("Right"), Int32) - CType(ToolRow("Left"), Int32)
                                    MainApp.AppShell.MainWindowHolder.frmMDI.Top = CType(ToolRow("Top"), Int32)
                                    MainApp.AppShell.MainWindowHolder.frmMDI.Height = CType(ToolRow("Bottom"), Int32) - CType(ToolRow("Top"), Int32)

                                    'silent mode and command list
                                    If CurrentWorkspace.Tables("Tools").Columns.Contains("SilentMode") Then
                                        SilentMode = True
                                        SharedData.DisableSettingWriteProperty = True
                                    End If
                                    If CurrentWorkspace.Tables("Tools").Columns.Contains("CommandList") Then
                                        ' The cell is split on semicolons, so a value open;close
                                        ' yields two commands.
                                        CommandList = New List(Of String)(Split(CStr(ToolRow("CommandList")), ";"))
                                    End If 'If CurrentWorkspace.Tables("Tools").Columns.Contains("CommandList") Then
                                    Exit For
                                End If 'If CType(ToolRow("ID"), String) = "CalibrationEditor"
                            Next ToolRow
                        End With 'CurrentWorkspace.Tables("Tools")
                    End If 'If CurrentWorkspace.Tables("Tools").Rows.Count > 0 Then
                End If

                Dim path_user As String

                path_user = EvneZa.Directory_Base_ECT & "\USER\" & ColourSectionName & ".USR"
                If Right(path_user, 1) = "\" Then
                    path_user = Left(path_user, Len(path_user) - 1)
                End If
                If CurrentWorkspace.Tables.Contains("CalibrationContents") Then
                    If CurrentWorkspace.Tables("CalibrationContents").Rows.Count > 0 Then
                        With CurrentWorkspace.Tables("CalibrationContents")
                            For Each ToolRow As DataRow In .Rows
                                'aggiunto limitatore nel numero di tabelle aperte
                                If CalibrationEvents.AppState.OpenCalibrationCount() < 2 Then
                                    Dim icalno As Integer = 0
                                    ' Optional columns fall back to defaults: CalibrationIndex 0
                                    ' and Virtual False when absent, and CalibrationObjectIndex -1
                                    ' when absent or DBNull.
                                    If .Columns.Contains("CalibrationIndex") Then
                                        icalno = CType(ToolRow("CalibrationIndex"), Integer)
                                    End If 'If .Columns.Contains("CalibrationIndex") Then
                                    Dim vir As Boolean = False
                                    If CurrentWorkspace.Tables("CalibrationContents").Columns.Contains("Virtual") Then
                                        vir = CType(ToolRow("Virtual"), Boolean)
                                    End If 'If CurrentWorkspace.Tables("CalibrationContents").Columns.Contains("Virtual") Then
                                    Dim icalObj As Integer = -1
                                    If .Columns.Contains("CalibrationObjectIndex") Then
                                        If Not IsDBNull(ToolRow("CalibrationObjectIndex")) Then
                                            icalObj = CType(ToolRow("CalibrationObjectIndex"), Integer)
                                        End If
                                    End If
                                    ' objectIndex -1 makes ApplyCalibrationToDevice allocate a new
                                    ' editor slot from the category. The stored object index
                                    ' travels as variableIndex and is handed to
                                    ' RicercaVariabilePerIndice after the load.
                                    ApplyCalibrationEntry(-1, CStr(ToolRow("CalibrationName")), CStr(ToolRow("DeviceName")), CStr(ToolRow("DeviceDescription")), CInt(ToolRow("Category")), CInt(ToolRow("Mode")), CStr(ToolRow("CalibrationType")), vir, icalno, icalObj)
                                End If 'If CalibrationEvents.AppState.OpenCalibrationCount() < 2 Then
                            Next ToolRow
                        End With 'CurrentWorkspace.Tables("CalibrationContents")
                    End If 'If CurrentWorkspace.Tables("CalibrationContents").Rows.Count > 0 Then
                End If
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End If 'If SharedData.MyReadXML_general(DeviceManager, CurrentWorkspace, workspacename, xmlResult, False) Then
        CurrentWorkspace.Dispose()
    End Sub
    ''' <summary>
    ''' Raises ApplyingCalibration for the duration of ApplyCalibrationToDevice and returns that
    ''' function's result unchanged.
    ''' </summary>
    Public Function ApplyCalibrationEntry(ByVal objectIndex As Integer, ByVal tableFile As String, ByVal deviceName As String, ByVal deviceDescription As String, ByVal category As Integer, ByVal mode As Integer, ByVal descriptorName As String, ByVal isVirtual As Boolean, ByVal calibrationIndex As Integer, ByVal variableIndex As Integer) As Boolean
        'Wrapper di utility
        CalibrationEvents.AppState.ApplyingCalibration = True
        ApplyCalibrationEntry = ApplyCalibrationToDevice(objectIndex, tableFile, deviceName, deviceDescription, category, mode, descriptorName, isVirtual, calibrationIndex, variableIndex)
        CalibrationEvents.AppState.ApplyingCalibration = False
    End Function
    ''' <summary>
    ''' Finds the device, then picks or allocates an editor slot and copies the calibration identity
    ''' into that slot's grid state. The table then loads from disk when mode is 0, or from the
    ''' device online for any other mode. Returns True only after a successful load, tree build,
    ''' export and hook run; any failed step leaves it False.
    ''' </summary>
    Public Function ApplyCalibrationToDevice(ByVal objectIndex As Integer, ByVal tableFile As String, ByVal deviceName As String, ByVal deviceDescription As String, ByVal category As Integer, ByVal mode As Integer, ByVal descriptorName As String, ByVal isVirtual As Boolean, ByVal calibrationIndex As Integer, ByVal variableIndex As Integer) As Boolean
        ApplyCalibrationToDevice = False
        Dim indDev As Integer = -1
        Dim i As Integer
        Dim nuovioggettoidx As Integer = -1

        'LA RICERCA DEL DEVICE VIENE FATTA SOLO SUI FOGLIE
        For i = 0 To SharedData.DevicesDataSet.Tables("Devices").Rows.Count - 1
            ' Only rows with ChildrenCount of zero or below are considered, and names compare
            ' case-insensitively. With exactly 0 children the name alone matches; with a negative
            ' count the trimmed description must match too. The first match wins, so of two leaf
            ' rows named MOTOR the lower index is taken.
            If CType(SharedData.DevicesDataSet.Tables("Devices").Rows(i)("ChildrenCount"), Integer) <= 0 Then
                If CType(SharedData.DevicesDataSet.Tables("Devices").Rows(i)("DeviceName"), String).ToUpper = deviceName.ToUpper Then
                    If CType(SharedData.DevicesDataSet.Tables("Devices").Rows(i)("ChildrenCount"), Integer) = 0 Or CType(SharedData.DevicesDataSet.Tables("Devices").Rows(i)("Description"), String).Trim.ToUpper = deviceDescription.Trim.ToUpper Then
                        indDev = i
                        Exit For
                    End If
                End If 'If CType(SharedData.DevicesDataSet.Tables("Devices").Rows(i)("DeviceName"), String).ToUpper = deviceName.ToUpper Then
            End If 'CType(SharedData.DevicesDataSet.Tables("Devices").Rows(i)("ChildrenCount"), Integer) <= 0
        Next i

        ' With no matching device the function returns False without touching any editor.
        If indDev > -1 Then
            MessageHelpers.MessageBoxer.SetSectionInfo("Editor", "Device", indDev)
            ' Hands the found device index and the mode to the Editor settings section before
            ' loading.
            SharedData.Salva_Settaggi(DeviceManager, ColourSectionName, "Editor", "Mode", CStr(mode), False, False)

            nuovioggettoidx = -1
            ' A negative objectIndex asks for a new slot by category. Categories other than 1, 2
            ' and 3 leave the index at -1, so nothing loads and the result stays False. A
            ' non-negative objectIndex reuses that slot directly.
            If objectIndex < 0 Then
                Select Case category
                    Case 1
                        nuovioggettoidx = CalibrationEvents.AppState.AllocateEditorIndex(400601, 1, False)
                    Case 3
                        nuovioggettoidx = CalibrationEvents.AppState.AllocateEditorIndex(400602, 3, False)
                    Case 2
                        nuovioggettoidx = CalibrationEvents.AppState.AllocateEditorIndex(400603, 2, False)
                End Select
            Else
                nuovioggettoidx = objectIndex
            End If 'If objectIndex < 0 Then

            If nuovioggettoidx > -1 Then
                ' The identity fields are written before loading, so the ExportWorkspace call
                ' after a successful load records them for this slot.
                AppContext.AppState.GridStates(nuovioggettoidx).device_selezionato_indiceDevice = indDev
                AppContext.AppState.GridStates(nuovioggettoidx).requested_Calibration_Type = category
                AppContext.AppState.GridStates(nuovioggettoidx).device_selezionato_nome = deviceName
                AppContext.AppState.GridStates(nuovioggettoidx).device_selezionato_descrizione_IDSymbol = deviceDescription

                'acquisizione modo navigazione dalla workspace
                AppContext.AppState.GridStates(nuovioggettoidx).Base.TabelType = mode
                AppContext.AppState.GridStates(nuovioggettoidx).file_tabella = tableFile

                'tipo calibrazione accedibile solo per readfromext
                AppContext.AppState.GridStates(nuovioggettoidx).nome_descrittore = descriptorName
                AppContext.AppState.GridStates(nuovioggettoidx).Base.Calibration1BasedIndex = calibrationIndex

                ' The indDev found in SharedData.DevicesDataSet is reused as the row index into
                ' this editor's own device object.
                AppContext.AppState.GridStates(nuovioggettoidx).device_selezionato_devicebasename = AppContext.AppState.CalibEditors(nuovioggettoidx).CalibECTDevicesXMLClassObj.GetDevice_BaseName(indDev)
                AppContext.AppState.GridStates(nuovioggettoidx).device_selezionato_nomeELF = UCase(Trim(CStr(AppContext.AppState.CalibEditors(nuovioggettoidx).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(indDev)("ELFName"))))
                'gestione calibrazione virtuale
                AppContext.AppState.GridStates(nuovioggettoidx).VirtualCalibration = isVirtual

                ' Mode 0 loads from a table file on disk; a missing file returns False with the
                ' slot's identity fields already set.
                If mode = 0 Then
                    'open-navigation su disco
                    If System.IO.File.Exists(tableFile) Then
                        Dim tmpstr As String = descriptorName
                        ' The loaded flags and file name are cleared and the editor is reset
                        ' before the load, so a failed load leaves the slot marked as not loaded.
                        AppContext.AppState.GridStates(nuovioggettoidx).MEMO_indice_oggetto_modificato = 0
                        AppContext.AppState.GridStates(nuovioggettoidx).file_tabella = ""
                        AppContext.AppState.GridStates(nuovioggettoidx).CalibrazioneCaricata = False
                        AppContext.AppState.GridStates(nuovioggettoidx).AlberoDescrittoreCaricato = False

                        AppContext.AppState.ResetEditor(nuovioggettoidx, False)
                        ' The loader gets tableFile directly, since file_tabella was just cleared.
                        If CalibrationIO.TableSession.LoadFromFile(nuovioggettoidx, indDev, tmpstr, False, tableFile) Then
                            AppContext.AppState.CalibEditors(nuovioggettoidx).CalibrationIndex.Text = "-"
                            ' The label shows the device path without its folder or extension; for
                            ' example, C:\Dev\Unit.xml shows Unit.
                            AppContext.AppState.CalibEditors(nuovioggettoidx).DeviceName.Text = System.IO.Path.GetFileNameWithoutExtension(AppContext.AppState.CalibEditors(nuovioggettoidx).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(AppContext.AppState.GridStates(nuovioggettoidx).device_selezionato_indiceDevice))
                            AppContext.AppState.CalibEditors(nuovioggettoidx).DEVICESCELTO.Visible = True
                            AppContext.AppState.CalibEditors(nuovioggettoidx).INFOTABELLACARICATA.Visible = True

                            ' Saving to file stays disabled while the grid is flagged
                            ' NewToBeSaved.
                            AppContext.AppState.CalibEditors(nuovioggettoidx).Savetofilemenu2.Enabled = Not AppContext.AppState.GridStates(nuovioggettoidx).NewToBeSaved
                            AppContext.AppState.CalibEditors(nuovioggettoidx).Closemenu2.Visible = True
                            CalibrationViewService.CalibrationTreeBuilder.BuildTree(nuovioggettoidx, True, True)
                            AppContext.AppState.CalibEditors(nuovioggettoidx).RicercaVariabilePerIndice(variableIndex)
                            AppContext.AppState.CalibEditors(nuovioggettoidx).ValutaCompare()
                            ' Exporting here makes the workspace file and recent list include the
                            ' slot just loaded. During ImportWorkspace this runs for each reopened
                            ' table unless SilentMode was set.
                            ExportWorkspace()
                            CalibrationCleanup2.HookRunner.RunOpenHooks()
                            CalibrationCleanup2.HookRunner.RefreshHooks()
                            ApplyCalibrationToDevice = True
                        End If 'If CalibrationIO.TableSession.LoadFromFile(nuovioggettoidx, indDev, tmpstr, False, tableFile) Then
                    End If 'If System.IO.File.Exists(tableFile) Then
                Else

                    'disabled online
                    If Not AppConfig.AppConfiguration.IsOnline Then
                        'disabilitato il timer online: attivato dopo apertura delle tabelle
                        MainApp.AppShell.MainWindowHolder.frmMDI.TimerONLINE.Enabled = False
                        'nuovo nel caso workspace on line:
                        '1)forzatura ramo connessione in on-line  e lettura STI 
                        '2)inserita forzatura acquisizione STI in ConnettiOnline (con lettura SE DONE SK GUI FORCING NO)
                        'Attenzione:
                        'connettionline dello STI deve impostare la variabili STI_flag_schermata_corrente a "ExecutionForm"
                        AppConfig.AppConfiguration.ConnectOnline(True)
                        'avvio acquisizione nel ConnettionLine dello STI
                        If AppConfig.AppConfiguration.IsOnline Then
                            If Not MainApp.AppShell.MainWindowHolder.frmMDI.TimerONLINE.Interval = 60 Then MainApp.AppShell.MainWindowHolder.frmMDI.TimerONLINE.Interval = 60
                            CalibrationCloser.OnlineSession.Start()
                            CalibrationEvents.AppState.StartAcquisition(1)
                        End If
                        MainApp.AppShell.MainWindowHolder.frmMDI.Line.Enabled = True
                        'attivato il timer online: disabilitato dopo commissioning
                        MainApp.AppShell.MainWindowHolder.frmMDI.TimerONLINE.Enabled = True
                    End If

                    'PASSAGGIO ON LINE

                    If Not AppConfig.AppConfiguration.IsOnline Then Exit Function
                    ' This is reached only when online; if the connection attempt above failed,
                    ' the function has already returned False.
                    Dim TempString As String = descriptorName
                    AppContext.AppState.GridStates(nuovioggettoidx).MEMO_indice_oggetto_modificato = 0
                    AppContext.AppState.GridStates(nuovioggettoidx).file_tabella = ""
                    AppContext.AppState.GridStates(nuovioggettoidx).CalibrazioneCaricata = False
                    AppContext.AppState.GridStates(nuovioggettoidx).AlberoDescrittoreCaricato = False
                    AppContext.AppState.ResetEditor(nuovioggettoidx, False)
                    ' The descriptor index is looked up from slot, category and device; the device
                    ' load then uses calibrationIndex together with it.
                    Dim idx As Integer = Calibration.CalibrationLoader.GetDescriptorIndex(nuovioggettoidx, category, indDev)
                    If CalibrationIO.TableSession.LoadFromDevice(nuovioggettoidx, calibrationIndex, idx, tableFile, True) Then
                        AppContext.AppState.CalibEditors(nuovioggettoidx).Savetofilemenu2.Enabled = Not AppContext.AppState.GridStates(nuovioggettoidx).NewToBeSaved
                        AppContext.AppState.CalibEditors(nuovioggettoidx).Closemenu2.Visible = True
                        CalibrationViewService.CalibrationTreeBuilder.BuildTree(nuovioggettoidx, True, True)
                        AppContext.AppState.CalibEditors(nuovioggettoidx).RicercaVariabilePerIndice(variableIndex)
                        AppContext.AppState.CalibEditors(nuovioggettoidx).ValutaCompare()
                        ExportWorkspace()
                        CalibrationCleanup2.HookRunner.RunOpenHooks()
                        CalibrationCleanup2.HookRunner.RefreshHooks()
                        ApplyCalibrationToDevice = True
                    End If
                End If
            End If
        End If 'If indDev > -1 Then
    End Function


    ''' <summary>
    ''' Clears ExportRequested first, so no later ExportWorkspace call recreates the export file
    ''' until the flag is set again. It then deletes the ~Export_ and ~Import_ files if present. The
    ''' flag is cleared even when the directory is missing.
    ''' </summary>
    Public Sub DeleteTemporaryFiles()
        ExportRequested = False
        Dim temppathIni As String = ""
        temppathIni = EvneZa.GetWorkspaceDirectory("")
        If Not System.IO.Directory.Exists(temppathIni) Then Exit Sub
        Dim workspacename As String = temppathIni & "\~Export_" & WorkspaceToolId
        If System.IO.File.Exists(workspacename) Then System.IO.File.Delete(workspacename)
        workspacename = temppathIni & "\~Import_" & WorkspaceToolId
        If System.IO.File.Exists(workspacename) Then System.IO.File.Delete(workspacename)
    End Sub

    ''' <summary>
    ''' Counts recent-list rows whose Category equals the argument; for example, category 3 builds
    ''' the filter Category = 3. Returns 0 when the file does not exist, and unlike
    ''' HasRecentCalibrations it never creates the user folder.
    ''' </summary>
    Public Function CountRecentCalibrations(ByVal category As Byte) As Integer
        Dim recentWorkspaces As New DataSet
        recentWorkspaces.DataSetName = "CalibrationEditorRecentWorkspaces"
        Dim userDirectory As String = EvneZa.Directory_Base_ECT & "\USER\" & ColourSectionName & ".USR"
        Dim workspaceDirectory As String = EvneZa.GetWorkspaceDirectory(userDirectory)
        Dim recentListPath As String = workspaceDirectory & "\CalibrationEditorRecentWorkspaces"
        If System.IO.File.Exists(recentListPath) Then
            Dim xmlResult As Boolean
            SharedData.MyReadXML_general(DeviceManager, recentWorkspaces, recentListPath, xmlResult, False)
            Dim mydt As Data.DataTable = recentWorkspaces.Tables("CalibrationContents")
            Dim myString As String = "Category = " & category
            Return mydt.Select(myString).Length
        Else
            Return 0
        End If
    End Function
End Module
End Namespace
