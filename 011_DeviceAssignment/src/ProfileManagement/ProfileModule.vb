' Manages user profiles, each kept as a folder NAME.USR under the USER directory of the data root,
' along with a most-recently-used table held in profileDataSet and saved as the XML file mru.PRLX.
' Dialog helpers return chosen file paths, and the import and copy routines build new profile
' folders from them. InitializeCurrentUser picks the current profile from the registry, then the
' newest MRU entry, then DEFAULT, and for each path calls TouchProfile and EnsureProfileDatabase.
' LoadProfileTable must run before InitializeCurrentUser and before any routine that reads the
' Profile table, since profileDataSet is Nothing until then. Every change to the table is written
' back in full, with schema and code page 65001 (UTF-8).
Option Explicit On

Imports System.Windows
Imports System.IO
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports CalneZa
Imports DorroLio
Imports EctMain
Imports Resources2

Namespace ProfileManagement
Module ProfileModule

    ''' <summary>
    ''' Holds the single "Profile" table with columns Name, Description and LastUsedDate (an Int64
    ''' UTC file time). It is Nothing until LoadProfileTable builds or reads it, so any access to
    ''' Tables("Profile") before that fails with a NullReferenceException.
    ''' </summary>
    Private profileDataSet As System.Data.DataSet = Nothing

    Public LastProfileIndex As Integer


	' funzione per l'apertura delle gestione dei progetti (apertura di un progetto salvato precedentemente)
    Public Function BrowseOpenProfile() As String
        ' Returns the full path picked in the shared open dialog, trimmed, or "" when the user
        ' cancels; callers treat "" as "do nothing".
        Dim nome_file_da_aprire As String
        Dim title As String
        title = ""
        nome_file_da_aprire = ""

        title = LanguageHelper.GetText("OPEN_USR_TITLE", "STANDARD_OPEN")
		' The start folder is the "Path" value of the "Profile" settings section for the current
		' profile; an empty value leaves the dialog's previous InitialDirectory in place.
		Dim initialdir As String = MainMenuStartup.SharedData.Carica_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "Profile", "Path", False)
        If initialdir <> "" Then
            MainMenuForm.dialogOpenFile.InitialDirectory = initialdir
        End If

		MainMenuForm.dialogOpenFile.FileName = ""

        ' imposta il titolo della finestra di dialogo per l'apertura del file
		MainMenuForm.dialogOpenFile.Title = title
		' Replace removes the dot, so DefaultExt becomes "XIP", which the dialog appends when the
		' user types a name without an extension.
		MainMenuForm.dialogOpenFile.DefaultExt = Replace(".XIP", ".", "", 1, -1, CompareMethod.Binary)

        ' imposta il filtro per visualizzare solamente i file con una determinata estensione 
        ' nella finestra di dialogo
		MainMenuForm.dialogOpenFile.Filter = "Compressed XIP files (*.XIP)|*.XIP|Password protected ZIP files (*.ZIP)|*.ZIP|Profile files (*.PDBX)|*.PDBX"

		' RestoreDirectory makes the dialog put the process current directory back after it
		' closes, so browsing does not change how relative paths resolve elsewhere.
		MainMenuForm.dialogOpenFile.RestoreDirectory = True
		' Only an OK result fills the name; any other result keeps the "" set above.
		If MainMenuForm.dialogOpenFile.ShowDialog(MainMenuForm) = System.Windows.Forms.DialogResult.OK Then
			nome_file_da_aprire = Trim(MainMenuForm.dialogOpenFile.FileName)
		End If

        Return nome_file_da_aprire
    End Function

    ' funzione per la gestione della chiusura dei progetti (salvataggio del progetto)
    Public Function BrowseSaveProfile() As String
        ' Works like BrowseOpenProfile but on the save dialog, with an overwrite prompt and a
        ' single file type.
        Dim nome_file_da_salvare As String
        Dim title As String
        title = ""
        nome_file_da_salvare = ""

		title = LanguageHelper.GetText("SAVE_USR_TITLE", "STANDARD_SAVE")

		Dim initialdir As String = MainMenuStartup.SharedData.Carica_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "Profile", "Path", False)
        If initialdir <> "" Then
            MainMenuForm.dialogSaveFile.InitialDirectory = initialdir
        End If

		MainMenuForm.dialogSaveFile.FileName = ""


        ' imposta il titolo della finestra di dialogo per il salvataggio del file
		MainMenuForm.dialogSaveFile.Title = title
		MainMenuForm.dialogSaveFile.DefaultExt = Replace(".XIP", ".", "", 1, -1, CompareMethod.Binary)

        ' imposta il filtro per visualizzare solamente i file con una determinata estensione 
        ' nella finestra di dialogo
        Const PROJECT_FILE_NAME_DEFAULT_EXTENSION As String = ".XIP"
		' With the constant ".XIP" the filter reads "Compressed file XIP (*.XIP)|*.XIP", so only
		' .XIP files are listed.
		MainMenuForm.dialogSaveFile.Filter = "Compressed file " & Replace(PROJECT_FILE_NAME_DEFAULT_EXTENSION, ".", "", 1, -1, CompareMethod.Binary) & " (*.XIP)|*.XIP"

		MainMenuForm.dialogSaveFile.RestoreDirectory = True

        ' mostra la finestra di dialogo per il 
        ' salvataggio del file e altre impostazioni 
		MainMenuForm.dialogSaveFile.OverwritePrompt = True

		' An existing file is confirmed through OverwritePrompt before OK is returned; cancel
		' leaves the result "".
		If MainMenuForm.dialogSaveFile.ShowDialog(MainMenuForm) = System.Windows.Forms.DialogResult.OK Then
			nome_file_da_salvare = Trim(MainMenuForm.dialogSaveFile.FileName)
		End If

		Return nome_file_da_salvare
	End Function

	''' <summary>
	''' Creates a new profile from a chosen profile file: it makes USER\NAME.USR, copies the file in
	''' as NAME.PDBX and then copies the file's own folder there through CopyProfileFolder.
	''' </summary>
	Public Sub ImportProfileFile(ByVal nome_da_salvare As String)
		Dim path_nome_file As String = ""
		Dim nome_fuori_comando As String = ""
		Dim folder As String = ""
		Dim name As String = ""
		Dim Extension As String = ""
		Dim path_nome_file_dest As String = ""
		Dim Response As MsgBoxResult
		Dim cartella_creata As Boolean = False

		Try
			' The upper-cased copy is used only for splitting and naming; the later copy reads the
			' path exactly as passed.
			nome_fuori_comando = UCase(nome_da_salvare)
			If nome_fuori_comando = "" Then Exit Sub
			' If the split yields folder C:\X and name MARIO, the target folder becomes <data
			' root>\USER\MARIO.USR.
			FileModule.dividi_nome_file(nome_fuori_comando, folder, name, Extension)
			path_nome_file = EvneZa.GET_Directory_Data_ECT("") & "\USER\" & name & ".USR"
			' An existing profile folder stops the import after a message, so an existing profile
			' is never overwritten.
			If System.IO.Directory.Exists(path_nome_file) Then
				Dim MsgParam(-1) As String
                Response = FormAndControlModule.Gestione_MsgBox(MainMenuForm, My.Application.Info.Title, LanguageHelper.MainMenuData, LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.OkOnly, 16, MsgParam)
				Exit Sub
			Else
				' Once created, the folder is removed again if a later step throws, so a retry
				' with the same name is not stopped by the check above.
				System.IO.Directory.CreateDirectory(path_nome_file)
				' Marks that this call made the folder, so the Catch below deletes only a folder
				' it created.
				cartella_creata = True
			End If
			path_nome_file_dest = path_nome_file & Chr(92) & name & ".PDBX"
			' The overwrite flag True replaces any file of the same name already in the new
			' folder.
			My.Computer.FileSystem.CopyFile(nome_da_salvare, path_nome_file_dest, True)
			' CopyProfileFolder catches its own errors and returns False, so a failure inside it
			' does not reach the Catch below and the new folder is kept.
			Dim esito As Boolean = CopyProfileFolder(folder, path_nome_file)
		Catch ex As Exception
			CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
			' Rollback runs only when the folder was created here; a failed delete is logged and
			' does not hide the original error shown next.
			If cartella_creata Then
				Try
					System.IO.Directory.Delete(path_nome_file, True)
				Catch ex2 As Exception
					CommonModuleAC.SuperDebugPrint("catch: " & ex2.Message)
				End Try
			End If
			MsgBox(ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.Title)
		End Try

	End Sub

    ' 
    ' -----------------------------------------------------------------------------
    ' | Procedure: CopyProfileFolder
    ' | Copia da una cartella attuale in una cartella di destinazione la configurazione predefinita
    ' -----------------------------------------------------------------------------
    ' 
    Public Function CopyProfileFolder(ByVal cartella_partenza As String, ByVal cartella_arrivo As String) As Boolean
        ' Copies one folder into another and renames the copied .PDBX that carries the source
        ' folder's name so it carries the destination's name; it returns False on any exception.
        Dim drive As String = ""
        Dim nomefile_new As String = ""
        Dim nomefile_vecchio As String = ""
        Dim estens As String = ""
        Dim path_nome_file As String = ""


        Try

            ' Only the name parts are kept from these two splits; drive and estens are overwritten
            ' by the second call and not used.
            FileModule.dividi_nome_file(cartella_partenza, drive, nomefile_vecchio, estens)
            FileModule.dividi_nome_file(cartella_arrivo, drive, nomefile_new, estens)

            FileModule.CopyDirectory(cartella_partenza, cartella_arrivo, False)

            ' For source ...\ANNA.USR and destination ...\LUCA.USR, assuming the split returns
            ' ANNA and LUCA, the copied ANNA.PDBX becomes LUCA.PDBX; when no such file exists
            ' nothing is renamed.
            path_nome_file = cartella_arrivo & Chr(92) & nomefile_vecchio & ".PDBX"
            If File.Exists(path_nome_file) Then
                Rename(path_nome_file, cartella_arrivo & Chr(92) & nomefile_new & ".PDBX")
            End If

            CopyProfileFolder = True
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
            CopyProfileFolder = False
        End Try

    End Function

    ' 
    ' -----------------------------------------------------------------------------
    ' | Procedure: CollectProfileFiles
    ' | Raccoglie ricorsivamente i file del profilo da salvare
    ' -----------------------------------------------------------------------------
    ' 
	Public Sub CollectProfileFiles(ByVal sDir As String, ByRef lista_file_salvare As List(Of String), ByRef falta_fileusr_incompleta As Boolean)
		' Walks sDir and every subfolder below it, adding to lista_file_salvare the full path of
		' each file that belongs to a profile. Which files qualify depends on the extension of the
		' folder being scanned: .USR keeps .PDBX and .PDB, .WIN keeps .WDB, .WDBX and JPEG, and
		' .CWD keeps .CDB, .WDBX and JPEG.
		Const EXTENSION_USR_FILE_PROPERTIES As String = ".PDB"

		Dim aDirectory As New DirectoryInfo(sDir)

		'controlla se la directory è effettivamente presente
		If Not aDirectory.Exists Then
			' A missing folder adds nothing and leaves the incomplete flag as it is.
			Exit Sub
		End If

		Dim bfile As FileInfo
		Dim root_file_presente As Boolean

		Dim nomeName As String
		Dim nomeExtension As String

		Dim workpath_name As String = FileModule.GetFileWithoutExt(sDir)
		' For a folder named ...\MARIO.USR this gives ".USR", assuming GetExtension returns the
		' text after the last dot. The comparisons below are case-sensitive except for JPEG, so a
		' folder ending in ".usr" matches no rule.
		Dim workpath_ext As String = "." & FileModule.GetExtension(sDir)

		Dim aFile() As FileInfo = aDirectory.GetFiles()

		' processa tutti i file
		For Each bfile In aFile
			nomeName = FileModule.GetFileWithoutExt(bfile.Name)
			nomeExtension = "." & FileModule.GetExtension(bfile.Name)
			' Each .PDBX must have a sibling NAME.PDB, matched without regard to case. When it is
			' missing the flag is set to True, and it is never set back to False here, so the
			' caller must start it at False.
			If workpath_ext = ".USR" And nomeExtension = ".PDBX" Then
				lista_file_salvare.Add(sDir & "\" & bfile.Name)
				root_file_presente = False
				' The inner loop scans the same file array, so the check costs one pass over the
				' folder for each .PDBX found.
				For Each bfile_second As FileInfo In aFile
					If bfile_second.Name.ToLower = (nomeName & EXTENSION_USR_FILE_PROPERTIES).ToLower Then
						root_file_presente = True
						Exit For
					End If
				Next
				If Not root_file_presente Then
					falta_fileusr_incompleta = True
				End If
			ElseIf workpath_ext = ".USR" And nomeExtension = EXTENSION_USR_FILE_PROPERTIES Then
				lista_file_salvare.Add(sDir & "\" & bfile.Name)

			ElseIf workpath_ext = ".WIN" And (nomeExtension = ".WDB" Or nomeExtension = ".WDBX" Or nomeExtension.ToUpper = ".JPEG") Then
				lista_file_salvare.Add(sDir & "\" & bfile.Name)

			ElseIf workpath_ext = ".CWD" And (nomeExtension = ".CDB" Or nomeExtension = ".WDBX" Or nomeExtension.ToUpper = ".JPEG") Then
				lista_file_salvare.Add(sDir & "\" & bfile.Name)

			End If
		Next bfile
		' procedi ora con le directory
		' processa tutte le subdirectory...
		For Each adirectorysecond As DirectoryInfo In aDirectory.GetDirectories()

			' Recursion goes into every subfolder whatever its extension, and each subfolder's
			' files are judged by that subfolder's own extension.
			CollectProfileFiles(adirectorysecond.FullName, lista_file_salvare, falta_fileusr_incompleta)
		Next adirectorysecond
	End Sub

    '
    '-------------------------------------------------------------------------------
    '| Procedure: CollectXmlFiles
    '| Scan di un'qualsiasi directory cartella per ritorna l'array di tutti i file  XML
    '| contenuti all'interno, comprese le sottocartelle
    '| Parameters: 	                                    
    '|		ByVal sDir As String: path della cartella
    '|		ByRef arr() as string: array di stringa contenente il risultato
    '-------------------------------------------------------------------------------
    '
	Public Sub CollectXmlFiles(ByVal sDir As String, ByRef arr() As String)

		' Dropping a trailing backslash keeps the joined paths below from containing a doubled
		' separator.
		If sDir.EndsWith("\") Then
			sDir = Left(sDir, Len(sDir) - 1)
		End If

		' Appends to arr the upper-cased full path of every .XML file in sDir and its subfolders;
		' a missing folder adds nothing.
		Dim aDirectory As New DirectoryInfo(sDir)

		' controlla se la directory è effettivamente presente
		If Not aDirectory.Exists Then
			Exit Sub
		End If

		Dim nomeName As String
		Dim nomeExtension As String
		Dim aFile() As FileInfo = aDirectory.GetFiles()
		For Each bFile As FileInfo In aFile
			nomeName = FileModule.GetFileWithoutExt(bFile.Name)
			nomeExtension = "." & FileModule.GetExtension(bFile.Name)
			' The match is case-sensitive on the extension as returned, so a file ending in ".xml"
			' is skipped unless GetExtension upper-cases it.
			If nomeExtension = ".XML" Then
				' The array grows by one slot per match, so the caller must pass an initialised
				' array such as arr(-1): UBound then gives -1 and ReDim makes slot 0.
				ReDim Preserve arr(UBound(arr) + 1)
				arr(UBound(arr)) = UCase(sDir & "\" & bFile.Name)
			End If
		Next bFile
		' procedi ora con le directory
		' processa tutte le subdirectory...
		For Each adirectorysecond As DirectoryInfo In aDirectory.GetDirectories()
			CollectXmlFiles(adirectorysecond.FullName, arr)

		Next adirectorysecond
	End Sub

    Public Function NormalizeUserName(ByVal nome As String) As String
        ' Upper-cases and then trims, so "  anna " becomes "ANNA".
        Return Trim(UCase(nome))
    End Function

    '
    '-------------------------------------------------------------------------------
    '| Procedure: SelectUserProfile
    '| Metodo che svolge tutte le operazioni relative al cambiamento di un profilo
    '| Parameters: 	                                    
    '|		ByVal nuovo_profilo As String:
    '-------------------------------------------------------------------------------
    '
    Public Function SelectUserProfile(ByVal nuovo_profilo As String) As Boolean
        ' Fails without side effects when the profile folder does not exist, leaving the current
        ' profile unchanged.
        If MainMenuStartup.SharedData.ProfileFolderExists(nuovo_profilo) = False Then
            Return False
        End If
        ' The shared name is set before the correction call and the database health check, so both
        ' act on the new profile; the registry write lets the next InitializeCurrentUser start
        ' with it, and TouchProfile stamps its MRU time.
        MainMenuStartup.CurrentProfileName = nuovo_profilo
        CommonModuleAC.CorreggiUserName(MainMenuStartup.CurrentProfileName)
        MainMenuStartup.SharedData.CheckProfileDatabaseFileHealth(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName)

        MainMenuForm.profilefunctions.Text = MainMenuStartup.CurrentProfileName
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", MainMenuStartup.CurrentProfileName)

        TouchProfile(MainMenuStartup.CurrentProfileName)

        Return True
    End Function


    ''' <summary> Rimuove tutti i profili dal menu a tendina, lasciando le prime due voci</summary>
    Public Sub TrimDropDownItems()
        ' Removing index 2 over and over shifts the later items down. With five items it runs
        ' three times and keeps only the first two.
        Do While (MainMenuStartup.LoggerMenuItem.DropDownItems.Count > 2)
            MainMenuStartup.LoggerMenuItem.DropDownItems.RemoveAt(2)
        Loop
    End Sub

    ''' <summary> Metodo che determina e carica il profilo utente corrente
    ''' - Procedura 1:	Ricerca e carica il nome utente del profilo dalla registry. Se non è leggibile dalla registry scrive sulla registry il profilo DEFAULT
    ''' - Procedura 2:	Verifica se esiste la cartella fisicamente. Se esiste, allora la propone all'utente e verifica il database di configurazione del profilo. Se non esiste nella
    '''					cartella USER, usa il profilo più recente o crea la cartella DEFAULT e copia il database generico di configurazione
    '''</summary>
    Public Sub InitializeCurrentUser()
        ' Follows four paths, in order: the registry profile when its folder exists; a new USER
        ' folder with DEFAULT.USR when USER is missing; DEFAULT when USER holds no .USR folder;
        ' otherwise the newest MRU entry, falling back to DEFAULT. Each path sets the shared name,
        ' the menu label, the registry value, the MRU time and the profile database.
        Dim nome_profilo As String = ""
        Dim percorso_profilo As String

        Try
            ' A failed registry read writes DEFAULT back to the registry so the next start finds a
            ' value.
            nome_profilo = CStr(RegistryUtilityModule.GetJalriRiaSettingRegistryValue(False, "UserName", "DEFAULT"))
        Catch ex As Exception
            nome_profilo = "DEFAULT"
            RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", nome_profilo)
        End Try

        If nome_profilo = "" Then
            nome_profilo = "DEFAULT"
        End If

        percorso_profilo = EvneZa.GET_Directory_Data_ECT("") & "\USER\" & nome_profilo & ".USR"

        If Directory.Exists(percorso_profilo) Then

            MainMenuStartup.CurrentProfileName = nome_profilo

            ' Here the registry is rewritten only when CorreggiUserName returns True; the other
            ' paths write it every time.
            If CommonModuleAC.CorreggiUserName(MainMenuStartup.CurrentProfileName) Then
                RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", MainMenuStartup.CurrentProfileName)
            End If


            MainMenuForm.profilefunctions.Text = MainMenuStartup.CurrentProfileName
            ' 19 10 2013 agg lo storico
            TouchProfile(MainMenuStartup.CurrentProfileName)

            EnsureProfileDatabase()


        Else
            If Not Directory.Exists(EvneZa.GET_Directory_Data_ECT("") & "\USER\") Then
                Directory.CreateDirectory(EvneZa.GET_Directory_Data_ECT("") & "\USER\")

                Directory.CreateDirectory(EvneZa.GET_Directory_Data_ECT("") & "\USER\DEFAULT.USR")

                MainMenuStartup.CurrentProfileName = "DEFAULT"
                CommonModuleAC.CorreggiUserName(MainMenuStartup.CurrentProfileName)

                MainMenuForm.profilefunctions.Text = MainMenuStartup.CurrentProfileName

                RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", MainMenuStartup.CurrentProfileName)
                ' 19 10 2013 agg lo storico
                TouchProfile(MainMenuStartup.CurrentProfileName)

                EnsureProfileDatabase()


            Else

                ' Only direct subfolders matching *.USR count as profiles here.
                Dim cartelle() As String = Directory.GetDirectories(EvneZa.GET_Directory_Data_ECT("") & "\USER\", "*.USR")

                If cartelle.Length = 0 Then
                    If Not Directory.Exists(EvneZa.GET_Directory_Data_ECT("") & "\USER\DEFAULT.USR") Then
                        Directory.CreateDirectory(EvneZa.GET_Directory_Data_ECT("") & "\USER\DEFAULT.USR")
                    End If

                    MainMenuStartup.CurrentProfileName = "DEFAULT"

                    CommonModuleAC.CorreggiUserName(MainMenuStartup.CurrentProfileName)

                    MainMenuForm.profilefunctions.Text = MainMenuStartup.CurrentProfileName

                    RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", MainMenuStartup.CurrentProfileName)
                    ' 19 10 2013 agg lo storico
                    TouchProfile(MainMenuStartup.CurrentProfileName)

                    EnsureProfileDatabase()
                Else

                    ' Asking for one entry returns the row with the largest LastUsedDate, or an
                    ' empty array when no row has a Name.
                    Dim Profiles() As EFIDbModule.Profiledata = GetRecentProfiles(1)

                    If Profiles.Length > 0 Then
                        nome_profilo = Profiles(0).nameP
                    Else
                        nome_profilo = "DEFAULT"
                    End If

                    percorso_profilo = EvneZa.GET_Directory_Data_ECT("") & "\USER\" & nome_profilo & ".USR"

                    ' Covers an MRU entry whose folder was removed: DEFAULT is then used and its
                    ' folder is created if absent.
                    If Not Directory.Exists(percorso_profilo) Then
                        nome_profilo = "DEFAULT"
                        percorso_profilo = EvneZa.GET_Directory_Data_ECT("") & "\USER\" & nome_profilo & ".USR"
                        If Not Directory.Exists(percorso_profilo) Then
                            Directory.CreateDirectory(percorso_profilo)
                        End If
                    End If

                    MainMenuStartup.CurrentProfileName = nome_profilo

                    CommonModuleAC.CorreggiUserName(MainMenuStartup.CurrentProfileName)

                    MainMenuForm.profilefunctions.Text = MainMenuStartup.CurrentProfileName
                    RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", MainMenuStartup.CurrentProfileName)
                    ' 19 10 2013 agg lo storico
                    TouchProfile(MainMenuStartup.CurrentProfileName)
                    EnsureProfileDatabase()
                End If
            End If
        End If


        ' Runs after every path, once the current profile and its database are settled.
        MainMenuUtilities.MainMenuHelper.SyncMenuSettings()

    End Sub

    ''' <summary> verifica la salute del database relativo al profilo caricato o lo crea ex novo</summary>

    Public Sub EnsureProfileDatabase()

		' The whole path is upper-cased; for profile "anna" it ends in \USER\ANNA.USR\ANNA.PDBX.
		' Windows file names ignore case, so this still finds an existing file.
		Dim filedb As String = Trim(UCase(EvneZa.GET_Directory_Data_ECT("") & "\USER\" & MainMenuStartup.CurrentProfileName & ".USR\" & MainMenuStartup.CurrentProfileName & ".PDBX"))


        If File.Exists(filedb) Then
            ' A zero-length database is deleted so the template copy below replaces it. If the
            ' delete fails the empty file stays and goes through the health check instead.
            If (FileLen(filedb) = 0) Then
                Try
                    File.Delete(filedb)
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                End Try
            End If
        End If

        ' The health check runs only on a non-empty existing file.
        If File.Exists(filedb) Then
            ' verifica lo stato del database
            MainMenuStartup.SharedData.CheckProfileDatabaseFileHealth(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName)
        End If

        ' Without a template file nothing is created, and copy errors are only logged, so the
        ' profile can be left without a database.
        If Not File.Exists(filedb) Then
            ' non c'è, copia il database modello

            If File.Exists(EFIDbModule.GetSettingsTemplateDatabasename()) Then
                Try
                    My.Computer.FileSystem.CopyFile(EFIDbModule.GetSettingsTemplateDatabasename(), filedb, True)
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                End Try

            End If
        End If

    End Sub

    '-------------------------------------------------------------------------
    '| Procedure: LoadProfileTable
    '| Carica in memoria la struttura contenente la lista dei profito più recenti utilizzati dal software 
    '| Non contiene alcun parametro
    '|
    '-----------------------------------------------------------------------------

    ''' <summary> Carica in memoria la struttura contenente la lista dei profito più recenti utilizzati dal software </summary>
    Public Sub LoadProfileTable()
        ' Loads mru.PRLX into profileDataSet, or creates an empty Profile table and writes it out
        ' when the file is absent or cannot be read.
        Dim workbase_directory As String = EvneZa.GET_Directory_Data_ECT("")
        Dim user_db_file As String = Path.Combine(workbase_directory, "User", "User.IDBX")
        Dim mru_file As String = Path.Combine(workbase_directory, "User", "mru.PRLX")

        ' copia in maniera silente
        If Not File.Exists(mru_file) Then
            Try
                If File.Exists(user_db_file) Then
                    File.Copy(user_db_file, mru_file)
                End If
            Catch ex As Exception

            End Try
        End If


        ' verifica state of database
        Dim ok As Boolean, error_loading_database As Boolean
        If File.Exists(mru_file) Then
            Try
                profileDataSet = New DataSet()
                ' Either a False result or an exception deletes the file, so the block below
                ' rebuilds it empty and the unreadable rows are lost.
                If Not MainMenuStartup.SharedData.MyReadXML_general(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, profileDataSet, mru_file, ok, error_loading_database) Then
                    File.Delete(mru_file)
                End If
            Catch ex As Exception
                File.Delete(mru_file)
            End Try
        End If

        ' profileDataSet is replaced here only when no file remains, so a successful read above is
        ' kept as loaded.
        If Not File.Exists(mru_file) Then
            profileDataSet = New DataSet()

            Dim m_dtMain As New System.Data.DataTable()
            m_dtMain.TableName = "Profile"

            profileDataSet.DataSetName = "ProfileDataSet"

            m_dtMain.Columns.Add(New DataColumn("Name", System.Type.GetType("System.String")))
            m_dtMain.Columns.Add(New DataColumn("Description", System.Type.GetType("System.String")))
            ' LastUsedDate is Int64 so sorting in GetRecentProfiles is numeric, not textual.
            m_dtMain.Columns.Add(New DataColumn("LastUsedDate", System.Type.GetType("System.Int64")))

            profileDataSet.Tables.Clear()
            profileDataSet.Tables.Add(m_dtMain)

            Dim directory_root As String = Path.GetDirectoryName(mru_file)
            If Not Directory.Exists(directory_root) Then
                Directory.CreateDirectory(directory_root)
            End If

            ' The parent User folder is created first because the write would otherwise have no
            ' folder to write into.
            MainMenuStartup.SharedData.MyWriteXML_general(MainMenuStartup.RemoteDeviceManager, profileDataSet, mru_file, XmlWriteMode.WriteSchema, False, 65001)
        End If


    End Sub

    ''' <summary> legge tabella relativa ai profili utente mru. mru since last using</summary>
    Public Function GetProfileTable() As System.Data.DataTable
        ' Returns the live table held in profileDataSet, so a caller's edits change what the next
        ' SaveProfile or DeleteProfiles writes.
        Return profileDataSet.Tables("Profile")
    End Function

    ''' <summary>
    ''' Carries one MRU row; IsNew is True when FindProfile found no row with the name.
    ''' </summary>
    Public Structure ProfileRecord
        Public Description As String
        Public LastUsedDate As Long
        Public IsNew As Boolean
    End Structure

    Public Function FindProfile(ByVal nome As String) As ProfileRecord
        ' Defaults are set first so a missing profile returns an empty description and date 0.
        FindProfile.LastUsedDate = 0
        FindProfile.Description = ""

        ' Single quotes in the name are doubled for the Select filter, so O'HARA becomes Name =
        ' 'O''HARA'.
        Dim drProfile() As DataRow = profileDataSet.Tables("Profile").Select(Convert.ToString("Name = '") & Replace(nome, "'", "''") & "'")

        If drProfile.Length > 0 Then
            FindProfile.Description = CType(drProfile(0)("Description"), String)
            ' Only the first matching row is read when duplicates exist.
            FindProfile.LastUsedDate = CType(drProfile(0)("LastUsedDate"), Long)
            FindProfile.IsNew = False
        Else
            FindProfile.IsNew = True
        End If
    End Function

    ''' <summary>
    ''' Updates the first row with the given name or appends a new one, then writes the whole table
    ''' to mru.PRLX; IsNew in the record is not read.
    ''' </summary>
    Public Sub SaveProfile(ByVal nome As String, ByVal sdescription As ProfileRecord)
        Dim workbase_directory As String = EvneZa.GET_Directory_Data_ECT("")
        Dim user_db_file As String = Path.Combine(workbase_directory, "User", "mru.PRLX")

        Dim drProfile() As DataRow = profileDataSet.Tables("Profile").Select(Convert.ToString("Name = '") & Replace(nome, "'", "''") & "'")

        If drProfile.Length > 0 Then
            drProfile(0)("Description") = sdescription.Description
            drProfile(0)("LastUsedDate") = sdescription.LastUsedDate
        ElseIf drProfile.Length = 0 Then
            Dim drRec As DataRow
            drRec = profileDataSet.Tables("Profile").NewRow()
            drRec("Name") = nome
            drRec("Description") = sdescription.Description
            drRec("LastUsedDate") = sdescription.LastUsedDate
            profileDataSet.Tables("Profile").Rows.Add(drRec)
        End If

        Try
            Dim i As Integer, tlnt As Integer
            Try
                tlnt = profileDataSet.Tables("Profile").Rows.Count - 1
                ' The loop runs from the last index down so that removing row i never shifts a row
                ' not yet checked; with rows 0 to 3 and rows 3 and 1 invalid, both go and rows 0
                ' and 2 stay.
                For i = tlnt To 0 Step -1
                    ' Any row with a null Name, Description or LastUsedDate is dropped before
                    ' writing, so the file holds only complete rows.
                    If profileDataSet.Tables("Profile").Rows(i)("Name") Is System.DBNull.Value Or profileDataSet.Tables("Profile").Rows(i)("Description") Is System.DBNull.Value Or profileDataSet.Tables("Profile").Rows(i)("LastUsedDate") Is System.DBNull.Value Then
                        profileDataSet.Tables("Profile").Rows.Remove(profileDataSet.Tables("Profile").Rows(i))
                    End If
                Next
            Catch ex As Exception

            End Try

            ' Write errors are caught and discarded, so the in-memory table can differ from the
            ' file after a failure.
            MainMenuStartup.SharedData.MyWriteXML_general(MainMenuStartup.RemoteDeviceManager, profileDataSet, user_db_file, XmlWriteMode.WriteSchema, False, 65001)

        Catch ex As Exception
            Dim s_msg_error As String = ex.Message


        End Try


    End Sub

    ''' <summary>
    ''' Removes the first row for each listed name, skipping names not found, and then writes the
    ''' file once after the loop instead of once per name.
    ''' </summary>
    Public Sub DeleteProfiles(ByVal lst_mru_remove As List(Of String))
        For Each profile_name As String In lst_mru_remove
            Try
                Dim drProfile() As DataRow = profileDataSet.Tables("Profile").Select(Convert.ToString("Name = '") & Replace(profile_name, "'", "''") & "'")

                If drProfile.Length > 0 Then
                    profileDataSet.Tables("Profile").Rows.Remove(drProfile(0))
                End If
            Catch ex As Exception
                Dim s_msg_error As String = ex.Message

            End Try

        Next

        Try
            Dim workbase_directory As String = EvneZa.GET_Directory_Data_ECT("")
            Dim user_db_file As String = Path.Combine(workbase_directory, "User", "mru.PRLX")
            MainMenuStartup.SharedData.MyWriteXML_general(MainMenuStartup.RemoteDeviceManager, profileDataSet, user_db_file, XmlWriteMode.WriteSchema, False, 65001)
        Catch ex As Exception
            Dim s_msg_error As String = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Adds a row with an empty description and LastUsedDate 0 when the name is absent, so it sorts
    ''' last in GetRecentProfiles. The file is written even when nothing was added.
    ''' </summary>
    Public Sub AddProfileIfMissing(ByVal nome As String)

        Dim workbase_directory As String = EvneZa.GET_Directory_Data_ECT("")
        Dim user_db_file As String = Path.Combine(workbase_directory, "User", "mru.PRLX")

        Try

            Dim drProfile() As DataRow = profileDataSet.Tables("Profile").Select(Convert.ToString("Name = '") & Replace(nome, "'", "''") & "'")

            If drProfile.Length = 0 Then
                Dim drRec As DataRow
                drRec = profileDataSet.Tables("Profile").NewRow()
                drRec("Name") = nome
                drRec("Description") = ""
                drRec("LastUsedDate") = 0
                profileDataSet.Tables("Profile").Rows.Add(drRec)
            End If

            MainMenuStartup.SharedData.MyWriteXML_general(MainMenuStartup.RemoteDeviceManager, profileDataSet, user_db_file, XmlWriteMode.WriteSchema, False, 65001)
        Catch ex As Exception
            Dim s_msg_error As String = ex.Message
        End Try


    End Sub

    ''' <summary>
    ''' Returns True when the profile has a row; when it does not, the outputs are "" and 0.
    ''' </summary>
    Public Function TryGetProfileInfo(ByVal nome As String, ByRef sDescription As String, ByRef lLastUsedDate As Long) As Boolean
        sDescription = ""

        Dim prec As ProfileRecord = FindProfile(nome)

        sDescription = prec.Description
        lLastUsedDate = prec.LastUsedDate

        Return prec.IsNew = False
    End Function

    ''' <summary>
    ''' Builds a record from the two values and saves it; IsNew keeps its default since SaveProfile
    ''' does not read it.
    ''' </summary>
    Public Sub StoreProfileInfo(ByVal nome As String, ByVal description As String, ByVal lastAccessDate As Long)

        Dim prec As ProfileRecord

        prec.Description = description
        prec.LastUsedDate = lastAccessDate

        SaveProfile(nome, prec)
    End Sub

    ''' <summary>
    ''' Keeps the stored description and replaces the date with the current time as a UTC file time
    ''' (100-nanosecond ticks since 1601); a profile without a row gets a new one with an empty
    ''' description.
    ''' </summary>
    Public Sub TouchProfile(ByVal nome As String)

        Dim description As String = ""
        Dim sLastAccessDate As Long
        TryGetProfileInfo(nome, description, sLastAccessDate)
        sLastAccessDate = Now.ToFileTimeUtc()
        StoreProfileInfo(nome, description, sLastAccessDate)

    End Sub

    ''' <summary>
    ''' Keeps the stored date and replaces only the description; a profile without a row is added
    ''' with date 0.
    ''' </summary>
    Public Sub UpdateProfileDescription(ByVal nome As String, ByVal description As String)
        Dim estratte_description As String = ""
        Dim estratte_sLastAccessDate As Long
        TryGetProfileInfo(nome, estratte_description, estratte_sLastAccessDate)
        StoreProfileInfo(nome, description, estratte_sLastAccessDate)
    End Sub

    ''' <summary>
    ''' Brings the MRU table in line with the given profile folders in two passes. The first adds
    ''' each folder whose NAME.PDBX exists but has no row, dated by the file's last write time. The
    ''' second deletes rows whose name matches no folder.
    ''' </summary>
    Public Sub SyncProfilesWithFiles(ByVal arr_dir() As String)
        Dim is_remove_to_do_mru As Boolean = False
        Dim trovato As Boolean = False

        ' 16 06 2018
        ' update mru list
        Dim nome_file_silende As String = ""
        Dim last_date As Long

        For cnt As Integer = 0 To arr_dir.Length - 1
            If arr_dir(cnt) <> "" Then

                ' For ...\USER\ANNA.USR the profile name is ANNA and the database looked for is
                ' ...\USER\ANNA.USR\ANNA.PDBX.
                nome_file_silende = Path.GetFileNameWithoutExtension(arr_dir(cnt)).ToUpper()

                Dim full_path_file As String = arr_dir(cnt) & "\" & nome_file_silende & ".PDBX"
                If File.Exists(full_path_file) Then
                    Dim str_descr As String = ""
                    Dim s_last_date As Date = FileDateTime(full_path_file)

                    ' Existing rows are left as they are; each new profile triggers its own full
                    ' file write through SaveProfile.
                    If TryGetProfileInfo(nome_file_silende, str_descr, last_date) = False Then
                        ' profilo non esiste in banca data -  >>>  aggiungere
                        StoreProfileInfo(nome_file_silende, str_descr, s_last_date.ToFileTimeUtc())
                    End If
                End If
            End If
        Next

        ' controlla che tutti quelli della mru siano in corrso
        ' altrimenti vai in descaching ....
        '
        ' legge files in cache
        Dim lst_mru As New List(Of String)
        ' Names to drop are gathered first and removed after the loop, so the row collection is
        ' not changed while it is being enumerated.
        Dim dt As DataTable = GetProfileTable()
        For Each dr As DataRow In dt.Rows
            Dim name_profile As String = CType(dr("Name"), String).ToUpper()
            Dim finded As Boolean = False
            For cnt As Integer = 0 To arr_dir.Length - 1
                If arr_dir(cnt) <> "" Then
                    Dim nome_file_silend3 As String = Path.GetFileNameWithoutExtension(arr_dir(cnt)).ToUpper()
                    ' Both sides are upper-cased, so names match without regard to case.
                    If nome_file_silend3 = name_profile Then
                        finded = True
                        Exit For
                    End If
                End If
            Next
            If finded = False Then
                lst_mru.Add(name_profile)
                is_remove_to_do_mru = True
            End If
        Next
        If lst_mru.Count > 0 Then
            DeleteProfiles(lst_mru)
        End If

    End Sub

    ''' <summary>
    ''' Returns up to nr_file_voluti profiles, newest first. The count must be at least 1, because
    ''' the array has exactly that many slots and is written before the count check.
    ''' </summary>
    Public Function GetRecentProfiles(ByVal nr_file_voluti As Integer) As EFIDbModule.Profiledata()
        Dim aProfile(nr_file_voluti - 1) As EFIDbModule.Profiledata
        Dim idxProfile As Integer = -1

        Dim m_dtMain As DataTable = GetProfileTable()
        Dim v As DataView = m_dtMain.DefaultView
        ' Sorting the table's default view numerically by date and copying it with ToTable gives,
        ' for dates 300, 100 and 200 and a request for 2, the rows dated 300 and 200.
        v.Sort = "LastUsedDate desc"
        Dim data As DataTable = v.ToTable

        For cnt As Integer = 0 To data.Rows.Count - 1
            Dim dr As DataRow = data.Rows(cnt)

            ' Rows without a Name are skipped and do not use up a slot.
            If Not (dr("Name") Is DBNull.Value) Then
                Dim name As String = CType(dr("Name"), String).ToUpper()
                Dim desc As String = CType(dr("Description"), String).ToUpper()
                ' The stored value is read back through its string form and turned into a UTC
                ' DateTime from the file time.
                Dim dt As DateTime = DateTime.FromFileTimeUtc(CLng(Val(CType(dr("LastUsedDate"), String))))

                idxProfile = idxProfile + 1

                aProfile(idxProfile).nameP = name
                aProfile(idxProfile).descriptionP = desc
                aProfile(idxProfile).dateP = dt

                If idxProfile = nr_file_voluti - 1 Then
                    Exit For
                End If
            End If

        Next

        ' When no row with a Name is found, idxProfile stays -1 and the array is empty.
        If idxProfile >= 0 Then
            ReDim Preserve aProfile(idxProfile)
        Else
            ReDim aProfile(-1)
        End If

        GetRecentProfiles = aProfile

    End Function

    ''' <summary>
    ''' Copies the template database into the profile folder only when at least one direct subfolder
    ''' ends in .WIN, .CWD, .ELN or .SUS, compared without regard to case.
    ''' </summary>
    Public Sub EnsureTemplateForFolder(ByVal full_path_folder_user As String, ByVal nome_fuori_comando As String)

        Dim IsValidPersonalProfile As Boolean = False

        Dim drs_profile() As String = Directory.GetDirectories(full_path_folder_user)
        For Each drP As String In drs_profile

            ' The listed extensions fall through the empty Case to set the flag; every other
            ' folder moves on to the next one.
            Select Case Path.GetExtension(drP).ToUpper()
                Case ".WIN", ".CWD", ".ELN", ".SUS"
                Case Else
                    Continue For
            End Select

            IsValidPersonalProfile = True

            Exit For
        Next

        If IsValidPersonalProfile Then

            CopyTemplateDatabase(full_path_folder_user, nome_fuori_comando)
        End If

    End Sub

    ''' <summary>
    ''' Creates NAME.PDBX from the template only when it does not exist and the template does; copy
    ''' errors end the call silently, and an existing database is never replaced.
    ''' </summary>
    Public Sub CopyTemplateDatabase(ByVal path_nome As String, ByVal nome_fuori_comando As String)


        If Not File.Exists(path_nome & Chr(92) & nome_fuori_comando & ".PDBX") Then
            If File.Exists(EFIDbModule.GetSettingsTemplateDatabasename()) Then
                Try
                    My.Computer.FileSystem.CopyFile(EFIDbModule.GetSettingsTemplateDatabasename(), path_nome & Chr(92) & nome_fuori_comando & ".PDBX", True)
                Catch ex As Exception
                    Exit Sub
                End Try
            Else

                Exit Sub
            End If
        End If

    End Sub

    ''' <summary>
    ''' Cancelling the dialog returns before OpenXipFile, so nothing is opened.
    ''' </summary>
    Public Sub OpenProfileFromDialog()
        Dim nome_file_da_aprire As String = BrowseOpenProfile()
        If nome_file_da_aprire = "" Then Exit Sub
        MainMenuStartup.OpenXipFile(nome_file_da_aprire)
    End Sub

	''' <summary>
	''' Returns False without showing the dialog when a window with the given name already exists,
	''' and False when the dialog is cancelled. Otherwise it opens the archive, reloads the device
	''' list and refreshes five tool menus, in that order.
	''' </summary>
	Public Function StartProfileEditor(ByVal avvia_afterwards As Boolean, ByVal ask As Boolean) As Boolean

		' cerca la finestra del device editor manager
		Dim win As Boolean = CalneZa.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER")
		' se trovata esce
		If win Then Return False

		Dim nome_file_da_aprire As String = BrowseOpenProfile()
		If nome_file_da_aprire = "" Then Return False

		MainMenuStartup.OpenArchiveFile(nome_file_da_aprire, avvia_afterwards, ask)

		' The device list is reloaded after the archive is opened, and the tool menus are
		' refreshed after that reload.
		MainMenuStartup.SharedData.LoadDeviceList(MainMenuForm, MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, WindowStateNotifier.WindowNotifier.GetMainMenuManagerName(), False, False, MainMenuStartup.DebugLogging)

		EctAppLauncher.ToolLauncher.RefreshToolMenu("MelriZa")
		EctAppLauncher.ToolLauncher.RefreshToolMenu("DalmeTra")
		EctAppLauncher.ToolLauncher.RefreshToolMenu("ZenteVex")
		EctAppLauncher.ToolLauncher.RefreshToolMenu("ECTASAP3")
		EctAppLauncher.ToolLauncher.RefreshToolMenu("ECTOscilloscope")

		Return True

	End Function

End Module
End Namespace
