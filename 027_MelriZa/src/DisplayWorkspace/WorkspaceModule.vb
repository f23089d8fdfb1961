' Saves and restores the display tool's window arrangement as XML DataSets, in two separate pairs.
' SaveWorkspace and LoadWorkspace handle the fixed-screens area in a DisplayFixedAreaWorkspace
' file kept in a per-device workspace folder. BuildExportWorkspace and ImportWorkspace exchange
' the full paged arrangement through ~Export_Display and ~Import_Display in the shared workspace
' folder. Each writer walks MelriZaCommonModule.FormStates and ItemControllers in parallel by
' index. For each window of the display, strip-chart or calibration kind it stores the name, the
' path relative to the device's USR folder, the window state, the bounds and the docking bar. Each
' reader rebuilds the bars, reopens the windows from rebuilt database paths, restores the base64
' dock layouts, then shows and activates the windows on the active page.
Option Strict Off
Option Explicit On

Imports TalvaLor
Imports System.IO
Imports CalneZa
Imports DorroLio
Imports MelriZa
Imports MelriZaCommon
Imports ClientHelpers
Imports App.DeviceStatus
Imports MainWindow
Imports CalibrationData
Imports DialogService
Imports ApplicationRuntime

Namespace DisplayWorkspace
Module WorkspaceModule
    ''' <summary>
    ''' Set True by LoadWorkspaceCore and ImportWorkspaceCore just before they start reopening
    ''' windows, and set back to False once every content table has been processed. It is already
    ''' False when the dock layouts are restored.
    ''' </summary>
    Public IsLoadingWorkspace As Boolean
    ''' <summary>
    ''' Gates BuildExportWorkspace: while it is False, no export file is written and an empty path
    ''' is returned. DeleteWorkspaceFiles sets it to False. Nothing in this module sets it to True.
    ''' </summary>
    Public IsExportPending As Boolean
    ''' <summary>
    ''' Suffix of the exchange file names, giving "~Import_Display" and "~Export_Display".
    ''' BuildExportWorkspace and DeleteWorkspaceFiles build the same names inline rather than
    ''' calling the path getters, so all of these places must agree.
    ''' </summary>
    Private ToolName As String = "Display"
    ''' <summary>
    ''' Returns the import file path inside the shared workspace folder (GetWorkspaceDirectory
    ''' called with an empty argument). When that folder is missing it returns "", and callers then
    ''' find no file because File.Exists("") is False. For example, a folder "C:\WS" gives
    ''' "C:\WS\~Import_Display".
    ''' </summary>
    Public Function GetImportFilePath() As String
        Dim sWorkspaceDirectory As String
        sWorkspaceDirectory = CalneZa.EvneZa.GetWorkspaceDirectory("")
        If Not Directory.Exists(sWorkspaceDirectory) Then
            GetImportFilePath = "" : Exit Function
        End If
        GetImportFilePath = sWorkspaceDirectory & "\~Import_" & ToolName

    End Function
    ''' <summary>
    ''' Same rule as GetImportFilePath, for the export name. ApplyPendingWorkspace reads this path,
    ''' and BuildExportWorkspace writes to the same path, which it builds itself.
    ''' </summary>
    Public Function GetExportFilePath() As String
        Dim sWorkspaceDirectory As String
        sWorkspaceDirectory = CalneZa.EvneZa.GetWorkspaceDirectory("")
        If Not Directory.Exists(sWorkspaceDirectory) Then
            GetExportFilePath = "" : Exit Function
        End If
        GetExportFilePath = sWorkspaceDirectory & "\~Export_" & ToolName
    End Function
    ''' <summary>
    ''' AutoScroll works as a one-shot request: it is cleared before any work, so repeated calls do
    ''' nothing until something sets it again. The export file's whole text is handed to
    ''' SetFreezeRayWorkspace. A missing file only skips that hand-off.
    ''' </summary>
    Public Sub ApplyPendingWorkspace()
        If MelriZaCommonModule.AutoScroll Then
            MelriZaCommonModule.AutoScroll = False
            Dim sNomeFile As String = GetExportFilePath()
            If File.Exists(sNomeFile) Then
                Dim sTempString As String
                sTempString = System.IO.File.ReadAllText(sNomeFile)
                CalneZa.BriraLix.SetFreezeRayWorkspace(sTempString)
            End If
            ' The tick stamp is taken whenever the request flag was set, whether or not an export
            ' file was found. Environment.TickCount counts milliseconds since system start and
            ' wraps around after about 24.9 days.
            AppContext.AppContext.LastActionTicks = Environment.TickCount
        End If
    End Sub
    ''' <summary>
    ''' Regenerates the export file first, so the copy reflects the current windows rather than an
    ''' earlier export. When exporting is not pending or the workspace folder is missing,
    ''' BuildExportWorkspace returns "", File.Exists("") is False, and the destination is left
    ''' untouched. An existing destination file is overwritten.
    ''' </summary>
    Public Sub CopyExportFileTo(ByVal sNomeFile As String)
        Dim sNomeFileSorgente As String = BuildExportWorkspace()
        If File.Exists(sNomeFileSorgente) Then
            File.Copy(sNomeFileSorgente, sNomeFile, True)
        End If

    End Sub
    ''' <summary>
    ''' Writes only the fixed-screens area: one FixedPage row plus one row for each loaded window
    ''' that is currently Shown. Unlike the export, rows carry no page index, and windows that are
    ''' not Shown are left out entirely. The method does nothing when the program is not running
    ''' from its executable.
    ''' </summary>
    Public Sub SaveWorkspace()
        Dim bGestito As Boolean

        If Not AppContext.AppContext.RunningFromExe Then
            Exit Sub
        End If

        ' GetUserWorkspaceFile fills this ByRef with the per-device workspace folder. The layout
        ' is saved to a scratch file "@S0" in that folder below. An empty return means the folder
        ' could not be created, and nothing is saved.
        Dim sNomeFileTemp As String = ""
        Dim sNomeFile As String = GetUserWorkspaceFile(sNomeFileTemp)
        If sNomeFile = "" Then
            Exit Sub
        End If
        ' Prefix that is cut off each window's Databasepath to get the relative path stored in the
        ' file. LoadWorkspaceCore rebuilds full paths with the same expression, so both sides must
        ' build it identically. For example, device "Dev1" gives "<data dir>\USER\Dev1.USR".
        Dim sFileUSR As String = CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\USER\" & ClientUtilityModule.LastDeviceName & ".USR"
        If (Right$(sFileUSR, 1) = "\") Then
            sFileUSR = Left$(sFileUSR, Len(sFileUSR) - 1)
        End If
        Dim xUserControlTabContainer As UserControlTabContainer = MelriZaCommonModule.FixedScreensContainer
        Dim ds As New DataSet
        ' BuildExportWorkspace uses the same DataSet name for the export file.
        ds.DataSetName = "Display_WorkSpace"
        '--------------------------------------------------------------------------------------------------------------------
        ds.Tables.Add("FixedPage")
        With ds.Tables("FixedPage")
            ' Layout holds the base64 text of the saved dock layout file. BarCount is a String
            ' column, and the loader turns it back into an Integer by implicit conversion.
            .Columns.Add("Layout", GetType(String))
            .Columns.Add("BarCount", GetType(String))
            .Columns.Add("Open", GetType(Boolean))
            .Columns.Add("Height", GetType(Integer))
        End With

        '--------------------------------------------------------------------------------------------------------------------
        ds.Tables.Add("DisplayContents")
        With ds.Tables("DisplayContents")
            ' Right and Bottom are stored as absolute edges, not sizes. Every loader turns them
            ' back into width and height by subtracting Left and Top.
            .Columns.Add("BarIndex", GetType(Integer))
            .Columns.Add("DisplayRelativePath", GetType(String))
            .Columns.Add("DisplayName", GetType(String))
            .Columns.Add("WindowState", GetType(Integer))
            .Columns.Add("Left", GetType(Integer))
            .Columns.Add("Top", GetType(Integer))
            .Columns.Add("Right", GetType(Integer))
            .Columns.Add("Bottom", GetType(Integer))
        End With
        '--------------------------------------------------------------------------------------------------------------------

        ds.Tables.Add("DisplayCalibrationContents")
        With ds.Tables("DisplayCalibrationContents")
            .Columns.Add("BarIndex", GetType(Integer))
            .Columns.Add("DisplayCalibrationRelativePath", GetType(String))
            .Columns.Add("DisplayCalibrationName", GetType(String))
            .Columns.Add("WindowState", GetType(Integer))
            .Columns.Add("Left", GetType(Integer))
            .Columns.Add("Top", GetType(Integer))
            .Columns.Add("Right", GetType(Integer))
            .Columns.Add("Bottom", GetType(Integer))
        End With

        ' Rows.Clear on this freshly made table has nothing to remove. The single row is added and
        ' then fetched back as the last row, so the columns can be filled one by one.
        With ds.Tables("FixedPage")
            Dim dr As DataRow
            .Rows.Clear()
            .Rows.Add()
            dr = .Rows(.Rows.Count - 1)
            Try
                ' RenameBars runs before the bar count, the per-window bar indexes and the layout
                ' are read. All three therefore describe the bars after renaming.
                xUserControlTabContainer.RenameBars()
                dr("BarCount") = xUserControlTabContainer.GetUsedBarCount()
                ' The splitter's expanded state is remembered, then the area is forced open and
                ' refreshed so the layout is saved with the bars laid out. Open stores the state
                ' from before forcing, which lets the loader put it back. This method leaves the
                ' splitter expanded afterwards.
                Dim bTempOpen As Boolean = AppContext.AppContext.MainForm.FixedScreensExpandableSplitter.Expanded
                AppContext.AppContext.MainForm.FixedScreensExpandableSplitter.Expanded = True
                AppContext.AppContext.MainForm.FixedScreensExpandableSplitter.Refresh()
                ' CustomSaveLayout writes to a file, so the layout goes through the scratch file
                ' "@S0". Its bytes are read back, the file is removed, and the bytes are
                ' base64-encoded so the binary content fits in a string column.
                xUserControlTabContainer.CustomSaveLayout(sNomeFileTemp & "\@S" & 0)
                Dim bFileBytes() As Byte = File.ReadAllBytes(sNomeFileTemp & "\@S" & 0)
                FileModule.SafeKill(sNomeFileTemp & "\@S" & 0)
                Dim sSerializedFile As String = System.Convert.ToBase64String(bFileBytes)
                dr("Layout") = sSerializedFile
                dr("Open") = bTempOpen
                dr("Height") = AppContext.AppContext.MainForm.FixedScreensExpandableSplitter.SplitPosition
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try

        End With

        'Contenuto finestre grafiche
        With ds.Tables("DisplayContents")
            .Rows.Clear()
        End With

        'Contenuto finestre di calibrazione
        With ds.Tables("DisplayCalibrationContents")
            .Rows.Clear()
        End With

        'Contenuto finestre grafiche / carattere
        For intCounter As Integer = 0 To UBound(MelriZaCommonModule.FormStates, 1)
            If MelriZaCommonModule.FormStates(intCounter).Loaded Then
                If MelriZaCommonModule.ItemControllers(intCounter).Shown Then
                    ' Only the display, strip-chart and calibration modes produce rows. A loaded
                    ' window in any other mode is not saved.
                    Select Case MelriZaCommonModule.FormStates(intCounter).Sottomodalita_comunicazione
                        Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, _
                            DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART
                            Try
                                With ds.Tables("DisplayContents")
                                    Dim dr As DataRow
                                    .Rows.Add()
                                    dr = .Rows(.Rows.Count - 1)
                                    ' The column is named "BarIndex". A DataRow lookup by name
                                    ' ignores case when only one column matches, so "barIndex"
                                    ' fills that column.
                                    dr("barIndex") = xUserControlTabContainer.GetBarIndexFromWindowIndex(intCounter)
                                    Dim sTempPath As String = MelriZaCommonModule.ItemControllers(intCounter).GetFormPath()
                                    Dim sTempName As String = ""
                                    Dim pathSplit() As String
                                    ' The window name is the last backslash-separated part of the
                                    ' form path. For example, "Root\Sub\Pump" gives "Pump". A path
                                    ' with no backslash is used whole. An empty path splits into
                                    ' one empty element and gives an empty name.
                                    pathSplit = Split(sTempPath, "\")
                                    If pathSplit.Length > 1 Then
                                        sTempName = pathSplit(pathSplit.Length - 1)
                                    Else
                                        sTempName = sTempPath
                                    End If
                                    Dim sTempFileName As String = sTempName & ".WIN"
                                    ' Length of the folder between the USR prefix and
                                    ' "\<name>.WIN". This assumes Databasepath starts with
                                    ' sFileUSR and ends with that suffix. Example: prefix
                                    ' "D:\Data\USER\Dev1.USR" (21 chars) and path
                                    ' "D:\Data\USER\Dev1.USR\Sub\Pump.WIN" (34 chars) give 34 - 9
                                    ' - 21 = 4, so Mid$ from position 22 yields "\Sub".
                                    Dim RelativePath As Integer = Len(MelriZaCommonModule.FormStates(intCounter).Databasepath) - Len("\" & sTempFileName) - Len(sFileUSR)
                                    ' Zero means the window folder sits directly in the USR
                                    ' folder. Zero or less stores an empty relative path, and the
                                    ' loader then rebuilds the path straight under the USR prefix.
                                    If RelativePath > 0 Then
                                        dr("DisplayRelativePath") = Mid$(MelriZaCommonModule.FormStates(intCounter).Databasepath, Len(sFileUSR) + 1, RelativePath)
                                    Else
                                        dr("DisplayRelativePath") = ""
                                    End If
                                    dr("DisplayName") = sTempName
                                    ' The window state is stored as a number. Loaders convert it
                                    ' back with NumeroInWindowState after CShort.
                                    dr("WindowState") = ProcessAndWindowModule.WindowStateInNumero(MelriZaCommonModule.ItemControllers(intCounter).GetWindowState())
                                    dr("Left") = MelriZaCommonModule.ItemControllers(intCounter).GetChildLeft()
                                    dr("Top") = MelriZaCommonModule.ItemControllers(intCounter).GetChildTop()
                                    dr("Right") = MelriZaCommonModule.ItemControllers(intCounter).GetChildRight()
                                    dr("Bottom") = MelriZaCommonModule.ItemControllers(intCounter).GetChildBottom()
                                End With
                            Catch ex As Exception
                                ' The row was already added before the failing step, so a partly
                                ' filled row stays in the table. Only the text "catch" is logged.
                                CommonModuleAC.SuperDebugPrint("catch")
                            End Try
                        Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                            Try
                                With ds.Tables("DisplayCalibrationContents")
                                    Dim dr As DataRow
                                    .Rows.Add()
                                    dr = .Rows(.Rows.Count - 1)
                                    dr("barIndex") = xUserControlTabContainer.GetBarIndexFromWindowIndex(intCounter)
                                    Dim sTempPath As String = MelriZaCommonModule.ItemControllers(intCounter).GetFormPath()
                                    Dim sTempName As String = ""
                                    Dim pathSplit() As String
                                    pathSplit = Split(sTempPath, "\")
                                    If pathSplit.Length > 1 Then
                                        sTempName = pathSplit(pathSplit.Length - 1)
                                    Else
                                        sTempName = sTempPath
                                    End If
                                    ' Only the suffix length enters the arithmetic below. ".CDB"
                                    ' and the ".CWD" folder extension the loader uses are both
                                    ' four characters, so the relative part comes out the same.
                                    ' Example: "...\Dev1.USR\Cal\Gain.CWD" gives "\Cal".
                                    Dim sTempFileName As String = sTempName & ".CDB"
                                    Dim RelativePath As Integer = Len(MelriZaCommonModule.FormStates(intCounter).Databasepath) - Len("\" & sTempFileName) - Len(sFileUSR)
                                    If RelativePath > 0 Then
                                        dr("DisplayCalibrationRelativePath") = Mid$(MelriZaCommonModule.FormStates(intCounter).Databasepath, Len(sFileUSR) + 1, RelativePath)
                                    Else
                                        dr("DisplayCalibrationRelativePath") = ""
                                    End If
                                    dr("DisplayCalibrationName") = sTempName
                                    dr("WindowState") = ProcessAndWindowModule.WindowStateInNumero(MelriZaCommonModule.ItemControllers(intCounter).GetWindowState())
                                    dr("Left") = MelriZaCommonModule.ItemControllers(intCounter).GetChildLeft()
                                    dr("Top") = MelriZaCommonModule.ItemControllers(intCounter).GetChildTop()
                                    dr("Right") = MelriZaCommonModule.ItemControllers(intCounter).GetChildRight()
                                    dr("Bottom") = MelriZaCommonModule.ItemControllers(intCounter).GetChildBottom()
                                End With
                            Catch ex As Exception
                                CommonModuleAC.SuperDebugPrint("catch")
                            End Try
                    End Select

                End If
            End If
        Next intCounter

        ' The DataSet is written with its schema to the per-device DisplayFixedAreaWorkspace file
        ' and then disposed. The outcome of the write is not examined here.
        AppContext.AppContext.DeviceCatalog.MyWriteXML_general(AppContext.AppContext.RemoteDeviceManager, ds, sNomeFile, XmlWriteMode.WriteSchema, bGestito, 1252)
        ds.Dispose()
    End Sub
    ''' <summary>
    ''' Returns the path written, or "" when exporting is not pending or the shared workspace folder
    ''' is missing. Unlike SaveWorkspace, it does not check RunningFromExe. It covers every page
    ''' tab, includes loaded windows whether or not they are Shown, and keeps windows on the hidden
    ''' tab in a separate table.
    ''' </summary>
    Public Function BuildExportWorkspace() As String
        Dim bGestito As Boolean
        If Not IsExportPending Then
            BuildExportWorkspace = ""
            Exit Function
        End If
        Dim sWorkspaceDirectory As String = CalneZa.EvneZa.GetWorkspaceDirectory("")
        If Not Directory.Exists(sWorkspaceDirectory) Then
            BuildExportWorkspace = ""
            Exit Function
        End If
        ' Built exactly as in SaveWorkspace and in ImportWorkspaceCore, so relative paths written
        ' here resolve back to the same folders on import.
        Dim sFileUSR As String = CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\USER\" & ClientUtilityModule.LastDeviceName & ".USR"
        If (Right$(sFileUSR, 1) = "\") Then
            sFileUSR = Left$(sFileUSR, Len(sFileUSR) - 1)
        End If
        ' The same path GetExportFilePath returns, built inline. The directory check above has
        ' already passed.
        Dim sNomeFile As String = sWorkspaceDirectory & "\~Export_" & ToolName
        Dim ds As New DataSet
        ds.DataSetName = "Display_WorkSpace"
        ds.Tables.Add("Tools")
        ' Tools holds the main window's state and bounds in one row. The importer looks for the
        ' row whose ID is "Display".
        With ds.Tables("Tools")
            .Columns.Add("ID", GetType(String))
            .Columns.Add("OnLine", GetType(Boolean))
            .Columns.Add("WindowState", GetType(Integer))
            .Columns.Add("Left", GetType(Integer))
            .Columns.Add("Top", GetType(Integer))
            .Columns.Add("Right", GetType(Integer))
            .Columns.Add("Bottom", GetType(Integer))
        End With
        '--------------------------------------------------------------------------------------------------------------------
        ds.Tables.Add("DisplayPages")
        ' DisplayPages has one row per tab other than the hidden one, in tab order. That order is
        ' what PageIndex values refer to. Layout and BarCount are filled only in docked mode.
        With ds.Tables("DisplayPages")
            .Columns.Add("PageName", GetType(String))
            .Columns.Add("Current", GetType(Boolean))
            .Columns.Add("Layout", GetType(String))
            .Columns.Add("BarCount", GetType(String))
        End With
        '--------------------------------------------------------------------------------------------------------------------
        ds.Tables.Add("DisplayContents")
        With ds.Tables("DisplayContents")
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
        '--------------------------------------------------------------------------------------------------------------------
        ds.Tables.Add("DisplayFloatingContents")
        ' Windows whose PageKey is the hidden tab go here. They carry no PageIndex or BarIndex,
        ' because the importer puts them all on the hidden tab with no bar.
        With ds.Tables("DisplayFloatingContents")
            .Columns.Add("DisplayRelativePath", GetType(String))
            .Columns.Add("DisplayName", GetType(String))
            .Columns.Add("WindowState", GetType(Integer))
            .Columns.Add("Left", GetType(Integer))
            .Columns.Add("Top", GetType(Integer))
            .Columns.Add("Right", GetType(Integer))
            .Columns.Add("Bottom", GetType(Integer))
        End With
        '--------------------------------------------------------------------------------------------------------------------
        ds.Tables.Add("DisplayCalibrationContents")
        With ds.Tables("DisplayCalibrationContents")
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
        'L'ordinamento delle tabelle è contestuale all'operazione di importazione
        'Il Tools è il primo elemento da caricare
        With ds.Tables("Tools")
            Dim dr As DataRow
            .Rows.Clear()
            .Rows.Add()
            dr = .Rows(.Rows.Count - 1)
            dr("ID") = "Display"
            ' OnLine records whether the grid is visible. ImportWorkspaceCore in this module does
            ' not read it back.
            dr("OnLine") = MelriZaCommonModule.IsGridVisible
            dr("WindowState") = ProcessAndWindowModule.WindowStateInNumero(AppContext.AppContext.MainForm.WindowState)
            ' Right and Bottom are the form's outer edges, so the importer recovers the size by
            ' subtraction. For example, Left 100 and Right 900 restore a Width of 800.
            dr("Left") = AppContext.AppContext.MainForm.Left
            dr("Right") = AppContext.AppContext.MainForm.Right
            dr("Top") = AppContext.AppContext.MainForm.Top
            dr("Bottom") = AppContext.AppContext.MainForm.Bottom
        End With

        'Pagine ---------------------------------------------
        With ds.Tables("DisplayPages")
            Dim dr As DataRow
            .Rows.Clear()

            Dim xSuperTabItem As DevComponents.DotNetBar.SuperTabItem
            For i As Integer = 0 To AppContext.AppContext.MainForm.PagesTabStrip.Tabs.Count - 1
                ' The hidden tab is skipped, so the row order here matches the numbering
                ' ExportedPageIndex gives to content rows.
                If AppContext.AppContext.MainForm.PagesTabStrip.Tabs(i).Name <> MainWindowModule.GetHiddenTabName() Then
                    xSuperTabItem = AppContext.AppContext.MainForm.PagesTabStrip.Tabs(i)
                    .Rows.Add()
                    dr = .Rows(.Rows.Count - 1)

                    dr("PageName") = xSuperTabItem.Name
                    ' Marks the page that is active at export time. The importer selects the tab
                    ' built from this row.
                    dr("Current") = (ActiveWindowProvider.GetActivePageKey() = xSuperTabItem.Name)

                    ' Bars and layouts exist only in docked mode (DockedTabsMode = 1). Otherwise
                    ' BarCount and Layout stay empty for this page.
                    If MelriZaCommonModule.DockedTabsMode = 1 Then
                        'Se non giro in docked tabs non ho barre e non bisogna esaminare il layout
                        Try
                            Dim xUserControlTabContainer As UserControlTabContainer
                            xUserControlTabContainer = CalibrationTools.FindPageByKey(xSuperTabItem.Name)
                            xUserControlTabContainer.RenameBars()
                            dr("BarCount") = xUserControlTabContainer.GetUsedBarCount()
                            ' The scratch file name carries the tab index, so each page gets its
                            ' own "@S<i>" in the shared workspace folder. As in SaveWorkspace, the
                            ' bytes are read back, the file is removed and the bytes are
                            ' base64-encoded. A failure leaves Layout, and possibly BarCount,
                            ' empty for this page and is only logged.
                            xUserControlTabContainer.CustomSaveLayout(sWorkspaceDirectory & "\@S" & i)
                            Dim bFileBytes() As Byte = File.ReadAllBytes(sWorkspaceDirectory & "\@S" & i)
                            FileModule.SafeKill(sWorkspaceDirectory & "\@S" & i)
                            Dim sSerializedFile As String = System.Convert.ToBase64String(bFileBytes)
                            dr("Layout") = sSerializedFile
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                    End If

                End If

            Next i
        End With

        '--------------------------------------------------------------------------------------------------------------------

        'Contenuto finestre grafiche / carattere
        With ds.Tables("DisplayContents")
            .Rows.Clear()
        End With
        With ds.Tables("DisplayFloatingContents")
            .Rows.Clear()
        End With
        With ds.Tables("DisplayCalibrationContents")
            .Rows.Clear()
        End With
        ' Every loaded window is exported, whether or not it is Shown. This differs from
        ' SaveWorkspace.
        For intCounter As Integer = 0 To UBound(MelriZaCommonModule.FormStates, 1)
            If MelriZaCommonModule.FormStates(intCounter).Loaded Then
                Select Case MelriZaCommonModule.FormStates(intCounter).Sottomodalita_comunicazione
                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, _
                        DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART
                        ' A window on a real page goes to DisplayContents with its page position.
                        ' A window on the hidden tab goes to DisplayFloatingContents.
                        If MelriZaCommonModule.ItemControllers(intCounter).PageKey <> MainWindowModule.GetHiddenTabName() Then
                            '----------------------------------------------------------------------------------------------------------------------------------
                            Try
                                With ds.Tables("DisplayContents")
                                    Dim dr As DataRow
                                    .Rows.Add()
                                    dr = .Rows(.Rows.Count - 1)
                                    ' PageIndex is the position among the exported pages, which
                                    ' the import uses as an index into the MainTabStrip.Tabs it
                                    ' rebuilds from them.
                                    dr("PageIndex") = ExportedPageIndex(MelriZaCommonModule.ItemControllers(intCounter).PageKey)
                                    ' Outside docked mode BarIndex stays empty. The importer reads
                                    ' BarIndex only in docked mode, so the empty value is never
                                    ' used.
                                    If MelriZaCommonModule.DockedTabsMode = 1 Then
                                        Dim xUserControlTabContainer As UserControlTabContainer
                                        xUserControlTabContainer = CalibrationTools.FindPageByKey(MelriZaCommonModule.ItemControllers(intCounter).PageKey)
                                        dr("barIndex") = xUserControlTabContainer.GetBarIndexFromWindowIndex(intCounter)
                                    End If
                                    Dim sTempPath As String = MelriZaCommonModule.ItemControllers(intCounter).GetFormPath()
                                    Dim sTempName As String = ""
                                    Dim pathSplit() As String
                                    pathSplit = Split(sTempPath, "\")
                                    If pathSplit.Length > 1 Then
                                        sTempName = pathSplit(pathSplit.Length - 1)
                                    Else
                                        sTempName = sTempPath
                                    End If
                                    Dim sTempFileName As String = sTempName & ".WIN"
                                    Dim RelativePath As Integer = Len(MelriZaCommonModule.FormStates(intCounter).Databasepath) - Len("\" & sTempFileName) - Len(sFileUSR)
                                    If RelativePath > 0 Then
                                        dr("DisplayRelativePath") = Mid$(MelriZaCommonModule.FormStates(intCounter).Databasepath, Len(sFileUSR) + 1, RelativePath)
                                    Else
                                        dr("DisplayRelativePath") = ""
                                    End If
                                    dr("DisplayName") = sTempName
                                    dr("WindowState") = ProcessAndWindowModule.WindowStateInNumero(MelriZaCommonModule.ItemControllers(intCounter).GetWindowState())
                                    dr("Left") = MelriZaCommonModule.ItemControllers(intCounter).GetChildLeft()
                                    dr("Top") = MelriZaCommonModule.ItemControllers(intCounter).GetChildTop()
                                    dr("Right") = MelriZaCommonModule.ItemControllers(intCounter).GetChildRight()
                                    dr("Bottom") = MelriZaCommonModule.ItemControllers(intCounter).GetChildBottom()
                                End With
                            Catch ex As Exception
                                CommonModuleAC.SuperDebugPrint("catch")
                            End Try
                        Else
                            '----------------------------------------------------------------------------------------------------------------------------------
                            Try
                                With ds.Tables("DisplayFloatingContents")
                                    Dim dr As DataRow
                                    .Rows.Add()
                                    dr = .Rows(.Rows.Count - 1)
                                    Dim sTempPath As String = MelriZaCommonModule.ItemControllers(intCounter).GetFormPath()
                                    Dim sTempName As String = ""
                                    Dim pathSplit() As String
                                    pathSplit = Split(sTempPath, "\")
                                    If pathSplit.Length > 1 Then
                                        sTempName = pathSplit(pathSplit.Length - 1)
                                    Else
                                        sTempName = sTempPath
                                    End If
                                    Dim sTempFileName As String = sTempName & ".WIN"
                                    Dim RelativePath As Integer = Len(MelriZaCommonModule.FormStates(intCounter).Databasepath) - Len("\" & sTempFileName) - Len(sFileUSR)
                                    If RelativePath > 0 Then
                                        dr("DisplayRelativePath") = Mid$(MelriZaCommonModule.FormStates(intCounter).Databasepath, Len(sFileUSR) + 1, RelativePath)
                                    Else
                                        dr("DisplayRelativePath") = ""
                                    End If
                                    dr("DisplayName") = sTempName
                                    dr("WindowState") = ProcessAndWindowModule.WindowStateInNumero(MelriZaCommonModule.ItemControllers(intCounter).GetWindowState())
                                    dr("Left") = MelriZaCommonModule.ItemControllers(intCounter).GetChildLeft()
                                    dr("Top") = MelriZaCommonModule.ItemControllers(intCounter).GetChildTop()
                                    dr("Right") = MelriZaCommonModule.ItemControllers(intCounter).GetChildRight()
                                    dr("Bottom") = MelriZaCommonModule.ItemControllers(intCounter).GetChildBottom()
                                End With
                            Catch ex As Exception
                                CommonModuleAC.SuperDebugPrint("catch")
                            End Try
                        End If
                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        Try
                            ' Calibration windows all go to one table with a PageIndex. One on the
                            ' hidden tab gets the index just past the real pages, which is how the
                            ' importer later recognises the hidden tab.
                            With ds.Tables("DisplayCalibrationContents")
                                Dim dr As DataRow
                                .Rows.Add()
                                dr = .Rows(.Rows.Count - 1)
                                dr("PageIndex") = ExportedPageIndex(MelriZaCommonModule.ItemControllers(intCounter).PageKey)
                                If MelriZaCommonModule.DockedTabsMode = 1 Then
                                    Dim xUserControlTabContainer As UserControlTabContainer
                                    xUserControlTabContainer = CalibrationTools.FindPageByKey(MelriZaCommonModule.ItemControllers(intCounter).PageKey)
                                    dr("barIndex") = xUserControlTabContainer.GetBarIndexFromWindowIndex(intCounter)
                                End If
                                Dim sTempPath As String = MelriZaCommonModule.ItemControllers(intCounter).GetFormPath()
                                Dim sTempName As String = ""
                                Dim pathSplit() As String
                                pathSplit = Split(sTempPath, "\")
                                If pathSplit.Length > 1 Then
                                    sTempName = pathSplit(pathSplit.Length - 1)
                                Else
                                    sTempName = sTempPath
                                End If
                                Dim sTempFileName As String = sTempName & ".CDB"
                                Dim RelativePath As Integer = Len(MelriZaCommonModule.FormStates(intCounter).Databasepath) - Len("\" & sTempFileName) - Len(sFileUSR)
                                If RelativePath > 0 Then
                                    dr("DisplayCalibrationRelativePath") = Mid$(MelriZaCommonModule.FormStates(intCounter).Databasepath, Len(sFileUSR) + 1, RelativePath)
                                Else
                                    dr("DisplayCalibrationRelativePath") = ""
                                End If
                                dr("DisplayCalibrationName") = sTempName
                                dr("WindowState") = ProcessAndWindowModule.WindowStateInNumero(MelriZaCommonModule.ItemControllers(intCounter).GetWindowState())
                                dr("Left") = MelriZaCommonModule.ItemControllers(intCounter).GetChildLeft()
                                dr("Top") = MelriZaCommonModule.ItemControllers(intCounter).GetChildTop()
                                dr("Right") = MelriZaCommonModule.ItemControllers(intCounter).GetChildRight()
                                dr("Bottom") = MelriZaCommonModule.ItemControllers(intCounter).GetChildBottom()
                            End With
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint("catch")
                        End Try
                End Select
            End If
        Next intCounter

        AppContext.AppContext.DeviceCatalog.MyWriteXML_general(AppContext.AppContext.RemoteDeviceManager, ds, sNomeFile, XmlWriteMode.WriteSchema, bGestito, 1252)
        ds.Dispose()
        ' The path is returned once the write call has been made. Callers such as CopyExportFileTo
        ' still check that the file exists before using it.
        BuildExportWorkspace = sNomeFile
    End Function
    ''' <summary>
    ''' The index of a page's tab in the strip that the import rebuilds: the DisplayPages rows in
    ''' order (every tab but the hidden one), then the hidden tab after them. A page with no tab
    ''' gives 0.
    ''' </summary>
    Private Function ExportedPageIndex(ByVal pageKey As String) As Integer
        ' Worked example with tabs [P1, hidden, P2]: "P1" gives 0 and "P2" gives 1. The hidden
        ' tab's own name gives 2, the count of real tabs. An unknown "X" gives 0. Trim applies
        ' only to the page-name match, not to the hidden-name check at the end.
        Dim PageIndex As Integer = 0
        For Each xTab As DevComponents.DotNetBar.BaseItem In AppContext.AppContext.MainForm.PagesTabStrip.Tabs
            If xTab.Name <> MainWindowModule.GetHiddenTabName() Then
                If Trim(xTab.Name) = Trim(pageKey) Then Return PageIndex
                PageIndex += 1
            End If
        Next
        Return If(pageKey = MainWindowModule.GetHiddenTabName(), PageIndex, 0)
    End Function
    ''' <summary>
    ''' Clears MainWindowModule.IsUpdating and AppContext.IsHandled for the duration of the load,
    ''' then puts back the values they had before. The restore happens only when LoadWorkspaceCore
    ''' returns normally.
    ''' </summary>
    Public Sub LoadWorkspace()
        Dim OnCreazioneAutomatica As Boolean
        OnCreazioneAutomatica = MainWindowModule.IsUpdating
        MainWindowModule.IsUpdating = False
        Dim bGestito As Boolean
        bGestito = AppContext.AppContext.IsHandled
        AppContext.AppContext.IsHandled = False
        LoadWorkspaceCore()
        AppContext.AppContext.IsHandled = bGestito
        MainWindowModule.IsUpdating = OnCreazioneAutomatica
    End Sub
    ''' <summary>
    ''' Restores the fixed-screens area from the per-device file written by SaveWorkspace. Windows
    ''' are reopened into the fixed container with an empty page key. IsImport is True and is passed
    ''' as the second argument of every open call here.
    ''' </summary>
    Private Sub LoadWorkspaceCore()
        Dim IsImport As Boolean = True
        If Not AppContext.AppContext.RunningFromExe Then
            Exit Sub
        End If

        Dim SuccessfulRead As Boolean
        Dim dataCRCIsWrong As Boolean
        Dim sNomeFileTemp As String = ""
        ' An empty path from GetUserWorkspaceFile fails File.Exists, so nothing is loaded when the
        ' workspace folder could not be created.
        Dim sNomeFile As String = GetUserWorkspaceFile(sNomeFileTemp)
        If Not File.Exists(sNomeFile) Then
            Exit Sub
        End If

        ' The default frmMDI form instance is used for the splitter below.
        Dim xFrmMDI As frmMDI = frmMDI
        Dim xUserControlTabContainer As UserControlTabContainer = MelriZaCommonModule.FixedScreensContainer
        'apro il workspace
        '-------------------------

        Dim ds As New DataSet

        ' When the read fails, every table step is skipped, but the show-and-activate pass after
        ' the If still runs over the windows already open.
        If AppContext.AppContext.DeviceCatalog.MyReadXML_general(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ds, sNomeFile, SuccessfulRead, dataCRCIsWrong) Then
            Try
                'XML OK
                'Procedo con le letture
                IsLoadingWorkspace = True

                'Carico Multipage fixed contents
                If ds.Tables.Contains("FixedPage") Then
                    ' Only a table with exactly one FixedPage row is used. Any other count leaves
                    ' the current bars in place and also skips the layout restore further down.
                    If ds.Tables("FixedPage").Rows.Count = 1 Then
                        With ds.Tables("FixedPage")
                            Dim dr As DataRow = .Rows(0)
                            If .Columns.Contains("BarCount") Then
                                Dim BarCount As Integer
                                Try
                                    ' BarCount is a String converted implicitly, which Option
                                    ' Strict Off allows. A non-numeric or empty value throws
                                    ' before EliminoTutteLeDockBar runs, so the existing bars are
                                    ' kept and the error is only logged.
                                    BarCount = dr("BarCount")
                                    xUserControlTabContainer.EliminoTutteLeDockBar()
                                    xUserControlTabContainer.CreateNBars(BarCount)
                                Catch ex As Exception
                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try

                            End If
                        End With
                    End If
                End If
                MainWindowModule.DisableControl_OnLoadDisplayWorkspace()

                Dim sFileUSR As String = CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\USER\" & ClientUtilityModule.LastDeviceName & ".USR"
                If (Right$(sFileUSR, 1) = "\") Then
                    sFileUSR = Left$(sFileUSR, Len(sFileUSR) - 1)
                End If

                'Carico Multipage contents
                If ds.Tables.Contains("DisplayContents") Then
                    If ds.Tables("DisplayContents").Rows.Count > 0 Then
                        With ds.Tables("DisplayContents")
                            For Each dr As DataRow In .Rows
                                Dim BarIndex As String = ""
                                'Testo l'esistenza del campo barind
                                If .Columns.Contains("BarIndex") Then
                                    Try
                                        ' Bar names are "Bar" plus the stored index plus one, so 0
                                        ' gives "Bar1" and 2 gives "Bar3". A DBNull value makes
                                        ' CInt throw and falls back to the first document bar, as
                                        ' does a missing column.
                                        BarIndex = "Bar" & (CInt(dr("BarIndex")) + 1).ToString
                                    Catch ex As Exception
                                        BarIndex = xUserControlTabContainer.GetFirstDocumentBar().Name
                                    End Try
                                Else
                                    BarIndex = xUserControlTabContainer.GetFirstDocumentBar().Name
                                End If

                                ' A DBNull name throws here. That leaves the whole Try through the
                                ' outer Catch, so the later rows, the calibration windows and the
                                ' layout restore are all skipped.
                                Dim sTempName As String = dr("DisplayName")
                                Dim RelativePath As String = ""
                                If .Columns.Contains("DisplayRelativePath") Then
                                    RelativePath = dr("DisplayRelativePath")
                                End If
                                ' Rebuilds the path the saver shortened. For example, prefix
                                ' "...\Dev1.USR", relative path "\Sub" and name "Pump" give
                                ' "...\Dev1.USR\Sub\Pump.WIN\Pump.WDB". The stored relative path
                                ' must be empty or begin with a backslash, which the saver's Mid$
                                ' provides.
                                Dim sTempDisplayPath As String = sFileUSR & RelativePath & "\" & sTempName & ".WIN\" & sTempName & ".WDB"
                                ' The path returned by GetLastVersionDb replaces the rebuilt one.
                                ' That returned path is the one checked for existence, opened, or
                                ' shown in the error message.
                                sTempDisplayPath = CalneZa.EvneZa.GetLastVersionDb(sTempDisplayPath)
                                If File.Exists(sTempDisplayPath) Then

                                    Dim sDisplayContentType As DisplayFormStateClass.CONTAINER_TYPE

                                    sDisplayContentType = DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS
                                    ' Scanning is suspended and ScanStage reset to 0 around each
                                    ' open, then resumed. If OpenDeviceWindow throws, the resume
                                    ' line is not reached.
                                    PollingModule.IsScanSuspended = True
                                    PollingModule.ScanStage = 0
                                    Dim tempDisplayBaseIndex As Integer = CalibrationTools.OpenDeviceWindow(sTempDisplayPath, IsImport, sDisplayContentType, "", BarIndex, True)
                                    PollingModule.IsScanSuspended = False
                                    ' A negative index means no window was opened. The row's saved
                                    ' state and bounds are then dropped without a message.
                                    If tempDisplayBaseIndex >= 0 Then
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetWindowState(ProcessAndWindowModule.NumeroInWindowState(CShort(dr("WindowState"))))

                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildLeft(CInt(dr("Left")))
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildTop(CInt(dr("Top")))
                                        ' Width and height come from the stored edges. For
                                        ' example, Left 10 and Right 410 give a width of 400, and
                                        ' Top 20 and Bottom 320 give a height of 300.
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildWidth(CInt(dr("Right")) - CInt(dr("Left")))
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildHeight(CInt(dr("Bottom")) - CInt(dr("Top")))

                                        ' An empty PageKey marks a fixed-area window. The final
                                        ' pass compares PageKey with the active page key to decide
                                        ' which windows to activate.
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).PageKey = ""

                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).Modified = False 'lo stato di modificato va resettato in modo che al
                                        'successivo posizionamento non venga proposto il salvataggio di una pagina modificata
                                    End If
                                Else

                                    ' Each missing database file raises its own FILE_NOT_FOUND
                                    ' message naming the path, and the loop continues with the
                                    ' next row.
                                    Dim ErrorMessages() As String = {sTempDisplayPath}
                                    MessageBoxHelper.ShowErrorMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, Language_String.Identifier.FILE_NOT_FOUND, ErrorMessages)

                                End If

                            Next
                        End With
                    End If
                End If

                If ds.Tables.Contains("DisplayCalibrationContents") Then
                    If ds.Tables("DisplayCalibrationContents").Rows.Count > 0 Then
                        With ds.Tables("DisplayCalibrationContents")
                            For Each dr As DataRow In .Rows
                                Dim BarIndex As String = ""
                                'Testo l'esistenza del campo barind
                                If .Columns.Contains("BarIndex") Then
                                    Try
                                        BarIndex = "Bar" & (CInt(dr("BarIndex")) + 1).ToString
                                    Catch ex As Exception
                                        BarIndex = xUserControlTabContainer.GetFirstDocumentBar().Name
                                    End Try
                                Else
                                    BarIndex = xUserControlTabContainer.GetFirstDocumentBar().Name
                                End If

                                Dim sTempName As String = dr("DisplayCalibrationName")
                                Dim RelativePath As String = ""
                                If .Columns.Contains("DisplayCalibrationRelativePath") Then
                                    RelativePath = dr("DisplayCalibrationRelativePath")
                                End If
                                ' Calibration windows use a ".CWD" folder holding a ".CDB" file.
                                ' For example, "Gain" under "\Cal" gives
                                ' "...\Dev1.USR\Cal\Gain.CWD\Gain.CDB".
                                Dim sTempDisplayPath As String = sFileUSR & RelativePath & "\" & sTempName & ".CWD\" & sTempName & ".CDB"
                                sTempDisplayPath = CalneZa.EvneZa.GetLastVersionDb(sTempDisplayPath)
                                If File.Exists(sTempDisplayPath) Then
                                    Dim sDisplayContentType As DisplayFormStateClass.CONTAINER_TYPE
                                    sDisplayContentType = DisplayFormStateClass.CONTAINER_TYPE.CALIBRATIONITEMS
                                    PollingModule.IsScanSuspended = True
                                    PollingModule.ScanStage = 0
                                    ' Scanning is paused around the open exactly as for device
                                    ' windows above.
                                    Dim tempDisplayBaseIndex As Integer = CalibrationTools.OpenDatabaseWindow(sTempDisplayPath, IsImport, sDisplayContentType, "", BarIndex, True)
                                    PollingModule.IsScanSuspended = False
                                    If tempDisplayBaseIndex >= 0 Then
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetWindowState(ProcessAndWindowModule.NumeroInWindowState(CShort(dr("WindowState"))))

                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildLeft(CInt(dr("Left")))
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildTop(CInt(dr("Top")))
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildWidth(CInt(dr("Right")) - CInt(dr("Left")))
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildHeight(CInt(dr("Bottom")) - CInt(dr("Top")))

                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).PageKey = ""

                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).Modified = False 'lo stato di modificato va resettato in modo che al
                                        'successivo posizionamento non venga proposto il salvataggio di una pagina modificata
                                    End If
                                Else

                                    Dim ErrorMessages() As String = {sTempDisplayPath}
                                    MessageBoxHelper.ShowErrorMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, Language_String.Identifier.FILE_NOT_FOUND, ErrorMessages)

                                End If

                            Next
                        End With
                    End If
                End If

                ' Reset once all windows are reopened, before the fixed layout is applied.
                IsLoadingWorkspace = False
                If ds.Tables.Contains("FixedPage") Then
                    If ds.Tables("FixedPage").Rows.Count = 1 Then
                        With ds.Tables("FixedPage")
                            ' With exactly one row, i is always 0, so the scratch layout file is
                            ' "@L0" in the per-device workspace folder.
                            For i As Integer = 0 To .Rows.Count - 1
                                Dim dr As DataRow = .Rows(i)
                                ' The area is forced open before SplitPosition and the layout are
                                ' applied. The saved Open state is applied only at the end,
                                ' matching how SaveWorkspace captured the layout with the area
                                ' open.
                                xFrmMDI.FixedScreensExpandableSplitter.Expanded = True
                                If .Columns.Contains("Height") Then
                                    xFrmMDI.FixedScreensExpandableSplitter.SplitPosition = dr("Height")
                                End If

                                If .Columns.Contains("Layout") Then
                                    Try
                                        ' The base64 layout is written back to a scratch file
                                        ' because CustomLoadLayout reads from a file. If loading
                                        ' fails, DockSite9 is recalculated and redrawn so the bars
                                        ' keep their current arrangement. The scratch file is
                                        ' removed afterwards, unless decoding or writing it failed
                                        ' first.
                                        Dim bFileBytes() As Byte = System.Convert.FromBase64String(dr("Layout"))
                                        System.IO.File.WriteAllBytes(sNomeFileTemp & "\@L" & i, bFileBytes)
                                        Try
                                            xUserControlTabContainer.CustomLoadLayout(sNomeFileTemp & "\@L" & i)
                                        Catch ex As Exception
                                            xUserControlTabContainer.DockSite9.RecalcLayout()
                                            xUserControlTabContainer.DockSite9.Refresh()
                                            CommonModuleAC.SuperDebugPrint(ex.Message)
                                        End Try

                                        FileModule.SafeKill(sNomeFileTemp & "\@L" & i)

                                    Catch ex As Exception
                                        CommonModuleAC.SuperDebugPrint(ex.Message)
                                    End Try

                                End If
                                xFrmMDI.FixedScreensExpandableSplitter.Refresh()
                                If .Columns.Contains("Open") Then
                                    ' Implicit conversion to Boolean, allowed by Option Strict
                                    ' Off. It puts back the expanded state recorded at save time.
                                    xFrmMDI.FixedScreensExpandableSplitter.Expanded = dr("Open")
                                    xFrmMDI.FixedScreensExpandableSplitter.Refresh()
                                End If
                            Next
                        End With
                    End If
                End If
            Catch ex As Exception
                ' Any failure escaping the steps above is logged only as "catch". The DataSet is
                ' still disposed and the final pass still runs.
                CommonModuleAC.SuperDebugPrint("catch")
            End Try
        End If
        ds.Dispose()
        ActiveWindowProvider.RimuoviInterrogativo()
        ActiveWindowProvider.SetFixedScreensExpanded(False)
        ' Final pass over loaded windows that are Shown. Those on the active page get their bar in
        ' the fixed container made visible if hidden, and are then activated. Windows on other
        ' pages keep Shown True without being activated. Windows not Shown are left hidden.
        Dim MaxSubScreensIndex As Short = UBound(MelriZaCommonModule.FormStates, 1)
        For j As Integer = 0 To MaxSubScreensIndex
            If MelriZaCommonModule.FormStates(j).Loaded Then
                If MelriZaCommonModule.ItemControllers(j).Shown Then
                    If MelriZaCommonModule.ItemControllers(j).PageKey = ActiveWindowProvider.GetActivePageKey() Then
                        Dim xBar As DevComponents.DotNetBar.Bar = xUserControlTabContainer.GetBarFromWindowIndex(j)
                        If xBar.Visible = False Then
                            xBar.Visible = True
                            xBar.RecalcLayout()
                            xBar.Refresh()
                            MelriZaCommonModule.ItemControllers(j).Shown = True
                            MelriZaCommonModule.ItemControllers(j).Activate()

                        Else
                            MelriZaCommonModule.ItemControllers(j).Shown = True
                            MelriZaCommonModule.ItemControllers(j).Activate()

                        End If
                    Else
                        MelriZaCommonModule.ItemControllers(j).Shown = True
                    End If
                End If
            End If
        Next


    End Sub

    ''' <summary>
    ''' Same save, clear and restore of IsUpdating and IsHandled as LoadWorkspace. UpdateTimer is
    ''' started only after the previous values are back.
    ''' </summary>
    Public Sub ImportWorkspace()
        Dim OnCreazioneAutomatica As Boolean = MainWindowModule.IsUpdating
        MainWindowModule.IsUpdating = False
        Dim bGestito As Boolean = AppContext.AppContext.IsHandled
        AppContext.AppContext.IsHandled = False
        ImportWorkspaceCore()
        AppContext.AppContext.IsHandled = bGestito
        MainWindowModule.IsUpdating = OnCreazioneAutomatica
        MainWindow.MainWindowModule.UpdateTimer.Start()

    End Sub
    ''' <summary>
    ''' Rebuilds all page tabs and their windows from ~Import_Display in the shared workspace
    ''' folder. Unlike LoadWorkspaceCore, it has no RunningFromExe check. The order is fixed: docked
    ''' mode first, then the main window, then pages and bars, then windows, and last the layouts.
    ''' </summary>
    Private Sub ImportWorkspaceCore()
        Dim SuccessfulRead As Boolean
        Dim dataCRCIsWrong As Boolean
        Dim sWorkspaceDirectory As String = CalneZa.EvneZa.GetWorkspaceDirectory("")
        If Not Directory.Exists(sWorkspaceDirectory) Then
            Exit Sub
        End If

        Dim sNomeFile As String = GetImportFilePath()
        If Not File.Exists(sNomeFile) Then
            Exit Sub
        End If

        Dim xFrmMDI As frmMDI = frmMDI
        Dim ds As New DataSet
        'apro il workspace
        '-------------------------
        Dim bSaved As Boolean

        ' A failed read skips every table, but the show-and-activate pass at the end still runs.
        If AppContext.AppContext.DeviceCatalog.MyReadXML_general(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ds, sNomeFile, SuccessfulRead, dataCRCIsWrong) Then
            'XML OK
            Try
                'Procedo con le letture
                If ds.Tables.Contains("Main") Then
                    If ds.Tables("Main").Rows.Count > 0 Then
                        With ds.Tables("Main")
                            ' Only the first Main row is read. Without the table or the column,
                            ' DockedTabsMode keeps its current value.
                            If .Columns.Contains("DockedWindows") Then
                                If CBool(.Rows(0)("DockedWindows")) Then
                                    ' The DockedWindows flag from the file is stored in the
                                    ' DockedTabs/Enabled setting and also sets DockedTabsMode.
                                    ' Throughout this module, DockedTabsMode = 1 is the docked mode
                                    ' in which pages have bars and layouts. It has to be set here,
                                    ' before the pages and windows below read it.
                                    bSaved = False
                                    AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientUtilityModule.LastDeviceName, "DockedTabs", "Enabled", "1", bSaved, False)
                                    MelriZaCommonModule.DockedTabsMode = 1
                                Else
                                    bSaved = False
                                    AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientUtilityModule.LastDeviceName, "DockedTabs", "Enabled", "0", bSaved, False)
                                    MelriZaCommonModule.DockedTabsMode = 0
                                End If
                            End If
                        End With
                    End If
                End If

                ' The first Tools row with ID "Display" is applied, and any later rows are
                ' ignored. WindowState is set before the bounds. For example, Left 100, Right 900,
                ' Top 50 and Bottom 650 give an 800 by 600 window at (100, 50).
                If ds.Tables.Contains("Tools") Then
                    If ds.Tables("Tools").Rows.Count > 0 Then
                        With ds.Tables("Tools")
                            For Each dr As DataRow In .Rows
                                If CStr(dr("ID")) = "Display" Then
                                    xFrmMDI.WindowState = ProcessAndWindowModule.NumeroInWindowState(CShort(dr("WindowState")))
                                    xFrmMDI.Left = dr("Left")
                                    xFrmMDI.Width = CInt(dr("Right")) - CInt(dr("Left"))
                                    xFrmMDI.Top = dr("Top")
                                    xFrmMDI.Height = CInt(dr("Bottom")) - CInt(dr("Top"))
                                    Exit For
                                End If

                            Next
                        End With
                    End If
                End If

                ' Remembers the page whose row has Current set. If several rows are marked, the
                ' last one wins, because each marked row overwrites it and reselects its tab.
                Dim sTempCurrentPage As String = ""

                IsLoadingWorkspace = True
                ' The strip is hidden while its tabs are rebuilt, and this method does not make it
                ' visible again.
                MainWindowModule.MainTabStrip.Visible = False
                If ds.Tables.Contains("DisplayPages") Then
                    If ds.Tables("DisplayPages").Rows.Count > 0 Then
                        ' Tabs are cleared only when at least one page row exists, so Tabs(i) is
                        ' then the tab built from row i, which is what PageIndex refers to. The
                        ' hidden tab is removed too, and the floating and calibration steps below
                        ' append it again after the pages.
                        MainWindowModule.MainTabStrip.Tabs.Clear()
                        With ds.Tables("DisplayPages")
                            For i As Integer = 0 To .Rows.Count - 1
                                Dim dr As DataRow = .Rows(i)
                                Dim xSuperTabItem As New DevComponents.DotNetBar.SuperTabItem
                                xSuperTabItem.Name = dr("PageName")
                                xSuperTabItem.Text = dr("PageName")
                                ' Both fonts use the main form's font family at a size derived
                                ' from the current zoom factor.
                                xSuperTabItem.TabFont = New System.Drawing.Font(AppContext.AppContext.MainForm.Font.FontFamily, FontModule.GetCustomFontSize(MelriZaCommonModule.ZoomFactor))
                                xSuperTabItem.SelectedTabFont = New System.Drawing.Font(AppContext.AppContext.MainForm.Font.FontFamily, FontModule.GetCustomFontSize(MelriZaCommonModule.ZoomFactor))
                                xSuperTabItem.PredefinedColor = DevComponents.DotNetBar.eTabItemColor.Blue
                                xSuperTabItem.Visible = True
                                AddHandler xSuperTabItem.DoubleClick, AddressOf MainWindowModule.OnTabDoubleClick

                                MainWindowModule.MainTabStrip.Tabs.Add(xSuperTabItem)
                                ' The container registered here under the tab name is what
                                ' FindPageByKey returns on the next lines and when windows are
                                ' placed.
                                AppContext.AppContext.AddPageContainer(xSuperTabItem.Name)
                                If dr("Current") Then
                                    sTempCurrentPage = xSuperTabItem.Name
                                    MainWindowModule.MainTabStrip.SelectedTab = xSuperTabItem
                                End If
                                Dim xTempTabContainer As UserControlTabContainer
                                xTempTabContainer = CalibrationTools.FindPageByKey(xSuperTabItem.Name)
                                ' Handled as in the fixed area. Outside docked mode the exported
                                ' BarCount is empty, so the conversion throws, is only logged, and
                                ' the new page keeps the bars it was created with.
                                If .Columns.Contains("BarCount") Then
                                    Dim BarCount As Integer
                                    Try
                                        BarCount = dr("BarCount")
                                        xTempTabContainer.EliminoTutteLeDockBar()
                                        xTempTabContainer.CreateNBars(BarCount)
                                    Catch ex As Exception
                                        CommonModuleAC.SuperDebugPrint(ex.Message)
                                    End Try

                                End If

                            Next
                        End With
                    End If
                End If
                MainWindowModule.DisableControl_OnLoadDisplayWorkspace()
                ' Close buttons are shown on tabs only when more than one tab is visible.
                MainWindowModule.MainTabStrip.CloseButtonOnTabsVisible = MainWindowModule.CountVisibleTabs() > 1
                MainWindowModule.MainTabStrip.RecalcLayout()
                MainWindowModule.MainTabStrip.Refresh()

                Dim sFileUSR As String = CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\USER\" & ClientUtilityModule.LastDeviceName & ".USR"
                If (Right$(sFileUSR, 1) = "\") Then
                    sFileUSR = Left$(sFileUSR, Len(sFileUSR) - 1)
                End If

                If ds.Tables.Contains("DisplayContents") Then
                    If ds.Tables("DisplayContents").Rows.Count > 0 Then
                        With ds.Tables("DisplayContents")
                            ' Rows that name their page by PageName get a new, all-DBNull
                            ' PageIndex column. Every such row therefore falls to index 0 below,
                            ' which is the first tab.
                            If .Columns.Contains("PageName") Then
                                .Columns.Add("PageIndex", GetType(Integer))
                            End If

                            For Each dr As DataRow In .Rows
                                Dim PageIndex As Integer
                                ' A DBNull index places the window on the first tab. The index is
                                ' not range-checked: a value past the last tab makes
                                ' Tabs(PageIndex) throw into the outer Catch.
                                If IsDBNull(dr("PageIndex")) Then
                                    PageIndex = 0
                                Else
                                    PageIndex = dr("PageIndex")
                                End If
                                Dim BarIndex As String = ""
                                'Testo l'esistenza del campo barind
                                If MelriZaCommonModule.DockedTabsMode = 1 Then
                                    If .Columns.Contains("BarIndex") Then
                                        Try
                                            BarIndex = "Bar" & (CInt(dr("BarIndex")) + 1).ToString
                                        Catch ex As Exception
                                            Dim xUserControlTabContainerTemp As UserControlTabContainer
                                            xUserControlTabContainerTemp = CalibrationTools.FindPageByKey(MainWindowModule.MainTabStrip.Tabs(PageIndex).Name)
                                            BarIndex = xUserControlTabContainerTemp.GetFirstDocumentBar().Name
                                        End Try
                                    Else
                                        Dim xUserControlTabContainerTemp As UserControlTabContainer
                                        xUserControlTabContainerTemp = CalibrationTools.FindPageByKey(MainWindowModule.MainTabStrip.Tabs(PageIndex).Name)
                                        BarIndex = xUserControlTabContainerTemp.GetFirstDocumentBar().Name
                                    End If
                                End If

                                Dim sTempName As String = dr("DisplayName")
                                Dim RelativePath As String = ""
                                If .Columns.Contains("DisplayRelativePath") Then
                                    RelativePath = dr("DisplayRelativePath")
                                End If
                                Dim InThisPage As Boolean = True
                                Dim sTempDisplayPath As String = sFileUSR & RelativePath & "\" & sTempName & ".WIN\" & sTempName & ".WDB"
                                sTempDisplayPath = CalneZa.EvneZa.GetLastVersionDb(sTempDisplayPath)
                                If File.Exists(sTempDisplayPath) Then

                                    Dim sDisplayContentType As DisplayFormStateClass.CONTAINER_TYPE

                                    sDisplayContentType = DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS
                                    PollingModule.IsScanSuspended = True
                                    PollingModule.ScanStage = 0
                                    ' InThisPage is True for every page-bound display window. The
                                    ' target page is named by the tab at PageIndex.
                                    Dim tempDisplayBaseIndex As Integer = CalibrationTools.OpenDeviceWindow(sTempDisplayPath, InThisPage, sDisplayContentType, MainWindowModule.MainTabStrip.Tabs(PageIndex).Name, BarIndex, True)
                                    PollingModule.IsScanSuspended = False
                                    If tempDisplayBaseIndex >= 0 Then
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetWindowState(ProcessAndWindowModule.NumeroInWindowState(CShort(dr("WindowState"))))

                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildLeft(CInt(dr("Left")))
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildTop(CInt(dr("Top")))
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildWidth(CInt(dr("Right")) - CInt(dr("Left")))
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildHeight(CInt(dr("Bottom")) - CInt(dr("Top")))

                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).PageKey = MainWindowModule.MainTabStrip.Tabs(PageIndex).Name

                                        ' Modified is copied from the form's data-modified state
                                        ' rather than reset to False, as LoadWorkspaceCore does.
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).Modified = MelriZaCommonModule.FormStates(tempDisplayBaseIndex).StatoDatiModificati
                                    End If

                                Else

                                    Dim ErrorMessages() As String = {sTempDisplayPath}
                                    MessageBoxHelper.ShowErrorMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, Language_String.Identifier.FILE_NOT_FOUND, ErrorMessages)

                                End If

                            Next
                        End With

                    End If
                End If
                If ds.Tables.Contains("DisplayFloatingContents") Then
                    If ds.Tables("DisplayFloatingContents").Rows.Count > 0 Then
                        ' The hidden tab is added, invisible, only when missing. Appended after
                        ' the page tabs, its index equals the number of pages, which is the index
                        ' ExportedPageIndex gave windows on it.
                        If Not MainWindowModule.MainTabStrip.Tabs.Contains(MainWindowModule.GetHiddenTabName()) Then
                            Dim xSuperTabItem As New DevComponents.DotNetBar.SuperTabItem
                            xSuperTabItem.Name = MainWindowModule.GetHiddenTabName()
                            xSuperTabItem.Text = MainWindowModule.GetHiddenTabName()
                            xSuperTabItem.TabFont = New System.Drawing.Font(AppContext.AppContext.MainForm.Font.FontFamily, FontModule.GetCustomFontSize(MelriZaCommonModule.ZoomFactor))
                            xSuperTabItem.SelectedTabFont = New System.Drawing.Font(AppContext.AppContext.MainForm.Font.FontFamily, FontModule.GetCustomFontSize(MelriZaCommonModule.ZoomFactor))
                            xSuperTabItem.PredefinedColor = DevComponents.DotNetBar.eTabItemColor.Blue
                            xSuperTabItem.Visible = False
                            AddHandler xSuperTabItem.DoubleClick, AddressOf MainWindowModule.OnTabDoubleClick
                            'Viene aggiunto solo se mancante
                            MainWindowModule.MainTabStrip.Tabs.Add(xSuperTabItem)
                            AppContext.AppContext.AddPageContainer(xSuperTabItem.Name)
                        End If

                        With ds.Tables("DisplayFloatingContents")

                            For Each dr As DataRow In .Rows
                                Dim BarIndex As String = ""

                                Dim sTempName As String = dr("DisplayName")
                                Dim RelativePath As String = ""
                                If .Columns.Contains("DisplayRelativePath") Then
                                    RelativePath = dr("DisplayRelativePath")
                                End If
                                ' Floating windows are opened with InThisPage False and no bar
                                ' name, always on the hidden tab.
                                Dim InThisPage As Boolean = False
                                Dim sTempDisplayPath As String = sFileUSR & RelativePath & "\" & sTempName & ".WIN\" & sTempName & ".WDB"

                                sTempDisplayPath = CalneZa.EvneZa.GetLastVersionDb(sTempDisplayPath)
                                If File.Exists(sTempDisplayPath) Then

                                    Dim sDisplayContentType As DisplayFormStateClass.CONTAINER_TYPE

                                    sDisplayContentType = DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS
                                    PollingModule.IsScanSuspended = True
                                    PollingModule.ScanStage = 0
                                    Dim tempDisplayBaseIndex As Integer = CalibrationTools.OpenDeviceWindow(sTempDisplayPath, InThisPage, sDisplayContentType, MainWindowModule.GetHiddenTabName(), BarIndex, True)
                                    PollingModule.IsScanSuspended = False
                                    If tempDisplayBaseIndex >= 0 Then
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetWindowState(ProcessAndWindowModule.NumeroInWindowState(CShort(dr("WindowState"))))

                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildLeft(CInt(dr("Left")))
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildTop(CInt(dr("Top")))
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildWidth(CInt(dr("Right")) - CInt(dr("Left")))
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildHeight(CInt(dr("Bottom")) - CInt(dr("Top")))

                                        ' With PageKey set to the hidden tab, the final pass shows
                                        ' and activates these windows whatever page is active.
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).PageKey = MainWindowModule.GetHiddenTabName()

                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).Modified = MelriZaCommonModule.FormStates(tempDisplayBaseIndex).StatoDatiModificati
                                    End If

                                Else

                                    Dim ErrorMessages() As String = {sTempDisplayPath}
                                    MessageBoxHelper.ShowErrorMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, Language_String.Identifier.FILE_NOT_FOUND, ErrorMessages)

                                End If

                            Next
                        End With
                    End If
                End If
                If ds.Tables.Contains("DisplayCalibrationContents") Then
                    If ds.Tables("DisplayCalibrationContents").Rows.Count > 0 Then
                        ' The hidden tab, where a calibration window of no page was (as for the floating windows).
                        MainWindowModule.EnsureHiddenTab()
                        With ds.Tables("DisplayCalibrationContents")
                            If .Columns.Contains("PageName") Then
                                .Columns.Add("PageIndex", GetType(Integer))
                            End If
                            ' Same PageIndex and bar-name handling as DisplayContents above.
                            For Each dr As DataRow In .Rows
                                Dim PageIndex As Integer
                                If IsDBNull(dr("PageIndex")) Then
                                    PageIndex = 0
                                Else
                                    PageIndex = dr("PageIndex")
                                End If
                                Dim BarIndex As String = ""
                                'Testo l'esistenza del campo barind
                                If MelriZaCommonModule.DockedTabsMode = 1 Then
                                    If .Columns.Contains("BarIndex") Then
                                        Try
                                            BarIndex = "Bar" & (CInt(dr("BarIndex")) + 1).ToString
                                        Catch ex As Exception
                                            Dim xUserControlTabContainerTemp As UserControlTabContainer
                                            xUserControlTabContainerTemp = CalibrationTools.FindPageByKey(MainWindowModule.MainTabStrip.Tabs(PageIndex).Name)
                                            BarIndex = xUserControlTabContainerTemp.GetFirstDocumentBar().Name
                                        End Try
                                    Else
                                        Dim xUserControlTabContainerTemp As UserControlTabContainer
                                        xUserControlTabContainerTemp = CalibrationTools.FindPageByKey(MainWindowModule.MainTabStrip.Tabs(PageIndex).Name)
                                        BarIndex = xUserControlTabContainerTemp.GetFirstDocumentBar().Name
                                    End If
                                End If

                                Dim sTempName As String = dr("DisplayCalibrationName")
                                Dim RelativePath As String = ""
                                If .Columns.Contains("DisplayCalibrationRelativePath") Then
                                    RelativePath = dr("DisplayCalibrationRelativePath")
                                End If
                                ' True unless the row's tab is the hidden one. For example, with
                                ' pages A and B the tabs end as [A, B, hidden], so PageIndex 2
                                ' gives False and PageIndex 1 gives True.
                                Dim InThisPage As Boolean = MainWindowModule.MainTabStrip.Tabs(PageIndex).Name <> MainWindowModule.GetHiddenTabName()
                                Dim sTempDisplayPath As String = sFileUSR & RelativePath & "\" & sTempName & ".CWD\" & sTempName & ".CDB"
                                sTempDisplayPath = CalneZa.EvneZa.GetLastVersionDb(sTempDisplayPath)
                                If File.Exists(sTempDisplayPath) Then
                                    Dim sDisplayContentType As DisplayFormStateClass.CONTAINER_TYPE
                                    sDisplayContentType = DisplayFormStateClass.CONTAINER_TYPE.CALIBRATIONITEMS
                                    PollingModule.IsScanSuspended = True
                                    PollingModule.ScanStage = 0
                                    Dim tempDisplayBaseIndex As Integer = CalibrationTools.OpenDatabaseWindow(sTempDisplayPath, InThisPage, sDisplayContentType, MainWindowModule.MainTabStrip.Tabs(PageIndex).Name, BarIndex, True)
                                    PollingModule.IsScanSuspended = False

                                    If tempDisplayBaseIndex >= 0 Then
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetWindowState(ProcessAndWindowModule.NumeroInWindowState(CShort(dr("WindowState"))))

                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildLeft(CInt(dr("Left")))
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildTop(CInt(dr("Top")))
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildWidth(CInt(dr("Right")) - CInt(dr("Left")))
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).SetChildHeight(CInt(dr("Bottom")) - CInt(dr("Top")))

                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).PageKey = MainWindowModule.MainTabStrip.Tabs(PageIndex).Name
                                        MelriZaCommonModule.ItemControllers(tempDisplayBaseIndex).Modified = MelriZaCommonModule.FormStates(tempDisplayBaseIndex).StatoDatiModificati
                                    End If
                                Else

                                    Dim ErrorMessages() As String = {sTempDisplayPath}
                                    MessageBoxHelper.ShowErrorMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, Language_String.Identifier.FILE_NOT_FOUND, ErrorMessages)

                                End If

                            Next
                        End With
                    End If
                End If
                ' The remembered current page is selected only after every window is open. If that
                ' fails, for example when no page row was marked Current, the error is logged and
                ' the earlier selection stays.
                IsLoadingWorkspace = False
                Try
                    MainWindowModule.MainTabStrip.SelectedTab = MainWindowModule.MainTabStrip.Tabs(CalibrationTools.FindTabIndexByName(sTempCurrentPage))
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try
                ' Layouts are restored only in docked mode, one per page row, after the windows
                ' are in their bars. Each row uses a scratch "@L<i>" in the shared workspace
                ' folder, and a failed load is handled as in LoadWorkspaceCore.
                If MelriZaCommonModule.DockedTabsMode = 1 Then
                    If ds.Tables.Contains("DisplayPages") Then
                        If ds.Tables("DisplayPages").Rows.Count > 0 Then
                            With ds.Tables("DisplayPages")
                                For i As Integer = 0 To .Rows.Count - 1
                                    Dim dr As DataRow = .Rows(i)
                                    Dim PageName As String = dr("PageName")
                                    Dim xUserControlTabContainerTemp As UserControlTabContainer
                                    xUserControlTabContainerTemp = CalibrationTools.FindPageByKey(PageName)
                                    If .Columns.Contains("Layout") Then
                                        Try
                                            Dim bFileBytes() As Byte = System.Convert.FromBase64String(dr("Layout"))
                                            System.IO.File.WriteAllBytes(sWorkspaceDirectory & "\@L" & i, bFileBytes)
                                            Try
                                                xUserControlTabContainerTemp.CustomLoadLayout(sWorkspaceDirectory & "\@L" & i)
                                            Catch ex As Exception
                                                xUserControlTabContainerTemp.DockSite9.RecalcLayout()
                                                xUserControlTabContainerTemp.DockSite9.Refresh()
                                                CommonModuleAC.SuperDebugPrint(ex.Message)
                                            End Try
                                            FileModule.SafeKill(sWorkspaceDirectory & "\@L" & i)
                                        Catch ex As Exception
                                            CommonModuleAC.SuperDebugPrint(ex.Message)
                                        End Try
                                    End If
                                Next i
                            End With
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Unlike the other catch-alls in this module, this one logs the exception message
                ' as well.
                CommonModuleAC.SuperDebugPrint("catch " & ex.Message)
            End Try
        End If
        ' These steps run whether or not the import file was read.
        ds.Dispose()
        ActiveWindowProvider.RimuoviInterrogativo()
        ActiveWindowProvider.SetFixedScreensExpanded(False)
        ' Windows on the current page and on the hidden tab are made visible and active. Their bar
        ' is looked up only in docked mode, on the current page's container (a floating window has none there).
        Dim MaxSubScreensIndex As Short = UBound(MelriZaCommonModule.FormStates, 1)
        For j As Integer = 0 To MaxSubScreensIndex
            If MelriZaCommonModule.FormStates(j).Loaded Then
                ' Guards against ItemControllers being Nothing or shorter than FormStates, since
                ' the loop bound comes from FormStates.
                If Not MelriZaCommonModule.ItemControllers Is Nothing Then
                    If MelriZaCommonModule.ItemControllers.Length > j Then
                        ' Windows on the active page or on the hidden tab are shown. Those on
                        ' other pages are left as they are, unlike the fixed-area pass, which
                        ' marks them Shown.
                        If MelriZaCommonModule.ItemControllers(j).PageKey = ActiveWindowProvider.GetActivePageKey() Or MelriZaCommonModule.ItemControllers(j).PageKey = MainWindowModule.GetHiddenTabName() Then
                            If MelriZaCommonModule.DockedTabsMode = 1 Then
                                Dim xUserControlTabContainer As UserControlTabContainer
                                xUserControlTabContainer = CalibrationTools.FindPageByKey(ActiveWindowProvider.GetActivePageKey())
                                Dim xBar As DevComponents.DotNetBar.Bar = xUserControlTabContainer.GetBarFromWindowIndex(j)
                                ' A Nothing bar falls through to the Else branch, so the window is
                                ' still marked Shown and activated.
                                If xBar IsNot Nothing AndAlso xBar.Visible = False Then
                                    xBar.Visible = True
                                    xBar.RecalcLayout()
                                    xBar.Refresh()
                                    MelriZaCommonModule.ItemControllers(j).Shown = True
                                    MelriZaCommonModule.ItemControllers(j).Activate()
                                Else
                                    MelriZaCommonModule.ItemControllers(j).Shown = True
                                    MelriZaCommonModule.ItemControllers(j).Activate()
                                End If
                            Else
                                ' Outside docked mode the window is only marked Shown and is not
                                ' activated.
                                MelriZaCommonModule.ItemControllers(j).Shown = True
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub
    Public Sub DeleteWorkspaceFiles()
        ' The flag is cleared before the folder check, so automatic exports stop even when no file
        ' gets deleted.
        IsExportPending = False 'Disattiva Export automatici!
        Dim sWorkspaceDirectory As String = CalneZa.EvneZa.GetWorkspaceDirectory("")
        If Not Directory.Exists(sWorkspaceDirectory) Then
            Exit Sub
        End If
        Dim sNomeFile As String = sWorkspaceDirectory & "\~Export_" & ToolName
        ' Each exchange file is deleted only if it exists. Export and import files are both
        ' removed, using the same names the path getters build.
        If File.Exists(sNomeFile) Then
            File.Delete(sNomeFile)
        End If
        sNomeFile = sWorkspaceDirectory & "\~Import_" & ToolName
        If File.Exists(sNomeFile) Then
            File.Delete(sNomeFile)
        End If
    End Sub

    ''' <summary>
    ''' Derives the per-device workspace folder from the device's USR path and returns it through
    ''' sNomeFileTemp, creating it when missing. The callers use that folder for their scratch
    ''' layout files. If creation fails the result is "", while sNomeFileTemp still holds the folder
    ''' path. Otherwise the result is that folder plus "\DisplayFixedAreaWorkspace".
    ''' </summary>
    Public Function GetUserWorkspaceFile(ByRef sNomeFileTemp As String) As String
        ' Unlike the copies elsewhere in this module, this USR path is not checked for a trailing
        ' backslash before use.
        Dim sFileUSR As String = CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\USER\" & ClientUtilityModule.LastDeviceName & ".USR"
        sNomeFileTemp = CalneZa.EvneZa.GetWorkspaceDirectory(sFileUSR)
        If Not Directory.Exists(sNomeFileTemp) Then
            Try
                Directory.CreateDirectory(sNomeFileTemp)
            Catch ex As Exception
                Return ""
            End Try
        End If
        Return sNomeFileTemp & "\DisplayFixedAreaWorkspace"
    End Function
End Module
End Namespace

Namespace DisplayWorkspace
''' <summary>The message IDs of the workspace's messages.</summary>
Module Language_String
    Public Enum Identifier As Short
        ''' <summary>
        ''' Passed to ShowErrorMessage together with a one-element array holding the missing
        ''' database path.
        ''' </summary>
        FILE_NOT_FOUND = 5
    End Enum
End Module
End Namespace
