' Manages user profiles on disk and in a profile index. Each profile lives in a <NAME>.USR folder
' under the base directory's USER folder and holds a <NAME>.PDBX database. An XML DataSet
' (User.IDBX, held in s3idb_dataset) records each profile's name, description and last-used file
' time. LoadProfileDatabase must run before any index method, because FindProfile, SaveProfile,
' AddProfile, DeleteProfile and GetRecentProfiles all read that dataset, and the writing methods
' save it straight back to the XML file. LoadCurrentUser and SelectProfile choose the active
' profile, save its name in the registry and stamp it through TouchProfile, while SyncProfileIndex
' brings the index in line with the profile folders found on disk.
Option Strict On
Option Explicit On

Imports System.IO
Imports CalneZa
Imports TalvaLor, DorroLio

Namespace UserProfiles
    Module ProfileManager
#Region "Variabili Globali Progetto"
        ''' <summary>
        ''' In-memory copy of the profile index, read from or created at User.IDBX. It stays Nothing
        ''' until LoadProfileDatabase runs, so any index method called earlier fails with a
        ''' NullReferenceException.
        ''' </summary>
        Dim s3idb_dataset As DataSet = Nothing
        Public ProfileCount As Integer
#End Region

        ''' <summary>
        ''' Reuses the single OpenProfileDialog owned by MainMenuForm, so settings left by an
        ''' earlier call carry over unless they are reset here. Returns the trimmed chosen path, or
        ''' "" when the user cancels.
        ''' </summary>
        Function ShowOpenProfileDialog() As String
            Dim open_profile_file As System.Windows.Forms.OpenFileDialog
            Dim title_ As String = ""
            Dim dir_ As String = ""
            Dim default_dir As String

            ShowOpenProfileDialog = ""

            title_ = ResourceStrings.GetString("OPEN_USR_TITLE", "STANDARD_OPEN")
            ' Reads the per-user Profile/Path setting. When that setting is empty,
            ' InitialDirectory is left as it was, so the dialog keeps whatever folder it last had.
            default_dir = ToolSettings.AppState.SharedData.Carica_Settaggi(ToolSettings.AppState.RemoteDeviceManager, ToolSettings.AppState.CurrentUserName, "Profile", "Path", False)
            If Not default_dir = "" Then
                My.Forms.MainMenuForm.OpenProfileFileDialog.InitialDirectory = default_dir
            End If
            ' Clears any name left from the previous use so the dialog opens with an empty file
            ' box.
            My.Forms.MainMenuForm.OpenProfileFileDialog.FileName = ""

            open_profile_file = My.Forms.MainMenuForm.OpenProfileFileDialog
            open_profile_file.Title = title_
            ' Replace removes the dot, so DefaultExt becomes "XIP", and a name typed without an
            ' extension gets .XIP appended.
            My.Forms.MainMenuForm.OpenProfileFileDialog.DefaultExt = Replace(".XIP", ".", "")
            ' Three filter entries: XIP archives, password-protected ZIP archives and bare PDBX
            ' profile databases. FilterIndex is not set here.
            My.Forms.MainMenuForm.OpenProfileFileDialog.Filter = "Compressed XIP files (*.XIP)|*.XIP" & "|" & "Password protected ZIP files (*.ZIP)|*.ZIP" & "|" & "Profile files (*.PDBX)|*.PDBX"
            ' Puts the process current directory back after the dialog closes, so browsing does
            ' not change relative paths elsewhere.
            My.Forms.MainMenuForm.OpenProfileFileDialog.RestoreDirectory = True

            If My.Forms.MainMenuForm.OpenProfileFileDialog.ShowDialog(My.Forms.MainMenuForm) = Windows.Forms.DialogResult.OK Then
                dir_ = Trim(My.Forms.MainMenuForm.OpenProfileFileDialog.FileName)
                ShowOpenProfileDialog = dir_
            End If
        End Function
        ''' <summary>
        ''' Save counterpart of ShowOpenProfileDialog, using the shared SaveProfileFileDialog on
        ''' MainMenuForm. It returns the trimmed path, or "" on cancel.
        ''' </summary>
        Function ShowSaveProfileDialog() As String
            Dim save_profile_file As System.Windows.Forms.SaveFileDialog
            Dim title_ As String = ""
            Dim dir_ As String = ""
            Dim default_dir As String

            ShowSaveProfileDialog = ""

            title_ = ResourceStrings.GetString("SAVE_USR_TITLE", "STANDARD_SAVE")

            default_dir = ToolSettings.AppState.SharedData.Carica_Settaggi(ToolSettings.AppState.RemoteDeviceManager, ToolSettings.AppState.CurrentUserName, "Profile", "Path", False)
            If Not default_dir = "" Then
                My.Forms.MainMenuForm.SaveProfileFileDialog.InitialDirectory = default_dir
            End If
            My.Forms.MainMenuForm.SaveProfileFileDialog.FileName = ""

            save_profile_file = My.Forms.MainMenuForm.SaveProfileFileDialog
            save_profile_file.Title = title_
            My.Forms.MainMenuForm.SaveProfileFileDialog.DefaultExt = Replace(".XIP", ".", "")
            ' Only one filter is offered. The label reads "Compressed file XIP (*.XIP)", because
            ' Replace strips the dot from ".XIP".
            My.Forms.MainMenuForm.SaveProfileFileDialog.Filter = "Compressed file " & Replace(".XIP", ".", "") & " (*.XIP)|*.XIP"
            My.Forms.MainMenuForm.SaveProfileFileDialog.RestoreDirectory = True
            ' The dialog itself asks before an existing file is replaced, so callers receive a
            ' path the user has already accepted.
            My.Forms.MainMenuForm.SaveProfileFileDialog.OverwritePrompt = True

            If My.Forms.MainMenuForm.SaveProfileFileDialog.ShowDialog(My.Forms.MainMenuForm) = Windows.Forms.DialogResult.OK Then
                dir_ = Trim(My.Forms.MainMenuForm.SaveProfileFileDialog.FileName)
                ShowSaveProfileDialog = dir_
            End If
        End Function

        ''' <summary>
        ''' Installs the chosen profile file as a new profile folder. The folder &lt;NAME&gt;.USR is
        ''' created under USER, the file is copied into it as &lt;NAME&gt;.PDBX, and then the source
        ''' folder's contents are copied across. An existing profile of the same name is never
        ''' touched.
        ''' </summary>
        Sub ImportProfile(ByVal profile_file As String)
            Dim user_profile_dir As String = ""
            Dim user_profile_file As String = ""
            Dim profile_pdb_file_name As String
            Dim copy_result As MsgBoxResult
            Dim PATH_NEW_PDB_ As String = ""
            Dim INITIAL_PROFILE_NAME_ As String = ""
            Dim new_profile_name_ As String = ""
            Dim ext_Name As String = ""
            Dim dir_created As Boolean = False

            Try
                ' The path is uppercased before it is split, so the folder and file names created
                ' below are uppercase, matching the uppercase lookups used elsewhere in this
                ' module.
                profile_file = UCase(profile_file)

                ' An empty path, which is what ShowOpenProfileDialog returns on cancel, ends the
                ' import with nothing changed.
                If profile_file = "" Then Exit Sub
                'verifichiamo che non sia stato già caricato

                dividi_nome_file(profile_file, PATH_NEW_PDB_, INITIAL_PROFILE_NAME_, ext_Name)

                ' The second output of dividi_nome_file becomes the profile name. For example, a
                ' name of ALICE gives <base>\USER\ALICE.USR.
                user_profile_dir = Directory_Base_ECT() & "\USER\" & INITIAL_PROFILE_NAME_ & ".USR"
                ' When a folder with that name already exists, the user only gets a warning and
                ' the sub returns before anything is created or copied.
                If System.IO.Directory.Exists(user_profile_dir) Then
                    Dim rinuncia(-1) As String
                    copy_result = Gestione_MsgBox(My.Forms.MainMenuForm, My.Application.Info.Title, ResourceStrings.ProfileExistsText, ResourceStrings.ProfileExistsCaption, ToolSettings.AppState.WarningImage, MsgBoxStyle.OkOnly, 16, rinuncia)
                    Exit Sub
                End If
                ' copia dei file 
                System.IO.Directory.CreateDirectory(user_profile_dir)
                ' Set only after this call has created the folder, so the rollback in the Catch
                ' deletes only a folder that this import made.
                dir_created = True
                ' The imported file is stored under the profile's own name, for example
                ' ALICE.USR\ALICE.PDBX, which is the layout LoadCurrentUser and SyncProfileIndex
                ' expect.
                new_profile_name_ = user_profile_dir & "\" & INITIAL_PROFILE_NAME_ & ".PDBX"
                'copia file singoli 
                My.Computer.FileSystem.CopyFile(profile_file, new_profile_name_, True)

                ' CopyProfileDirectory catches its own exceptions and reports them as False, so a
                ' failure inside it does not reach the Catch below, and the new folder is kept.
                Dim copied_ As Boolean = CopyProfileDirectory(PATH_NEW_PDB_, user_profile_dir)

            Catch ex As Exception
                SuperDebugPrint("catch: " & ex.Message)
                ' Removes the partly filled profile folder recursively. A failure during the
                ' delete is only logged, so the user still sees the original error.
                If dir_created Then
                    Try
                        System.IO.Directory.Delete(user_profile_dir, True)
                    Catch exd As Exception
                        SuperDebugPrint("catch: " & exd.Message)
                    End Try
                End If
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.Title)
            End Try
        End Sub

        ''' <summary>
        ''' Copies everything in percorso_sorgente into percorso_destinazione. A PDBX named after
        ''' the source's second dividi_nome_file output is then renamed to the destination's one;
        ''' for example, OLD.PDBX copied in becomes NEW.PDBX. Returns True on success and False when
        ''' any step throws.
        ''' </summary>
        Function CopyProfileDirectory(ByVal percorso_sorgente As String, ByVal percorso_destinazione As String) As Boolean
            Dim result__ As Boolean
            Dim profile_name_ As String = ""
            Dim initial_pdb_name_ As String = ""
            Dim new_pdb_name_ As String = ""
            Dim ext_name_ As String = ""
            Try
                dividi_nome_file(percorso_sorgente, profile_name_, initial_pdb_name_, ext_name_)
                ' The second call overwrites profile_name_ and ext_name_. Only new_pdb_name_ from
                ' this call and initial_pdb_name_ from the first are used afterwards.
                dividi_nome_file(percorso_destinazione, profile_name_, new_pdb_name_, ext_name_)

                ' copia della profile_data directory
                CopyDirectory(percorso_sorgente, percorso_destinazione, False)
                ' Renames only when the copied database exists. The Visual Basic Rename throws if
                ' the target name is already taken, and that lands in the Catch as False.
                If System.IO.File.Exists(percorso_destinazione & "\" & initial_pdb_name_ & ".PDBX") Then
                    Rename(percorso_destinazione & "\" & initial_pdb_name_ & ".PDBX", percorso_destinazione & "\" & new_pdb_name_ & ".PDBX")
                End If
                CopyProfileDirectory = True
            Catch ex As Exception
                SuperDebugPrint("catch: " & ex.Message)
                CopyProfileDirectory = False
            End Try
        End Function

        ''' <summary>
        ''' Recursively appends to nome_usr the full path of every profile-related file under
        ''' profile_file. Which files qualify depends on the extension of the folder being scanned.
        ''' err_analisi is raised when a PDBX has no PDB partner in the same folder.
        ''' </summary>
        Public Sub CollectProfileFiles(ByVal profile_file As String, ByRef nome_usr As String(), ByRef err_analisi As Boolean)

            Dim pdb_s3idb_Extention As String = ".PDB"

            Dim user_profile_dir As DirectoryInfo
            user_profile_dir = New DirectoryInfo(profile_file)

            If user_profile_dir.Exists = True Then
                Dim user_profile_dir_file() As FileInfo
                Dim uprf_il_name As String = ""
                Dim uprf_il_ext As String = ""
                Dim uprf_fl_name As String = ""
                Dim uprf_fl_ext As String = ""
                Dim trovato As Boolean = True
                Dim file_ As FileInfo
                Dim sub_dir_ As DirectoryInfo

                user_profile_dir_file = user_profile_dir.GetFiles()
                ' The extension is taken from the folder path itself, not from each file. For
                ' example, ...\ALICE.USR gives ".USR", and each subfolder reached by recursion is
                ' judged by its own extension.
                uprf_il_name = GetFileWithoutExt(profile_file)
                uprf_il_ext = "." & GetExtension(profile_file)

                Dim found_ As Boolean
                ' The extension checks use exact string equality, so only extensions returned in
                ' the same case as the uppercase literals are matched.
                For Each file_ In user_profile_dir_file

                    uprf_fl_name = GetFileWithoutExt(file_.Name)
                    uprf_fl_ext = "." & GetExtension(file_.Name)
                    ' verifichiamo utente 
                    If uprf_il_ext = ".USR" And uprf_fl_ext = ".PDBX" Then
                        ' Grows the array by one slot for each match. UBound needs nome_usr to be
                        ' an allocated array, such as an empty String(-1), when the first call is
                        ' made.
                        ReDim Preserve nome_usr(UBound(nome_usr) + 1)
                        nome_usr(UBound(nome_usr)) = profile_file & "\" & file_.Name
                        found_ = False
                        ' Looks for a file with the same base name plus .PDB. ToLower on both
                        ' sides makes this pairing check case-insensitive; for example, ALICE.PDBX
                        ' is satisfied by alice.pdb.
                        For Each fl_2 In user_profile_dir_file
                            If fl_2.Name.ToLower = (uprf_fl_name & pdb_s3idb_Extention).ToLower Then
                                found_ = True
                                Exit For
                            End If
                        Next
                        ' err_analisi is only ever set to True here, never reset, so the caller
                        ' must start it as False. Once a missing partner is found, it stays True
                        ' for the whole recursion.
                        If Not found_ Then err_analisi = True
                    ElseIf uprf_il_ext = ".USR" And uprf_fl_ext = pdb_s3idb_Extention Then
                        ' A .PDB file inside a .USR folder is collected on its own, whether or not
                        ' a matching PDBX exists.
                        ReDim Preserve nome_usr(UBound(nome_usr) + 1)
                        nome_usr(UBound(nome_usr)) = profile_file & "\" & file_.Name

                    ElseIf uprf_il_ext = ".WIN" And (uprf_fl_ext = ".WDB" Or uprf_fl_ext = ".XML" Or uprf_fl_ext.ToUpper = ".JPEG") Then
                        ' Inside .WIN folders, WDB, XML and JPEG files are collected. ToUpper is
                        ' applied only to the JPEG test, so ".jpeg" matches there but ".xml" does
                        ' not.
                        ReDim Preserve nome_usr(UBound(nome_usr) + 1)
                        nome_usr(UBound(nome_usr)) = profile_file & "\" & file_.Name

                    ElseIf uprf_il_ext = ".CWD" And (uprf_fl_ext = ".CDB" Or uprf_fl_ext = ".XML" Or uprf_fl_ext.ToUpper = ".JPEG") Then
                        ' Same rule for .CWD folders, with CDB taking the place of WDB.
                        ReDim Preserve nome_usr(UBound(nome_usr) + 1)
                        nome_usr(UBound(nome_usr)) = profile_file & "\" & file_.Name

                    End If
                Next
                Dim doing_do_loop As Boolean
                Dim searching_windows_do As Boolean

                Dim directorys_ As DirectoryInfo()
                directorys_ = user_profile_dir.GetDirectories()
                ' Recurses into every subfolder with the same array and flag, so results from the
                ' whole tree accumulate in a single list.
                For Each sub_dir_ In directorys_
                    CollectProfileFiles(sub_dir_.FullName, nome_usr, err_analisi)
                Next
            Else
            End If
        End Sub

        ''' <summary>
        ''' Recursively appends to nome_usr the uppercased full path of every .XML file under
        ''' profile_file, whatever the folder's extension. Like CollectProfileFiles, it needs
        ''' nome_usr to be already allocated.
        ''' </summary>
        Sub CollectXmlFiles(ByVal profile_file As String, ByRef nome_usr As String())
            ' Drops one trailing backslash so that the path joined with "\" below does not contain
            ' a doubled separator.
            If profile_file.EndsWith("\") Then
                profile_file = Left(profile_file, Len(profile_file) - 1)
            End If

            Dim user_profile_dir As DirectoryInfo
            user_profile_dir = New DirectoryInfo(profile_file)

            If user_profile_dir.Exists = True Then
                Dim user_profile_dir_file() As FileInfo
                Dim uprf_il_name As String = ""
                Dim uprf_il_ext As String = ""
                Dim uprf_fl_name As String = ""
                Dim uprf_fl_ext As String = ""
                Dim trovato As Boolean = True
                Dim file_ As FileInfo
                Dim sub_dir_ As DirectoryInfo

                user_profile_dir_file = user_profile_dir.GetFiles()
                Dim found_ As Boolean


                For Each file_ In user_profile_dir_file
                    uprf_fl_name = GetFileWithoutExt(file_.Name)
                    uprf_fl_ext = "." & GetExtension(file_.Name)

                    If uprf_fl_ext = ".XML" Then
                        ReDim Preserve nome_usr(UBound(nome_usr) + 1)
                        ' The whole path is uppercased before it is stored. For example,
                        ' c:\p\a.xml becomes C:\P\A.XML.
                        nome_usr(UBound(nome_usr)) = UCase(profile_file & "\" & file_.Name)
                    End If
                Next

                Dim doing_do_loop As Boolean
                Dim searching_windows_do As Boolean

                Dim directorys_ As DirectoryInfo()
                directorys_ = user_profile_dir.GetDirectories()
                ' FullName never ends in a backslash, so the trimming step above matters only for
                ' the caller's original path.
                For Each sub_dir_ In directorys_
                    CollectXmlFiles(sub_dir_.FullName, nome_usr)
                Next
            Else
            End If
        End Sub

        ''' <summary>
        ''' Trims and uppercases a profile name. For example, "  alice " gives "ALICE".
        ''' </summary>
        Function NormalizeProfileName(ByVal nome As String) As String
            NormalizeProfileName = Trim(UCase(nome))
        End Function

        ''' <summary>
        ''' Makes nome_profile the active profile. The steps are: check that its folder exists, set
        ''' CurrentUserName, pass it to CorreggiUserName, run the database health check, show the
        ''' name on the menu, store it in the registry and stamp its last-used time. Returns False
        ''' without changing anything when the folder is missing.
        ''' </summary>
        Function SelectProfile(ByVal nome_profile As String) As Boolean
            Dim NAMEoflastuser As String

            If ToolSettings.AppState.SharedData.ProfileFolderExists(nome_profile) = False Then
                SelectProfile = False
                Exit Function
            End If
            ToolSettings.AppState.CurrentUserName = nome_profile
            CorreggiUserName(ToolSettings.AppState.CurrentUserName)
            ToolSettings.AppState.SharedData.CheckProfileDatabaseFileHealth(ToolSettings.AppState.RemoteDeviceManager, ToolSettings.AppState.CurrentUserName)
            My.Forms.MainMenuForm.profilefunctions.Text = ToolSettings.AppState.CurrentUserName

            ' Storing the name under "UserName" is what lets LoadCurrentUser reopen this profile
            ' at the next start.
            CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", ToolSettings.AppState.CurrentUserName)

            ' Refreshes LastUsedDate in the index, which makes this profile the first entry
            ' returned by GetRecentProfiles.
            TouchProfile(ToolSettings.AppState.CurrentUserName)
            SelectProfile = True
        End Function

        ''' <summary>
        ''' Removes every profile menu entry after the first two. For example, five entries lose
        ''' indexes 2, 3 and 4, one at a time, each removal shifting the next down to index 2.
        ''' </summary>
        Sub TrimProfileMenu()
            While ToolSettings.AppState.ProfileMenuItem.DropDownItems.Count > 2
                ToolSettings.AppState.ProfileMenuItem.DropDownItems.RemoveAt(2)
            End While

        End Sub

        ''' <summary>
        ''' Picks the startup profile. It uses the registry name if that profile's folder exists.
        ''' Otherwise it creates DEFAULT when there is no USER folder or no .USR folder, and failing
        ''' that it takes the most recently used profile from the index. TouchProfile is used, so
        ''' LoadProfileDatabase must have run first.
        ''' </summary>
        Sub LoadCurrentUser()
            Dim user_name As String = ""
            Dim user_profile_dir As String = ""
            Dim user_pdb_file_name As String = ""
            Dim new_pdb_file_exist As Boolean
            Dim inherit_from_old_1 As Boolean
            Dim retval As Boolean

            ' verifichiamo l'esistenza del nuovo pdb dell'utente
            Try
                ' Falls back to "DEFAULT" when the value is absent. If reading or converting the
                ' value throws, the registry is reset to DEFAULT.
                user_name = CStr(CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue("UserName", "DEFAULT"))
            Catch
                user_name = "DEFAULT"
                CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", user_name)
            End Try

            user_profile_dir = Directory_Base_ECT() & "\USER\" & user_name & ".USR"

            ' verifichiamo l'esistenza del pdb dell'utente
            If Not user_name = "" And System.IO.Directory.Exists(user_profile_dir) Then

                ToolSettings.AppState.CurrentUserName = user_name
                ' The registry is rewritten only when CorreggiUserName reports True, so that the
                ' stored name matches CurrentUserName afterwards.
                If CorreggiUserName(ToolSettings.AppState.CurrentUserName) Then
                    ' aggiorniamo il registro 
                    CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", ToolSettings.AppState.CurrentUserName)
                End If
                ToolSettings.AppState.SharedData.CheckProfileDatabaseFileHealth(ToolSettings.AppState.RemoteDeviceManager, ToolSettings.AppState.CurrentUserName)
                My.Forms.MainMenuForm.profilefunctions.Text = ToolSettings.AppState.CurrentUserName
                TouchProfile(ToolSettings.AppState.CurrentUserName)

            Else

                ' First run with no USER folder: USER and DEFAULT.USR are created together, and
                ' the settings template is copied in as DEFAULT's database, overwriting anything
                ' there.
                If False = System.IO.Directory.Exists(Directory_Base_ECT() & "\USER\") Then
                    System.IO.Directory.CreateDirectory(Directory_Base_ECT() & "\USER\")
                    System.IO.Directory.CreateDirectory(Directory_Base_ECT() & "\USER\DEFAULT.USR")
                    ToolSettings.AppState.CurrentUserName = "DEFAULT"
                    CorreggiUserName(ToolSettings.AppState.CurrentUserName)
                    My.Forms.MainMenuForm.profilefunctions.Text = ToolSettings.AppState.CurrentUserName

                    user_pdb_file_name = GetNameProfileDatabase(ToolSettings.AppState.CurrentUserName)
                    My.Computer.FileSystem.CopyFile(GetSettingsTemplateDatabasename(), user_pdb_file_name, True)
                    CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", ToolSettings.AppState.CurrentUserName)
                    TouchProfile(ToolSettings.AppState.CurrentUserName)
                Else
                    ' caso esiste USER

                    If System.IO.Directory.GetDirectories(Directory_Base_ECT() & "\USER\", "*.USR").Length = 0 Then
                        ' Reached when USER exists but holds no *.USR folder. DEFAULT.USR is
                        ' created only if it is absent.
                        If False = System.IO.Directory.Exists(Directory_Base_ECT() & "\USER\DEFAULT.USR") Then
                            System.IO.Directory.CreateDirectory(Directory_Base_ECT() & "\USER\DEFAULT.USR")
                        End If

                        ToolSettings.AppState.CurrentUserName = "DEFAULT"
                        CorreggiUserName(ToolSettings.AppState.CurrentUserName)
                        ToolSettings.AppState.SharedData.CheckProfileDatabaseFileHealth(ToolSettings.AppState.RemoteDeviceManager, ToolSettings.AppState.CurrentUserName)
                        My.Forms.MainMenuForm.profilefunctions.Text = ToolSettings.AppState.CurrentUserName
                        CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", ToolSettings.AppState.CurrentUserName)
                        TouchProfile(ToolSettings.AppState.CurrentUserName)
                        ' Builds the expected DEFAULT.USR\DEFAULT.PDBX path, in uppercase, for the
                        ' checks below.
                        user_pdb_file_name = Trim(UCase(Directory_Base_ECT() & "\USER\" & ToolSettings.AppState.CurrentUserName & ".USR\" & ToolSettings.AppState.CurrentUserName & ".PDBX"))

                        If System.IO.File.Exists(user_pdb_file_name) Then
                            ' A zero-length database is deleted so the template copy below can
                            ' replace it. A failed delete is only logged.
                            If FileLen(user_pdb_file_name) = 0 Then
                                Try
                                    System.IO.File.Delete(user_pdb_file_name)
                                Catch exc As Exception
                                    SuperDebugPrint("catch: " & exc.Message)
                                End Try
                            End If
                        End If

                        If Not System.IO.File.Exists(user_pdb_file_name) Then

                            If System.IO.File.Exists(GetSettingsTemplateDatabasename()) Then
                                My.Computer.FileSystem.CopyFile(GetSettingsTemplateDatabasename(), user_pdb_file_name, True)
                            Else
                                ' With no template available, the sub returns here. This also
                                ' skips FileOpener.UpdateFileList at the end.
                                Exit Sub
                            End If
                        Else
                        End If
                    Else
                        Dim prfDATA() As DorroLio.EFIDbModule.profiledata
                        ' Takes the single most recent index entry. When the index is empty,
                        ' prfDATA has length 0 and CurrentUserName is left unchanged.
                        prfDATA = GetRecentProfiles(1)
                        If prfDATA.Length > 0 Then
                            user_name = prfDATA(0).nameP
                            ToolSettings.AppState.CurrentUserName = user_name
                            CorreggiUserName(ToolSettings.AppState.CurrentUserName)
                            ToolSettings.AppState.SharedData.CheckProfileDatabaseFileHealth(ToolSettings.AppState.RemoteDeviceManager, ToolSettings.AppState.CurrentUserName)
                            My.Forms.MainMenuForm.profilefunctions.Text = ToolSettings.AppState.CurrentUserName
                            CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", ToolSettings.AppState.CurrentUserName)
                            TouchProfile(ToolSettings.AppState.CurrentUserName)
                        End If
                    End If
                End If
            End If
            ' Runs after every branch except the early return above.
            FileOpener.UpdateFileList()
        End Sub
#Region "functions.ini"
        ''' <summary>
        ''' Returns the index path under the base directory, trimmed and uppercased.
        ''' LoadProfileDatabase and the writers below build their own path from the registry "Path"
        ''' value instead.
        ''' </summary>
        Function GetUserIndexPath() As String
            GetUserIndexPath = Trim(UCase(Directory_Base_ECT() & "\USER\USER.IDBX"))
        End Function

        ''' <summary>
        ''' Loads User.IDBX into s3idb_dataset. If the file is missing or unreadable, an empty
        ''' Profile table is created and written out, so after this call the dataset always exists
        ''' and has been loaded from or saved to fullPath.
        ''' </summary>
        Sub LoadProfileDatabase()
            Dim PathEvolutionS3 As String = DirectCast(CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path", ""), String)

            'CORREZIONE BUG ECT-91
            Dim fullPath, pathUser, pathFull As String
            pathUser = Convert.ToString("\User\User.IDBX")
            fullPath = PathEvolutionS3 & pathUser
            ' When the index file is absent, InheritOldS3IDB is given a chance to produce it. The
            ' existence check is repeated afterwards, so anything it leaves at fullPath gets
            ' loaded.
            If Not System.IO.File.Exists(fullPath) Then

                'ADDED FOR MIGRATION FROM S3 LEGACY
                ToolSettings.AppState.SharedData.InheritOldS3IDB()
            End If

            If System.IO.File.Exists(fullPath) Then


                Try
                    s3idb_dataset = New DataSet
                    ' ReadXml takes the table layout from the file's embedded schema, which
                    ' WriteXml with WriteSchema writes below.
                    s3idb_dataset.ReadXml(fullPath)
                Catch exc As Exception

                    ' An unreadable index is deleted, so the next block rebuilds an empty one in
                    ' its place.
                    System.IO.File.Delete(fullPath)
                End Try
            End If

            If Not System.IO.File.Exists(fullPath) Then
                s3idb_dataset = New DataSet
                Dim db_table As New DataTable


                db_table.TableName = "Profile"
                s3idb_dataset.DataSetName = "ProfileDataSet"

                ' campi di profile 
                db_table.Columns.Add(New DataColumn("Name", System.Type.GetType("System.String")))
                db_table.Columns.Add(New DataColumn("Description", System.Type.GetType("System.String")))
                ' LastUsedDate holds a Windows file time as Int64: 100-nanosecond ticks in UTC.
                ' Larger values mean more recent use, which is what the descending sort in
                ' GetRecentProfiles relies on.
                db_table.Columns.Add(New DataColumn("LastUsedDate", System.Type.GetType("System.Int64")))


                s3idb_dataset.Tables.Clear()
                s3idb_dataset.Tables.Add(db_table)

                Dim pathToWriteDataSet As String = System.IO.Path.GetDirectoryName(fullPath)
                If Not System.IO.Directory.Exists(pathToWriteDataSet) Then
                    System.IO.Directory.CreateDirectory(pathToWriteDataSet)
                End If

                ' Writing the schema along with the data keeps LastUsedDate typed as Int64 when
                ' the file is read back. Without it, ReadXml would infer string columns.
                s3idb_dataset.WriteXml(fullPath, XmlWriteMode.WriteSchema)
            End If
        End Sub

        ''' <summary>
        ''' Returns the dataset's own Profile table rather than a copy, so row edits made by callers
        ''' change the index in memory. They reach disk only at the next WriteXml.
        ''' </summary>
        Function GetProfileTable() As System.Data.DataTable
            GetProfileTable = s3idb_dataset.Tables("Profile")
        End Function

        ''' <summary>
        ''' Result of FindProfile. IsNew is True when no row with the name exists, in which case
        ''' Description is "" and LastUsedTime is 0.
        ''' </summary>
        Structure ProfileInfo
            Dim Description As String
            Dim LastUsedTime As Long
            Dim IsNew As Boolean
        End Structure

        ''' <summary>
        ''' Looks up a profile row by name. DataTable comparisons are case-insensitive by default,
        ''' so "alice" finds ALICE. Only the first matching row is read.
        ''' </summary>
        Function FindProfile(ByVal nome As String) As ProfileInfo
            Dim prf_data As ProfileInfo = New ProfileInfo
            prf_data.LastUsedTime = 0
            prf_data.Description = ""
            Dim row_array() As System.Data.DataRow
            ' Single quotes are doubled for the filter syntax. For example, O'NEIL becomes Name =
            ' 'O''NEIL'.
            row_array = s3idb_dataset.Tables("Profile").Select(Convert.ToString("Name = '") & Replace(nome, "'", "''") & "'")
            If row_array.Length > 0 Then
                prf_data.Description = CStr(row_array(0)("Description"))
                prf_data.LastUsedTime = CLng(row_array(0)("LastUsedDate"))
                prf_data.IsNew = False
            Else
                prf_data.IsNew = True
            End If
            FindProfile = prf_data
        End Function

        ''' <summary>
        ''' Updates the first row with this name, or adds a new row when none exists, and then
        ''' writes the whole index back to the path built from the registry "Path" value.
        ''' prf_data.IsNew is ignored.
        ''' </summary>
        Sub SaveProfile(ByVal nome As String, ByVal prf_data As ProfileInfo)
            Dim PathEvolutionS3 As String = DirectCast(CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path", ""), String)

            'CORREZIONE BUG ECT-91
            Dim fullPath, pathUser, pathFull As String
            pathUser = Convert.ToString("\User\User.IDBX")
            fullPath = PathEvolutionS3 & pathUser

            Dim row_array() As System.Data.DataRow
            row_array = s3idb_dataset.Tables("Profile").Select(Convert.ToString("Name = '") & Replace(nome, "'", "''") & "'")
            ' An existing row keeps its original Name spelling; only Description and LastUsedDate
            ' are replaced.
            If row_array.Length > 0 Then
                row_array(0)("Description") = prf_data.Description
                row_array(0)("LastUsedDate") = prf_data.LastUsedTime
            ElseIf row_array.Length = 0 Then
                ' dobbiamo aggiungere una  riga 
                Dim row_ As DataRow
                row_ = s3idb_dataset.Tables("Profile").NewRow

                row_("Name") = nome
                row_("Description") = prf_data.Description
                row_("LastUsedDate") = prf_data.LastUsedTime

                s3idb_dataset.Tables("Profile").Rows.Add(row_)
            End If

            Try
                ' A write failure is swallowed. The row has still been changed in memory, so the
                ' dataset and the file can differ until the next successful write.
                s3idb_dataset.WriteXml(fullPath, XmlWriteMode.WriteSchema)
            Catch exc As Exception
                Dim err_exc As String = exc.Message
            End Try
        End Sub

        ''' <summary>
        ''' Removes the first row with this name and rewrites the file. Any error, including a
        ''' failed write, is swallowed.
        ''' </summary>
        Sub DeleteProfile(ByVal nome As String)
            Dim PathEvolutionS3 As String = DirectCast(CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path", ""), String)


            'CORREZIONE BUG ECT-91
            Dim fullPath, pathUser, pathFull As String
            pathUser = Convert.ToString("\User\User.IDBX")
            fullPath = PathEvolutionS3 & pathUser

            Try
                Dim row_array() As System.Data.DataRow
                row_array = s3idb_dataset.Tables("Profile").Select(Convert.ToString("Name = '") & Replace(nome, "'", "''") & "'")
                If row_array.Length > 0 Then
                    ' Delete marks the row as Deleted rather than removing it from Rows. Select,
                    ' DefaultView and WriteXml skip deleted rows, so the row disappears from
                    ' lookups and from the saved file.
                    row_array(0).Delete()
                End If
                s3idb_dataset.WriteXml(fullPath, XmlWriteMode.WriteSchema)
            Catch exc As Exception
                Dim err_exc As String = exc.Message
            End Try
        End Sub

        ''' <summary>
        ''' Adds a row with an empty description and LastUsedDate 0 only when the name is not
        ''' indexed yet. The file is rewritten either way.
        ''' </summary>
        Sub AddProfile(ByVal nome As String)
            Dim PathEvolutionS3 As String = DirectCast(CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path", ""), String)

            'CORREZIONE BUG ECT-91
            Dim fullPath, pathUser, pathFull As String
            pathUser = Convert.ToString("\User\User.IDBX")
            fullPath = PathEvolutionS3 & pathUser

            Dim row_ As System.Data.DataRow
            Try
                Dim row_array() As System.Data.DataRow
                row_array = s3idb_dataset.Tables("Profile").Select(Convert.ToString("Name = '") & Replace(nome, "'", "''") & "'")
                If row_array.Length = 0 Then
                    row_ = s3idb_dataset.Tables("Profile").NewRow
                    row_("Name") = CStr(nome)
                    row_("Description") = ""
                    ' Zero is the file-time epoch, so a newly added profile sorts after every
                    ' profile that has been touched in GetRecentProfiles.
                    row_("LastUsedDate") = 0
                    s3idb_dataset.Tables("Profile").Rows.Add(row_)
                Else

                End If
                s3idb_dataset.WriteXml(fullPath, XmlWriteMode.WriteSchema)
            Catch exc As Exception
                Dim err_exc As String = exc.Message
            End Try

        End Sub

        ''' <summary>
        ''' Returns True when the profile is indexed, and passes back its description and last-used
        ''' time. When it is not indexed, the outputs are "" and 0.
        ''' </summary>
        Function TryGetProfile(ByVal nome As String, ByRef Description As String, ByRef lastuseddate As Long) As Boolean
            Dim res As ProfileInfo

            Description = ""

            res = FindProfile(nome)
            Description = res.Description
            lastuseddate = res.LastUsedTime
            Return Not res.IsNew
        End Function

        ''' <summary>
        ''' Packs the values into a ProfileInfo for SaveProfile, which adds the row when the name is
        ''' new.
        ''' </summary>
        Sub StoreProfileInfo(ByVal nome As String, ByVal Description As String, ByVal lastuseddate As Long)
            Dim prf_data As ProfileInfo = New ProfileInfo
            prf_data.Description = CStr(Description)
            prf_data.LastUsedTime = CLng(lastuseddate)
            SaveProfile(nome, prf_data)
        End Sub

        ''' <summary>
        ''' Stamps the profile as used now and keeps its current description. A profile missing from
        ''' the index is added with an empty description.
        ''' </summary>
        Sub TouchProfile(ByVal nome As String)
            Dim Description As String = ""
            Dim lastuseddate As Long
            TryGetProfile(nome, Description, lastuseddate)
            ' Now.ToFileTimeUtc converts local time to a UTC file time, the same scale as the
            ' LastUsedDate values seeded by SyncProfileIndex.
            lastuseddate = Now.ToFileTimeUtc
            StoreProfileInfo(nome, Description, lastuseddate)
        End Sub

        ''' <summary>
        ''' Replaces the description and keeps the stored time. For a profile not yet indexed, the
        ''' new row gets LastUsedDate 0.
        ''' </summary>
        Sub SetProfileDescription(ByVal nome As String, ByVal Description As String)
            Dim old_Description As String = ""
            Dim old_lastuseddate As Long
            TryGetProfile(nome, old_Description, old_lastuseddate)
            StoreProfileInfo(nome, Description, old_lastuseddate)
        End Sub

        ''' <summary>
        ''' Reconciles the index with ProfileNames, which are profile folder paths. Folders holding
        ''' a PDBX that are missing from the index are added, and index rows with no matching folder
        ''' are deleted. Empty entries are skipped in both passes, and each add or delete rewrites
        ''' the file.
        ''' </summary>
        Sub SyncProfileIndex(ByVal ProfileNames() As String)
            Dim user_log_file As String
            Dim isdeleted As Boolean = False
            Dim sembradatoverificare As Boolean = False
            Dim temp_strin As String
            Dim last_used_ As Long
            For i As Integer = 0 To ProfileNames.Length - 1
                If ProfileNames(i) <> "" Then
                    Dim profile_file As String
                    Dim profile_pdb_file As String
                    ' The profile name is the folder's base name in uppercase. For example,
                    ' C:\X\USER\alice.USR gives ALICE.
                    Dim profilo_s3_code As String = System.IO.Path.GetFileNameWithoutExtension(ProfileNames(i)).ToUpper

                    profile_file = ProfileNames(i) & "\" & profilo_s3_code & ".S3PDB"
                    profile_pdb_file = ProfileNames(i) & "\" & profilo_s3_code & ".PDBX"

                    '  se non esiste il formato pdbx verifichiamo la presenza del formato pdb e lo codvertiamo 
                    If Not System.IO.File.Exists(profile_pdb_file) Then
                        ' When only the .S3PDB file exists, CheckProfileDatabaseFileName is called
                        ' with the PDBX path. Existence is then tested again, so a PDBX it
                        ' produces is indexed in this same pass.
                        If System.IO.File.Exists(profile_file) Then
                            ToolSettings.AppState.SharedData.CheckProfileDatabaseFileName(profile_pdb_file)
                        End If
                    End If
                    If System.IO.File.Exists(profile_pdb_file) Then
                        temp_strin = ""
                        ' FileDateTime gives the file's last-modified time, which becomes the seed
                        ' for LastUsedDate.
                        Dim time_ As DateTime = FileDateTime(profile_pdb_file)

                        ' Only names not yet indexed are stored, so existing descriptions and
                        ' last-used times are never overwritten here.
                        If Not TryGetProfile(profilo_s3_code, temp_strin, last_used_) Then
                            StoreProfileInfo(profilo_s3_code, temp_strin, time_.ToFileTimeUtc)
                        Else
                        End If
                    End If
                End If
            Next
            Dim tabella_profili As System.Data.DataTable
            Dim ID_record As Long

            tabella_profili = GetProfileTable()
            ' Select() returns an array snapshot of the current rows, so rows can be deleted
            ' during the loop without disturbing the iteration.
            For Each row_profili As DataRow In tabella_profili.Select()
                Dim profilo_s3_code As String
                profilo_s3_code = CStr(row_profili.Item("Name")).ToUpper
                Dim trovato As Boolean = False
                For i As Integer = 0 To ProfileNames.Length - 1
                    If ProfileNames(i) <> "" Then
                        Dim profilo_s3_code_array As String = System.IO.Path.GetFileNameWithoutExtension(ProfileNames(i)).ToUpper
                        ' Both sides are uppercased. For example, a row named Alice matches the
                        ' folder ...\ALICE.USR and is kept.
                        If profilo_s3_code_array = profilo_s3_code Then
                            trovato = True
                            Exit For
                        End If
                    End If
                Next
                If Not trovato Then
                    ' An index row whose profile folder was not passed in is removed and the file
                    ' rewritten, once for each such row.
                    DeleteProfile(profilo_s3_code)
                    isdeleted = True
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns up to Number profiles, most recently used first, with name and description
        ''' uppercased. The result array is preallocated with Number slots and trimmed afterwards to
        ''' the count actually filled.
        ''' </summary>
        Function GetRecentProfiles(ByVal Number As Integer) As DorroLio.EFIDbModule.profiledata()
            Dim progressivo As Integer = -1
            Dim result(Number - 1) As DorroLio.EFIDbModule.profiledata
            Dim s3idb_table As System.Data.DataTable
            s3idb_table = GetProfileTable()
            Dim s3idb_sortable_table As System.Data.DataView
            s3idb_sortable_table = s3idb_table.DefaultView
            ' Setting Sort changes the shared table's DefaultView, and that ordering stays in
            ' place for other users of the view. ToTable then copies the rows out in sorted order.
            s3idb_sortable_table.Sort = "LastUsedDate desc"
            Dim my_s3idb_table As System.Data.DataTable
            Dim s3idb_table_rows_numbers As Integer
            my_s3idb_table = s3idb_sortable_table.ToTable
            s3idb_table_rows_numbers = my_s3idb_table.Rows.Count

            For i As Integer = 0 To s3idb_table_rows_numbers - 1
                Dim s3idb_row_i As DataRow
                Dim name_profile_i As String
                Dim description_profile_i As String
                Dim lastuseddate_profile_i As DateTime
                s3idb_row_i = my_s3idb_table.Rows(i)
                name_profile_i = CStr(s3idb_row_i("Name")).ToUpper
                description_profile_i = CStr(s3idb_row_i("Description")).ToUpper
                ' CStr followed by Val reads the value whether the column is Int64 or string, then
                ' converts it from a file time to a UTC DateTime.
                lastuseddate_profile_i = DateTime.FromFileTimeUtc(CLng(Val(CStr(s3idb_row_i("LastUsedDate")))))
                'dobbiamo prendre l'ultimo profilo
                progressivo = progressivo + 1
                result(progressivo).nameP = name_profile_i
                result(progressivo).descriptionP = description_profile_i
                result(progressivo).dateP = lastuseddate_profile_i
                ' Stops once Number entries are filled. For example, times 300, 100 and 200 with
                ' Number 2 give the profiles stamped 300 and then 200.
                If progressivo = Number - 1 Then Exit For
            Next
            ' Shrinks the array to the entries filled. An empty table gives a zero-length array,
            ' which LoadCurrentUser checks through Length.
            If Not progressivo < 0 Then
                ReDim Preserve result(progressivo)
            Else
                ReDim result(-1)
            End If
            GetRecentProfiles = result
        End Function

        ''' <summary>
        ''' Copies the template database into directory_win as &lt;nome_win&gt;.PDBX when at least
        ''' one immediate subfolder has a .WIN, .CWD, .ELN or .SUS extension. The first match is
        ''' enough.
        ''' </summary>
        Sub EnsureProfileDatabase(ByVal directory_win As String, ByVal nome_win As String)
            Dim win_file As Boolean = False
            Dim dir() As String = Directory.GetDirectories(directory_win)
            Dim ext As String
            For Each d In dir
                ext = IO.Path.GetExtension(d).ToUpper
                ' Only subfolder names are checked, and only one level deep; files with these
                ' extensions do not count.
                If ext = ".WIN" OrElse ext = ".CWD" OrElse ext = ".ELN" OrElse ext = ".SUS" Then
                    win_file = True
                    Exit For
                End If
            Next
            If win_file Then
                CopyTemplateDatabase(directory_win, nome_win)
            End If
        End Sub

        ''' <summary>
        ''' Places templates\template.XDBX as &lt;nome_win&gt;.PDBX in directory_win. If the
        ''' template is absent or the copy throws, it returns quietly with no file created.
        ''' </summary>
        Sub CopyTemplateDatabase(ByVal directory_win As String, ByVal nome_win As String)
            ' An existing PDBX is never replaced, so repeated calls leave a database already in
            ' place untouched.
            If Not System.IO.File.Exists(directory_win & "\" & nome_win & ".PDBX") Then
                If System.IO.File.Exists(Directory_Base_ECT() & "\templates\template.XDBX") Then
                    Try
                        My.Computer.FileSystem.CopyFile(Directory_Base_ECT() & "\templates\template.XDBX", directory_win & "\" & nome_win & ".PDBX", True)
                    Catch
                        Exit Sub
                    End Try
                Else
                    Exit Sub
                End If
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Loads a profile the user picks into the device manager. Returns False, with nothing
        ''' loaded, when a window named EFI_ECTDN_DEVICEEDITOR_MSG_MANAGER is already present or
        ''' when the dialog is cancelled. Otherwise it returns True after the profile, the device
        ''' list and the tree views have been handled.
        ''' </summary>
        Function StartDeviceManager(ByVal paramAllowgMSOnAnd2Devices As Boolean, ByVal paramIsW10GS5 As Boolean) As Boolean

            Dim ret_val As Boolean = False

            ' This check comes before the dialog, so the user is never asked for a file while such
            ' a window exists.
            If CalneZa.ProcessAndWindowModule.FindProcessByWindowNameBool("EFI_ECTDN_DEVICEEDITOR_MSG_MANAGER") Then
                Return False
            End If

            Dim profile_name As String = ShowOpenProfileDialog()


            'If it is canceled by the user, no action will be taken
            If profile_name = "" Then
                Return False
            End If

            ' The profile is loaded before LoadDeviceList runs, so the device list is built
            ' against the newly opened profile.
            ToolSettings.AppState.LoadProfile(profile_name, paramAllowgMSOnAnd2Devices, paramIsW10GS5)


            ToolSettings.AppState.SharedData.LoadDeviceList(My.Forms.MainMenuForm, ToolSettings.AppState.RemoteDeviceManager, WindowMessenger.GetMainMenuWindowName(), False, False, ToolSettings.AppState.DeviceListFlag)

            ' Removes four tree list views by name after the reload. Exceptions from these calls
            ' are not caught and reach the caller.
            ChildWindowManager.RemoveTreeListView("MelriZa")
            ChildWindowManager.RemoveTreeListView("DalmeTra")
            ChildWindowManager.RemoveTreeListView("ECTASAP3")
            ChildWindowManager.RemoveTreeListView("ZenteVex")

            Return True

        End Function


    End Module
End Namespace
