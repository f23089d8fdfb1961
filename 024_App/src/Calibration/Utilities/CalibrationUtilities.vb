' Shared helpers for the calibration editor. They check whether forms or calibration windows are
' open, prepare the data folders, pick the active user, dispatch two toolbar commands, delete a
' calibration file chosen in a dialog, and start or reset device communication for each
' calibration slot. Most methods scan AppState.CalibrationGlobals.Calibrations by index and act
' only on slots whose FormLoaded is True, and each index lookup returns -1 when nothing matches.
' Communication startup depends on call order: InitializeCommunication does nothing unless
' IsOnline is already True, and InitializeAllCommunications sets that flag before it loops.
Option Strict Off
Option Explicit On

Imports System.IO
Imports CalneZa.EvneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.FileModule
Imports CalneZa.ECTConst
Imports CalneZa.MathModule
Imports CalneZa.RegistryUtilityModule

Namespace Calibration.Utilities
Module CalibrationUtilities
    ''' <summary>
    ''' Tells other code that a file dialog is on screen. BrowseCalibrationFile sets it for the
    ''' length of its dialog and then puts back the value it found, so an outer True survives.
    ''' </summary>
    Public IsFileDialogOpen As Boolean
    ''' <summary>
    ''' Holds one window layout: its position and size, a state code, a label and a visibility flag.
    ''' SavedLayout is the module's single instance.
    ''' </summary>
    Public Structure SavedViewState
        Dim Left As Integer
        Dim Top As Integer
        Dim Width As Integer
        Dim Height As Integer
        Dim State As Integer
        Dim Label As String
        Dim IsVisible As Boolean
    End Structure
    Public StatusByte As Byte
    Public ProcessingDone As Boolean
    Public SavedLayout As SavedViewState
    ''' <summary>
    ''' Millisecond tick count from My.Computer.Clock, taken at the start of every
    ''' HandleToolbarCommand call, before the command is looked at.
    ''' </summary>
    Public LastTickCount As Double
    Public Function IsFormOpen(ByRef form As System.Windows.Forms.Form) As Boolean
        IsFormOpen = False
    End Function
    ''' <summary>
    ''' The comparison is against Form.Name, exact and case-sensitive, over every form the
    ''' application has open. The first match ends the scan.
    ''' </summary>
    Public Function IsCalibrationNameOpen(ByRef name As String) As Boolean
        Dim result As Boolean = False
        Dim openForm As System.Windows.Forms.Form
        For Each openForm In My.Application.OpenForms
            If openForm.Name = name Then
                result = True
                Exit For
            End If
        Next openForm
        Return result
    End Function
    ''' <summary>
    ''' Same scan as IsCalibrationNameOpen, but it matches the window caption (Form.Text) exactly
    ''' and case-sensitively.
    ''' </summary>
    Public Function IsCalibrationTitleOpen(ByRef title As String) As Boolean
        Dim result As Boolean = False
        Dim openForm As System.Windows.Forms.Form
        For Each openForm In My.Application.OpenForms
            If openForm.Text = title Then
                result = True
                Exit For
            End If
        Next openForm
        Return result
    End Function
    ''' <summary>
    ''' Returns False when any loaded calibration's menu entry has the given text, ignoring case
    ''' through UCase. Menus are indexed in step with Calibrations, so entry i belongs to slot i. A
    ''' slot whose form is not loaded never blocks a title.
    ''' </summary>
    Public Function IsTitleUnused(ByRef title As String) As Boolean
        Dim result As Boolean = True
        Dim index As Integer
        'ATTENZIONE QUI UBOUND RITORNA UN WORD, QUINDI NEL CASO MIN CAMPIONI FORSE UBOUND PUO DARE PROBLEMI, METTERE CTYPE (-1) PER SICUREZZA
        'SE UBOUND DA ERRORI QUI E' DOVUTO CHE NELLA GLOBALI.GLB CE PIU DI =32767 ELEMENTI!!!!!
        For index = 0 To CShort(UBound(AppState.CalibrationGlobals.Calibrations))
            If AppState.CalibrationGlobals.Calibrations(index).FormLoaded = True Then
                If UCase(AppState.CalibrationGlobals.CalibrationMenus(index).Text) = UCase(title) Then
                    result = False
                    Exit For
                End If
            End If
        Next index
        Return result
    End Function
    Public Sub EnsureDeviceDirectory()
        ' Dir with vbDirectory returns an empty string when nothing exists at the DEVICE path, so
        ' the folder is created only when it is missing. A creation error is only logged and the
        ' caller goes on.
        If Dir(GET_Directory_Data_ECT("") & "\" & "DEVICE" & "\", vbDirectory) = "" Then
            Try
                Directory.CreateDirectory(GET_Directory_Data_ECT("") & "\" & "DEVICE" & "\")
            Catch excErr As Exception
                SuperDebugPrint(excErr.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Sets the active user name, keeps it in the registry, and makes sure a matching NAME.USR
    ''' folder can be found under USER. Every branch passes the chosen name through CorreggiUserName
    ''' and writes it back to the registry under "UserName".
    ''' </summary>
    Public Sub ResolveUserName()
        Dim userName As String = ""
        Dim userFolder As String
        Try
            ' "DEFAULT" is the fallback when the key has no value. If the read throws, the same
            ' fallback is used and written back so the key exists next time.
            userName = GetJalriRiaSettingRegistryValue(False, "UserName", "DEFAULT")
        Catch excErr As Exception
            SuperDebugPrint(excErr.Message)
            userName = "DEFAULT"
            SetJalriRiaSettingRegistryValue("UserName", userName)
        End Try
        userFolder = GET_Directory_Data_ECT("") & "\" & "USER" & "\" & userName & "." & "USR"
        ' The stored name is kept only when it is not empty and USER\NAME.USR exists. For example
        ' "OPERATOR" needs the folder USER\OPERATOR.USR.
        If userName <> "" And System.IO.Directory.Exists(userFolder) Then
            FileChangeNotifier.AppSettingsKeys.UserName = userName
            CorreggiUserName(FileChangeNotifier.AppSettingsKeys.UserName)
            SetJalriRiaSettingRegistryValue("UserName", FileChangeNotifier.AppSettingsKeys.UserName)
        Else
            ' A missing USER folder means first use: the folder and DEFAULT.USR are created and
            ' the name becomes plain "DEFAULT".
            If Not System.IO.Directory.Exists(GET_Directory_Data_ECT("") & "\" & "USER" & "\") Then
                System.IO.Directory.CreateDirectory(GET_Directory_Data_ECT("") & "\" & "USER" & "\")
                System.IO.Directory.CreateDirectory(GET_Directory_Data_ECT("") & "\" & "USER" & "\" & "DEFAULT" & "." & "USR")
                FileChangeNotifier.AppSettingsKeys.UserName = "DEFAULT"
                CorreggiUserName(FileChangeNotifier.AppSettingsKeys.UserName)
                SetJalriRiaSettingRegistryValue("UserName", FileChangeNotifier.AppSettingsKeys.UserName)
            Else
                ' The pattern *.USR with vbDirectory asks whether any user entry exists. If none
                ' does, DEFAULT.USR is created when absent, and this branch stores the name with
                ' its ".USR" suffix.
                If Dir(GET_Directory_Data_ECT("") & "\" & "USER" & "\" & "\" & "*" & "." & "USR", vbDirectory) = "" Then
                    If Not System.IO.Directory.Exists(GET_Directory_Data_ECT("") & "\" & "USER" & "\" & "DEFAULT" & "." & "USR") Then
                        System.IO.Directory.CreateDirectory(GET_Directory_Data_ECT("") & "\" & "USER" & "\" & "DEFAULT" & "." & "USR")
                    End If
                    FileChangeNotifier.AppSettingsKeys.UserName = "DEFAULT" & "." & "USR"
                    CorreggiUserName(FileChangeNotifier.AppSettingsKeys.UserName)
                    SetJalriRiaSettingRegistryValue("UserName", FileChangeNotifier.AppSettingsKeys.UserName)
                Else
                    ' Dir returns the first matching entry name, suffix included, for example
                    ' "OPERATOR.USR". It is uppercased before being stored; StripUsrExtension can
                    ' remove the suffix later.
                    userName = UCase(Dir(GET_Directory_Data_ECT("") & "\" & "USER" & "\" & "\" & "*" & "." & "USR", vbDirectory))
                    FileChangeNotifier.AppSettingsKeys.UserName = userName
                    CorreggiUserName(FileChangeNotifier.AppSettingsKeys.UserName)
                    SetJalriRiaSettingRegistryValue("UserName", FileChangeNotifier.AppSettingsKeys.UserName)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' A flag of exactly 1 sets the bit at bitIndex in value. Any other flag value, such as 0, 2 or
    ''' 255, clears it.
    ''' </summary>
    Public Sub SetBitByFlag(ByRef value As Byte, ByRef flag As Byte, ByRef bitIndex As Byte)
        If flag = 1 Then
            Setta_Bit_on(value, bitIndex)
        Else
            Setta_Bit_off(value, bitIndex)
        End If
    End Sub
    Public Sub StripUsrExtension()
        ' The length check leaves a name that is only ".USR" untouched. The suffix test uses
        ' UCase, so "operator.usr" becomes "operator" with its original case kept.
        If Len(FileChangeNotifier.AppSettingsKeys.UserName) > Len("." & "USR") Then
            If UCase(FileChangeNotifier.AppSettingsKeys.UserName).EndsWith("." & "USR") Then
                FileChangeNotifier.AppSettingsKeys.UserName = Left(FileChangeNotifier.AppSettingsKeys.UserName, Len(FileChangeNotifier.AppSettingsKeys.UserName) - Len("." & "USR"))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Command 1 acts only while the main window's Line control is enabled. It queues PendingAction
    ''' 1 when offline or 2 when online, then disables Line so a repeat click queues nothing.
    ''' Command 2 steps the compare mode with -1. Any other value does nothing beyond recording the
    ''' tick count.
    ''' </summary>
    Public Sub HandleToolbarCommand(ByRef command As Integer)
        Dim parameters(-1) As String
        Dim TimeNow As Double = My.Computer.Clock.TickCount
        LastTickCount = TimeNow
        Select Case command
            Case 1
                If My.Forms.MainWindow.Line.Enabled = True Then
                    If AppState2.CalibrationEditorModule.IsOnline = False Then
                        AppWindowState.CalibrationProgressMonitor.PendingAction = 1
                        My.Forms.MainWindow.Line.Enabled = False
                    Else
                        AppWindowState.CalibrationProgressMonitor.PendingAction = 2
                        My.Forms.MainWindow.Line.Enabled = False
                    End If
                End If
            Case 2
                Calibration.Comparison.ComparisonHelpers.CycleCompareMode(-1)
        End Select
    End Sub
    ''' <summary>
    ''' Despite the browse-style dialog, this deletes the chosen calibration file after a Yes/No
    ''' confirmation. The dialog starts in the user's saved "Editor" "Path" setting and uses the
    ''' DELETE_MAP_TITLE text as its title.
    ''' </summary>
    Public Sub BrowseCalibrationFile(ByVal ownerForm As System.Windows.Forms.Form)
        Dim title As String = ""
        Dim folder As String = ""
        Dim fileName As String = ""
        Dim baseName As String = ""
        Dim extension As String = ""
        Dim settingsPath As String = ""
        Dim answer As Integer
        Dim fileFilter As String
        Dim previousDialogState As Boolean
        title = Localization.LanguageStrings.GetString("DELETE_MAP_TITLE", "")
        settingsPath = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.UserName, "Editor", "Path")
        My.Forms.MainWindow.CalibrationFileDialog().InitialDirectory = settingsPath
        My.Forms.MainWindow.CalibrationFileDialog().FileName = "*" & "." & "TAB"
        My.Forms.MainWindow.CalibrationFileDialog().Title = title
        ' Removing the dot leaves "TAB", which is the form DefaultExt takes.
        My.Forms.MainWindow.CalibrationFileDialog().DefaultExt = Replace("." & "TAB", ".", "")
        '======Modifica 25/02/2009
        '======Permetto il caricamento sia dei file XML che di quelli Binary filtrando come sempre per estensione
        fileFilter = "Main calib. file (" & "*" & "." & "TAB" & ")" & "|" & "*" & "." & "TAB"
        If CalibrationFiles.CalibrationLoader.XmlFormatsEnabled Then
            fileFilter = fileFilter & "| XML " & "Main calib. file (" & "*" & "." & "TABX" & ")" & "|" & "*" & "." & "TABX"
        End If
        fileFilter = fileFilter & "| Learn calib. file (" & "*" & "." & "LRN" & ")" & "|" & "*" & "." & "LRN"
        If CalibrationFiles.CalibrationLoader.XmlFormatsEnabled Then
            fileFilter = fileFilter & "| XML " & "Learn calib. file (" & "*" & "." & "LRNX" & ")" & "|" & "*" & "." & "LRNX"
        End If
        fileFilter = fileFilter & "| Setup calib. file (" & "*" & "." & "ECF" & ")" & "|" & "*" & "." & "ECF"
        If CalibrationFiles.CalibrationLoader.XmlFormatsEnabled Then
            fileFilter = fileFilter & "| XML " & "Setup calib. file (" & "*" & "." & "ECFX" & ")" & "|" & "*" & "." & "ECFX"
        End If
        'aggiungo anche il caricamento dei file .BIN
        fileFilter = fileFilter & filtroAltreCalibrazioniBin
        fileFilter = fileFilter & filtroAltreCalibrazioniSxx_Open
        'end of aggiunta!
        My.Forms.MainWindow.CalibrationFileDialog().RestoreDirectory = True
        My.Forms.MainWindow.CalibrationFileDialog().Filter = fileFilter
        '======end of modifica 25/02/2009
        'azzero la variabile globale aggiunta in 4.11.30
        previousDialogState = IsFileDialogOpen
        IsFileDialogOpen = True
        ' The existence check skips deletion when the chosen name does not point to an existing
        ' file, such as the initial "*.TAB" pattern.
        If My.Forms.MainWindow.CalibrationFileDialog().ShowDialog(My.Forms.MainWindow) = DialogResult.OK Then
            If (System.IO.File.Exists(My.Forms.MainWindow.CalibrationFileDialog().FileName)) Then
                fileName = Trim(My.Forms.MainWindow.CalibrationFileDialog().FileName)
                dividi_nome_file(fileName, folder, baseName, extension)
                ' DefaultButton2 makes No the default, so pressing Enter does not delete. Either
                ' Ok or Yes is taken as consent.
                answer = MessageDisplay.MessageService.ShowMessage(My.Forms.MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageCode, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, 1, vbCrLf & fileName)
                If answer = MsgBoxResult.Ok Or answer = MsgBoxResult.Yes Then
                    Kill(fileName)
                    ' Companion files are removed too when they exist: the base name with no
                    ' extension and the base name with ".NTP", both in the same folder. For
                    ' C:\X\MAP.TAB these are C:\X\MAP and C:\X\MAP.NTP.
                    If (System.IO.File.Exists(folder & "\" & baseName)) Then
                        Kill(folder & "\" & baseName)
                    End If
                    If (System.IO.File.Exists(folder & "\" & baseName & "." & "NTP")) Then
                        Kill(folder & "\" & baseName & "." & "NTP")
                    End If
                End If
            End If
        End If
        'ripristino il valore in IsFileDialogOpen che poteva essere stato modificato
        'prima del messaggio DIALOG FILE
        IsFileDialogOpen = previousDialogState
    End Sub
    ''' <summary>
    ''' Keeps pumping window messages until ProcessingDone becomes True. It then resets the flag, so
    ''' the next call waits for a fresh signal rather than returning at once.
    ''' </summary>
    Public Sub WaitUntilReady()
        Do While Not ProcessingDone
            Application.DoEvents()
        Loop
        ProcessingDone = False
    End Sub
    ''' <summary>
    ''' Returns the first loaded slot whose communication is already initialized, meaning a line is
    ''' up for it. Otherwise it returns -1.
    ''' </summary>
    Public Function FindInitializedCalibration() As Integer
        Dim index As Integer
        For index = 0 To CShort(UBound(AppState.CalibrationGlobals.Calibrations))
            If AppState.CalibrationGlobals.Calibrations(index).FormLoaded = True Then
                If AppState.CalibrationGlobals.Calibrations(index).ComunicazioneInizializzata = True Then
                    Return index
                End If
            End If
        Next index
        Return -1
    End Function
    Public Sub InitializeAllCommunications(ByVal silent As Boolean)
        Dim index As Integer
        Dim PrevCursor As Cursor
        ' When already online, the call returns at once, so the cursor, the Line control and the
        ' timer are left as they are.
        If AppState2.CalibrationEditorModule.IsOnline = True Then Exit Sub
        AppState2.CalibrationEditorModule.IsLineVisible = True
        My.Forms.MainWindow.Line.Visible = True
        PrevCursor = Cursor.Current
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' The flag has to be True before the loop, because InitializeCommunication skips every
        ' slot while IsOnline is False.
        AppState2.CalibrationEditorModule.IsOnline = True
        For index = 0 To CShort(UBound(AppState.CalibrationGlobals.Calibrations))
            InitializeCommunication(index, silent)
        Next index
        FeatureAccess.CursorManager.Refresh(True)
        ServerStatus.StatusBarUpdater.UpdateServerIpStatus()
        Cursor.Current = PrevCursor
        ' The status timer is switched to a 350 ms interval once the line is online.
        My.Forms.MainWindow.StatusTimer().Interval = 350
    End Sub
    ''' <summary>
    ''' Each guard must pass in order: online, form loaded, TabelType 1, and communication not yet
    ''' initialized. An already initialized slot is never started twice. If LanciaServer returns
    ''' False, the flag stays False and no message appears. Otherwise the result of
    ''' SCO_InitComunicazione is stored, and a failure shows message 1000 unless silent is True.
    ''' </summary>
    Public Sub InitializeCommunication(ByVal index As Integer, ByVal silent As Boolean)
        Dim NoMsg As Boolean
        Dim initialized As Boolean
        If AppState2.CalibrationEditorModule.IsOnline = True Then
            If AppState.CalibrationGlobals.Calibrations(index).FormLoaded = True Then
                If AppState.CalibrationGlobals.Calibrations(index).BasicCalibrationInfo.TabelType = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index).ComunicazioneInizializzata = False Then
                        AppState.CalibrationGlobals.Calibrations(index).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = ""
                        If AppState.CalibrationGlobals.Calibrations(index).ECTCommObj.LanciaServer() = True Then
                            '4.11.5=============
                            NoMsg = True
                            initialized = AppState.CalibrationGlobals.Calibrations(index).ECTCommObj.SCO_InitComunicazione("")
                            '4.11.5=============
                            If initialized = False Then
                                If silent = False Then
                                    MessageDisplay.MessageService.ShowMessage(My.Forms.MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 1000)
                                End If
                            End If
                            AppState.CalibrationGlobals.Calibrations(index).ComunicazioneInizializzata = initialized
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Clearing the flag and the cached device path lets the next InitializeCommunication for this
    ''' slot run its full start sequence again.
    ''' </summary>
    Public Sub ResetCommunication(ByVal index As Integer)
        'E' una copia della funzione InitializeCommunication
        'ma e' una sub senza attivazione della porta seriale, che utilizzo
        'solo in caso di caricamento file.
        'Ora non serve piu' attivare la porta seriale per effettuare
        'solo la lettura del file (in attesa di trasmissione)
        AppState.CalibrationGlobals.Calibrations(index).ComunicazioneInizializzata = False
        AppState.CalibrationGlobals.Calibrations(index).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = ""
    End Sub
    ''' <summary>The first open editing window (not a reference one); -1 when none is open.</summary>
    Public Function GetActiveEditorIndex() As Integer
        ' Slots flagged ReferenceCalibrationType are skipped, so only editing windows count.
        For index As Integer = 0 To UBound(AppState.CalibrationGlobals.Calibrations)
            If AppState.CalibrationGlobals.Calibrations(index).FormLoaded AndAlso Not AppState.CalibrationGlobals.Calibrations(index).ReferenceCalibrationType Then Return index
        Next
        Return -1
    End Function

    ''' <summary>The first open window on an ECU page (TabelType 1), whose line can be opened; -1 when none.</summary>
    Public Function SCO_indice_primo_device_disponibile_per_connessione() As Integer
        ' The first loaded slot with TabelType 1 wins whether or not its communication is
        ' initialized. That differs from FindInitializedCalibration, which also requires an
        ' initialized line.
        For index As Integer = 0 To UBound(AppState.CalibrationGlobals.Calibrations)
            If AppState.CalibrationGlobals.Calibrations(index).FormLoaded AndAlso AppState.CalibrationGlobals.Calibrations(index).BasicCalibrationInfo.TabelType = 1 Then Return index
        Next
        Return -1
    End Function
End Module
End Namespace
