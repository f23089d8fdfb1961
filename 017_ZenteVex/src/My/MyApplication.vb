' Runs the application's startup and shutdown. On Startup it waits while another copy of the same
' process is running. It then builds the shared objects kept in StartupModule and ConfigLocations
' and reads the command-line switches. Finally it either shows the interactive main form, or, when
' /FILE names an existing file, runs the programming assignments without interaction and exits
' with their result code. PublishResults and GetErrorMessage turn an exit code into result and
' data text files. CloseAndExit and ReleaseResources dispose what Startup created, so they depend
' on Startup having reached those objects first.
Option Explicit On
Option Strict On

#Region "Imports"
Imports PriteVia
Imports App.Notifications
Imports JalriRia
Imports DeviceProgramming
Imports App.MemoryInterface
Imports ApplicationContext
Imports MessageTexts
#End Region

Namespace My
    Partial Friend Class MyApplication

#Region "Members"
        ''' <summary>
        ''' Created in Startup right after the window message is registered, and disposed in
        ''' ReleaseResources; until Startup assigns it, it is Nothing.
        ''' </summary>
        Private _WindowMessaging As ZenteVex.clsWindowMessaging
        Private _isStarted As Boolean
#End Region

#Region "Events"

        ''' <summary>
        ''' All shutdown work goes through CloseAndExit, the same path the startup timer handler
        ''' takes.
        ''' </summary>
        Private Sub MyApplication_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown

            CloseAndExit()

        End Sub

        Private Sub MyApplication_Startup(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Dim strParam As String

            Dim RunningInstances As Integer

            Dim MyCurrentProcessName As String

            Dim intAnswerWM As MsgBoxResult

            ' Per capire Se l'app è già aperta
            ' se lo è chiedo se killare le altre e proseguire oppure chiudere l'app appena fatta partire
            MyCurrentProcessName = IO.Path.GetFileNameWithoutExtension(Process.GetCurrentProcess.MainModule.ModuleName)
            ' GetProcessesByName also counts this process, so a count of 1 means no other copy is
            ' running. The loop counts again after each OK, so the user can close the other copy
            ' and retry as many times as needed.
            RunningInstances = Process.GetProcessesByName(MyCurrentProcessName).Length
            Do While RunningInstances > 1

                intAnswerWM = MsgBox("Another instance of the same application '" & MyCurrentProcessName & "' is still running." & vbNewLine & vbNewLine & "Close the previous instance and press Ok to continue." & vbNewLine & "Press Cancel to exit the new instance.", vbOKCancel, Nothing)

                If intAnswerWM = MsgBoxResult.Cancel Then
                    End
                End If

                RunningInstances = Process.GetProcessesByName(MyCurrentProcessName).Length

            Loop

            ' Inizializzo la Form di About
            StartupModule.AboutDialog = New CalneZa.AboutBox(My.Application.Info)

            ' Setto la cartella di partenza...
            StartupModule.LastUsedPath = My.Application.Info.DirectoryPath

            ' Unlike the switch loop below, this is an exact, case-sensitive match on a whole
            ' argument, so "/debugfile" or " /DEBUGFILE" leaves the flag False. The flag is then
            ' passed to GetIps.
            StartupModule.IsUpdateAvailable = e.CommandLine.Contains("/DEBUGFILE")

            ' Carico Indirizzi Ip
            StartupModule.ServerNodes = TalvaLor.EvneZa.GetIps(StartupModule.IsUpdateAvailable)

            StartupModule.RemoteDeviceManagementStarter = New RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass()
            ' InitRemoting is given RemoteDeviceManager before CalibrationModifier, Programming
            ' and Carica_Settaggi below receive it.
            Call StartupModule.RemoteDeviceManagementStarter.InitRemoting(StartupModule.RemoteDeviceManager)

            StartupModule.SharedData = New DorroLio.EvmeLor

            StartupModule.DeviceScanner = New TalvaLor.ECTScanForDevice

            StartupModule.CalibrationModifier = New TalvaLor.CalibrationModifier(StartupModule.RemoteDeviceManager, MainMenuNotifier.ProgrammerMessageManagerName(), 2)
            ' This is the default; a /LOADWORKSPACE switch later in the loop turns it back off and
            ' sets FlagTwelve instead.
            MainMenuNotifier.FlagEleven = True

            strParam = ""

            'Launched from Command line
            For Each s As String In My.Application.CommandLineArgs

                ' Switches are trimmed and uppercased before matching, and accept either a / or a
                ' - prefix, so " -online " sets ShortValueThree to 1 just like "/ONLINE".
                Select Case UCase(Trim(s))
                    Case "/LG", "-LG"
                        StartupModule.HasEcuCom = True
                    Case "/ONLINE", "-ONLINE"
                        MainMenuNotifier.ShortValueThree = 1
                    Case "/LOADWORKSPACE", "-LOADWORKSPACE"
                        MainMenuNotifier.FlagEleven = False
                        MainMenuNotifier.FlagTwelve = True
                    Case "/EXPLAIN", "-EXPLAIN"
                        StartupModule.DebugMode = True
                    Case Else
                        ' /LINE<n>: the communication line the main menu chose (a bare /LINE names
                        ' none, and 0 stays).
                        If UCase(Trim(s)).StartsWith("/LINE") Or UCase(Trim(s)).StartsWith("-LINE") Then
                            ' Val reads digits up to the first character that is not numeric:
                            ' "/LINE3" gives 3, "-line12" gives 12 and "/LINE2X" gives 2.
                            StartupModule.PortNumber = CInt(Val(Trim(s).Substring("/LINE".Length)))
                        End If
                        'find a file declaration
                        If UCase(Trim(s)).StartsWith("/FILE") Or UCase(Trim(s)).StartsWith("-FILE") Then
                            ' From here on s is uppercase, so the path taken from it is uppercase
                            ' too.
                            s = UCase(Trim(s))
                            If s.Length > "/FILE".Length Then
                                ' "/FILE" and "-FILE" are both five characters long, so both
                                ' assignments take the same substring whichever prefix was used.
                                ' The path follows the switch with no separator, so
                                ' "/FILEC:\JOB.XML" gives "C:\JOB.XML".
                                strParam = s.Substring("/FILE".Length, s.Length - "/FILE".Length)
                                strParam = s.Substring("-FILE".Length, s.Length - "-FILE".Length)

                                If Not IO.File.Exists(strParam) Then
                                    MsgBox(My.Application.Info.AssemblyName & " received a request to flash a device using instructions written in a XML file" & vbCrLf & strParam & vbCrLf & "that does not exist", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Error")
                                    ' A missing job file is reported both through the result files
                                    ' and as the process exit code, so a calling program sees the
                                    ' failure even with no one at the screen.
                                    Dim ExitCode As Integer = ProgrammingConstants.ProcessingFailed
                                    PublishResults(strParam, ExitCode)
                                    Environment.Exit(ExitCode)
                                Else
                                    ' Silent mode is switched on only when the job file exists; it
                                    ' later selects the branch that runs without interaction and
                                    ' exits.
                                    StartupModule.SilentMode = True
                                End If
                            End If
                        End If

                        'find a variable list declaration
                        If UCase(Trim(s)).StartsWith("/VARIABLELIST") Or UCase(Trim(s)).StartsWith("-VARIABLELIST") Then
                            s = UCase(Trim(s))
                            If s.Length > "/VARIABLELIST".Length Then
                                ' As with /FILE, both prefixes have the same length, so
                                ' ServerAddress ends up holding the path that follows the switch.
                                StartupModule.ServerAddress = s.Substring("/VARIABLELIST".Length, s.Length - "/VARIABLELIST".Length)
                                StartupModule.ServerAddress = s.Substring("-VARIABLELIST".Length, s.Length - "-VARIABLELIST".Length)

                                If Not IO.File.Exists(StartupModule.ServerAddress) Then
                                    MsgBox(My.Application.Info.AssemblyName & " was given a dictionary file" & vbCrLf & StartupModule.ServerAddress & vbCrLf & "that does not exist", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Error")
                                    Dim ExitCode As Integer = ProgrammingConstants.ConfigurationError
                                    PublishResults(strParam, ExitCode)
                                    Environment.Exit(ExitCode)
                                End If
                            End If
                        End If

                End Select
            Next

            ' The flag is set before RunStartup, which runs after every switch has been read and
            ' after the shell services and timer are prepared.
            ConfigLocations.MemoryInterfaceOn = True

            OpenShellServices()

            ' Setto MessageAlert sulla form MDI
            Call CalneZa.CommonModuleAC.Register_WM_ECTDN_x()

            _WindowMessaging = New ZenteVex.clsWindowMessaging

            ' Patch to fix issue that window isn't correctly setted visibile and loaded at startup... only workaround founded yet
            ConfigLocations.tmrStartup.Enabled = False
            ' The timer is given a 500 ms interval and wired to tmrStartup_Tick, but it is left
            ' disabled here.
            ConfigLocations.tmrStartup.Interval = 500
            AddHandler ConfigLocations.tmrStartup.Tick, AddressOf Me.tmrStartup_Tick

            ' A silent run gets the same value 1 that /ONLINE sets.
            If StartupModule.SilentMode Then
                ' sono in modalita online
                MainMenuNotifier.ShortValueThree = 1
            End If

            Call StartupModule.RunStartup()

            ' Mi scarico da qua, gestione app asincrona unless a load error 

            ConfigLocations.ProgramManager = New TalvaLor.Programming(DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, StartupModule.ServerNodes.Item(0).ECTCommObj, StartupModule.SharedData, StartupModule.RemoteDeviceManager)

            ' The interactive branch marks MemoryInterfaceStore busy, then exports the page
            ' returned by Carica_Settaggi for the "MemoryInterface" section and "CurrentPage" key
            ' of the user file.
            StartupModule.ApplyEnabledState()
            If StartupModule.SilentMode = False Then
                MemoryInterfaceStore.IsBusy = True
                Call MemoryInterfaceStore.ExportPage(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, "MemoryInterface", "CurrentPage", False))
            Else
                ' GetTempFileName creates an empty file and returns its name. That file is deleted
                ' first so that File.Copy, which does not overwrite, does not fail because the
                ' target already exists.
                StartupModule.DeviceIdentifier = System.IO.Path.GetTempFileName
                If System.IO.File.Exists(StartupModule.DeviceIdentifier) Then
                    Try
                        System.IO.File.Delete(StartupModule.DeviceIdentifier)
                    Catch ex As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                        MsgBox(My.Application.Info.AssemblyName & " failed to handle (1) the temporary file " & vbCrLf & StartupModule.DeviceIdentifier, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Error")
                        Dim ExitCode As Integer = ProgrammingConstants.OperationAborted
                        ' If the placeholder cannot be deleted, the process exits with
                        ' OperationAborted and no result files are written.
                        Environment.Exit(ExitCode)
                    End Try
                End If
                ' The job file is copied to the temporary name, and PublishResults deletes this
                ' copy once the results are written.
                System.IO.File.Copy(strParam, StartupModule.DeviceIdentifier)

                ' MARK: run the application in Asynchronuos way

                Dim myMessage As String = ""
                Dim myPublishOutput As Boolean = True ' at least it will go into error state
                ' RunAssignments receives the message and the publish flag. Its return value
                ' becomes the process exit code, and results are written only if the flag is still
                ' True after the call.
                Dim myErrorFlag As Integer = ProgrammingConstants.RunAssignments(frmMDI, myMessage, myPublishOutput)
                If myPublishOutput Then
                    PublishResults(strParam, myErrorFlag, myMessage)
                End If

                ' The process ends here, so a silent run never reaches the MainTime line below and
                ' never shows the main form.
                Environment.Exit(myErrorFlag)

            End If

            ' Patch to fix issue that window isn't correctly setted visibile and loaded at startup... only workaround founded yet
            frmMDI.MainTime.Enabled = True

        End Sub
#End Region

        ''' <summary>
        ''' This is about to save a output summary also in not graphic mode.
        ''' </summary>
        ''' <param name="strFileName">
        ''' Contains the binary file full name, used in status tab.
        ''' </param>
        ''' <param name="ExitCode">
        ''' Contains the exit code.
        ''' </param>
        ''' <remarks>
        ''' </remarks>
        Public Sub PublishResults(strFileName As String, ExitCode As Integer, Optional MessageToOutput As String = "")
            ' An exit code of 0 is success, and its message defaults to the GetFileAndExt text.
            ' Any other code gets an "Error:" prefix. Str puts a leading space before positive
            ' numbers, so code 5 with caller message "timeout" gives "Error: 5 Unknown error.
            ' timeout", assuming 5 matches none of the listed constants.
            Dim MyRes As ECTSCLibrary.Efinet.ResultEnumerator

            If ExitCode = 0 Then
                MyRes = ECTSCLibrary.Efinet.ResultEnumerator.Success
                If MessageToOutput = "" Then
                    MessageToOutput = CalneZa.FileModule.GetFileAndExt(strFileName)
                End If
            Else
                MyRes = ECTSCLibrary.Efinet.ResultEnumerator.ErrorOccured
                If MessageToOutput = "" Then
                    MessageToOutput = "Error:" & Str(ExitCode) & " " & GetErrorMessage(ExitCode) _
                        & " " & CalneZa.FileModule.GetFileAndExt(strFileName)
                Else
                    MessageToOutput = "Error:" & Str(ExitCode) & " " & GetErrorMessage(ExitCode) & " " & MessageToOutput
                End If
            End If

            Dim PublishTargetsCurrDir As List(Of String)
            Dim PublishTargetsLogDir As List(Of String)

            ' The first list holds the temp folder and the program's base folder. The second holds
            ' a folder under common application data named from "PelreRen" and the product name.
            Dim CurrDirectory As String = AppDomain.CurrentDomain.BaseDirectory
            Dim LogDirectory As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                                         "PelreRen", My.Application.Info.ProductName)


            PublishTargetsCurrDir = New List(Of String) From {
                IO.Path.GetTempPath(),
                CurrDirectory
            }
            PublishTargetsLogDir = New List(Of String) From {
                LogDirectory
            }
            Try
                ' Each file write is tried on its own. A False result or an exception only shows a
                ' message, so the data file is still attempted and the temporary copy is still
                ' removed.
                If Not ECTSCLibrary.Efinet.PublishResultTxt(PublishTargetsCurrDir, PublishTargetsLogDir, MyRes, 0) Then
                    ' errore in scrittura
                    MsgBox(My.Application.Info.AssemblyName & vbNewLine & "Can't write 'Result.txt'. Check access rights.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Error")
                End If
            Catch ex As Exception
                MsgBox(My.Application.Info.AssemblyName & vbNewLine & "Can't write 'Result.txt'. Check access rights.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Error")
            End Try

            Try
                ' An empty DataTable is passed, so the data file carries only MessageToOutput.
                Dim DataTable As System.Data.DataTable = New System.Data.DataTable
                If Not ECTSCLibrary.Efinet.PublishDataTxt(MessageToOutput, DataTable, PublishTargetsCurrDir,
                                                          PublishTargetsLogDir, 0) Then
                    ' errore in publish
                    MsgBox(My.Application.Info.AssemblyName & vbNewLine & "Can't write 'Data.txt'. Check access rights.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Error")
                End If
            Catch ex As Exception
                MsgBox(My.Application.Info.AssemblyName & vbNewLine & "Can't write 'Data.txt'. Check access rights.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Error")
            End Try
            ' This removes the copy made in Startup. When called from the /FILE or /VARIABLELIST
            ' error paths, Startup has not yet assigned DeviceIdentifier.
            If System.IO.File.Exists(StartupModule.DeviceIdentifier) Then
                Try
                    System.IO.File.Delete(StartupModule.DeviceIdentifier)
                Catch ex As Exception
                    MsgBox(My.Application.Info.AssemblyName & " failed to handle (2) the temporary file " & vbCrLf & StartupModule.DeviceIdentifier, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Error")
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Each known ProgrammingConstants code maps to a short text; any value equal to none of
        ''' the listed constants falls through to "Unknown error."
        ''' </summary>
        Public Function GetErrorMessage(ExitCode As Integer) As String

            Select Case ExitCode
                Case ProgrammingConstants.ReadXmlFailed
                    GetErrorMessage = "XML error."
                Case ProgrammingConstants.AssignmentsTableMissing
                    GetErrorMessage = "Missing assignment item."
                Case ProgrammingConstants.MissingFileNames
                    GetErrorMessage = "Missing file names."
                Case ProgrammingConstants.InvalidFileEntry
                    GetErrorMessage = "Bin file does not exist."
                Case ProgrammingConstants.InvalidCalibrationFileName
                    GetErrorMessage = "Calibration file does not exist."
                Case ProgrammingConstants.InvalidSetFileParameters
                    GetErrorMessage = "Wrong binary file syntax."
                Case ProgrammingConstants.InvalidCalibrationFileParameters
                    GetErrorMessage = "Wrong calibration file syntax."
                Case ProgrammingConstants.InvalidKeyValueParameters
                    GetErrorMessage = "Wrong environment variable syntax."
                Case ProgrammingConstants.ConfigReadFailed
                    GetErrorMessage = "XML variable list error."
                Case ProgrammingConstants.GenericFailure
                    GetErrorMessage = "Programming error."
                Case Else
                    GetErrorMessage = "Unknown error."
            End Select

        End Function

        Private Sub tmrStartup_Tick(sender As Object, e As EventArgs)

            ' Patch to fix issue that window isn't correctly setted visibile and loaded at startup... only workaround founded yet
            ConfigLocations.tmrStartup.Enabled = False
            ' The timer is disabled first, so this handler does its work once. The loop then waits
            ' until the ProgramManager reports ExternalDisposed or until 1000 ms have passed,
            ' whichever comes first.
            ConfigLocations.ProgramManager.Dispose()

            Dim bWatch As New Stopwatch()
            bWatch.Start()
            While Not (ConfigLocations.ProgramManager.ExternalDisposed() Or bWatch.ElapsedMilliseconds > 1000)
                ' this IF is dangerous... it should be sure that is has not to persist more than 1 second, otherwise causes unexpected behavior
            End While
            ' Clearing the reference makes ReleaseResources skip a second Dispose, because it
            ' checks ProgramManager for Nothing.
            ConfigLocations.ProgramManager = Nothing

            ' The MDI form is found by a case-insensitive name match. It is enabled and briefly
            ' made TopMost, with DoEvents letting each change take effect, and the first control
            ' of MainPanel is enabled before the form is closed.
            For Each oForm As Form In Application.OpenForms
                If oForm.Name.ToUpper = "frmMDI".ToUpper Then
                    frmMDI.Enabled = True
                    frmMDI.TopMost = True
                    Application.DoEvents()
                    frmMDI.TopMost = False
                    If frmMDI.MainPanel.Controls.Count > 0 Then
                        frmMDI.MainPanel.Controls(0).Enabled = True
                        Application.DoEvents()
                    End If
                    oForm.Close()
                    Exit For
                End If
            Next
            CloseAndExit()

            End

        End Sub

        Public Sub CloseAndExit()

            ' Only in device mode is the link to the first server node closed.
            If MainFormController._isDeviceMode Then
                ' chiudo la comunicazione con il nodo
                ' Bisogna renderla asincrona
                StartupModule.ServerNodes.Item(0).CloseCommunicationWithTheNode()
            End If

            ' State 3 triggers a single notification of the main menu and moves to 4, so a later
            ' call to CloseAndExit, for example from Shutdown after the timer handler, finds 4 and
            ' sends no second notification.
            If MainMenuNotifier.ShortValueFour = 3 Then

                Call MainMenuNotifier.NotifyMainMenu(0)

                MainMenuNotifier.ShortValueFour = 4

            End If

            ReleaseResources()

        End Sub

        ''' <summary>
        ''' Only ProgramManager is checked for Nothing here. The scanner, shared data and About
        ''' dialog are set to Nothing after disposal, so this is meant to run once per process,
        ''' after Startup has created everything it disposes.
        ''' </summary>
        Public Sub ReleaseResources()

            DialogTexts.KillAllEcuComProcesses()

            _WindowMessaging.Dispose()

            If ConfigLocations.ProgramManager IsNot Nothing Then
                ConfigLocations.ProgramManager.Dispose()
                ConfigLocations.ProgramManager = Nothing
            End If

            StartupModule.DeviceScanner.Dispose()
            StartupModule.DeviceScanner = Nothing

            StartupModule.SharedData.Dispose()
            StartupModule.SharedData = Nothing

            Dim d As TalvaLor.ECTServerNode
            ' Every server node from GetIps is disposed, not only the first one used for
            ' communication.
            For Each d In StartupModule.ServerNodes
                d.Dispose()
            Next

            StartupModule.AboutDialog.Dispose()
            StartupModule.AboutDialog = Nothing

            ' Remoting is ended before its starter object is disposed.
            StartupModule.RemoteDeviceManagementStarter.EndRemoting()
            StartupModule.RemoteDeviceManagementStarter.Dispose()

        End Sub

        Private Sub OpenShellServices()

            ' These three protocol names are the full list set up at startup.
            ConfigLocations.Protocollo = New List(Of String) From {
                "CAN",
                "K-LINE",
                "ETHERNET"
            }

        End Sub

    End Class

End Namespace
