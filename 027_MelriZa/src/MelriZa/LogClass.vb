Imports TalvaLor
Imports DorroLio
Imports GallaNor
Imports CalneZa
Imports MelriZa


Namespace MelriZa
''' <summary>
''' One instance serves one log mode (MYLOGMODE) and one settings section, both set in New. The
''' window range is passed to every call rather than stored, so callers must pass the same
''' primafinestra and ultimafinestra for a whole run, since ColonneDifferentiGrafici is built for
''' that range.
''' </summary>
Public Class LogClass
    Implements IDisposable
    ''' <summary>
    ''' Copy of the setup form's values, read once by Gestione_Log_Start. The *_text fields are
    ''' parsed there with Val, so text that does not start with a number gives 0, which turns
    ''' autosave or stop-and-restart off.
    ''' </summary>
    Public Structure LogParameters
        Public formaSetupLog_puntoevirgola_Text As String
        Public formaSetupLog_LogDesc_Text As String
        Public formaSetupLog_Topt_0_Checked As Boolean
        Public formaSetupLog_channelname_customtitle_option_Checked As Boolean
        Public formaSetupLog_DeviceNameAsPrefixToChannelName_Checked As Boolean
        Public formaSetupLog_AutoSaveIntervalValue_text As String
        Public formaSetupLog_StopAndRestartIntervalValue_text As String
        Public formaSetupLog_PlaySound As Boolean
        Public formaSetupLog_idcaninfile_Checked As Boolean
        Public formaSetupLog_LogTime_Text As String
        Public formaSetupLog_LogAlternativeTime_Text As String
        Public formaSetupLog_EBL_Checked As Boolean
        Public formaSetupLog_ETL_Checked As Boolean
        Public formaSetupLog_MDF_Checked As Boolean
        Public formaSetupLog_MDF_Extension As String
        Public formaSetupLog_CustomLogFileName As Boolean
    End Structure
    '__________________LogClass__________________
    Protected disposed As Boolean = False
    Private SezioneLog As String
    ''' <summary>
    ''' Receives the rows and the Channels table. It is replaced by a new instance at each
    ''' Gestione_Log_Start and disposed at the end of a final or split save, unless its saving
    ''' worker is still busy.
    ''' </summary>
    Private MyLOGSESSION As LoggerSessionClass
    ''' <summary>
    ''' Time the alternative-interval condition was last true; the alternative interval stays in
    ''' force for triggerModeLoggingAlternativeInterval_sAfter seconds after this time.
    ''' </summary>
    Private AlternativeIntervalLastTrueTime As Date
    ''' <summary>
    ''' Time of the last row actually written; WriteLogRow measures the spacing of every candidate
    ''' row from here.
    ''' </summary>
    Private Lora_dataUltimoDatoLogSuFile As Date
    ''' <summary>
    ''' Interval in force when the last row was written; a smaller current interval makes
    ''' WriteLogRow replay the rows it had skipped.
    ''' </summary>
    Private LastLogInterval As Long
    ''' <summary>
    ''' Suffix for the next mid save, alternating between SuffixA and SuffixB; reset to SuffixA at
    ''' each start.
    ''' </summary>
    Private MidSaveSuffix As String
    Private SuffixA As String = "_A"
    Private SuffixB As String = "_B"
    ''' <summary>
    ''' When True, the next per-cycle call composes a row whatever time has passed. WriteLogRow then
    ''' accepts that row whatever the trigger state, discards the pre-trigger buffer and resets this
    ''' flag to False. Autosave and split checks are skipped while it is set.
    ''' </summary>
    Public OneSingleRow As Boolean 'nel Log Manuale memorizza una sola riga
    Public MYLOGMODE As LogModeEnum
    ''' <summary>
    ''' Pre-trigger rows with the newest at index 0, kept while the trigger condition is not met and
    ''' pruned to the last triggerModeLogging_sBefore seconds.
    ''' </summary>
    Private ManualModeFIFO_Log_Row_Buffer As New List(Of acquisizione)
    ''' <summary>
    ''' Rows passed over because they came sooner than the interval after the last written row,
    ''' newest at index 0. They are replayed when the interval shrinks and are cleared whenever a
    ''' row is written.
    ''' </summary>
    Private ManualModeFIFO_Acquisizioni_logger_Buffer As New List(Of acquisizione)
    ''' <summary>
    ''' Output selection; Gestione_Log_Start forces EBL alone when none is chosen, and logETL gates
    ''' every text-file operation through the ETL* helpers.
    ''' </summary>
    Private logEBL As Boolean
    Private logETL As Boolean
    Private logMDF As Boolean
    'SOTTOFORMA LOG: variabili provenienti da forma LOG___________
    Private MDFEXTENSION As String
    ''' <summary>
    ''' Both timers start at InizioLog and are compared against intervals given in seconds.
    ''' </summary>
    Private LastAutoSaveTime As Date
    Private LastStopAndRestartTime As Date
    ''' <summary>
    ''' False until the first accepted row has replaced the start time in InizioLog.
    ''' </summary>
    Private InizioLogIsSet As Boolean
    ''' <summary>
    ''' Set to Now at start and replaced once per run by the time of the first accepted row; it
    ''' feeds the relative time column and the names of mid-save and split files.
    ''' </summary>
    Public InizioLog As Date 'e' anche usato dalla forma che fa il log di una snapshot
    ''' <summary>
    ''' Intervals in milliseconds, converted from the seconds values at start.
    ''' </summary>
    Private Log_Interval_msec As Long
    Private AlternativeLog_Interval_msec As Long
    ''' <summary>
    ''' 0 writes the time column as seconds since InizioLog; 1 writes an absolute timestamp.
    ''' </summary>
    Private TimeOptionIndex As Integer
    Private LastTime As Date
    ''' <summary>
    ''' Seconds between mid saves; 0 or less disables them.
    ''' </summary>
    Public AutoSaveIntervalValue As Double
    ''' <summary>
    ''' Seconds between automatic splits; 0 or less disables them.
    ''' </summary>
    Public StopAndRestartIntervalValue As Double
    ''' <summary>
    ''' Seconds, clamped at start between the display update period and 60000.
    ''' </summary>
    Private LogTime As Double
    Private AlternativeLogTime As Double
    Private LogIDCAN As Boolean
    Private LogDescription As String
    Private LogTimeColumn As Boolean
    ''' <summary>
    ''' 0 uses each control's CustomTitle as the column name, 1 its factory name; tipo 11 controls
    ''' always use CustomTitle.
    ''' </summary>
    Private LogChannelNameCustom As Integer
    ''' <summary>
    ''' 1 prefixes column names with the device file name.
    ''' </summary>
    Private LogPrefixDeviceName As Integer
    ''' <summary>
    ''' True while Gestione_Log_Start builds the header; Log_ComposizioneRigaData refuses rows until
    ''' it is False.
    ''' </summary>
    Private StartingLog As Boolean
    ''' <summary>
    ''' When set, a final save asks the user for each file name.
    ''' </summary>
    Private CustomLogFileName As Boolean
    Private TempLogFile As String
    Private TempHeaderFile As String
    Private TempDataFile As String
    ''' <summary>
    ''' Visual Basic file number from FreeFile. The same number is reused for the header, data and
    ''' assembled files, with only one of them open at a time.
    ''' </summary>
    Private ModuloLog_FileNumber As Integer
    Private PlaySound As Boolean
    ''' <summary>
    ''' Replacement text for ';' (and, in the scaling block, ',') in names and units, so that they
    ''' cannot split a column.
    ''' </summary>
    Private SemicolonReplacement As String
    'FINE SOTTOFORMA LOG: variabili provenienti da forma LOG
    Private ColonneDifferentiGrafici(,) As Integer
    Public LastLogSecond As Long
    ''' <summary>
    ''' Rows written in the current run. While it is 0 the next valid row is always written, and a
    ''' save writes no files at all.
    ''' </summary>
    Public LogRows As Long
    '---------------------
    Public CondizionetriggerPerLoggare_memorizzata As Boolean
    Public triggerModeLogging As CalculatedChannel
    Public triggerModeLogging_LastGoodResultTime As Date
    Public triggerModeLogging_sBefore As Double
    ''' <summary>
    ''' When True, once rows exist every later row counts as valid even if the condition drops.
    ''' </summary>
    Public triggerModeLogging_forEver As Boolean
    ''' <summary>
    ''' Post-trigger tail in seconds; triggerModeLogging_sBefore is the pre-trigger history length
    ''' in seconds.
    ''' </summary>
    Public triggerModeLogging_sAfter As Double
    Public triggerModeAlternativeInterval_AlternativeInterval As Double
    Public triggerModeAlternativeInterval As CalculatedChannel
    Public triggerModeLoggingAlternativeInterval_sAfter As Double
    ''' <summary>
    ''' Interval chosen by the last per-cycle call, in milliseconds, exposed to other code.
    ''' </summary>
    Public Interval_Condition_Current_Value As Double
    ''' <summary>
    ''' Adds a part using the running log's column map. The map exists only after
    ''' Gestione_Log_Start, so an earlier call passes Nothing.
    ''' </summary>
    Sub AddPartToSession(primafinestra As Integer, ultimafinestra As Integer)
        MyLOGSESSION.AddPart(primafinestra, ultimafinestra, ColonneDifferentiGrafici)
    End Sub
    ''' <summary>
    ''' Per-cycle entry point while a log runs: it picks this sample's interval, performs any due
    ''' mid save or stop-and-restart, then composes and offers one row. It returns the result of
    ''' Log_ComposizioneRigaData when a row is composed and True otherwise. The one dataCorrente
    ''' value is used for every time check and for the row.
    ''' </summary>
    Function metodo_verifica_se_effettuare_il_log(primafinestra As Integer, ultimafinestra As Integer) As Boolean
        Dim ritorno As Boolean = True
        Dim dataCorrente As Date = Now
        Dim intervallo_usato As Long
        Dim soglia As Long = 0
        Dim dataCorrenteMisura As String

        ' With the alternative-interval trigger enabled, AlternativeLog_Interval_msec applies
        ' while its condition is true and for sAfter seconds after it was last true; without it
        ' the normal interval always applies.
        If triggerModeAlternativeInterval.Enabled Then
            dataCorrenteMisura = ""
            If triggerModeAlternativeInterval.GetCalculatedChannelBooleanResult(dataCorrenteMisura) Then
                intervallo_usato = AlternativeLog_Interval_msec 'Cambio periodo di acquisizione
                ' Recording the last true time is what lets the Else branch keep the alternative
                ' interval running after the condition falls.
                AlternativeIntervalLastTrueTime = dataCorrente
            Else
                Dim alternative_diff As Double
                ' Worked case with sAfter 2 and the condition last true at 100.0 s: at 101.5 s the
                ' difference is 1500 ms, not above 2000, so the alternative interval stays. At
                ' 102.5 s it is 2500 ms and the normal interval returns. Before the condition is
                ' ever true the last true time is Date's default value, so the normal interval is
                ' used.
                alternative_diff = LogService.TicksToMilliseconds(dataCorrente.Ticks) - LogService.TicksToMilliseconds(AlternativeIntervalLastTrueTime.Ticks)
                If alternative_diff <= triggerModeLoggingAlternativeInterval_sAfter * 1000 Then
                    intervallo_usato = AlternativeLog_Interval_msec 'Cambio periodo di acquisizione
                Else
                    intervallo_usato = Log_Interval_msec
                End If
            End If
        Else
            intervallo_usato = Log_Interval_msec
        End If

        Interval_Condition_Current_Value = intervallo_usato
        ' Autosave runs only for multi-row logging with a positive interval, so a single manual
        ' capture never triggers a save.
        If Not OneSingleRow And AutoSaveIntervalValue > 0 Then
            ' The interval is in seconds, compared in milliseconds. With AutoSaveIntervalValue
            ' 600, a call 600.2 s after LastAutoSaveTime runs a mid save and restarts the count
            ' from this call, so the period follows the timing of the calls.
            If LogService.TicksToMilliseconds(dataCorrente.Ticks) - LogService.TicksToMilliseconds(LastAutoSaveTime.Ticks) >= AutoSaveIntervalValue * 1000 Then
                Gestione_Log_Mid_Save(primafinestra, ultimafinestra)
                LastAutoSaveTime = dataCorrente
            End If
        End If
        'sliceSaveAndRestartMeasures...
        If Not OneSingleRow And StopAndRestartIntervalValue > 0 Then
            If LogService.TicksToMilliseconds(dataCorrente.Ticks) - LogService.TicksToMilliseconds(LastStopAndRestartTime.Ticks) >= StopAndRestartIntervalValue * 1000 Then
                Gestione_Log_End(primafinestra, ultimafinestra, True, "")
                ' Gestione_Log_Start resets InizioLog, the row counter, both buffers, the temp
                ' files and both timers, so the next file begins with its own header.
                ' LogService.LogFilesNumber is not reset, so split numbers keep growing across
                ' restarts.
                Gestione_Log_Start(LogService.MemIOArr(MYLOGMODE), primafinestra, ultimafinestra)
                ' Start had already set this timer to its own new InizioLog; here it is
                ' overwritten with this call's instant.
                LastStopAndRestartTime = dataCorrente
            End If
        End If

        ' A row is composed when at least soglia milliseconds have passed since the previous
        ' composition, or unconditionally for a single manual row. Spacing between written rows is
        ' enforced later by WriteLogRow against intervallo_usato.
        If LogService.TicksToMilliseconds(dataCorrente.Ticks) - LogService.TicksToMilliseconds(LastTime.Ticks) >= soglia Or OneSingleRow Then
            LastTime = dataCorrente
            ritorno = Log_ComposizioneRigaData(dataCorrente, primafinestra, ultimafinestra, intervallo_usato)
        End If
        Return ritorno
    End Function

    ''' <summary>
    ''' Final close of a run: Save with an empty suffix names the files after the current time and,
    ''' unless Splitted, may ask for names; then Stop deletes the temp files. The order matters
    ''' because Stop deletes TempLogFile and TempDataFile, which Save copies and moves.
    ''' </summary>
    Sub Gestione_Log_End(primafinestra As Integer, ultimafinestra As Integer, Splitted As Boolean, Optional ByRef SavedEBLFileName As String = "", Optional ByRef SavedMDFFileName As String = "")
        Gestione_Log_Save(primafinestra, ultimafinestra, "", SavedEBLFileName, SavedMDFFileName, False, Splitted)
        Gestione_Log_Stop(primafinestra, ultimafinestra)
    End Sub
    ''' <summary>
    ''' Writes an intermediate copy during a run without stopping it. Because MidSave is True, Save
    ''' skips the text and MDF branches and only hands the EBL path to the session's saving worker.
    ''' </summary>
    Sub Gestione_Log_Mid_Save(primafinestra As Integer, ultimafinestra As Integer)
        Gestione_Log_Save(primafinestra, ultimafinestra, MidSaveSuffix, "", "", True, False)
        ' Gestione_Log_Save closed the ETL channel first, so the data temp file is reopened in
        ' Append mode and the following rows continue it.
        Gestione_Log_Reopen_ETL(primafinestra, ultimafinestra)
        If PlaySound Then
            ' A failure to play the sound is only printed, so it never interrupts logging.
            Try
                My.Computer.Audio.Play(My.Resources.Save, AudioPlayMode.Background)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
        ' The first mid save writes <name>_A.EBL, the second <name>_B.EBL and the third _A again.
        ' Because the name is stamped with InizioLog, the two names stay fixed for the run, and
        ' each mid save overwrites the older of the two copies.
        If MidSaveSuffix = SuffixA Then
            MidSaveSuffix = SuffixB
        Else
            MidSaveSuffix = SuffixA
        End If
    End Sub
    ''' <summary>
    ''' Reopens TempDataFile in Append mode with the same file number; the window range is not used.
    ''' </summary>
    Sub Gestione_Log_Reopen_ETL(primafinestra As Integer, ultimafinestra As Integer)
        ETLFileOpen(ModuloLog_FileNumber, TempDataFile, OpenMode.Append, OpenAccess.Default, OpenShare.LockWrite)
    End Sub
    ''' <summary>
    ''' Produces the outputs of a final save, a split save (Splitted) or a mid save (MidSave).
    ''' Steps: assemble the text log from temp pieces, choose the folder and names, optionally ask
    ''' the user, then write ETL, EBL and MDF and record the folder in settings and registry. An
    ''' output that cannot reach its folder is written to the system temp folder under the same file
    ''' name. A final or split save ends by disposing the session unless its worker is busy.
    ''' </summary>
    Sub Gestione_Log_Save(primafinestra As Integer, ultimafinestra As Integer, Suffix As String, Optional ByRef SavedEBLFileName As String = "", Optional ByRef SavedMDFFileName As String = "", Optional MidSave As Boolean = False, Optional Splitted As Boolean = False)
        Dim start_Long As Long
        Dim end_long As Long
        Dim ETLLOGNAME As String
        Dim percorso_eccezione As String
        Dim EBLLOGNAME As String
        Dim finalETLFileName As String
        Dim mdfLogName As String
        Dim finalEBLFileName As String
        Dim finalMDFFileName As String
        Dim percorso_cartella_target As String

        ' A split save bumps the per-mode counter in LogService: the first split gets suffix _F1
        ' and the next _F2. The same counter drives the renaming in
        ' EliminoFileTemporaneiERinominoFileIntermedi.
        If Splitted Then
            LogService.LogFilesNumber(MYLOGMODE) += 1
            Suffix = "_F" & CStr(LogService.LogFilesNumber(MYLOGMODE)).Trim()
        End If

        start_Long = Environment.TickCount
        end_long = start_Long

        ETLLOGNAME = ""
        ' The ETL channel must be closed before its temp files can be copied, appended or moved.
        ' It is closed for every kind of save, which is why Gestione_Log_Mid_Save reopens it.
        ETLFileClose(ModuloLog_FileNumber)

        ' Final and split saves assemble the text log in this order: the header temp file, a blank
        ' line and the first acquisition time, the whole data temp file, then a blank line and the
        ' last acquisition time.
        If logETL And Not MidSave Then
            'prima o dopo sposto i file temporanei in un file definivo
            If System.IO.File.Exists(TempLogFile) Then
                Try
                    System.IO.File.Delete(TempLogFile)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If
            System.IO.File.Copy(TempHeaderFile, TempLogFile)
            ETLFileOpen(ModuloLog_FileNumber, TempLogFile, OpenMode.Append, OpenAccess.Default, OpenShare.LockWrite)
            ETLLogPrintLine(ModuloLog_FileNumber, " ")
            ' Times come from the session, whose start and end dates Gestione_Log_Start sets to
            ' the same instant.
            ETLLogPrintLine(ModuloLog_FileNumber, "First Acquisition Time : " & Format(MyLOGSESSION.Sessione_DataInizioSessione, "MMM/dd/yyyy") & " , " & Format(MyLOGSESSION.Sessione_DataInizioSessione, "HH:mm:ss"))
            ETLFileClose(ModuloLog_FileNumber)

            'Accodo sul fondo il file temporaneo dei dati
            Dim sr As System.IO.BinaryReader
            Dim sw As System.IO.BinaryWriter
            ' The data temp file is copied in chunks onto the end of the assembled file. Both
            ' streams are closed right after, so the file can be reopened by number for the
            ' trailer line.
            sr = New System.IO.BinaryReader(New System.IO.FileStream(TempDataFile, System.IO.FileMode.Open, System.IO.FileAccess.Read))
            sw = New System.IO.BinaryWriter(New System.IO.FileStream(TempLogFile, System.IO.FileMode.Append, System.IO.FileAccess.Write))
            ClientHelpers.ClientUtilityModule.AppendStreamInChunks(sr, sw)

            sr.Close()
            sw.Close()

            ETLFileOpen(ModuloLog_FileNumber, TempLogFile, OpenMode.Append, OpenAccess.Default, OpenShare.LockWrite)
            ETLLogPrintLine(ModuloLog_FileNumber, " ")
            ETLLogPrintLine(ModuloLog_FileNumber, "Last Acquisition Time : " & Format(MyLOGSESSION.Sessione_DataFineSessione, "MMM/dd/yyyy") & " , " & Format(MyLOGSESSION.Sessione_DataFineSessione, "HH:mm:ss"))
            ETLFileClose(ModuloLog_FileNumber)

            start_Long = Environment.TickCount
            end_long = start_Long
        End If

        ' Default folder is USER\<last device name>.USR under the directory from
        ' GET_Directory_Data_ECT. Snapshots go to its SNAPSHOTS subfolder, and other modes use it
        ' only when the folder stored in settings does not exist.
        percorso_eccezione = GET_Directory_Data_ECT("") & "\USER\" & ClientHelpers.ClientUtilityModule.LastDeviceName & ".USR"
        ' Names come from BuildLogFileName: an empty suffix stamps them with the current time, and
        ' a mid-save or split suffix stamps them with InizioLog.
        ETLLOGNAME = BuildLogFileName("ETL", Suffix)
        EBLLOGNAME = BuildLogFileName("EBL", Suffix)
        mdfLogName = BuildLogFileName(MDFEXTENSION, Suffix)

        ' If SNAPSHOTS cannot be created (the error is only printed), snapshot files fall back to
        ' the USR folder itself.
        If MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT Then
            If Not System.IO.Directory.Exists(percorso_eccezione & "\" & "SNAPSHOTS") Then
                Try
                    System.IO.Directory.CreateDirectory(percorso_eccezione & "\" & "SNAPSHOTS")
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If
            If System.IO.Directory.Exists(percorso_eccezione & "\" & "SNAPSHOTS") Then
                finalETLFileName = percorso_eccezione & "\" & "SNAPSHOTS" & "\" & ETLLOGNAME
                finalEBLFileName = percorso_eccezione & "\" & "SNAPSHOTS" & "\" & EBLLOGNAME
                finalMDFFileName = percorso_eccezione & "\" & "SNAPSHOTS" & "\" & mdfLogName
            Else
                finalETLFileName = percorso_eccezione & "\" & ETLLOGNAME
                finalEBLFileName = percorso_eccezione & "\" & EBLLOGNAME
                finalMDFFileName = percorso_eccezione & "\" & mdfLogName
            End If
        Else
            ' Reads the Directory key of this instance's section SezioneLog for the last device; a
            ' non-snapshot final ETL save writes that key back below.
            percorso_cartella_target = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, SezioneLog, "Directory", False)
            If System.IO.Directory.Exists(percorso_cartella_target) Then
                percorso_eccezione = percorso_cartella_target
            End If
            finalETLFileName = percorso_eccezione & "\" & ETLLOGNAME
            finalEBLFileName = percorso_eccezione & "\" & EBLLOGNAME
            finalMDFFileName = percorso_eccezione & "\" & mdfLogName
        End If

        ' The ByRef outputs receive the computed paths now. Later changes to the local names, from
        ' an empty log, a cancelled dialog or the temp-folder fallback, are not copied back.
        SavedEBLFileName = finalEBLFileName
        SavedMDFFileName = finalMDFFileName

        ' A run with no written rows produces no files: every name is blanked so all three write
        ' branches are skipped, yet the session is still disposed at the end of a final save.
        If LogRows = 0 Then
            finalETLFileName = ""
            ETLLOGNAME = ""
            finalEBLFileName = ""
            EBLLOGNAME = ""
            finalMDFFileName = ""
            mdfLogName = ""
        Else

            'SAVE ASK!!
            If CustomLogFileName And Not MidSave And Not Splitted And Not GetFreezeRayStatus() Then
                If logETL And Not MidSave Then
                    If Not SalvaFile(AppContext.AppContext.MainForm, finalETLFileName, AppContext.AppContext.LoadPhrase("CmdOpenFile", "SAVE_LOG_TITLE", Nothing), ETLLOGNAME, "ETL", "", percorso_eccezione, True) Then
                        finalETLFileName = ""
                        ETLLOGNAME = ""
                    End If
                End If

                If logEBL Then
                    If Not SalvaFile(AppContext.AppContext.MainForm, finalEBLFileName, AppContext.AppContext.LoadPhrase("CmdOpenFile", "SAVE_LOG_TITLE", Nothing), EBLLOGNAME, "EBL", "", percorso_eccezione, True) Then
                        finalEBLFileName = ""
                        EBLLOGNAME = ""
                    End If
                End If

                If logMDF And Not MidSave Then
                    If Not SalvaFile(AppContext.AppContext.MainForm, finalMDFFileName, AppContext.AppContext.LoadPhrase("CmdOpenFile", "SAVE_LOG_TITLE", Nothing), mdfLogName, MDFEXTENSION, "", percorso_eccezione, True) Then
                        finalMDFFileName = ""
                        mdfLogName = ""
                    End If
                End If
            End If
        End If

        start_Long = Environment.TickCount
        end_long = start_Long

        ' Text log write, final and split saves only. A non-snapshot final save stores the chosen
        ' folder in the SezioneLog settings and in the LogDirectory registry value, so the folder
        ' lookup above starts there next time.
        If logETL And finalETLFileName <> "" And Not MidSave Then
            Select Case MYLOGMODE
                Case LogModeEnum.STRIPCHARTSNAPSHOT
                Case Else
                    If Not MidSave And Not Splitted Then
                        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, SezioneLog, "Directory", FileModule.GetPath(finalETLFileName), False, False)
                        Try
                            CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("LogDirectory", FileModule.GetPath(finalETLFileName))
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                    End If
            End Select

            ' File.Move does not overwrite, so an existing file of that name is deleted first.
            If System.IO.File.Exists(finalETLFileName) Then
                Try
                    System.IO.File.Delete(finalETLFileName)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If

            Try
                System.IO.File.Move(TempLogFile, finalETLFileName)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)

                Dim pippo As String

                pippo = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetFileName(finalETLFileName))
                If System.IO.File.Exists(pippo) Then
                    Try
                        System.IO.File.Delete(pippo)
                    Catch ex2 As Exception
                        SuperDebugPrint(ex2.Message)
                    End Try
                End If

                Try
                    System.IO.File.Move(TempLogFile, pippo)
                Catch ex1 As Exception
                End Try
            End Try

            start_Long = Environment.TickCount
            end_long = start_Long

            ' Split files are collected in LogService's per-mode list so the final save can rename
            ' them. The list gets the intended path, because finalETLFileName is not changed by
            ' the fallback.
            If Splitted Then
                LogService.EtlLogFilesList(MYLOGMODE).Add(finalETLFileName)
            End If
            EliminoFileTemporaneiERinominoFileIntermedi(finalETLFileName, percorso_eccezione, MidSave, Splitted, LogService.EtlLogFilesList(MYLOGMODE))
        End If

        ' This branch runs for every mid save even when logEBL is False, since mid saves produce
        ' only an EBL copy.
        If (logEBL Or MidSave) And finalEBLFileName <> "" Then
            MyLOGSESSION.FlushThemAll()

            ' A mid save only prepares the session's saving worker with the target path; a final
            ' or split save writes the file directly with ScriviFileBinarioComplessivo.
            If MidSave Then
                MyLOGSESSION.PrepareSavingWorker(finalEBLFileName)
            Else
                ' Snapshots refresh each channel's Minimum and Maximum from the current chart
                ' limits just before writing.
                If MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT Then
                    ridefinisci_min_max_per_stripchart(primafinestra, ultimafinestra)
                End If
                ' If writing to the chosen folder fails, the file is written again to the system
                ' temp folder under the same name, replacing any file there. Unlike the text
                ' branch, the fallback path replaces finalEBLFileName and is what the split list
                ' receives.
                If Not MyLOGSESSION.ScriviFileBinarioComplessivo(finalEBLFileName) Then
                    Dim pippo As String
                    pippo = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetFileName(finalEBLFileName))
                    If System.IO.File.Exists(pippo) Then
                        Try
                            System.IO.File.Delete(pippo)
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                    End If
                    finalEBLFileName = pippo
                    MyLOGSESSION.ScriviFileBinarioComplessivo(finalEBLFileName)
                End If

                If Splitted Then
                    LogService.EblLogFilesList(MYLOGMODE).Add(finalEBLFileName)
                End If
                EliminoFileTemporaneiERinominoFileIntermedi(finalEBLFileName, percorso_eccezione, MidSave, Splitted, LogService.EblLogFilesList(MYLOGMODE))

                ' The folder is stored in a section and registry value chosen by mode:
                ' ManualLog/ManualLogDirectory for manual, BackGroundLog/BackGroundLogDirectory
                ' for fixed area, and Log/LogDirectory otherwise. Snapshots and split saves store
                ' nothing.
                Select Case MYLOGMODE
                    Case LogModeEnum.STRIPCHARTSNAPSHOT

                    Case LogModeEnum.MANUAL
                        If Not MidSave And Not Splitted Then
                            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "ManualLog", "Directory", FileModule.GetPath(finalEBLFileName), False, False)
                            Try
                                CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("ManualLogDirectory", FileModule.GetPath(finalEBLFileName))
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                            End Try
                        End If
                    Case LogModeEnum.FIXEDAREA
                        If Not MidSave And Not Splitted Then
                            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "BackGroundLog", "Directory", FileModule.GetPath(finalEBLFileName), False, False)
                            Try
                                CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("BackGroundLogDirectory", FileModule.GetPath(finalEBLFileName))
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                            End Try
                        End If
                    Case Else
                        If Not MidSave And Not Splitted Then
                            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "Directory", FileModule.GetPath(finalEBLFileName), False, False)
                            Try
                                CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("LogDirectory", FileModule.GetPath(finalEBLFileName))
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                            End Try
                        End If
                End Select
            End If

            start_Long = Environment.TickCount
            end_long = start_Long
        End If

        ' Mirrors the EBL branch for final and split saves, including the snapshot limit refresh,
        ' the temp-folder fallback and the split list; mid saves skip it.
        If logMDF And finalMDFFileName <> "" And Not MidSave Then
            MyLOGSESSION.FlushThemAll()

            If MidSave Then
                MyLOGSESSION.ScriviFileMDFComplessivo(finalMDFFileName)
            Else
                If MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT Then
                    ridefinisci_min_max_per_stripchart(primafinestra, ultimafinestra)
                End If

                If Not MyLOGSESSION.ScriviFileMDFComplessivo(finalMDFFileName) Then
                    Dim pippo As String
                    pippo = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetFileName(finalMDFFileName))
                    If System.IO.File.Exists(pippo) Then
                        Try
                            System.IO.File.Delete(pippo)
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                    End If
                    finalMDFFileName = pippo
                    MyLOGSESSION.ScriviFileMDFComplessivo(finalMDFFileName)
                End If

                If Splitted Then
                    LogService.MdfLogFilesList(MYLOGMODE).Add(finalMDFFileName)
                End If
                EliminoFileTemporaneiERinominoFileIntermedi(finalMDFFileName, percorso_eccezione, MidSave, Splitted, LogService.MdfLogFilesList(MYLOGMODE))
            End If

            Select Case MYLOGMODE
                Case LogModeEnum.STRIPCHARTSNAPSHOT
                Case LogModeEnum.MANUAL
                    If Not MidSave And Not Splitted Then
                        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "ManualLog", "Directory", FileModule.GetPath(finalMDFFileName), False, False)
                        Try
                            CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("ManualLogDirectory", FileModule.GetPath(finalMDFFileName))
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                    End If
                Case LogModeEnum.FIXEDAREA
                    If Not MidSave And Not Splitted Then
                        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "BackGroundLog", "Directory", FileModule.GetPath(finalMDFFileName), False, False)
                        Try
                            CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("BackGroundLogDirectory", FileModule.GetPath(finalMDFFileName))
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                    End If
                Case Else
                    If Not MidSave And Not Splitted Then
                        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "Directory", FileModule.GetPath(finalMDFFileName), False, False)
                        Try
                            CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("LogDirectory", FileModule.GetPath(finalMDFFileName))
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                    End If
            End Select

            start_Long = Environment.TickCount
            end_long = start_Long
        End If

        ' Mid saves keep the session alive for the run that continues.
        If MidSave Then Exit Sub
        If Not MyLOGSESSION Is Nothing Then
            ' While the saving worker is busy the session is not disposed here.
            If MyLOGSESSION.SavingWorkerISBusy Then
                Exit Sub 'il mydispose verra fatto dalla routine di terminazione
            End If

            'importante: siccome l'evento SavingProcessFinished viene lanciato da un thread a parte le chiamate a 
            'dispose dovranno essere bufferizzate, e di conseguenza anche l'eventuale modifica di SessioneLog
            Try
                ' Exceptions from disposing the session are swallowed, so the save still returns
                ' normally.
                MyLOGSESSION.Dispose()
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' File housekeeping after a save, for the general log only. A final save renames the split
    ''' files collected during the run to the final name plus a zero-padded _F&lt;n&gt;, and renames
    ''' the final file to the next number. Final and split saves delete the run's _A/_B mid-save
    ''' copies. Mid saves and other modes return at once.
    ''' </summary>
    Public Sub EliminoFileTemporaneiERinominoFileIntermedi(fullfilename As String, PercorsoDefault As String, MidSave As Boolean, Splitted As Boolean, SplittedFileList As List(Of String))
        Dim Estensione As String
        Dim calculFileName As String

        ' Extension without the dot, such as "ETL", used in the search patterns so each output
        ' format is handled separately.
        Estensione = IO.Path.GetExtension(fullfilename).Replace(".", "")

        Select Case MYLOGMODE
            Case LogModeEnum.GENERAL
                calculFileName = "LOG"
            Case Else
                Exit Sub
        End Select
        'eliminiamo i file temporanei lasciando perdere i file finali

        If MidSave Then
            Exit Sub
        End If

        Dim len As Integer
        Dim cartella As String
        Dim nomeBase As String

        ' Pad width is the digit count of the split counter. With 12 splits it is 2, so F3 becomes
        ' F03 and the final file becomes _F13, and the names sort in order as text.
        len = CStr(LogService.LogFilesNumber(MYLOGMODE)).Trim.Length
        cartella = IO.Path.GetDirectoryName(fullfilename)
        nomeBase = IO.Path.GetFileNameWithoutExtension(fullfilename)

        ' Only a final save renames; a split save goes straight to the _A/_B cleanup.
        If Not Splitted Then
            'Log standard
            Dim tmpstring As String
            tmpstring = calculFileName
            Dim FILES() As String

            ' Candidates are files in PercorsoDefault starting with LOG and carrying this
            ' extension; only those listed in SplittedFileList are touched.
            FILES = IO.Directory.GetFiles(PercorsoDefault, tmpstring & "*." & Estensione)

            For i As Integer = 0 To FILES.Length - 1

                Try
                    Dim CurFile As String, partEAF() As String, partA As String, partB As String, partC As String, partD As String
                    CurFile = IO.Path.GetFileNameWithoutExtension(FILES(i))
                    ' Example with pad width 2: LOG<stamp1>_F3.ETL splits on "_" into two parts,
                    ' and "F3" loses its first character to give "3". That pads to "_F03", and the
                    ' file moves to <folder of the final file>\<final name>_F03.ETL. Names with
                    ' more or fewer underscores are left alone, and an existing target is deleted
                    ' first.
                    If SplittedFileList.Contains(FILES(i)) Then
                        partEAF = CurFile.Split("_"c)
                        If partEAF.Length = 2 Then
                            partA = partEAF(1)
                            partB = partA.Substring(1, partA.Length - 1)
                            partC = "_F" & partB.Trim.PadLeft(len, "0"c)
                            partD = cartella & "\" & nomeBase & partC & "." & Estensione
                            If FILES(i) <> partD Then
                                If System.IO.File.Exists(partD) Then
                                    System.IO.File.Delete(partD)
                                End If
                                Try
                                    System.IO.File.Move(FILES(i), partD)
                                Catch ex As Exception
                                    SuperDebugPrint(ex.Message)
                                End Try
                            End If
                        End If
                    End If
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            Next

            ' After splits, the final file is numbered one past the counter: with 12 splits,
            ' LOG<stamp2>.ETL becomes LOG<stamp2>_F13.ETL. Runs without splits keep the plain
            ' name.
            If LogService.LogFilesNumber(MYLOGMODE) > 0 Then
                Dim partA As String, partD As String
                partA = fullfilename
                partD = cartella & "\" & nomeBase & "_F" & CStr(LogService.LogFilesNumber(MYLOGMODE) + 1).Trim.PadLeft(len, "0"c) & "." & Estensione
                If partA <> partD Then
                    If System.IO.File.Exists(partD) Then
                        System.IO.File.Delete(partD)
                    End If
                    Try
                        ' Rename is the Visual Basic file rename; a failure is only printed and
                        ' the file keeps its plain name.
                        Rename(partA, partD)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If
            End If
        End If

        ' Mid-save copies are named from InizioLog. So LOG plus its 14-digit stamp plus exactly _A
        ' or _B marks this run's copies, and any other tail after the stamp, such as _F2, is kept.
        Dim tmpstring1 As String
        tmpstring1 = calculFileName & Format(InizioLog, "yyyyMMddHHmmss")

        Dim FILES1() As String
        FILES1 = IO.Directory.GetFiles(PercorsoDefault, tmpstring1 & "*." & Estensione)

        For i As Integer = 0 To FILES1.Length - 1

            Try
                Dim CurFile As String, partEB As String
                CurFile = IO.Path.GetFileNameWithoutExtension(FILES1(i))
                If CurFile.Length > tmpstring1.Length Then
                    partEB = CurFile.Substring(tmpstring1.Length, CurFile.Length - tmpstring1.Length)
                    If partEB = "_A" Or partEB = "_B" Then
                        If System.IO.File.Exists(FILES1(i)) Then
                            System.IO.File.Delete(FILES1(i))
                        End If
                    End If
                End If
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        Next
    End Sub
    '''''''''
    Sub Gestione_Log_Stop(primafinestra As Integer, ultimafinestra As Integer)
        ' Ends a run without writing anything: it closes the current part's binary writers,
        ' deletes the three temp files and the temp folder contents, turns the status indicators
        ' off and resets the counters. Each delete is wrapped in Try, so a missing or locked file
        ' only prints a message.
        If Not MyLOGSESSION Is Nothing Then
            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).CloseBinaryWriters()
        End If

        Try
            If Not TempLogFile Is Nothing Then
                System.IO.File.Delete(TempLogFile)
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        Try
            If Not TempHeaderFile Is Nothing Then
                System.IO.File.Delete(TempHeaderFile)
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        Try
            If Not TempDataFile Is Nothing Then
                System.IO.File.Delete(TempDataFile)
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        Try
            CleanTempLogDirectory(primafinestra, ultimafinestra)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        ' The clock and manual-log indicators change only for the general and manual modes;
        ' snapshots change nothing.
        Select Case MYLOGMODE
            Case LogModeEnum.STRIPCHARTSNAPSHOT
            Case LogModeEnum.GENERAL
                MainWindow.MainWindowModule.SetF3LogClockStill()
            Case LogModeEnum.MANUAL
                MainWindow.MainWindowModule.SetManualLogOff()
        End Select

        Select Case MYLOGMODE
            Case LogModeEnum.GENERAL
                AppContext.AppContext.MainForm.SBL_LogGeneraleInfo.Text = ""
                AppContext.AppContext.MainForm.SBL_LogGeneraleInfo.Visible = False
                LogService.RefreshLogIndicators()
            Case LogModeEnum.MANUAL
                AppContext.AppContext.MainForm.SBL_LogManualeInfo.Text = ""
                AppContext.AppContext.MainForm.SBL_LogManualeInfo.Visible = False
                LogService.RefreshLogIndicators()
        End Select

        ' With LogRows back at 0, a later save without new rows writes no files.
        LastLogSecond = 0
        LogRows = 0
    End Sub
    ''' <summary>
    ''' Starts a run: sets the temp file names, clears the temp folder, copies the setup values and
    ''' creates a new session. It then writes the text header and scaling block, builds the column
    ''' map, sets the intervals, and resets counters, buffers and timers.
    ''' </summary>
    Sub Gestione_Log_Start(LogParametersVariable As LogParameters, primafinestra As Integer, ultimafinestra As Integer)
        Dim LOG_DISPLAY_C_FILE_EBL_HeaderInfo As String
        Dim separatore As String

        MidSaveSuffix = SuffixA
        ' Three temp files sit in the mode's temp folder: log0.tmp gets the header, log1.tmp gets
        ' the scaling block, titles and rows, and log.tmp is the file assembled at save time. In
        ' general mode they are named _AGENERALlog0.tmp and so on.
        TempHeaderFile = GetTempLogDirectory(primafinestra, ultimafinestra) & "\" & "_A" & Trim(MYLOGMODE.ToString) & "log0.tmp"
        TempDataFile = GetTempLogDirectory(primafinestra, ultimafinestra) & "\" & "_A" & Trim(MYLOGMODE.ToString) & "log1.tmp"
        TempLogFile = GetTempLogDirectory(primafinestra, ultimafinestra) & "\" & "_A" & Trim(MYLOGMODE.ToString) & "log.tmp"

        ' Each delete failure, including a missing file, is only printed.
        Try
            System.IO.File.Delete(TempLogFile)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        Try
            System.IO.File.Delete(TempHeaderFile)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        Try
            System.IO.File.Delete(TempDataFile)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        ' Unlike the call in Gestione_Log_Stop, this one is not wrapped in Try, so an error
        ' deleting a Part folder reaches the caller of Gestione_Log_Start.
        CleanTempLogDirectory(primafinestra, ultimafinestra)

        LOG_DISPLAY_C_FILE_EBL_HeaderInfo = ""
        StartingLog = True
        ' FreeFile returns an unused Visual Basic file number for this run's text files.
        ModuloLog_FileNumber = FreeFile()

        'Valori provenienti da form_setuplog LOG_DISPLAY
        PlaySound = LogParametersVariable.formaSetupLog_PlaySound
        SemicolonReplacement = LogParametersVariable.formaSetupLog_puntoevirgola_Text
        LogDescription = LogParametersVariable.formaSetupLog_LogDesc_Text
        ' Val reads the leading number with "." as the decimal point and gives 0 for text that
        ' does not start with one.
        AutoSaveIntervalValue = Val(LogParametersVariable.formaSetupLog_AutoSaveIntervalValue_text)
        StopAndRestartIntervalValue = Val(LogParametersVariable.formaSetupLog_StopAndRestartIntervalValue_text)
        CustomLogFileName = LogParametersVariable.formaSetupLog_CustomLogFileName
        LogTimeColumn = True
        If LogParametersVariable.formaSetupLog_Topt_0_Checked Then
            TimeOptionIndex = 0
        Else
            TimeOptionIndex = 1
        End If

        If LogParametersVariable.formaSetupLog_DeviceNameAsPrefixToChannelName_Checked Then
            LogPrefixDeviceName = 1
        Else
            LogPrefixDeviceName = 0
        End If

        ' Inverse encoding: the custom-title option checked gives 0, which stampa_scale and
        ' stampa_prime_righe_log read as "use CustomTitle".
        If LogParametersVariable.formaSetupLog_channelname_customtitle_option_Checked Then
            LogChannelNameCustom = 0
        Else
            LogChannelNameCustom = 1
        End If

        If LogParametersVariable.formaSetupLog_idcaninfile_Checked Then
            LogIDCAN = True
        Else
            LogIDCAN = False
        End If

        ' Empty text gives 0, which the clamp below raises to the display update period.
        If LogParametersVariable.formaSetupLog_LogTime_Text <> "" Then
            LogTime = Val(LogParametersVariable.formaSetupLog_LogTime_Text)
        Else
            LogTime = 0
        End If
        ' LogTime is bounded by the display update period and by 60000 s. With UpdateIntervalMs
        ' 200, both "0.05" and an empty field become 0.2 s, which is 200 ms once converted below,
        ' and "70000" becomes 60000.
        If LogTime < MainWindow.MainWindowModule.UpdateIntervalMs / 1000 Then
            LogTime = MainWindow.MainWindowModule.UpdateIntervalMs / 1000
        ElseIf LogTime > 60000 Then
            LogTime = 60000
        End If

        If LogParametersVariable.formaSetupLog_LogAlternativeTime_Text <> "" Then
            AlternativeLogTime = Val(LogParametersVariable.formaSetupLog_LogAlternativeTime_Text)
        Else
            AlternativeLogTime = 0
        End If

        ' The alternative interval is bounded the same way.
        If AlternativeLogTime < MainWindow.MainWindowModule.UpdateIntervalMs / 1000 Then
            AlternativeLogTime = MainWindow.MainWindowModule.UpdateIntervalMs / 1000
        ElseIf AlternativeLogTime > 60000 Then
            AlternativeLogTime = 60000
        End If

        logEBL = LogParametersVariable.formaSetupLog_EBL_Checked
        logETL = LogParametersVariable.formaSetupLog_ETL_Checked
        logMDF = LogParametersVariable.formaSetupLog_MDF_Checked
        MDFEXTENSION = LogParametersVariable.formaSetupLog_MDF_Extension
        ' With no output selected, the run still records, as EBL only.
        If Not logEBL And Not logETL And Not logMDF Then
            logEBL = True
            logETL = False
            logMDF = False
        End If
        '----------LogEnd----------
        InizioLogIsSet = False
        ' InizioLogIsSet is cleared so that the first accepted row replaces this start time.
        InizioLog = Now 'Log_StartDateTime
        ' A new session per run; the previous one was disposed by the save unless its saving
        ' worker was busy.
        MyLOGSESSION = New LoggerSessionClass(MYLOGMODE, logEBL, logETL, logMDF, InizioLog)
        MyLOGSESSION.Sessione_ParteCorrente = 0
        ' OpenMode.Output creates or truncates the header temp file. With ETL off, this and every
        ' ETL print do nothing, but the session header string is still built.
        ETLFileOpen(ModuloLog_FileNumber, TempHeaderFile, OpenMode.Output, OpenAccess.Default, OpenShare.LockWrite)
        MyLOGSESSION.Sessione_Intestazione = ""
        MyLOGSESSION.Sessione_Descrizione = ""
        separatore = New String("_"c, 80)

        Dim iiLogChan As Integer
        ' Each window in range that passes the log filter and has at least one active updatable
        ' control adds to both the file and Sessione_Intestazione: a separator, its DatabaseName
        ' and the lines BuildReportLines prepared.
        For iiLogChan = primafinestra To ultimafinestra
            If MelriZaCommonModule.FormStates(iiLogChan).Loaded And (MelriZaCommonModule.FormStates(iiLogChan).LogEnable Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Then
                ' Window filter used throughout the class, where And binds before Or. Windows with
                ' DataRight_LogSignalStripChart are logged only in FIXEDAREA and
                ' STRIPCHARTSNAPSHOT; windows without it are logged in every mode except
                ' FIXEDAREA. Windows must also be loaded and log-enabled, except that snapshots
                ' ignore LogEnable.
                If MelriZaCommonModule.ItemControllers(iiLogChan).DataRight_LogSignalStripChart And (MYLOGMODE = LogModeEnum.FIXEDAREA Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Or Not MelriZaCommonModule.ItemControllers(iiLogChan).DataRight_LogSignalStripChart And Not (MYLOGMODE = LogModeEnum.FIXEDAREA) Then
                    App.DeviceStatus.CalibrationTools.RenumberControlsOrder(iiLogChan)
                    If MelriZaCommonModule.FormStates(iiLogChan).QuantitaOggettiFinestra > 0 Then
                        If App.DeviceStatus.CalibrationTools.CountActiveUpdatableControls(iiLogChan) > 0 Then
                            ETLLogPrintLine(ModuloLog_FileNumber, " " & separatore)
                            MyLOGSESSION.Sessione_Intestazione = MyLOGSESSION.Sessione_Intestazione & separatore & vbCrLf
                            ETLLogPrintLine(ModuloLog_FileNumber, " " & Trim(MelriZaCommonModule.FormStates(iiLogChan).DatabaseName) & vbCrLf)
                            MyLOGSESSION.Sessione_Intestazione = MyLOGSESSION.Sessione_Intestazione & MelriZaCommonModule.FormStates(iiLogChan).DatabaseName & vbCrLf & vbCrLf
                            App.DeviceStatus.CalibrationTools.BuildReportLines(iiLogChan)
                            ' Element 0 of ExcludedTitles is skipped; lines start at index 1.
                            For iic As Integer = 1 To UBound(App.DeviceStatus.CalibrationTools.ExcludedTitles)
                                ETLLogPrintLine(ModuloLog_FileNumber, " " & Trim(App.DeviceStatus.CalibrationTools.ExcludedTitles(iic)))
                                MyLOGSESSION.Sessione_Intestazione = MyLOGSESSION.Sessione_Intestazione & App.DeviceStatus.CalibrationTools.ExcludedTitles(iic) & vbCrLf
                            Next
                            ETLLogPrintLine(ModuloLog_FileNumber, " " & separatore & vbCrLf)
                            MyLOGSESSION.Sessione_Intestazione = MyLOGSESSION.Sessione_Intestazione & separatore & vbCrLf & vbCrLf 'sessione intestazione includerà tutta l'intestazione di seguito.
                        End If
                    End If
                End If
            End If
        Next

        ' The description ends the header in the file and in the session header, and is also kept
        ' as Sessione_Descrizione.
        ETLLogPrintLine(ModuloLog_FileNumber, LogDescription)
        MyLOGSESSION.Sessione_Descrizione = LogDescription
        MyLOGSESSION.Sessione_Intestazione &= LogDescription
        MyLOGSESSION.Sessione_DataInizioSessione_Flag = False

        MyLOGSESSION.Sessione_DataInizioSessione = Now
        MyLOGSESSION.Sessione_DataFineSessione = MyLOGSESSION.Sessione_DataInizioSessione

        ETLFileClose(ModuloLog_FileNumber)
        ' The header file is closed and the data file is opened under the same number. Everything
        ' printed from here on (scaling block, titles, rows) goes to the data temp file, which the
        ' save appends after the header.
        ETLFileOpen(ModuloLog_FileNumber, TempDataFile, OpenMode.Output, OpenAccess.Default, OpenShare.LockWrite)
        ' The log's columns, counted from 1: each control of the windows logged, (its ID, its window).
        Dim columns = (From w In Enumerable.Range(primafinestra, ultimafinestra - primafinestra + 1) Where MelriZaCommonModule.ControlCache.ContainsKey(w) From c In MelriZaCommonModule.ControlCache(w).Values Select New Integer() {c.ID, w}).ToList()
        ' The map is 1-based: row k holds the control id in column 1 and its window in column 2,
        ' and row 0 is unused. With two windows holding 3 and 2 cached controls, Count is 5 and
        ' rows 1 to 5 are filled in window order.
        ReDim ColonneDifferentiGrafici(columns.Count, 2)
        For i As Integer = 1 To columns.Count
            ColonneDifferentiGrafici(i, 1) = columns(i - 1)(0)
            ColonneDifferentiGrafici(i, 2) = columns(i - 1)(1)
        Next
        ' The first part has index 0, matching Sessione_ParteCorrente above; stampa_scale fills
        ' that part's Channels table and CurrentPartControls.
        MyLOGSESSION.AddPart(primafinestra, ultimafinestra, ColonneDifferentiGrafici)
        ' The scaling block comes before the title lines, and both walk the map in the same order
        ' as Log_ComposizioneRigaData.
        stampa_scale(primafinestra, ultimafinestra)
        stampa_prime_righe_log(primafinestra, ultimafinestra)

        StartingLog = False

        ' Seconds become milliseconds: 0.5 s gives 500.
        Log_Interval_msec = CLng(LogTime * 1000)
        AlternativeLog_Interval_msec = CLng(AlternativeLogTime * 1000)
        ' LastTime starts now, so the first per-cycle call measures from the start.
        LastTime = Now
        Select Case MYLOGMODE
            Case LogModeEnum.STRIPCHARTSNAPSHOT
            Case LogModeEnum.GENERAL
                MainWindow.MainWindowModule.SetF3LogClockOn()
            Case LogModeEnum.MANUAL
                MainWindow.MainWindowModule.SetManualLogOn()
        End Select

        LastLogSecond = 0
        LogRows = 0

        'memorizzazioni supplementari
        ManualModeFIFO_Log_Row_Buffer.Clear()
        ManualModeFIFO_Acquisizioni_logger_Buffer.Clear()
        LastLogInterval = 0

        ' If a trigger's channel list cannot be resolved, that trigger is disabled for this run
        ' and rows are logged without it.
        If triggerModeLogging.Enabled Then
            If Not triggerModeLogging.GetChannelList(AppContext.AppContext.MainForm, True, AppContext.AppContext.AlterDeviceMode) Then
                triggerModeLogging.Enabled = False
            End If
        End If
        If triggerModeAlternativeInterval.Enabled Then
            If Not triggerModeAlternativeInterval.GetChannelList(AppContext.AppContext.MainForm, True, AppContext.AppContext.AlterDeviceMode) Then
                triggerModeAlternativeInterval.Enabled = False
            End If
        End If

        ' Both timers count from the start, so the first autosave or split comes one full interval
        ' after Start.
        LastAutoSaveTime = InizioLog
        LastStopAndRestartTime = InizioLog
    End Sub
    ''' <summary>
    ''' Returns the mode's temp folder under the system temp path, creating it on demand.
    ''' Path.GetTempPath ends with a separator, so "_ECTLog" joins directly. The subfolder is
    ''' General, BackGround, Manual, Display&lt;first window&gt; or Display&lt;first
    ''' window&gt;\SripChartSnapshot; any other mode uses _ECTLog itself.
    ''' </summary>
    Private Function GetTempLogDirectory(primafinestra As Integer, ultimafinestra As Integer) As String
        Dim percorso_temporaneo As String

        percorso_temporaneo = System.IO.Path.GetTempPath() & "_ECTLog"
        If Not System.IO.Directory.Exists(percorso_temporaneo) Then System.IO.Directory.CreateDirectory(percorso_temporaneo)
        Select Case MYLOGMODE
            Case LogModeEnum.GENERAL
                percorso_temporaneo &= "\General"
                If Not System.IO.Directory.Exists(percorso_temporaneo) Then System.IO.Directory.CreateDirectory(percorso_temporaneo)
            Case LogModeEnum.FIXEDAREA
                percorso_temporaneo &= "\BackGround"
                If Not System.IO.Directory.Exists(percorso_temporaneo) Then System.IO.Directory.CreateDirectory(percorso_temporaneo)
            Case LogModeEnum.MANUAL
                percorso_temporaneo &= "\Manual"
                If Not System.IO.Directory.Exists(percorso_temporaneo) Then System.IO.Directory.CreateDirectory(percorso_temporaneo)
            Case LogModeEnum.ONE
                percorso_temporaneo &= "\Display" & CStr(primafinestra).Trim()
                If Not System.IO.Directory.Exists(percorso_temporaneo) Then System.IO.Directory.CreateDirectory(percorso_temporaneo)
            Case LogModeEnum.STRIPCHARTSNAPSHOT
                percorso_temporaneo &= "\Display" & CStr(primafinestra).Trim() & "\SripChartSnapshot"
                If Not System.IO.Directory.Exists(percorso_temporaneo) Then System.IO.Directory.CreateDirectory(percorso_temporaneo)
        End Select
        Return percorso_temporaneo
    End Function
    ''' <summary>
    ''' Clears the mode's temp area. It deletes, with their contents, the subfolders starting with
    ''' "Part" in the mode folder (for snapshots, the whole SripChartSnapshot folder), then the
    ''' loose files of the mode temp folder. A file delete error is only printed; a folder delete
    ''' error is not caught here.
    ''' </summary>
    Private Sub CleanTempLogDirectory(primafinestra As Integer, ultimafinestra As Integer)
        Dim percorso_temporaneo As String
        Dim ECTTempDirinfos As IO.DirectoryInfo
        Dim ECTtempdir_subdir_info As IO.DirectoryInfo
        Dim log_display_temp_dir As String
        Dim a_info As IO.DirectoryInfo
        Dim ECTTempDir As IO.DirectoryInfo
        Dim filesondir() As IO.FileInfo
        Dim fisiSondir As IO.FileInfo

        percorso_temporaneo = System.IO.Path.GetTempPath() & "_ECTLog"
        If Not System.IO.Directory.Exists(percorso_temporaneo) Then System.IO.Directory.CreateDirectory(percorso_temporaneo)

        'VADO A CANCELLARE
        ECTTempDirinfos = New System.IO.DirectoryInfo(percorso_temporaneo)
        Select Case MYLOGMODE
            Case LogModeEnum.GENERAL
                For Each ECTtempdir_subdir_info In ECTTempDirinfos.GetDirectories()
                    If ECTtempdir_subdir_info.Name = "General" Then
                        a_info = New System.IO.DirectoryInfo(ECTtempdir_subdir_info.FullName)
                        For Each ECTTempDir In a_info.GetDirectories
                            If ECTTempDir.Name.StartsWith("Part") Then
                                'kill cartella con figli
                                ECTTempDir.Delete(True)
                            End If
                        Next
                    End If
                Next
            Case LogModeEnum.FIXEDAREA
                For Each ECTtempdir_subdir_info In ECTTempDirinfos.GetDirectories()
                    If ECTtempdir_subdir_info.Name = "BackGround" Then
                        a_info = New System.IO.DirectoryInfo(ECTtempdir_subdir_info.FullName)
                        For Each ECTTempDir In a_info.GetDirectories
                            If ECTTempDir.Name.StartsWith("Part") Then
                                'kill cartella con figli
                                ECTTempDir.Delete(True)
                            End If
                        Next
                    End If
                Next
            Case LogModeEnum.MANUAL
                For Each ECTtempdir_subdir_info In ECTTempDirinfos.GetDirectories()
                    If ECTtempdir_subdir_info.Name = "Manual" Then
                        a_info = New System.IO.DirectoryInfo(ECTtempdir_subdir_info.FullName)
                        For Each ECTTempDir In a_info.GetDirectories
                            If ECTTempDir.Name.StartsWith("Part") Then
                                'kill cartella con figli
                                ECTTempDir.Delete(True)
                            End If
                        Next
                    End If
                Next
            Case LogModeEnum.ONE
                For Each ECTtempdir_subdir_info In ECTTempDirinfos.GetDirectories()
                    If ECTtempdir_subdir_info.Name = "Display" & CStr(primafinestra).Trim() Then
                        a_info = New System.IO.DirectoryInfo(ECTtempdir_subdir_info.FullName)
                        For Each ECTTempDir In a_info.GetDirectories
                            If ECTTempDir.Name.StartsWith("Part") Then
                                'kill cartella con figli
                                ECTTempDir.Delete(True)
                            End If
                        Next
                    End If
                Next
            Case LogModeEnum.STRIPCHARTSNAPSHOT
                For Each ECTtempdir_subdir_info In ECTTempDirinfos.GetDirectories()
                    If ECTtempdir_subdir_info.Name = "Display" & CStr(primafinestra).Trim() Then
                        a_info = New System.IO.DirectoryInfo(ECTtempdir_subdir_info.FullName)
                        For Each ECTTempDir In a_info.GetDirectories
                            If ECTTempDir.Name = "SripChartSnapshot" Then
                                'kill cartella con figli
                                ECTTempDir.Delete(True)
                            End If
                        Next
                    End If
                Next
        End Select
        ' GetTempLogDirectory recreates the snapshot folder just deleted, so the file pass below
        ' always finds a folder.
        log_display_temp_dir = GetTempLogDirectory(primafinestra, ultimafinestra)
        ECTTempDirinfos = New System.IO.DirectoryInfo(log_display_temp_dir)

        filesondir = ECTTempDirinfos.GetFiles()
        For Each fisiSondir In filesondir
            Try
                fisiSondir.Delete()
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Builds one text line: an optional time cell, then each value string followed by " ; ", so
    ''' the line ends with a separator.
    ''' </summary>
    Private Function FormatAcquisitionRow(riga As acquisizione) As String
        Dim h As String = ""

        Dim stringa_al_secondo As String
        Dim separatore As String
        Dim stringa_al_secondo_millesimi As String

        If LogTimeColumn Then
            If TimeOptionIndex = 0 Then
                ' Relative time: a row 1500 ms after InizioLog gives 1.5, formatted with 3
                ' decimals. Its "." is replaced by GET_SEPARATORE(), so the decimal mark follows
                ' that setting.
                stringa_al_secondo = NUM_to_STRINGA_decimali((LogService.TicksToMilliseconds(riga.Tempo_Date.Ticks) - LogService.TicksToMilliseconds(InizioLog.Ticks)) / 1000, 3)
                separatore = GET_SEPARATORE()
                SostituisciStringa(stringa_al_secondo, ".", separatore)
                h = h & stringa_al_secondo & " ; "
            Else
                ' Absolute time uses the row's own date, with milliseconds.
                stringa_al_secondo_millesimi = riga.Tempo_Date.ToString("yyyy/MM/dd HH:mm:ss.fff")
                h = h & stringa_al_secondo_millesimi & " ; "
            End If
        Else
            h = ""
        End If

        For iT As Integer = 0 To UBound(riga.valoriS)
            h = h & riga.valoriS(iT) & " ; "
        Next

        Return h
    End Function
    ''' <summary>
    ''' Reads each logged control into the current part's Temp_ValoriDECU, Temp_ValoriL and
    ''' Temp_ValoriS arrays in map order, updates trigger edges and appends the marker cell. It then
    ''' copies the arrays into a new acquisizione for WriteLogRow. Returns False without writing
    ''' while the header is being built, when the part has no logged channels, or when no logged
    ''' control read successfully.
    ''' </summary>
    Private Function Log_ComposizioneRigaData(dataMisura As Date, primafinestra As Integer, ultimafinestra As Integer, intervallo_usato As Long) As Boolean
        Dim c As Integer
        Dim cp As Integer
        Dim CPRJmenoUno As Integer
        Dim finestra As Integer
        Dim payload10 As Boolean
        Dim CHprjVAr_actual_num As Integer
        Dim CurCondVal As Boolean
        Dim caso2 As Boolean
        Dim rigaValori As acquisizione
        Dim cx As CtrlWinClass
        Dim aa As String

        If StartingLog Then
            Return False
        End If

        If MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).conteggioCanaliLoggati = 0 Then
            Return False
        End If

        If Not AnyLoggedChannelRead(primafinestra, ultimafinestra) Then
            Return False
        End If

        ' Index into the Temp arrays, incremented before each store, so the first value lands at
        ' 0.
        CHprjVAr_actual_num = -1
        For finestra = primafinestra To ultimafinestra
            If MelriZaCommonModule.FormStates(finestra).Loaded And (MelriZaCommonModule.FormStates(finestra).LogEnable Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Then
                If MelriZaCommonModule.ItemControllers(finestra).DataRight_LogSignalStripChart And (MYLOGMODE = LogModeEnum.FIXEDAREA Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Or Not MelriZaCommonModule.ItemControllers(finestra).DataRight_LogSignalStripChart And Not (MYLOGMODE = LogModeEnum.FIXEDAREA) Then

                    'valutazione colonne differenziate ColonneDifferentiGrafici
                    For cp = 1 To UBound(ColonneDifferentiGrafici)
                        c = ColonneDifferentiGrafici(cp, 1)
                        CPRJmenoUno = ColonneDifferentiGrafici(cp, 2)
                        If CPRJmenoUno = finestra Then
                            cx = App.DeviceStatus.CalibrationTools.FindControlById(CPRJmenoUno, c, payload10)

                            ' The float value from the device always goes to DECU and the hex text
                            ' parsed by ValEsa goes to L. S gets one of three things: the scaled
                            ' value formatted with CustomFormat; "0x" plus the hex text, for
                            ' conversions 512 and 1280; or BIN_FROM_HEX's text, for 768.
                            Select Case cx.tipo
                                Case 5, 6
                                    CHprjVAr_actual_num += 1
                                    MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriDECU(CHprjVAr_actual_num) = cx.Valore_FLOAT_DaDevice
                                    MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriL(CHprjVAr_actual_num) = ValEsa("0x" & cx.DatoHex_Interpretato)
                                    MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriS(CHprjVAr_actual_num) = NUM_to_STRINGA_formato(cx.Dato_ING_Scaled, cx.CustomFormat)

                                Case 2, 103
                                    If cx.CustomConversionANDType = 512 Or cx.CustomConversionANDType = 1280 Then
                                        CHprjVAr_actual_num += 1
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriDECU(CHprjVAr_actual_num) = cx.Valore_FLOAT_DaDevice
                                        aa = cx.DatoHex_Interpretato
                                        ' An empty hex text is treated as "0", so the cell reads
                                        ' "0x0".
                                        If aa = "" Then aa = "0"
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriL(CHprjVAr_actual_num) = ValEsa("0x" & aa)
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriS(CHprjVAr_actual_num) = "0x" & aa
                                    ElseIf cx.CustomConversionANDType = 768 Then
                                        CHprjVAr_actual_num += 1
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriDECU(CHprjVAr_actual_num) = cx.Valore_FLOAT_DaDevice
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriL(CHprjVAr_actual_num) = ValEsa("0x" & cx.DatoHex_Interpretato)
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriS(CHprjVAr_actual_num) = BIN_FROM_HEX(cx.DatoHex_Interpretato)
                                    Else
                                        CHprjVAr_actual_num += 1
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriDECU(CHprjVAr_actual_num) = cx.Valore_FLOAT_DaDevice
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriL(CHprjVAr_actual_num) = ValEsa("0x" & cx.DatoHex_Interpretato)
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriS(CHprjVAr_actual_num) = NUM_to_STRINGA_formato(cx.Dato_ING_Scaled, cx.CustomFormat)
                                    End If
                                ' tipo 11 is handled exactly like tipo 2 and 103.
                                Case 11
                                    If cx.CustomConversionANDType = 512 Or cx.CustomConversionANDType = 1280 Then
                                        CHprjVAr_actual_num += 1
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriDECU(CHprjVAr_actual_num) = cx.Valore_FLOAT_DaDevice
                                        aa = cx.DatoHex_Interpretato
                                        If aa = "" Then aa = "0"
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriL(CHprjVAr_actual_num) = ValEsa("0x" & aa)
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriS(CHprjVAr_actual_num) = "0x" & aa
                                    ElseIf cx.CustomConversionANDType = 768 Then
                                        CHprjVAr_actual_num += 1
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriDECU(CHprjVAr_actual_num) = cx.Valore_FLOAT_DaDevice
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriL(CHprjVAr_actual_num) = ValEsa("0x" & cx.DatoHex_Interpretato)
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriS(CHprjVAr_actual_num) = BIN_FROM_HEX(cx.DatoHex_Interpretato)
                                    Else
                                        CHprjVAr_actual_num += 1
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriDECU(CHprjVAr_actual_num) = cx.Valore_FLOAT_DaDevice
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriL(CHprjVAr_actual_num) = ValEsa("0x" & cx.DatoHex_Interpretato)
                                        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriS(CHprjVAr_actual_num) = NUM_to_STRINGA_formato(cx.Dato_ING_Scaled, cx.CustomFormat)
                                    End If
                                Case 4
                                    'LED
                                    If cx.CustomFormat <> "T" Then
                                        If cx.LedCondition Then
                                            CHprjVAr_actual_num += 1
                                            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriDECU(CHprjVAr_actual_num) = 1
                                            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriL(CHprjVAr_actual_num) = CULng(1)
                                            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriS(CHprjVAr_actual_num) = "1"
                                        Else
                                            CHprjVAr_actual_num += 1
                                            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriDECU(CHprjVAr_actual_num) = 0
                                            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriL(CHprjVAr_actual_num) = CULng(0)
                                            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriS(CHprjVAr_actual_num) = "0"
                                        End If
                                    End If
                                ' tipo 3 stores nothing and does not advance the index.
                                Case 3
                            End Select
                        End If
                    Next
                End If
            End If
        Next

        ' The condition is read for every row, even with triggering disabled; WriteLogRow uses it
        ' only when triggering is enabled.
        CurCondVal = triggerModeLogging.GetCalculatedChannelBooleanResult("")
        caso2 = False

        Select Case MYLOGMODE
            Case LogModeEnum.STRIPCHARTSNAPSHOT
            ' Edge detection for the general and fixed-area modes. A change from the stored state
            ' in either direction appends the row time in milliseconds to LogTriggerTimeTicks,
            ' marks the row as an edge (caso2), notifies LogService and stores the new state. With
            ' triggering off, LogService is told logging is active on every row.
            Case LogModeEnum.GENERAL
                If triggerModeLogging.Enabled Then
                    If CurCondVal Then
                        If Not (CondizionetriggerPerLoggare_memorizzata) Then 'PER TRIGGER MODE
                            ' ReDim Preserve grows the array by one per edge, so the times stay in
                            ' order of occurrence.
                            ReDim Preserve MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks(UBound(MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks) + 1)
                            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks(UBound(MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks)) = LogService.TicksToMilliseconds(dataMisura.Ticks)
                            caso2 = True
                            LogService.SetTriggerLoggingState(CurCondVal, MYLOGMODE)
                            CondizionetriggerPerLoggare_memorizzata = CurCondVal
                        End If
                    Else
                        If CondizionetriggerPerLoggare_memorizzata Then 'PER TRIGGER MODE
                            ReDim Preserve MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks(UBound(MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks) + 1)
                            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks(UBound(MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks)) = LogService.TicksToMilliseconds(dataMisura.Ticks)
                            caso2 = True
                            LogService.SetTriggerLoggingState(CurCondVal, MYLOGMODE)
                            CondizionetriggerPerLoggare_memorizzata = CurCondVal
                        End If
                    End If
                Else
                    LogService.SetTriggerLoggingState(True, MYLOGMODE)
                End If
            Case LogModeEnum.FIXEDAREA
                If triggerModeLogging.Enabled Then
                    If CurCondVal Then
                        If Not (CondizionetriggerPerLoggare_memorizzata) Then 'PER TRIGGER MODE
                            ReDim Preserve MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks(UBound(MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks) + 1)
                            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks(UBound(MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks)) = LogService.TicksToMilliseconds(dataMisura.Ticks)
                            caso2 = True
                            LogService.SetTriggerLoggingState(CurCondVal, MYLOGMODE)
                            CondizionetriggerPerLoggare_memorizzata = CurCondVal
                        End If
                    Else
                        If CondizionetriggerPerLoggare_memorizzata Then 'PER TRIGGER MODE
                            ReDim Preserve MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks(UBound(MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks) + 1)
                            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks(UBound(MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).LogTriggerTimeTicks)) = LogService.TicksToMilliseconds(dataMisura.Ticks)
                            caso2 = True
                            LogService.SetTriggerLoggingState(CurCondVal, MYLOGMODE)
                            CondizionetriggerPerLoggare_memorizzata = CurCondVal
                        End If
                    End If
                Else
                    LogService.SetTriggerLoggingState(True, MYLOGMODE)
                End If
            ' Manual and snapshot logs record no trigger edges.
            Case LogModeEnum.MANUAL
        End Select

        ' The marker cell is always the last value of the row, matching the MARKER column added
        ' after all channels. It is 1 while LogService.MarkerActive in the general mode and 0
        ' otherwise.
        If LogService.MarkerActive And MYLOGMODE = LogModeEnum.GENERAL Then
            CHprjVAr_actual_num += 1
            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriDECU(CHprjVAr_actual_num) = 1
            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriL(CHprjVAr_actual_num) = CULng(1)
            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriS(CHprjVAr_actual_num) = "1"
        Else
            CHprjVAr_actual_num += 1
            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriDECU(CHprjVAr_actual_num) = 0
            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriL(CHprjVAr_actual_num) = CULng(0)
            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriS(CHprjVAr_actual_num) = "0"
        End If

        ' The row is sized by conteggioCanaliLoggati, and Array.Copy takes that many elements from
        ' each Temp array.
        rigaValori = New acquisizione
        rigaValori.init(MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).conteggioCanaliLoggati)
        rigaValori.Tempo_Date = dataMisura
        Array.Copy(MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriDECU, rigaValori.valoriDECU, rigaValori.valoriDECU.Length)
        Array.Copy(MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriL, rigaValori.valoriL, rigaValori.valoriL.Length)
        Array.Copy(MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Temp_ValoriS, rigaValori.valoriS, rigaValori.valoriS.Length)

        ' WriteLogRow's result, whether the sample fell in a valid logging window, becomes this
        ' call's result.
        Return WriteLogRow(CurCondVal, caso2, ModuloLog_FileNumber, rigaValori, intervallo_usato)
    End Function
    ''' <summary>
    ''' True as soon as one logged control in the range reports RisultatoUltimaLettura; if none
    ''' does, no row is built.
    ''' </summary>
    Private Function AnyLoggedChannelRead(primafinestra As Integer, ultimafinestra As Integer) As Boolean
        For finestra As Integer = primafinestra To ultimafinestra
            If MelriZaCommonModule.FormStates(finestra).Loaded And (MelriZaCommonModule.FormStates(finestra).LogEnable Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Then
                If MelriZaCommonModule.ItemControllers(finestra).DataRight_LogSignalStripChart And (MYLOGMODE = LogModeEnum.FIXEDAREA Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Or Not MelriZaCommonModule.ItemControllers(finestra).DataRight_LogSignalStripChart And Not (MYLOGMODE = LogModeEnum.FIXEDAREA) Then
                    For cp As Integer = 1 To UBound(ColonneDifferentiGrafici)
                        Dim idControllo As Integer = ColonneDifferentiGrafici(cp, 1)
                        Dim finestraColonna As Integer = ColonneDifferentiGrafici(cp, 2)
                        If finestraColonna = finestra Then
                            'sarà da assumere che tutti vadano bene... se il canale non viene campionato non valorizzo tutta la colonna ovviamente!
                            Dim payload10 As Boolean = False
                            Dim cHH As CtrlWinClass = App.DeviceStatus.CalibrationTools.FindControlById(finestraColonna, idControllo, payload10)
                            If cHH.RisultatoUltimaLettura Then
                                Return True
                            End If
                        End If
                    Next
                End If
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' Decides whether a composed row is written, and replays held rows. A row is valid when
    ''' triggering is off, the condition is true, an edge was seen, rows exist and forEver is set,
    ''' or a single row was asked for; otherwise only within sAfter seconds of the last valid row.
    ''' Invalid rows go to the pre-trigger buffer; valid rows are written when spaced enough.
    ''' </summary>
    Private Function WriteLogRow(condizioneTrigger As Boolean, fronteTrigger As Boolean, FileNumber As Integer, rigaValori As acquisizione, intervallo_usato As Long) As Boolean
        Dim Log_Sample_Pool_Valid As Boolean = False
        Dim diff As Double

        ' And binds before Or, so forEver counts only once LogRows is above 0; a forEver run with
        ' the trigger enabled still waits for the first condition or edge.
        If Not triggerModeLogging.Enabled Or (condizioneTrigger Or fronteTrigger Or LogRows > 0 And triggerModeLogging_forEver) Or OneSingleRow Then
            triggerModeLogging_LastGoodResultTime = rigaValori.Tempo_Date
            Log_Sample_Pool_Valid = True
        Else
            ' Post-trigger tail with sAfter 3 and the last valid row at 10.0 s: a row at 12.5 s
            ' (2500 ms) is still valid and a row at 13.5 s (3500 ms) is not. Tail rows do not move
            ' the last good time.
            diff = LogService.TicksToMilliseconds(rigaValori.Tempo_Date.Ticks) - LogService.TicksToMilliseconds(triggerModeLogging_LastGoodResultTime.Ticks)
            If diff <= triggerModeLogging_sAfter * 1000 Then
                Log_Sample_Pool_Valid = True
            End If
        End If

        If Log_Sample_Pool_Valid Then
            ' An interval shorter than at the last write replays the rows skipped under the longer
            ' one. Example: last write at 0 s under 1000 ms, skipped rows at 0.3, 0.6 and 0.9 s,
            ' new interval 100 ms. All three are written in order, since each is at least 100 ms
            ' after the previous write.
            If intervallo_usato < LastLogInterval Then
                'quando il dato e' cambiato, ed io ho un passato nella fifo manuale lo riverso sul file di log e anche nella sessione corrente
                Dim linescount_log_man As Integer
                linescount_log_man = ManualModeFIFO_Acquisizioni_logger_Buffer.Count
                If linescount_log_man > 0 Then
                    ' Both buffers keep the newest row at index 0, so counting down from Count - 1
                    ' replays rows oldest first.
                    For icount_MANUAL_FIFO As Integer = linescount_log_man - 1 To 0 Step -1
                        If Not InizioLogIsSet Then
                            InizioLogIsSet = True
                            InizioLog = ManualModeFIFO_Acquisizioni_logger_Buffer(icount_MANUAL_FIFO).Tempo_Date
                        End If
                        ' Only rows newer than the last written row that are either the first row
                        ' or spaced by the interval are written; the rest are dropped when the
                        ' buffer is cleared.
                        If LogService.TicksToMilliseconds(ManualModeFIFO_Acquisizioni_logger_Buffer(icount_MANUAL_FIFO).Tempo_Date.Ticks) > LogService.TicksToMilliseconds(Lora_dataUltimoDatoLogSuFile.Ticks) Then
                            If (LogRows = 0 Or LogService.TicksToMilliseconds(ManualModeFIFO_Acquisizioni_logger_Buffer(icount_MANUAL_FIFO).Tempo_Date.Ticks) - LogService.TicksToMilliseconds(Lora_dataUltimoDatoLogSuFile.Ticks) >= intervallo_usato) Then
                                'considero come buona la prima acquisizione o quelle che seguono a patto che dopo la prima sia trascorso almeno il tempo LogTime
                                ETLLogPrintLine(FileNumber, ManualModeFIFO_Acquisizioni_logger_Buffer(icount_MANUAL_FIFO))
                                MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).WriteBinaryDataToCurrentPart(ManualModeFIFO_Acquisizioni_logger_Buffer(icount_MANUAL_FIFO))

                                MyLOGSESSION.SettaDateSessioneEparte(ManualModeFIFO_Acquisizioni_logger_Buffer(icount_MANUAL_FIFO))
                                Lora_dataUltimoDatoLogSuFile = ManualModeFIFO_Acquisizioni_logger_Buffer(icount_MANUAL_FIFO).Tempo_Date
                                LastLogInterval = intervallo_usato
                                LogRows += 1
                            End If
                        End If
                    Next
                    ManualModeFIFO_Acquisizioni_logger_Buffer.Clear()
                End If
            End If

            ' When a trigger fires, pre-trigger rows are flushed oldest first: each is written if
            ' it is the first row or spaced by intervallo_usato, and is otherwise moved to the
            ' skipped buffer. With OneSingleRow the buffer is emptied unwritten.
            Dim linescount_log_gen As Integer
            linescount_log_gen = ManualModeFIFO_Log_Row_Buffer.Count
            If linescount_log_gen > 0 Then
                If Not OneSingleRow Then
                    For icount_MANUAL_FIFO As Integer = linescount_log_gen - 1 To 0 Step -1
                        If Not InizioLogIsSet Then
                            InizioLogIsSet = True
                            InizioLog = ManualModeFIFO_Log_Row_Buffer(icount_MANUAL_FIFO).Tempo_Date
                        End If
                        If (LogRows = 0 Or LogService.TicksToMilliseconds(ManualModeFIFO_Log_Row_Buffer(icount_MANUAL_FIFO).Tempo_Date.Ticks) - LogService.TicksToMilliseconds(Lora_dataUltimoDatoLogSuFile.Ticks) >= intervallo_usato) Then
                            'attenzione che i pacchetti vengono accettati se uguali o piu' recenti dell'ultimo accettato
                            ETLLogPrintLine(FileNumber, ManualModeFIFO_Log_Row_Buffer(icount_MANUAL_FIFO))
                            MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).WriteBinaryDataToCurrentPart(ManualModeFIFO_Log_Row_Buffer(icount_MANUAL_FIFO))

                            MyLOGSESSION.SettaDateSessioneEparte(ManualModeFIFO_Log_Row_Buffer(icount_MANUAL_FIFO))
                            Lora_dataUltimoDatoLogSuFile = ManualModeFIFO_Log_Row_Buffer(icount_MANUAL_FIFO).Tempo_Date
                            LastLogInterval = intervallo_usato
                            LogRows += 1
                            ' Writing a row clears the skipped buffer, since its rows are older
                            ' than the one just written.
                            ManualModeFIFO_Acquisizioni_logger_Buffer.Clear()
                        Else
                            'riga corrente
                            ManualModeFIFO_Acquisizioni_logger_Buffer.Insert(0, ManualModeFIFO_Log_Row_Buffer(icount_MANUAL_FIFO))
                        End If
                    Next
                End If
                ManualModeFIFO_Log_Row_Buffer.Clear()
            Else
                ' Without pre-trigger rows, the first valid row fixes InizioLog.
                If Not InizioLogIsSet Then
                    InizioLogIsSet = True
                    InizioLog = rigaValori.Tempo_Date
                End If
            End If

            ' The current row is written if it is the first, if intervallo_usato has passed since
            ' the last write, or on a trigger edge regardless of spacing; otherwise it is held.
            ' Example with a 1000 ms interval and the last write at 5.0 s: a row at 5.4 s is held
            ' and a row at 6.0 s is written.
            If LogRows = 0 Or LogService.TicksToMilliseconds(rigaValori.Tempo_Date.Ticks) - LogService.TicksToMilliseconds(Lora_dataUltimoDatoLogSuFile.Ticks) >= intervallo_usato Or fronteTrigger Then
                'attenzione che i pacchetti vengono accettati se uguali o piu' recenti dell'ultimo accettato
                ETLLogPrintLine(FileNumber, rigaValori)
                ' Every written row goes to the text file only when ETL is on, and always to the
                ' session's current part.
                MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).WriteBinaryDataToCurrentPart(rigaValori)
                MyLOGSESSION.SettaDateSessioneEparte(rigaValori)
                Lora_dataUltimoDatoLogSuFile = rigaValori.Tempo_Date
                LastLogInterval = intervallo_usato
                LogRows += 1
                ManualModeFIFO_Acquisizioni_logger_Buffer.Clear()
            Else
                'riga corrente
                ManualModeFIFO_Acquisizioni_logger_Buffer.Insert(0, rigaValori)
            End If

        Else
            ' Pre-trigger history: the row is kept at the front, and rows older than sBefore
            ' seconds before it are removed. With sBefore 2 and this row at 50.0 s, rows before
            ' 48.0 s are dropped.
            ManualModeFIFO_Log_Row_Buffer.Insert(0, rigaValori)
            'memorizza solo le righe entro il tempo di pre-trigger
            Dim start_time As Double = LogService.TicksToMilliseconds(rigaValori.Tempo_Date.Ticks) - (triggerModeLogging_sBefore * 1000)
            Dim cst As Integer = ManualModeFIFO_Log_Row_Buffer.Count
            For icountrigg As Integer = cst - 1 To 0 Step -1
                Dim datacorrentemisura As acquisizione = ManualModeFIFO_Log_Row_Buffer(icountrigg)
                If LogService.TicksToMilliseconds(datacorrentemisura.Tempo_Date.Ticks) < start_time Then
                    ManualModeFIFO_Log_Row_Buffer.RemoveAt(icountrigg)
                End If
            Next
        End If
        ' OneSingleRow applies to one call only.
        OneSingleRow = False

        Return Log_Sample_Pool_Valid
    End Function
    ''' <summary>
    ''' Writes the column title lines to the data temp file, only when ETL is on. The lines are an
    ''' optional CAN id line when LogIDCAN, a name line and a unit line. Each starts with a time
    ''' cell and ends with the MARKER column, and only controls passing LogService.IsControlLoggable
    ''' get a cell.
    ''' </summary>
    Sub stampa_prime_righe_log(primafinestra As Integer, ultimafinestra As Integer)
        If Not logETL Then Exit Sub

        Dim finestraColonna As Short
        Dim indiceColonna As Short
        Dim intestazioneRiga As String
        Dim finestra As Integer
        Dim nomeCanale As String
        Dim idControllo As Short
        Dim unitaRiga As String
        Dim idcanRiga As String

        ' Gestione_Log_Start always sets LogTimeColumn to True, so the time cells are present.
        If LogTimeColumn Then
            intestazioneRiga = "Time ; "
            idcanRiga = " ; "
            unitaRiga = "sec ; "
        Else
            intestazioneRiga = ""
            idcanRiga = ""
            unitaRiga = ""
        End If

        Dim payload10 As Boolean
        For finestra = primafinestra To ultimafinestra
            If MelriZaCommonModule.FormStates(finestra).Loaded And (MelriZaCommonModule.FormStates(finestra).LogEnable Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Then
                If MelriZaCommonModule.ItemControllers(finestra).DataRight_LogSignalStripChart And (MYLOGMODE = LogModeEnum.FIXEDAREA Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Or Not MelriZaCommonModule.ItemControllers(finestra).DataRight_LogSignalStripChart And Not (MYLOGMODE = LogModeEnum.FIXEDAREA) Then
                    For indiceColonna = 1 To UBound(ColonneDifferentiGrafici, 1)
                        idControllo = ColonneDifferentiGrafici(indiceColonna, 1)
                        finestraColonna = ColonneDifferentiGrafici(indiceColonna, 2)
                        If finestraColonna = finestra Then
                            Dim cx As CtrlWinClass = App.DeviceStatus.CalibrationTools.FindControlById(finestraColonna, idControllo, payload10)
                            Dim nomeDevice As String = IO.Path.GetFileNameWithoutExtension(cx.DbMisBase_get())
                            Dim canaleValido As Boolean = False
                            canaleValido = LogService.IsControlLoggable(cx, False, False)
                            If canaleValido Then
                                ' tipo 11 always uses CustomTitle; other controls follow
                                ' LogChannelNameCustom (0 for the custom title, 1 for the factory
                                ' name).
                                If cx.tipo = 11 Then
                                    nomeCanale = cx.CustomTitle
                                Else
                                    If LogChannelNameCustom = 0 Then
                                        nomeCanale = cx.CustomTitle
                                    Else
                                        nomeCanale = cx.VarAddressAndSize.VarSource.FactoryName
                                    End If
                                End If
                                ' The prefix is the device file name without extension, giving
                                ' "<device>.<channel>". ';' in the result becomes
                                ' SemicolonReplacement, so a name cannot add a column.
                                If LogPrefixDeviceName = 1 Then nomeCanale = nomeDevice & "." & nomeCanale
                                SostituisciStringa(nomeCanale, ";", SemicolonReplacement)
                                intestazioneRiga = intestazioneRiga & nomeCanale & " ; "
                                ' The id comes from the first device's communication object for
                                ' the control's base. Str puts a leading space before non-negative
                                ' numbers, which Trim removes.
                                idcanRiga = idcanRiga & Trim(Str(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(cx.DbMisBasePuro_get()).AskBaseCANId_Application_IDEFI)) & " ; "
                                ' A unit cell gets the auxiliary text only when UMisEn is nonzero;
                                ' otherwise an empty cell keeps the columns aligned.
                                If cx.UMisEn <> 0 Then
                                    Dim testoAusiliario As String = cx.CustomAuxiliaryText
                                    SostituisciStringa(testoAusiliario, ";", SemicolonReplacement)
                                    unitaRiga = unitaRiga & testoAusiliario & " ; "
                                Else
                                    unitaRiga &= " ; "
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Next
        ' A blank line separates the titles from the scaling block. The closing " 0 ;", " MARKER
        ' ;" and " On/Off ;" cells belong to the marker column.
        ETLLogPrintLine(ModuloLog_FileNumber, " ")
        If LogIDCAN Then ETLLogPrintLine(ModuloLog_FileNumber, idcanRiga & " 0 ;")
        ETLLogPrintLine(ModuloLog_FileNumber, intestazioneRiga & " MARKER ;")
        ETLLogPrintLine(ModuloLog_FileNumber, unitaRiga & " On/Off ;")
    End Sub
    ''' <summary>
    ''' Writes the "Scaling:" block to the data temp file. For each loggable control it records the
    ''' control in CurrentPartControls and adds a Channels row with names, scaling, size, limits and
    ''' flags, and a fixed MARKER entry closes both. Returns False when any mapped control in a
    ''' logged window has CustomSize 0, which is checked before the loggable test.
    ''' </summary>
    Function stampa_scale(primafinestra As Integer, ultimafinestra As Integer) As Boolean
        Dim ritorno As Boolean = True
        Dim finestraColonna As Short
        Dim indiceColonna As Short
        Dim finestra As Integer
        Dim formato As String
        Dim nomeVisualizzato As String
        Dim nomeCanale As String
        Dim nomeDevice As String
        Dim descrizione As String
        Dim descrizioneBase64 As String
        Dim idControllo As Short
        Dim scala As New ScaleConverter

        ETLLogPrintLine(ModuloLog_FileNumber, " ")
        ETLLogPrintLine(ModuloLog_FileNumber, "Scaling:")
        If LogTimeColumn Then ETLLogPrintLine(ModuloLog_FileNumber, "Time; ;")

        Dim tipoScala As String
        Dim payload10 As Boolean
        Dim conteggioControlli As Integer
        Dim riga As DataRow
        For finestra = primafinestra To ultimafinestra
            If MelriZaCommonModule.FormStates(finestra).Loaded And (MelriZaCommonModule.FormStates(finestra).LogEnable Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Then
                If MelriZaCommonModule.ItemControllers(finestra).DataRight_LogSignalStripChart And (MYLOGMODE = LogModeEnum.FIXEDAREA Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Or Not MelriZaCommonModule.ItemControllers(finestra).DataRight_LogSignalStripChart And Not (MYLOGMODE = LogModeEnum.FIXEDAREA) Then
                    For indiceColonna = 1 To UBound(ColonneDifferentiGrafici, 1)
                        idControllo = ColonneDifferentiGrafici(indiceColonna, 1)
                        finestraColonna = ColonneDifferentiGrafici(indiceColonna, 2)
                        If finestraColonna = finestra Then
                            Dim cx As CtrlWinClass = App.DeviceStatus.CalibrationTools.FindControlById(finestraColonna, idControllo, payload10)
                            If cx.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = 0 Then ritorno = False
                            Dim minimo As Double = cx.DtbLimMinimum_ING_scaled
                            Dim massimo As Double = cx.DtbLimMaximum_ING_scaled
                            ' Snapshots take the chart's text-control limits instead of the
                            ' database limits.
                            If MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT Then
                                minimo = cx.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                                massimo = cx.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                            End If
                            Dim canaleValido As Boolean = False
                            canaleValido = LogService.IsControlLoggable(cx, False, False)
                            If canaleValido Then
                                conteggioControlli += 1
                                ' CurrentPartControls is 0-based: the k-th loggable control goes
                                ' to index k - 1, matching the k-th Channels row.
                                ' ridefinisci_min_max_per_stripchart relies on this count.
                                MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).CurrentPartControls(conteggioControlli - 1) = cx
                                nomeCanale = cx.VarAddressAndSize.VarSource.FactoryName
                                formato = Replace(cx.CustomFormat, ",", ".")
                                nomeDevice = IO.Path.GetFileNameWithoutExtension(cx.DbMisBase_get())
                                If cx.tipo = 11 Then
                                    nomeVisualizzato = cx.CustomTitle
                                    nomeCanale = cx.CustomTitle
                                Else
                                    If LogChannelNameCustom = 0 Then
                                        nomeVisualizzato = cx.CustomTitle
                                    Else
                                        nomeVisualizzato = cx.VarAddressAndSize.VarSource.FactoryName
                                    End If
                                End If
                                If LogPrefixDeviceName = 1 Then nomeVisualizzato = nomeDevice & "." & nomeVisualizzato
                                descrizione = cx.DbMisDescrizione_get()
                                Dim testoDescrizione As String = descrizione
                                ' The description is written as base64 of its UTF-8 bytes. Base64
                                ' text holds no ';' or ',', so it cannot break the scaling line.
                                Dim bytesDescrizione() As Byte = System.Text.Encoding.UTF8.GetBytes(testoDescrizione.ToCharArray())
                                descrizioneBase64 = Convert.ToBase64String(bytesDescrizione)
                                Dim valoreFloat As Boolean = False
                                Dim dimensioneStr As String
                                Dim valoreSigned As Boolean
                                Dim unita As String = ""
                                Dim dimensione As Integer
                                Dim minimoStr As String
                                Dim massimoStr As String
                                Dim coefficienti As String
                                ' A tipo 4 control is described as size 1, unsigned, type "N",
                                ' range 0 to 1 and format "0", with no unit and a fresh
                                ' ScaleConverter.
                                If cx.tipo = 4 Then
                                    dimensione = 1
                                    dimensioneStr = "1"
                                    tipoScala = "N"
                                    scala = New ScaleConverter
                                    minimo = 0
                                    massimo = 1
                                    formato = "0"
                                    valoreSigned = False
                                    valoreFloat = False
                                    unita = ""
                                Else
                                    ' Conversion 0 clones the control's scaling and sets type "F"
                                    ' with valoreFloat when DtbELFVarType is 3, else type "N".
                                    ' Conversion 256 clones it as "C2". Any other value uses a
                                    ' fresh ScaleConverter and calls MinMaxIngCalcolato with the
                                    ' size, signedness and float flags.
                                    Select Case cx.CustomConversionANDType
                                        Case 0
                                            scala = CType(cx.CustomScaling.Clone(), ScaleConverter)
                                            If cx.DtbELFVarType = 3 Then
                                                tipoScala = "F"
                                                valoreFloat = True
                                            Else
                                                tipoScala = "N"
                                            End If
                                        Case 256
                                            scala = CType(cx.CustomScaling.Clone(), ScaleConverter)
                                            tipoScala = "C2"
                                        Case Else
                                            scala = New ScaleConverter
                                            tipoScala = "N"
                                            MinMaxIngCalcolato(scala, cx.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), 0, IsSigned(cx.CustomConversionANDType), IsFloat(cx.DtbELFVarType), minimo, massimo, 0, 0)
                                    End Select
                                    dimensione = cx.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)
                                    dimensioneStr = CStr(cx.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible))
                                    valoreSigned = IsSigned(cx.CustomConversionANDType)
                                    If cx.UMisEn <> 0 Then
                                        Dim testoAusiliario As String = cx.CustomAuxiliaryText
                                        SostituisciStringa(testoAusiliario, ";", SemicolonReplacement)
                                        unita &= testoAusiliario
                                    End If
                                End If
                                ' Limits are written through NUM_to_STRINGA_decimali_significativi
                                ' with "." as separator, independent of the time column's
                                ' separator.
                                minimoStr = NUM_to_STRINGA_decimali_significativi(minimo, 10, ".")
                                massimoStr = NUM_to_STRINGA_decimali_significativi(massimo, 10, ".")
                                ' ',' is replaced too, because the fields after the first ';' are
                                ' comma separated.
                                SostituisciStringa(nomeCanale, ";", SemicolonReplacement)
                                SostituisciStringa(nomeCanale, ",", SemicolonReplacement)
                                SostituisciStringa(nomeVisualizzato, ";", SemicolonReplacement)
                                SostituisciStringa(nomeVisualizzato, ",", SemicolonReplacement)
                                ' Line layout: name; G1, O1, G2, O2, scale type, size, min, max,
                                ' format, device, base64 description, display name, then the
                                ' optional G3 and O3, ending with ";".
                                coefficienti = NUM_to_STRINGA_decimali_significativi(scala.G1, 10, ".") & ", " & NUM_to_STRINGA_decimali_significativi(scala.O1, 10, ".") & ", " & NUM_to_STRINGA_decimali_significativi(scala.G2, 10, ".") & ", " & NUM_to_STRINGA_decimali_significativi(scala.O2, 10, ".")
                                coefficienti = coefficienti & ", " & tipoScala & ", " & dimensioneStr & ", " & minimoStr & ", " & massimoStr & ", " & formato & ", " & nomeDevice & ", " & descrizioneBase64 & ", " & nomeVisualizzato
                                ' G3 and O3 are added when G3 differs from 1 or O3 differs
                                ' from 0.
                                If Not (scala.G3 = 1) Or Not (scala.O3 = 0) Then
                                    coefficienti = coefficienti & ", " & NUM_to_STRINGA_decimali_significativi(scala.G3, 10, ".") & ", " & NUM_to_STRINGA_decimali_significativi(scala.O3, 10, ".") & ", "
                                End If
                                ETLLogPrintLine(ModuloLog_FileNumber, nomeCanale & "; " & coefficienti & ";")
                                ' The Channels row carries the same data as the text line, plus
                                ' record-count and sampling-rate fields at zero, EFIID from the
                                ' first device, and IsNumeric and Managed set to True.
                                riga = MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Channels.NewRow()
                                riga("Name") = nomeCanale
                                riga("DisplayName") = nomeVisualizzato
                                riga("DeviceName") = nomeDevice
                                riga("IDSymbolBase64") = descrizioneBase64
                                riga("Unit") = unita
                                riga("Format") = formato
                                riga("G1") = scala.G1
                                riga("O1") = scala.O1
                                riga("G2") = scala.G2
                                riga("O2") = scala.O2
                                riga("G3") = scala.G3
                                riga("O3") = scala.O3
                                riga("Signed") = valoreSigned
                                riga("Size") = dimensione
                                riga("Minimum") = minimo
                                riga("Maximum") = massimo
                                riga("EFIID") = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(cx.DbMisBasePuro_get()).AskBaseCANId_Application_IDEFI
                                riga("IsNumeric") = True
                                riga("IsFloat") = valoreFloat
                                riga("DataRecordCount") = 0
                                riga("VariableSamplingRate") = True
                                riga("AverageSamplingRate") = 0
                                riga("MinimumSamplingRate") = 0
                                riga("MaximumSamplingRate") = 0
                                riga("Managed") = True
                                MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Channels.Rows.Add(riga)
                            End If
                        End If
                    Next
                End If
            End If
        Next
        ' The MARKER channel is always added last, after all device channels, matching the marker
        ' value appended at the end of every row.
        ETLLogPrintLine(ModuloLog_FileNumber, "MARKER; 1, 0, 0, 1, N, 1, 0, 1;")
        riga = MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Channels.NewRow()
        riga("Name") = "MARKER"
        riga("DisplayName") = "MARKER"
        riga("DeviceName") = ""
        riga("IDSymbolBase64") = ""
        riga("Unit") = ""
        riga("Format") = "0"
        riga("G1") = 1
        riga("O1") = 0
        riga("G2") = 0
        riga("O2") = 1
        riga("G3") = 1
        riga("O3") = 0
        riga("Signed") = False
        riga("Size") = 1
        riga("Minimum") = 0
        riga("Maximum") = 2
        riga("EFIID") = 0
        riga("IsNumeric") = True
        riga("IsFloat") = False
        riga("DataRecordCount") = 0
        riga("VariableSamplingRate") = True
        riga("AverageSamplingRate") = 0
        riga("MinimumSamplingRate") = 0
        riga("MaximumSamplingRate") = 0
        riga("Managed") = True
        MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Channels.Rows.Add(riga)
        ' The return value reports only the size check.
        ETLLogPrintLine(ModuloLog_FileNumber, "End scaling:")
        Return ritorno
    End Function
    ''' <summary>
    ''' Before a snapshot file is written, refreshes Minimum and Maximum in the Channels rows with
    ''' the chart limits in force at that moment. Rows are addressed by the logged channel count; an index
    ''' error is only printed.
    ''' </summary>
    Sub ridefinisci_min_max_per_stripchart(primafinestra As Integer, ultimafinestra As Integer)
        Dim finestraColonna As Short
        Dim indiceColonna As Short
        Dim finestra As Integer
        Dim idControllo As Short
        Dim scala As New ScaleConverter
        Dim tipoScala As String
        Dim payload10 As Boolean
        Dim conteggioControlli As Integer
        ' Walks the map with the same window filter and loggable test as stampa_scale, so the k-th
        ' loggable control here is the one whose row stampa_scale added k-th; CurrentPartControls
        ' is refreshed at that same index.
        For finestra = primafinestra To ultimafinestra
            If MelriZaCommonModule.FormStates(finestra).Loaded And (MelriZaCommonModule.FormStates(finestra).LogEnable Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Then
                If MelriZaCommonModule.ItemControllers(finestra).DataRight_LogSignalStripChart And (MYLOGMODE = LogModeEnum.FIXEDAREA Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Or Not MelriZaCommonModule.ItemControllers(finestra).DataRight_LogSignalStripChart And Not (MYLOGMODE = LogModeEnum.FIXEDAREA) Then
                    For indiceColonna = 1 To UBound(ColonneDifferentiGrafici, 1)
                        idControllo = ColonneDifferentiGrafici(indiceColonna, 1)
                        finestraColonna = ColonneDifferentiGrafici(indiceColonna, 2)
                        If finestraColonna = finestra Then
                            Dim cx As CtrlWinClass = App.DeviceStatus.CalibrationTools.FindControlById(finestraColonna, idControllo, payload10)
                            Dim minimo As Double = cx.DtbLimMinimum_ING_scaled
                            Dim massimo As Double = cx.DtbLimMaximum_ING_scaled
                            If MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT Then
                                minimo = cx.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                                massimo = cx.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                            End If
                            Dim canaleValido As Boolean = False
                            canaleValido = LogService.IsControlLoggable(cx, False, False)
                            If canaleValido Then
                                conteggioControlli += 1
                                MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).CurrentPartControls(conteggioControlli - 1) = cx
                                Dim valoreFloat As Boolean = False
                                ' Repeats stampa_scale's conversion switch so MinMaxIngCalcolato
                                ' gets the same arguments as when the row was created; only
                                ' Minimum and Maximum are stored.
                                Select Case cx.CustomConversionANDType
                                    Case 0
                                        scala = CType(cx.CustomScaling.Clone(), ScaleConverter)
                                        If cx.DtbELFVarType = 3 Then
                                            tipoScala = "F"
                                            valoreFloat = True
                                        Else
                                            tipoScala = "N"
                                        End If
                                    Case 256
                                        scala = CType(cx.CustomScaling.Clone(), ScaleConverter)
                                        tipoScala = "C2"
                                    Case Else
                                        scala = New ScaleConverter
                                        tipoScala = "N"
                                        MinMaxIngCalcolato(scala, cx.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), 0, IsSigned(cx.CustomConversionANDType), IsFloat(cx.DtbELFVarType), minimo, massimo, 0, 0)
                                End Select
                                Try
                                    MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Channels.Rows(conteggioControlli - 1)("Minimum") = minimo
                                    MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).Channels.Rows(conteggioControlli - 1)("Maximum") = massimo
                                Catch ex As Exception
                                    SuperDebugPrint(ex.Message)
                                End Try
                            End If
                        End If
                    Next
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Name = mode prefix + 14-digit yyyyMMddHHmmss stamp + suffix + "." + extension, e.g. "LOG" +
    ''' stamp + "_A.EBL" or "STORE" + stamp + ".ETL". An empty suffix stamps with Now, so a final
    ''' save is named for when it is saved. A suffix stamps with InizioLog, so mid-save and split
    ''' names stay tied to the run's start.
    ''' </summary>
    Private Function BuildLogFileName(estensione As String, suffisso As String) As String
        Dim dataFile As Date
        If suffisso = "" Then
            dataFile = Now
        Else
            dataFile = InizioLog
        End If
        Select Case MYLOGMODE
            Case LogModeEnum.STRIPCHARTSNAPSHOT
                Return "STRIPCHARTSNAPSHOT_" & Format(dataFile, "yyyyMMddHHmmss") & suffisso & "." & estensione
            Case LogModeEnum.GENERAL
                Return "LOG" & Format(dataFile, "yyyyMMddHHmmss") & suffisso & "." & estensione
            Case LogModeEnum.FIXEDAREA
                Return "BACKGROUNDLOG" & Format(dataFile, "yyyyMMddHHmmss") & suffisso & "." & estensione
            Case LogModeEnum.MANUAL
                Return "STORE" & Format(dataFile, "yyyyMMddHHmmss") & suffisso & "." & estensione
            Case Else
                Return "UNDEFINED" & Format(dataFile, "yyyyMMddHHmmss") & suffisso & "." & estensione
        End Select
    End Function
    ''' <summary>
    ''' Opens by number only when ETL is on, so with ETL off every text-file call in the class does
    ''' nothing; -1 is FileOpen's default record length.
    ''' </summary>
    Private Sub ETLFileOpen(numeroFile As Integer, nomeFile As String, modo As OpenMode, Optional accesso As OpenAccess = OpenAccess.Default, Optional condivisione As OpenShare = OpenShare.Default)
        If logETL Then FileOpen(numeroFile, nomeFile, modo, OpenAccess.Default, condivisione, -1)
    End Sub
    Private Sub ETLFileClose(numeroFile As Integer)
        If logETL Then FileClose(numeroFile)
    End Sub
    ''' <summary>
    ''' PrintLine ends each line with a line break; nothing is printed when ETL is off.
    ''' </summary>
    Public Sub ETLLogPrintLine(FileNumber As Integer, OutPutString As String)
        If logETL Then PrintLine(FileNumber, OutPutString)
    End Sub
    ''' <summary>
    ''' Formats an acquisizione with FormatAcquisitionRow before printing.
    ''' </summary>
    Public Sub ETLLogPrintLine(FileNumber As Integer, MyAcq As acquisizione)
        If logETL Then PrintLine(FileNumber, FormatAcquisitionRow(MyAcq))
    End Sub
    ''' <summary>
    ''' Fixes the mode and settings section for the instance's lifetime. It creates both trigger
    ''' channels from the first device, so their Enabled flags can be read before any start.
    ''' </summary>
    Public Sub New(LOGMODE_in As LogModeEnum, SezioneLog_in As String)
        MYLOGMODE = LOGMODE_in
        OneSingleRow = False
        SezioneLog = SezioneLog_in
        CondizionetriggerPerLoggare_memorizzata = False
        triggerModeLogging = New CalculatedChannel(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.RemoteDeviceManager, ClientHelpers.ClientUtilityModule.DeviceKeyList)
        triggerModeAlternativeInterval = New CalculatedChannel(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.RemoteDeviceManager, ClientHelpers.ClientUtilityModule.DeviceKeyList)
    End Sub
    ''' <summary>
    ''' Releases the session and empties both buffers only when disposing is True; disposed is set
    ''' in every case, so later calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposed Then
            If disposing Then
                If MyLOGSESSION IsNot Nothing Then MyLOGSESSION.Dispose()
                ManualModeFIFO_Log_Row_Buffer.Clear()
                ManualModeFIFO_Acquisizioni_logger_Buffer.Clear()
            End If
        End If
        disposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Closes the ETL channel and, when EBL is on, the current part's binary writers, without
    ''' saving or deleting anything.
    ''' </summary>
    Public Sub CloseTemporaryFilesForStripChartLog()
        ETLFileClose(ModuloLog_FileNumber)
        If logEBL Then MyLOGSESSION.SessionParts(MyLOGSESSION.Sessione_ParteCorrente).CloseBinaryWriters()
    End Sub
End Class
End Namespace
