' Startup handler for this Windows Forms application. It runs a service check against the
' install's Bin folder and stops if another process with the same name is already running. It then
' reads the command-line switches into the shared CommandLineOptions values and decides from them
' whether to run in slave mode. Finally it builds the shared about box, settings, database
' connection, 32-bit agent remoting and device XML objects, and passes control to
' StartApplication. The order matters: switches must be parsed before SlaveMode is set, and
' SlaveMode must be set before the device XML object's write flag is chosen.
Imports System.IO
Imports Microsoft.VisualBasic.ApplicationServices

Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Runs from the Startup event, before any form is shown; each End or Environment.Exit
        ''' below ends the process at once.
        ''' </summary>
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As StartupEventArgs) Handles Me.Startup
            ' The check is given the folder "Bin" under the installation directory; if it returns
            ' False, End stops the process before any other setup.
            If Not CalneZa.ProcessAndWindowModule.CheckECTDbServiceMain("ECT", Path.Combine(CalneZa.EvneZa.GET_Directory_Installation_ECT(""), "Bin")) Then End
            ' The process name is the main module's file name without its extension, so
            ' "Editor.exe" gives "Editor".
            Dim moduleName As String = Process.GetCurrentProcess().MainModule.ModuleName
            Dim processName As String = Path.GetFileNameWithoutExtension(moduleName)
            ' The current process counts itself, so a count above 1 means another process with the
            ' same name is already running.
            If Process.GetProcessesByName(processName).Length > 1 Then
                Environment.Exit(CommandLineOptions.AlreadyRunningExitCode)
            Else
                ' DPI awareness is requested only when the OS major version is 6 or higher.
                If Not Environment.OSVersion.Version.Major < 6 Then ECTSCLibrary2.Dpi.SetProcessDPIAware()
                ' These two help forms are kept in variables and used as values in the Case list
                ' further down.
                Dim helpShort As String = "-?"
                Dim helpSlash As String = "/?"
                ' isSilent stays False until it is passed to the database-server search.
                Dim isSilent As Boolean
                ' Switches that take values move i forward themselves to consume them, and Next
                ' then moves past the last value read; the upper bound is computed only once, at
                ' loop entry.
                For i As Integer = 0 To e.CommandLine.Count - 1
                    ' Only the switch is trimmed and upper-cased for matching, so any value read
                    ' later through e.CommandLine(i) keeps its original case.
                    Dim arg As String = Trim(e.CommandLine(i).ToUpper())
                    Select Case arg
                        ' These switches are matched but do nothing in this handler; switches not
                        ' listed at all are also skipped, because there is no Case Else.
                        Case "/ONLINE", "-ONLINE"
                        Case "/LOADWORKSPACE", "-LOADWORKSPACE"
                        Case "/EXPLAIN", "-EXPLAIN"
                        Case "/DEBUGPATHECT"
                        Case "/LG", "-LG"
                        Case "/LA"
                        Case "/DEBUGFILE"
                            IxdeLio.Generico.extern_debugfile_parameter = True
                        Case "/VALIDATE"
                            ' A value is read only if another argument follows, so a switch given
                            ' as the last argument leaves its option unchanged.
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                CommandLineOptions.ValidateFileName = e.CommandLine(i)
                                ' A path that does not exist is reset to "", and the slave-mode
                                ' test treats "" as "not requested".
                                If Not File.Exists(CommandLineOptions.ValidateFileName) Then CommandLineOptions.ValidateFileName = ""
                            End If
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                CommandLineOptions.ValidateSecondFileName = e.CommandLine(i)
                                If Not File.Exists(CommandLineOptions.ValidateSecondFileName) Then CommandLineOptions.ValidateSecondFileName = ""
                            End If
                        Case "/CREATE"
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                CommandLineOptions.CreateFileName = e.CommandLine(i)
                                ' The create check is the reverse of validate: the target must not
                                ' exist yet, and an existing file cancels the create.
                                If File.Exists(CommandLineOptions.CreateFileName) Then CommandLineOptions.CreateFileName = ""
                            End If
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                Try
                                    ' CByte accepts 0 to 255. A value such as "300" or "abc"
                                    ' throws and is caught, which cancels the create by clearing
                                    ' CreateFileName; a value of 0 cancels it the same way.
                                    CommandLineOptions.CreateNumber = CByte(e.CommandLine(i))
                                    If CommandLineOptions.CreateNumber = 0 Then CommandLineOptions.CreateFileName = ""
                                Catch ex As Exception
                                    CommandLineOptions.CreateFileName = ""
                                End Try
                            End If
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                Try
                                    CommandLineOptions.CreateName = e.CommandLine(i)
                                Catch ex As Exception
                                    CommandLineOptions.CreateFileName = ""
                                End Try
                            End If
                        Case "/ADDDESCRIPTOR"
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                CommandLineOptions.AddDescriptorTarget = e.CommandLine(i)
                            End If
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                Try
                                    CommandLineOptions.AddDescriptorFile = e.CommandLine(i)
                                    ' AddDescriptorTarget is the field the slave-mode test checks,
                                    ' so clearing it when the descriptor file is missing cancels
                                    ' the whole add-descriptor request.
                                    If Not File.Exists(CommandLineOptions.AddDescriptorFile) Then CommandLineOptions.AddDescriptorTarget = ""
                                Catch ex As Exception
                                    CommandLineOptions.AddDescriptorTarget = ""
                                End Try
                            End If
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                Try
                                    CommandLineOptions.AddDescriptorName = e.CommandLine(i)
                                Catch ex As Exception
                                    CommandLineOptions.AddDescriptorTarget = ""
                                End Try
                            End If
                        Case "/PASSWORDPROTECT"
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                CommandLineOptions.PasswordProtectFile = e.CommandLine(i)
                                If Not File.Exists(CommandLineOptions.PasswordProtectFile) Then CommandLineOptions.PasswordProtectFile = ""
                            End If
                        Case "/UNPROTECT"
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                CommandLineOptions.UnprotectFile = e.CommandLine(i)
                                If Not File.Exists(CommandLineOptions.UnprotectFile) Then CommandLineOptions.UnprotectFile = ""
                            End If
                        Case "/PROTECTIONPASSWORD"
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                CommandLineOptions.ProtectionPassword = e.CommandLine(i)
                            End If
                        Case "/ASAP2EXPORT_DEVICEFILENAME"
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                Try
                                    CommandLineOptions.Asap2ExportDeviceFileName = e.CommandLine(i)
                                Catch ex As Exception
                                End Try
                            End If
                        Case "/ASAP2EXPORT_LANGUAGE"
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                Try
                                    ' If the value is not a valid integer, CInt throws and the
                                    ' previous language value is kept.
                                    CommandLineOptions.Asap2ExportLanguage = CInt(e.CommandLine(i))
                                Catch ex As Exception
                                End Try
                            End If
                        Case "/ASAP2EXPORT_DESCRIPTORNAME"
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                Try
                                    ' This switch can be given more than once; each occurrence
                                    ' adds one upper-cased name to the list.
                                    CommandLineOptions.Asap2ExportDescriptorNames.Add(e.CommandLine(i).ToUpper())
                                Catch ex As Exception
                                End Try
                            End If
                        Case "/ASAP2EXPORT_INIFILE"
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                Try
                                    CommandLineOptions.Asap2ExportIniFile = e.CommandLine(i)
                                Catch ex As Exception
                                End Try
                            End If
                        Case "/ASAP2EXPORT_OUTPUTFILE"
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                Try
                                    CommandLineOptions.Asap2ExportOutputFile = e.CommandLine(i)
                                Catch ex As Exception
                                End Try
                            End If
                        Case "/ASAP2EXPORT_CREATELOGFILE"
                            If i < e.CommandLine.Count - 1 Then
                                i = i + 1
                                Try
                                    ' Only a value that is exactly "1" after trimming turns log
                                    ' creation on; anything else sets it to False.
                                    CommandLineOptions.Asap2ExportCreateLogFile = (e.CommandLine(i).Trim() = "1")
                                Catch ex As Exception
                                End Try
                            End If
                        Case "/H", "-H", "-HELP", "/HELP", "--HELP", helpShort, helpSlash
                            ' Help is shown only when it is the only argument; if other arguments
                            ' are present, the help switch is ignored.
                            If e.CommandLine.Count = 1 Then
                                CommandLineOptions.OpenConsole()
                                Dim helpText As String = My.Resources.commandlinehelp
                                Dim header As String = ""
                                header = header & Trim(My.Application.Info.ProductName) & " " & Trim(String.Format("Version {0}", My.Application.Info.Version)) & Environment.NewLine
                                header = header & Trim("GARNENO Control Systems Inc") & Environment.NewLine
                                header = header & Trim(My.Application.Info.Description) & Environment.NewLine
                                header = header & Environment.NewLine & Environment.NewLine
                                Console.WriteLine(header & helpText)
                                ' Waits for a key so the console window stays open long enough to
                                ' read the help text.
                                Console.ReadKey()
                                CommandLineOptions.CloseConsole()
                                ' Environment.Exit ends the process here, so Exit Sub is never
                                ' reached.
                                Environment.Exit(0)
                                Exit Sub
                            End If
                        Case "/V", "-V", "--VERSION"
                    End Select
                Next
                ' And binds more tightly than Or, so an ASAP2 export needs all three of device,
                ' ini and output file, while any single add-descriptor, create, validate, protect
                ' or unprotect request is enough. For example, with only DeviceFileName and
                ' IniFile set and nothing else requested, SlaveMode stays False.
                If CommandLineOptions.Asap2ExportDeviceFileName <> "" And CommandLineOptions.Asap2ExportIniFile <> "" And CommandLineOptions.Asap2ExportOutputFile <> "" Or CommandLineOptions.AddDescriptorTarget <> "" Or CommandLineOptions.CreateFileName <> "" Or CommandLineOptions.ValidateFileName <> "" Or (CommandLineOptions.PasswordProtectFile <> "" Or CommandLineOptions.UnprotectFile <> "") Then IxdeLio.Generico.SharedVars.SlaveMode = True
                IxdeLio.Generico.CommonAboutBox = New CalneZa.AboutBox(My.Application.Info)
                ' Upgrade carries user settings over from an earlier installed version's
                ' configuration, and must run before any settings are read.
                My.Settings.Upgrade()
                ' Application-level settings are stored under the user's ApplicationData folder
                ' and keyed by the assembly name.
                IxdeLio.Generico.ApplicationLevelSettingsObj = New CalneZa.ECTGPSettings(Environment.SpecialFolder.ApplicationData, My.Application.Info.AssemblyName)
                isSilent = False
                ' If no database server is found or can be set up, End stops the process; the
                ' shared database interface is used on the next line, so this call must succeed
                ' first.
                If Not DorroLio.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(True, isSilent, IxdeLio.Generico.MyRemoteDatabaseManagementStartStopObj, IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj) Then End
                ' Clears the dataset dictionary on the remote database interface before the editor
                ' starts using it.
                IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj.ClearDatasetDictionary()
                ' Sets up remoting to the 32-bit agent using the shared start/stop object and
                ' interface fields.
                GallaNor.ECT32AgentLibrary.Inizializzazione32AgentRemoting(IxdeLio.Generico.MyRemote32AgentStartStopObj, IxdeLio.Generico.SharedVars.MyRemotable32AgentInterfaceObj)
                IxdeLio.Generico.SharedVars.ECTDevicesXMLClassObj = New DorroLio.EvmeLor()
                ' In slave mode, setting writes are turned off on the device XML object; this line
                ' must run after that object is created on the line above.
                If IxdeLio.Generico.SharedVars.SlaveMode Then IxdeLio.Generico.SharedVars.ECTDevicesXMLClassObj.DisableSettingWriteProperty = True
                ' Control passes to the editor's own startup once every shared object above is
                ' ready.
                DeviceEditorLauncher.StartupModule.StartApplication()
            End If
        End Sub

    End Class

End Namespace
