Imports TalvaLor

Namespace MelriZa
''' <summary>
''' The logs of the display program, one LogClass a mode: the general log (F3, PrimaryLogger), the
''' fixed-area log (SecondaryLogger) and the manual log of single rows, over all loaded windows;
''' the settings frmLog fills (MemIOArr), the files each mode has written, and the state the
''' main window's commands and status bar show.
''' </summary>
Public Module LogService
    Public PrimaryLogger As LogClass
    Public SecondaryLogger As LogClass
    Public ManualLogger As LogClass

    ' settings and files, indexed by LogModeEnum
    Public MemIOArr(4) As LogClass.LogParameters
    Public LogFilesNumber(4) As Integer
    Public EblLogFilesList() As List(Of String) = NewLists()
    Public EtlLogFilesList() As List(Of String) = NewLists()
    Public MdfLogFilesList() As List(Of String) = NewLists()
    Public MODioArr(4) As Integer
    Public GetOptionFlag(4) As Integer
    Public KD(4) As List(Of String)
    Public KD1(4) As List(Of String)

    ' state
    Public IsLogging As Boolean
    Public IsFixedAreaLogging As Boolean
    Public IsManualLogging As Boolean
    Public MarkerActive As Boolean
    Public GeneralLogActive As Boolean
    Public FixedAreaLogActive As Boolean
    Public ManualLogActive As Boolean
    Public GeneralLastTriggerOn As Boolean
    Public FixedAreaLastTriggerOn As Boolean
    Public ManualLastTriggerOn As Boolean
    Public ABILITA_CFG_LOG As Boolean
    Public DebugMode As Boolean
    Public EnableLogManMain As Boolean
    Public EnableCustomLogMan As Boolean
    Public UseFormatLogFN As Boolean
    Public HistoryWindowEnabled As Boolean
    Public IsFormOpen As Boolean
    Public HideGridsPending As Boolean
    Public ShowGridsPending As Boolean
    Public NeedsUpdate As Boolean
    Public BAN_TEXT_MarkerColor As Integer
    Public LOG_Marker_color As Integer = &HFF
    Public CalibrationBackColor As Integer = &HFFFFFF
    Public LogFormEnabled As Form
    Public LogFormEnabledExist As Boolean
    Public BackGroundLogEnabled As Form
    Public BackGroundLogEnabledExist As Boolean
    Public FormGestioneLogFileManualeRec As Form
    Public FormGestioneLogFileManualeRecExist As Boolean
    Private manualRowRequested As Boolean

    Private Function NewLists() As List(Of String)()
        Return Enumerable.Range(0, 5).Select(Function(i) New List(Of String)).ToArray()
    End Function

    Public Function TicksToMilliseconds(ByVal ticks As Long) As Long
        Return ticks \ TimeSpan.TicksPerMillisecond
    End Function

    Public ReadOnly Property IsLoggingActive As Boolean
        Get
            Return IsLogging
        End Get
    End Property

    Public ReadOnly Property IsTracingActive As Boolean
        Get
            Return IsFixedAreaLogging
        End Get
    End Property

    Public ReadOnly Property IsRecordingActive As Boolean
        Get
            Return IsManualLogging
        End Get
    End Property

    Public ReadOnly Property IsRecording As Boolean
        Get
            Return IsManualLogging
        End Get
    End Property

    Public ReadOnly Property IsWriteEnabled As Boolean
        Get
            Return IsLogging Or IsFixedAreaLogging Or IsManualLogging
        End Get
    End Property

    Public ReadOnly Property HasFrames As Boolean
        Get
            Return MelriZaCommonModule.FormStates IsNot Nothing AndAlso MelriZaCommonModule.FormStates.Any(Function(f) f IsNot Nothing AndAlso f.Loaded)
        End Get
    End Property

    Public ReadOnly Property IsFrameActive As Boolean
        Get
            Return HasFrames And IsWriteEnabled
        End Get
    End Property

    ' the general log's clock runs while it logs
    Public ReadOnly Property IsClockRunning As Boolean
        Get
            Return IsLogging
        End Get
    End Property

    Public ReadOnly Property IsLogClockRunning As Boolean
        Get
            Return IsLogging
        End Get
    End Property

    ' the poll writes a row of each log running: general, fixed area, and a manual row asked for
    Public ReadOnly Property IsContinuousLogging As Boolean
        Get
            Return IsLogging
        End Get
    End Property

    Public ReadOnly Property IsTriggerLogging As Boolean
        Get
            Return IsFixedAreaLogging
        End Get
    End Property

    Public ReadOnly Property IsEventLogging As Boolean
        Get
            Return IsManualLogging And manualRowRequested
        End Get
    End Property

    Public ReadOnly Property ShowManualRecordButton As Boolean
        Get
            Return IsManualLogging
        End Get
    End Property

    Private Function LastWindow() As Integer
        Return If(MelriZaCommonModule.FormStates Is Nothing, -1, UBound(MelriZaCommonModule.FormStates))
    End Function

    ' The settings section of a mode, where frmLog saves its settings and the log its folder.
    Private Function Section(ByVal mode As LogModeEnum) As String
        Return If(mode = LogModeEnum.FIXEDAREA, "BackGroundLog", If(mode = LogModeEnum.MANUAL, "ManualLog", "Log"))
    End Function

    Private Function StartLog(ByVal mode As LogModeEnum) As LogClass
        Dim logger As New LogClass(mode, Section(mode))
        logger.Gestione_Log_Start(MemIOArr(mode), 0, LastWindow())
        Return logger
    End Function

    ''' <summary>
    ''' A log of the mode set up in its settings window (frmLog), kept in the mode's window field:
    ''' OK saves the settings and starts the log (the mode's active flag); Cancel, which clears
    ''' the field, or a close leave it unstarted (Nothing).
    ''' </summary>
    Private Function SetUpLog(ByVal mode As LogModeEnum, ByRef window As Form, ByRef exists As Boolean, ByRef active As Boolean) As LogClass
        Dim logger As New LogClass(mode, Section(mode))
        active = False
        window = New frmLog(logger)
        exists = True
        IsFormOpen = True
        window.ShowDialog(AppContext.AppContext.MainForm)
        window?.Dispose()
        window = Nothing
        exists = False
        If active Then Return logger
        logger.Dispose()
        Return Nothing
    End Function

    Private Sub EndLog(ByRef logger As LogClass)
        If logger Is Nothing Then Return
        logger.Gestione_Log_End(0, LastWindow(), False)
        logger.Gestione_Log_Stop(0, LastWindow())
        logger.Dispose()
        logger = Nothing
    End Sub

    Public Sub WriteContinuousLog(ByVal currentTime As Date)
        PrimaryLogger?.metodo_verifica_se_effettuare_il_log(0, LastWindow())
    End Sub

    Public Sub WriteTriggerLog(ByVal currentTime As Date)
        SecondaryLogger?.metodo_verifica_se_effettuare_il_log(0, LastWindow())
    End Sub

    Public Sub WriteEventLog(ByVal currentTime As Date)
        manualRowRequested = False
        ManualLogger?.metodo_verifica_se_effettuare_il_log(0, LastWindow())
    End Sub

    ''' <summary>F3: starts or stops the general log.</summary>
    Public Sub ToggleLog()
        If IsLogging Then
            StopLogging(False)
        Else
            PrimaryLogger = SetUpLog(LogModeEnum.GENERAL, LogFormEnabled, LogFormEnabledExist, GeneralLogActive)
            IsLogging = PrimaryLogger IsNot Nothing
        End If
        RefreshLogIndicators()
    End Sub

    Public Sub ToggleLogFixedArea()
        If IsFixedAreaLogging Then
            StopLogging(True)
        Else
            SecondaryLogger = SetUpLog(LogModeEnum.FIXEDAREA, BackGroundLogEnabled, BackGroundLogEnabledExist, FixedAreaLogActive)
            IsFixedAreaLogging = SecondaryLogger IsNot Nothing
        End If
        RefreshLogIndicators()
    End Sub

    ''' <summary>Stops the general log (and the manual one), or the fixed-area log.</summary>
    Public Sub StopLogging(Optional ByVal fixedArea As Boolean = False)
        If fixedArea Then
            EndLog(SecondaryLogger)
            IsFixedAreaLogging = False
        Else
            EndLog(PrimaryLogger)
            IsLogging = False
            MarkerActive = False
            StopRecording()
        End If
        RefreshLogIndicators()
    End Sub

    Public Sub StopTracing()
        StopLogging(True)
    End Sub

    Public Sub StopRecording()
        EndLog(ManualLogger)
        IsManualLogging = False
        manualRowRequested = False
    End Sub

    ''' <summary>The manual log: the first click starts it, each row is written on request.</summary>
    Public Sub ClickButtonManual()
        If Not IsManualLogging Then
            ManualLogger = SetUpLog(LogModeEnum.MANUAL, FormGestioneLogFileManualeRec, FormGestioneLogFileManualeRecExist, ManualLogActive)
            IsManualLogging = ManualLogger IsNot Nothing
        End If
        RefreshLogIndicators()
    End Sub

    ''' <summary>The toolbar's F3 button: starts or stops the general log, as the F3 key does.</summary>
    Public Sub ClickButtonStop()
        ToggleLog()
    End Sub

    Public Sub WriteSingleRowCommand()
        If IsManualLogging Then manualRowRequested = True
    End Sub

    ''' <summary>Run and Stop: every log its settings window started once starts again with those settings, or every log stops.</summary>
    Public Sub BTRUn()
        If GeneralLogActive And Not IsLogging Then PrimaryLogger = StartLog(LogModeEnum.GENERAL) : IsLogging = True
        If FixedAreaLogActive And Not IsFixedAreaLogging Then SecondaryLogger = StartLog(LogModeEnum.FIXEDAREA) : IsFixedAreaLogging = True
        If ManualLogActive And Not IsManualLogging Then ManualLogger = StartLog(LogModeEnum.MANUAL) : IsManualLogging = True
        RefreshLogIndicators()
    End Sub

    Public Sub STSTOP()
        CloseLog()
    End Sub

    Public Sub StartStop()
        ToggleLog()
    End Sub

    Public Sub CloseLog()
        If IsLogging Or IsManualLogging Then StopLogging(False)
        If IsFixedAreaLogging Then StopLogging(True)
    End Sub

    ''' <summary>Insert: the general log's MARKER column (On/Off) turns on, and off at the next Insert.</summary>
    Public Sub InsertMarker()
        MarkerActive = IsLogging And Not MarkerActive
    End Sub

    ''' <summary>Space: a snapshot of the windows as a log of one row.</summary>
    Public Sub LogSnapshot()
        Dim logger = StartLog(LogModeEnum.ONE)
        logger.metodo_verifica_se_effettuare_il_log(0, LastWindow())
        EndLog(logger)
    End Sub

    ''' <summary>A window opened while the general log runs: the log starts a new part with it.</summary>
    Public Sub StartWindowLog()
        PrimaryLogger?.AddPartToSession(0, LastWindow())
    End Sub

    ''' <summary>A control logs when it shows a device variable (not a window or a group).</summary>
    Public Function IsControlLoggable(ByVal control As CtrlWinClass, ByVal fixedArea As Boolean, ByVal manual As Boolean) As Boolean
        Return control IsNot Nothing AndAlso control.tipo <> 1 AndAlso control.tipo <> 104 AndAlso control.tipo <> 105 AndAlso control.DbMisBasePuro_get() <> ""
    End Function

    Public Function AggiungiAllaGrigliadefgrid(ByVal control As CtrlWinClass, ByVal fixedArea As Boolean, ByVal manual As Boolean) As Boolean
        Return IsControlLoggable(control, fixedArea, manual)
    End Function

    ''' <summary>The number of loaded windows that log in the mode's slot.</summary>
    Public Function GetGlobalLogCount(ByVal mode As Integer) As Integer
        If MelriZaCommonModule.FormStates Is Nothing Then Return 0
        Return MelriZaCommonModule.FormStates.Count(Function(f) f IsNot Nothing AndAlso f.Loaded AndAlso f.LogEnable)
    End Function

    Public Function GetGlobalLogPageCount() As Integer
        Return GetGlobalLogCount(0)
    End Function

    Public Function GetLogSetting(ByVal mode As Integer) As Integer
        Return If(mode = 0, CInt(GeneralLogActive) * -1, If(mode = 1, CInt(FixedAreaLogActive) * -1, CInt(ManualLogActive) * -1))
    End Function

    ' a window flagged or unflagged while logging: the logs take its columns in a new part
    Public Sub UpdateLogState(ByVal flagged As Boolean)
        RebuildLogColumns(flagged)
    End Sub

    Public Sub ApplyFlag(ByVal flagged As Boolean)
        RebuildLogColumns(flagged)
    End Sub

    Public Sub RestoreLogging(ByVal flagged As Boolean)
        RebuildLogColumns(flagged)
    End Sub

    Public Sub RebuildLogColumns(ByVal flagged As Boolean)
        If IsLogging Then StartWindowLog()
    End Sub

    Public Sub SetGridsVisible(ByVal visible As Boolean)
        HideGridsPending = Not visible
        ShowGridsPending = visible
    End Sub

    ''' <summary>The log buttons and menus of the main window follow the state.</summary>
    Public Sub RefreshLogIndicators()
        Dim main = AppContext.AppContext.MainForm
        If main Is Nothing Then Return
        main.SBL_LogManRec.Visible = ShowManualRecordButton
        NeedsUpdate = False
    End Sub

    Public Sub RefreshLogState()
        RefreshLogIndicators()
    End Sub

    Public Sub RefreshLogDisplay()
        RefreshLogIndicators()
    End Sub

    Public Sub UpdateLogStatus()
        RefreshLogIndicators()
    End Sub

    Public Sub UpdateNow()
        RefreshLogIndicators()
    End Sub

    ''' <summary>The log settings of the profile (frmLog's Load before its fields are read).</summary>
    Public Sub Carica()
        For mode = 0 To 4
            If KD(mode) Is Nothing Then KD(mode) = New List(Of String)
            If KD1(mode) Is Nothing Then KD1(mode) = New List(Of String)
        Next
    End Sub

    ''' <summary>The trigger condition last seen by a mode's log.</summary>
    Public Sub SetTriggerLoggingState(ByVal triggerOn As Boolean, ByVal mode As LogModeEnum)
        Select Case mode
            Case LogModeEnum.GENERAL
                GeneralLastTriggerOn = triggerOn
            Case LogModeEnum.FIXEDAREA
                FixedAreaLastTriggerOn = triggerOn
            Case LogModeEnum.MANUAL
                ManualLastTriggerOn = triggerOn
        End Select
    End Sub

    Public Sub OpenDocument(ByVal file As String)
        Try
            Process.Start(New ProcessStartInfo With {.FileName = file.Trim(""""c), .UseShellExecute = True})
        Catch ex As Exception
            CalneZa.SuperDebugPrint(ex.Message)
        End Try
    End Sub
End Module
End Namespace
