' Lists the profiles kept as "*.USR" folders under the data directory's USER folder and lets the
' user open, create, duplicate, rename, delete, export and import them, and choose a
' conversion-formula group for each. On load, the formula groups are read from an XML file into
' ConversionFormulas, then LoadProfileList fills ListaNomi and selects the current profile. Each
' selection runs UpdateButtonStates and LoadSelectedProfile, which show the profile's description,
' device and workspace lists and its stored formula group. State shared with the rest of the
' program is MainMenuStartup.CurrentProfileName, the "UserName" registry value and ProfileModule's
' profile table. The formula combo's change handler is attached at load and detached while code
' sets its index, so only user choices are saved.
#Region "Imports"
Imports System.IO
Imports TalvaLor
Imports CalneZa.CommonModuleAC
Imports CalneZa.EvneZa
Imports CalneZa.FormAndControlModule
Imports CalneZa.RegistryUtilityModule
Imports CalneZa.StringModule
Imports CalneZa.FileModule
Imports GallaNor.TrenoModule
Imports CalneZa.ProcessAndWindowModule
Imports System.Threading
Imports EctMain
Imports ProfileManagement
Imports ProfileScan
Imports Resources2

#End Region

Namespace ProfileSelection
Partial Friend Class ProfileSelectionForm

    ''' <summary>
    ''' Text colour of the Importprofile button, captured at load. The timer and the closing handler
    ''' restore it after the button has been greyed.
    ''' </summary>
    Dim _TextColor As System.Drawing.Color

#Region "Gestione Eventi Form"

    ''' <summary>
    ''' The timer is stopped before the colour is restored, so a later tick cannot grey the button
    ''' again. The handler is removed after LoadProfileList because that reload can reach
    ''' SelectConversionFormula, which attaches the handler again. Removing it here keeps the form's
    ''' next Load from adding a second subscription.
    ''' </summary>
    Private Sub frmSelUser_FormClosing(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                                        Handles MyBase.FormClosing
        TimerDeviceIsOn.Enabled = False
        If Not Importprofile.TextColor = _TextColor Then
            Importprofile.TextColor = _TextColor
        End If
        System.Threading.Thread.Sleep(300)
        LoadProfileList()
        RemoveHandler Me.ConversionFormulas.SelectedIndexChanged, AddressOf ConversionFormulas_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Escape closes through CloseForm, so the list is reloaded before closing. Every other key
    ''' falls through with no effect.
    ''' </summary>
    Private Sub frmSelUser_KeyDown(ByVal sender As Object, _
                                   ByVal e As System.Windows.Forms.KeyEventArgs) _
                                    Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape
                Call CloseForm()
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' The formula combo stays hidden and unbound unless the XML file exists and holds a "Group"
    ''' table. A read error is swallowed and also leaves it hidden. The displayed column is the one
    ''' named by MainMenuStartup.ProductName, and "ID" is the stored value.
    ''' </summary>
    Private Sub frmSelUser_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ConversionFormulas.Visible = False
        ConversionFormulas.DataSource = Nothing
        If IO.File.Exists(Nome_File_Memorizzazione_ConversionFormulas()) Then
            Try
                Dim _DS As New System.Data.DataSet
                _DS.ReadXml(Nome_File_Memorizzazione_ConversionFormulas())
                If _DS.Tables.Contains("Group") Then
                    ConversionFormulas.DataSource = _DS.Tables("Group")
                    ConversionFormulas.DisplayMember = MainMenuStartup.ProductName
                    ConversionFormulas.ValueMember = "ID"
                    ConversionFormulas.Visible = True
                End If
            Catch ex As Exception
            End Try
        End If
        ' Attached only after the binding above, so setting DataSource cannot save a setting.
        ' LoadProfileList below selects a profile, and SelectConversionFormula detaches this
        ' handler while it sets the index.
        AddHandler Me.ConversionFormulas.SelectedIndexChanged, AddressOf ConversionFormulas_SelectedIndexChanged
        Carico_lingua_form(LanguageHelper.MainMenuData, MainMenuStartup.ProductName, Me, Me.Name, False)
        ' The localized texts hold a literal backslash-n, which is turned into CR LF so a tooltip
        ' can span lines. For example, "Import\nprofile" shows on two lines.
        Importprofile.Tooltip = Replace(LanguageHelper.GetMenuText("ToolTip", "IMPORT_PROFILE", Nothing), "\n", Chr(13) + Chr(10))
        ExportProfile.Tooltip = Replace(LanguageHelper.GetMenuText("ToolTip", "EXPORT_PROFILE", Nothing), "\n", Chr(13) + Chr(10))
        reassigncommand.Tooltip = Replace(LanguageHelper.GetMenuText("ToolTip", "REASSIGN_DEVICES", Nothing), "\n", Chr(13) + Chr(10))
        LoadProfileList()
        ' The colour is captured before the timer starts, so the first tick already has a value to
        ' restore.
        _TextColor = Importprofile.TextColor
        TimerDeviceIsOn.Enabled = True
    End Sub

#End Region

#Region "Gestione Controlli"

    ''' <summary>
    ''' A double-click opens the selected name as the current profile. CreateProfile also handles an
    ''' existing profile.
    ''' </summary>
    Private Sub ListaNomi_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListaNomi.MouseDoubleClick
        SubmitProfileName()
    End Sub

    Private Sub ListaNomi_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaNomi.TextChanged
        UpdateButtonStates()
    End Sub

    Private Sub ListaNomi_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListaNomi.SelectedIndexChanged
        UpdateButtonStates()
        LoadSelectedProfile()
    End Sub

    ''' <summary>
    ''' The three buttons are enabled only when the trimmed, upper-cased name has its database at
    ''' the expected path. For example, "demo " is checked as USER\DEMO.USR\DEMO.PDBX. A missing
    ''' folder or file leaves the buttons disabled.
    ''' </summary>
    Public Sub UpdateButtonStates()
        Dim PROF As String = ""
        Dim _FileName As String = ""
        SaveDescription.Enabled = False
        DeleteProfile.Enabled = False
        DuplicateProfile.Enabled = False
        PROF = Trim(UCase(ListaNomi.Text))

        If PROF = "" Then Exit Sub
        _FileName = GET_Directory_Data_ECT("") & "\USER\" & PROF & ".USR\" & PROF & ".PDBX"

        If Not System.IO.File.Exists(_FileName) Then Exit Sub
        SaveDescription.Enabled = True
        DeleteProfile.Enabled = True
        DuplicateProfile.Enabled = True

    End Sub

    ''' <summary>
    ''' Every typed character is discarded, so names reach ListaNomi only by selection. New names
    ''' come through the input-box prompts.
    ''' </summary>
    Private Sub ListaNomi_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ListaNomi.KeyPress
        e.Handled = True
    End Sub

#End Region

#Region "Gestione Comandi"

    Public Sub CloseForm()
        LoadProfileList()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows the formula group stored for the profile. A missing setting or a non-integer value
    ''' counts as ID 0. The change handler is detached so that setting SelectedIndex here does not
    ''' write the value straight back.
    ''' </summary>
    Public Sub SelectConversionFormula(ByVal _profile As String)
        RemoveHandler Me.ConversionFormulas.SelectedIndexChanged, AddressOf ConversionFormulas_SelectedIndexChanged
        Try

            Dim ExistSetting As Boolean = False
            Dim _Value As String = MainMenuStartup.SharedData.Carica_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, _profile, "ConversionFormula", "GroupID", ExistSetting)
            Dim _value_int As Integer = 0
            If ExistSetting Then
                If IsInt(_Value) Then
                    _value_int = Convert.ToInt32(_Value)
                End If
            End If
            If ConversionFormulas.DataSource Is Nothing Then
                ConversionFormulas.Visible = False
            Else
                ' Exactly one row must carry the ID. Its display text is then looked up with
                ' FindStringExact. For example, a stored "3" builds the filter "ID = 3". If no
                ' row, or more than one row, matches, the row with ID 0 is used. If that row is
                ' also absent, the combo is hidden.
                If CType(ConversionFormulas.DataSource, System.Data.DataTable).Select(String.Concat("ID = ", Convert.ToString(_value_int))).Length = 1 Then
                    ConversionFormulas.SelectedIndex = ConversionFormulas.FindStringExact(Convert.ToString(CType(ConversionFormulas.DataSource, System.Data.DataTable).Select(String.Concat("ID = ", Convert.ToString(_value_int)))(0).Item(MainMenuStartup.ProductName)))
                Else
                    If CType(ConversionFormulas.DataSource, System.Data.DataTable).Select("ID = 0").Length = 1 Then
                        ConversionFormulas.SelectedIndex = ConversionFormulas.FindStringExact(Convert.ToString(CType(ConversionFormulas.DataSource, System.Data.DataTable).Select("ID = 0")(0).Item(MainMenuStartup.ProductName)))
                    Else
                        ConversionFormulas.Visible = False
                    End If
                End If
            End If

        Catch _err As Exception
            ' Any failure while reading or selecting hides the combo and leaves the method at
            ' once.
            ConversionFormulas.Visible = False
            Exit Sub
        End Try
        AddHandler Me.ConversionFormulas.SelectedIndexChanged, AddressOf ConversionFormulas_SelectedIndexChanged
    End Sub

    Public Sub LoadProfileList()
        Dim _directory_list As String()
        Dim index As Integer

        ' The list is disabled while it is rebuilt. A missing USER folder, as on a fresh
        ' installation, lists no profile.
        ListaNomi.Enabled = False
        ' Clearing the items also clears the selection. The selection made below then raises
        ' SelectedIndexChanged, and the details of the chosen profile load.
        ListaNomi.Items.Clear()
        'cerco le directory con la estensione profilo
        _directory_list = New String() {}
        ' The array starts empty so the sync at the end still receives a valid, empty list when
        ' the folder is missing.
        If System.IO.Directory.Exists(GET_Directory_Data_ECT("") & "\USER\") Then _directory_list = System.IO.Directory.GetDirectories(GET_Directory_Data_ECT("") & "\USER\", "*.USR")

        If _directory_list.Length > 0 Then
            For index = 0 To _directory_list.Length - 1
                ' The search pattern "*.USR" can also return folders whose extension only begins
                ' with ".USR". This exact, case-insensitive test keeps only true ".USR" folders.
                If System.IO.Path.GetExtension(_directory_list(index)).ToUpper = ".USR" Then
                    Dim _Profile As String
                    ' The profile name is the folder name without its extension, upper-cased. For
                    ' example, "Demo.usr" gives "DEMO".
                    _Profile = System.IO.Path.GetFileNameWithoutExtension(_directory_list(index)).ToUpper
                    Dim _FileName As String = GET_Directory_Data_ECT("") & "\USER\" & _Profile & ".USR\" & _Profile & ".PDBX"
                    MainMenuStartup.SharedData.CheckProfileDatabaseFileName(_FileName)
                    Dim _exist As Boolean = System.IO.File.Exists(_FileName)
                    ' A folder without its database file gets a template from ProfileModule and is
                    ' tested again. It is listed only if the file exists afterwards.
                    If Not (_exist) Then
                        ProfileModule.EnsureTemplateForFolder(GET_Directory_Data_ECT("") & "\USER\" & _Profile & ".USR", _Profile)
                        _exist = System.IO.File.Exists(_FileName)
                    End If
                    If _exist Then
                        ListaNomi.Items.Add(_Profile)
                    End If
                End If
            Next

            If ListaNomi.Items.Count > 0 Then
                For _idx As Integer = 0 To ListaNomi.Items.Count - 1
                    ' The current profile is matched without regard to case. If no item matches,
                    ' the first item is selected, so a non-empty list always ends with a
                    ' selection.
                    If UCase(MainMenuStartup.CurrentProfileName) = UCase(ListaNomi.Items(_idx).ToString) Then
                        ListaNomi.SelectedIndex = _idx
                        Exit For
                    End If
                Next
                If ListaNomi.SelectedIndex < 0 Then ListaNomi.SelectedIndex = 0
            End If
        End If
        ' The recent profiles (USER\mru.PRLX) follow the folders: deleted and renamed ones leave it.
        ProfileModule.SyncProfilesWithFiles(_directory_list)
        ListaNomi.Enabled = True
    End Sub

    ''' <summary>
    ''' Copies the selected profile's folder to a new name from the prompt. The prompt repeats while
    ''' ProfileNameIsOK rejects the name, and an empty answer or cancel ends it with nothing copied.
    ''' </summary>
    Public Sub DuplicateProfileFolder(ByVal _Me As ProfileSelectionForm, ByVal mask_control As System.Windows.Forms.Control)
        Dim _profiledir, _profile, _profilelastvalue As String
        Dim _name As String = _Me.ListaNomi.Text
        _name = UCase(Trim(PULISCI_STRINGA(_name, False)))
        If _name = "" Then Exit Sub

        Dim _annulla As Boolean
        Dim _answer(-1) As String
        Do
            _profile = Trim(UCase(Gestione_InputBox(My.Forms.MainMenuForm, _
                                                    My.Application.Info.Title, _
                                                    LanguageHelper.MainMenuData, _
                                                    LanguageHelper.CommonMenuData, _
                                                    MainMenuStartup.ProductName, _
                                                    0, _
                                                    _answer, _
                                                    "", _
                                                    "", _
                                                    _annulla, _
                                                    False)))

            If _profile = "" Or _annulla Then Exit Sub
        Loop Until ProfileNameIsOK(_profile)

        _profile = UCase(_profile)
        ' Anything from the first dot onward is dropped. For example, "NEW.USR" becomes "NEW", so
        ' the folder becomes NEW.USR and not NEW.USR.USR.
        If InStr(_profile, ".") <> 0 Then _profile = Microsoft.VisualBasic.Left(_profile, InStr(_profile, ".") - 1)
        _profiledir = GET_Directory_Data_ECT("") & "\USER\" & _profile
        _profiledir = _profiledir & ".USR"

        ' If a folder with the new name already exists, nothing is copied and no message is shown.
        If Not Directory.Exists(_profiledir) Then
            _profilelastvalue = _profiledir
            _profiledir = UCase(_name)
            _profiledir = GET_Directory_Data_ECT("") & "\USER\" & _profiledir & ".USR"
            ' The first argument is the selected profile's folder and the second is the new folder
            ' path.
            ProfileModule.CopyProfileFolder(_profiledir, _profilelastvalue)
            LoadProfileList()
        End If
    End Sub

    ''' <summary>
    ''' Renames the selected profile: its folder, its database files, the &lt;Profile&gt; entries in
    ''' its device files and, when it is current, the current-profile state. The prompt opens with
    ''' the old name already filled in.
    ''' </summary>
    Public Sub RenameProfileFolder(ByVal _Me As ProfileSelectionForm, ByVal mask_control As System.Windows.Forms.Control)
        Dim _profileold As String = ""
        Dim _profilenew As String = ""
        Dim _name As String = ""

        _name = _Me.ListaNomi.Text
        _name = UCase(Trim(PULISCI_STRINGA(_name, False)))
        If _name = "" Then Exit Sub
        _profileold = UCase(_name)
        ' A name such as "DEMO.USR" is cut at the dot to "DEMO", matching the folder naming.
        If InStr(_profileold, ".") <> 0 Then _profileold = Microsoft.VisualBasic.Left(_profileold, InStr(_profileold, ".") - 1)

        Dim _annulla As Boolean
        Dim _answer(-1) As String
        Do
            _profilenew = Trim(UCase(Gestione_InputBox(My.Forms.MainMenuForm, _
                                                       My.Application.Info.Title, _
                                                       LanguageHelper.MainMenuData, _
                                                       LanguageHelper.CommonMenuData, _
                                                       MainMenuStartup.ProductName, _
                                                       1, _
                                                       _answer, _
                                                       _profileold, _
                                                       "", _
                                                       _annulla, _
                                                       False)))

            If _profilenew = "" Or _annulla Then Exit Sub
        Loop Until ProfileNameIsOK(_profilenew)
        ' The name left as it was renames nothing.
        If _profilenew = _profileold Then Exit Sub

        Dim _profiledirold As String = GET_Directory_Data_ECT("") & "\USER\" & _profileold & ".USR"
        Dim _profiledirnew As String = GET_Directory_Data_ECT("") & "\USER\" & _profilenew & ".USR"

        ' An existing profile folder is never overwritten: message 16 is shown and nothing is renamed.
        If System.IO.Directory.Exists(_profiledirnew) Then
            Dim _str(-1) As String
            Gestione_MsgBox(My.Forms.MainMenuForm, _
                            My.Application.Info.Title, _
                            LanguageHelper.MainMenuData, _
                            LanguageHelper.CommonMenuData, _
                            MainMenuStartup.ProductName, _
                            MsgBoxStyle.OkOnly, _
                            16, _
                            _str)
            Exit Sub
        End If
        ' The database files are renamed only after the folder has moved, because they are looked
        ' up under the new folder path.
        System.IO.Directory.Move(_profiledirold, _profiledirnew)
        If System.IO.Directory.Exists(_profiledirnew) Then
            ' Lookups build the path USER\NAME.USR\NAME.PDBX, as in UpdateButtonStates and
            ' LoadProfileList. A folder whose files kept the old name would show no database and
            ' would be sent to the template step.
            If System.IO.File.Exists(_profiledirnew & "\" & _profileold & ".PDBX") Then System.IO.File.Move(_profiledirnew & "\" & _profileold & ".PDBX", _profiledirnew & "\" & _profilenew & ".PDBX")
            If System.IO.File.Exists(_profiledirnew & "\" & _profileold & ".UDB") Then System.IO.File.Move(_profiledirnew & "\" & _profileold & ".UDB", _profiledirnew & "\" & _profilenew & ".UDB")
        End If

        Dim devices As New Collection
        ' The Collection is 1-based, hence 1 To Count. Only the exact upper-cased tag text is
        ' replaced. For example, <Profile>DEMO</Profile> becomes <Profile>TEST</Profile>, but a
        ' lower-case "demo" inside the tag is left unchanged.
        ProfileFinder.FindProfileFiles(_profileold, devices)
        For idx As Integer = 1 To devices.Count
            Dim text As String = System.IO.File.ReadAllText(CStr(devices.Item(idx)))
            text = text.Replace(String.Concat("<Profile>", _profileold, "</Profile>"), String.Concat("<Profile>", _profilenew, "</Profile>"))
            System.IO.File.WriteAllText(CStr(devices.Item(idx)), text)
        Next
        ' Only when the renamed profile is the current one do the current name, the user-name
        ' correction, the database health check and the registry "UserName" follow the new name.
        If MainMenuStartup.CurrentProfileName = _profileold Then
            MainMenuStartup.CurrentProfileName = _profilenew
            CorreggiUserName(MainMenuStartup.CurrentProfileName)
            MainMenuStartup.SharedData.CheckProfileDatabaseFileHealth(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName)
            SetJalriRiaSettingRegistryValue("UserName", MainMenuStartup.CurrentProfileName)
        End If
        ' The renamed profile keeps its description and date in the recent profiles; the list's
        ' sync below drops the old name.
        Dim _description As String = "", _lastDate As Long
        If ProfileModule.TryGetProfileInfo(_profileold, _description, _lastDate) Then ProfileModule.StoreProfileInfo(_profilenew, _description, _lastDate)
        ' The main menu label is set to the current profile whether or not it was the one renamed.
        My.Forms.MainMenuForm.profilefunctions.Text = MainMenuStartup.CurrentProfileName
        LoadProfileList()

    End Sub

    ''' <summary>
    ''' Deletes the selected profile's folder after a Yes/No confirmation whose default button is
    ''' No. The current profile cannot be deleted: both names are compared through
    ''' NormalizeUserName, and only message 83 is shown.
    ''' </summary>
    Public Sub DeleteProfileFolder(ByVal _Me As ProfileSelectionForm, ByVal mask_control As System.Windows.Forms.Control)

        Dim _profile As String = "", _answ As String = ""
        Dim _name As String = ""

        _name = _Me.ListaNomi.Text
        _name = UCase(Trim(PULISCI_STRINGA(_name, False)))

        If _name = "" Then Exit Sub

        Dim _result As MsgBoxResult
        If ProfileModule.NormalizeUserName(MainMenuStartup.CurrentProfileName) = ProfileModule.NormalizeUserName(_name) Then
            Dim _str(-1) As String
            _result = Gestione_MsgBox(My.Forms.MainMenuForm, _
                            My.Application.Info.Title, _
                            LanguageHelper.MainMenuData, _
                            LanguageHelper.CommonMenuData, _
                            MainMenuStartup.ProductName, _
                            MsgBoxStyle.OkOnly, _
                            83, _
                            _str)
        Else
            _profile = _profile & UCase(_name)

            If InStr(_profile, ".") <> 0 Then _profile = Microsoft.VisualBasic.Left(_profile, InStr(_profile, ".") - 1)

            ' The leading space separates the profile name from the message text it is inserted
            ' into.
            Dim _str() As String = {" " & _profile}
            If Gestione_MsgBox(My.Forms.MainMenuForm, _
                               My.Application.Info.Title, _
                               LanguageHelper.MainMenuData, _
                               LanguageHelper.CommonMenuData, _
                               MainMenuStartup.ProductName, _
                               MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, _
                               1, _
                               _str) = MsgBoxResult.No Then Exit Sub


            ' With vbDirectory, Dir returns both files and folders that match "*.WIN". Each name
            ' is cut at its first dot and ".WIN" is added again to build the folder path, which is
            ' deleted with its contents. Dir() with no argument continues the same enumeration.
            _answ = Dir(GET_Directory_Data_ECT("") & "\USER\" & _profile & ".USR\*.WIN", vbDirectory)
            Do While Not _answ = ""
                _answ = UCase(_answ)
                If InStr(_answ, ".WIN") <> 0 Then
                    _answ = Microsoft.VisualBasic.Left(_answ, InStr(_answ, ".") - 1)
                    System.IO.Directory.Delete(GET_Directory_Data_ECT("") & "\USER\" & _profile & ".USR\" & _answ & ".WIN", True)
                End If
                _answ = Dir()
            Loop

            ' After the .WIN folders are removed, the whole profile folder is deleted. An error
            ' here is ignored, and the list is reloaded either way, so a folder that could not be
            ' deleted stays listed.
            Try
                System.IO.Directory.Delete(GET_Directory_Data_ECT("") & "\USER\" & _profile & ".USR", True)
            Catch ex As Exception
            End Try
            LoadProfileList()
        End If

    End Sub

    ''' <summary>
    ''' The profile table is loaded first so the description update works on current data.
    ''' </summary>
    Public Sub SaveProfileDescription()
        Dim _name As String = ListaNomi.Text
        _name = UCase(Trim(PULISCI_STRINGA(_name, False)))

        If _name = "" Then Exit Sub
        ProfileModule.LoadProfileTable()
        ProfileModule.UpdateProfileDescription(_name, Descrizione.Text)
    End Sub

    ''' <summary>
    ''' _infotext starts empty, so Descrizione is cleared unless TryGetProfileInfo fills it. The
    ''' form is disabled while the device and workspace lists load, which blocks input during that
    ''' call.
    ''' </summary>
    Public Sub LoadSelectedProfile()
        Dim _name As String = ""
        _name = ListaNomi.Text
        _name = UCase(Trim(PULISCI_STRINGA(_name, False)))
        If _name = "" Then Exit Sub
        Dim _infotext As String = ""
        ProfileModule.TryGetProfileInfo(_name, _infotext, 0)
        Descrizione.Text = _infotext

        Me.Enabled = False
        MainMenuStartup.LoadProfileFileLists(_name, ListaDeviceCtrl, workspaceslistctrl)
        Me.Enabled = True
        SelectConversionFormula(_name)
    End Sub

    ''' <summary>
    ''' A name rejected by ProfileNameIsOK is ignored without a message. An accepted name is written
    ''' back cleaned and upper-cased before it is opened.
    ''' </summary>
    Public Sub SubmitProfileName()

        Dim _name As String = ListaNomi.Text
        _name = UCase(Trim(PULISCI_STRINGA(_name, False)))
        If Not ProfileNameIsOK(_name) Then _name = ""
        If _name = "" Then Exit Sub
        ListaNomi.Text = _name
        CreateProfile(_name)

    End Sub

    ''' <summary>
    ''' Makes the named profile current and closes the form. It serves both new and existing names:
    ''' the USER folder and the profile folder are created only when missing, and a failure creating
    ''' either ends the method silently. The template database and the profile entry are then
    ''' provided through ProfileModule, the current name and the registry "UserName" are updated,
    ''' and the main menu switches its mode before this form closes.
    ''' </summary>
    Public Sub CreateProfile(ByVal _name As String)
        Dim _profiledir As String
        If Not System.IO.Directory.Exists(GET_Directory_Data_ECT("") & "\USER\") Then
            Try
                System.IO.Directory.CreateDirectory(GET_Directory_Data_ECT("") & "\USER\")
            Catch
                Exit Sub
            End Try
        End If

        _profiledir = GET_Directory_Data_ECT("") & "\USER\" & _name & ".USR"
        If Not System.IO.Directory.Exists(_profiledir) Then
            Try
                System.IO.Directory.CreateDirectory(_profiledir)
            Catch
                Exit Sub
            End Try
        End If

        ProfileModule.CopyTemplateDatabase(_profiledir, _name)
        ProfileModule.AddProfileIfMissing(_name)

        ' The name is stored upper-cased, matching the upper-cased folder names that
        ' LoadProfileList compares against.
        MainMenuStartup.CurrentProfileName = UCase(_name)
        CorreggiUserName(MainMenuStartup.CurrentProfileName)

        MainMenuStartup.SharedData.CheckProfileDatabaseFileHealth(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName)

        My.Forms.MainMenuForm.profilefunctions.Text = MainMenuStartup.CurrentProfileName

        SetJalriRiaSettingRegistryValue("UserName", MainMenuStartup.CurrentProfileName)
        LoadProfileList()

        My.Forms.MainMenuForm.SetInteractionFuncModeRemoteDeviceManagement()
        Me.Close()
    End Sub

    ''' <summary>
    ''' The list is reloaded before closing, as in CloseForm.
    ''' </summary>
    Private Sub ExitCommand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitCommand.Click
        LoadProfileList()
        Me.Close()
    End Sub

    Private Sub OpenCommand_Executes(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenProfile.Click
        SubmitProfileName()
    End Sub

#End Region

#Region "Gestione Bottoni"

    ''' <summary>
    ''' The form is enabled after every action, including those that end early. This undoes any
    ''' disabling done while the action ran.
    ''' </summary>
    Private Sub DuplicateProfile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DuplicateProfile.Click
        DuplicateProfileFolder(Me, ListaNomi)
        Me.Enabled = True
    End Sub

    Private Sub DeleteProfile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteProfile.Click
        DeleteProfileFolder(Me, ListaNomi)
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' An empty name disables SaveDescription and saves nothing.
    ''' </summary>
    Private Sub SaveDescription_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveDescription.Click
        Dim _name As String = Trim(UCase(ListaNomi.Text))
        If _name = "" Then
            SaveDescription.Enabled = False
            Me.Enabled = True
            Exit Sub
        End If
        SaveProfileDescription()
        Me.Enabled = True
    End Sub

    Private Sub Importprofile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Importprofile.Click
        Me.Enabled = False
        ' The list is reloaded only when StartProfileEditor returns True.
        If ProfileModule.StartProfileEditor(False, False) Then ' importi profili 
            LoadProfileList()
        End If
        Me.Enabled = True
    End Sub

    Private Sub reassigncommand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles reassigncommand.Click
        Dim _name As String = Trim(UCase(ListaNomi.Text))
        ' The selected name reaches AssignDeviceForm through MainMenuStartup.LastErrorText. The
        ' dialog opens only for a non-empty name, and afterwards the profile is reloaded so its
        ' device lists show the new assignment.
        MainMenuStartup.LastErrorText = _name
        If Not MainMenuStartup.LastErrorText = "" Then
            My.Forms.AssignDeviceForm.ShowDialog(My.Forms.MainMenuForm)
            LoadSelectedProfile()
        End If
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' An empty cleaned name ends the handler before the export starts.
    ''' </summary>
    Private Sub ExportProfile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportProfile.Click
        Dim _name As String = ListaNomi.Text
        _name = UCase(Trim(PULISCI_STRINGA(_name, False)))
        If _name = "" Then Exit Sub

        MainMenuStartup.OpenProfileCompression(_name, "", False)
        Me.Enabled = True
    End Sub

    Private Sub RenameProfile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RenameProfile.Click
        ' rinomini profilo 
        RenameProfileFolder(Me, ListaNomi)
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Asks for a new profile name, repeating while ProfileNameIsOK rejects it. An empty answer or
    ''' cancel leaves without creating anything. The name is passed to CreateProfile, which also
    ''' closes the form.
    ''' </summary>
    Private Sub NewProfile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewProfile.Click
        Dim _annulla As Boolean
        Dim _profile As String = ""
        Dim _answer(-1) As String

        Do
            _profile = Trim(UCase(Gestione_InputBox(My.Forms.MainMenuForm, _
                                                    My.Application.Info.Title, _
                                                    LanguageHelper.MainMenuData, _
                                                    LanguageHelper.CommonMenuData, _
                                                    MainMenuStartup.ProductName, _
                                                    1, _
                                                    _answer, _
                                                    "", _
                                                    "", _
                                                    _annulla, _
                                                    False)))
            If _profile = "" Or _annulla Then Exit Sub
        Loop Until ProfileNameIsOK(_profile)

        CreateProfile(_profile)
    End Sub

#End Region

    Private Sub ListaDeviceCtrl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListaDeviceCtrl.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Each tick greys the import button while a process with the given window name exists, and
    ''' restores the captured colour otherwise. Each colour is compared before it is assigned, so an
    ''' unchanged state sets nothing. Only the colour changes here.
    ''' </summary>
    Private Sub TimerDeviceIsOn_Tick(sender As Object, e As EventArgs) Handles TimerDeviceIsOn.Tick
        Dim _ExistRemoteDM As Boolean = ProcessDefinedByWindowNameExists("ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER")
        If _ExistRemoteDM Then
            If Not Importprofile.TextColor = Color.Gray Then
                Importprofile.TextColor = Color.Gray
            End If
        Else
            If Not Importprofile.TextColor = _TextColor Then
                Importprofile.TextColor = _TextColor
            End If
        End If

    End Sub

    ''' <summary>
    ''' Saves the chosen group's ID as the "GroupID" setting of the profile named in ListaNomi. This
    ''' runs only for user changes, because SelectConversionFormula detaches this handler while it
    ''' sets the index.
    ''' </summary>
    Private Sub ConversionFormulas_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim _profile As String = Trim(UCase(ListaNomi.Text))
        Dim _GroupID As Integer = CInt(ConversionFormulas.SelectedValue)
        Dim BooleanFalse As Boolean = False

        MainMenuStartup.SharedData.Salva_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, _profile, "ConversionFormula", "GroupID", Convert.ToString(_GroupID), BooleanFalse, False)

    End Sub

    Private Sub ModifyXIPfile_Click(sender As Object, e As EventArgs) Handles ModifyXIPfile.Click
        ' The form is disabled while the dialog runs and enabled again when it returns.
        Me.Enabled = False
        ProfileModule.OpenProfileFromDialog()
        Me.Enabled = True
    End Sub
End Class
End Namespace
