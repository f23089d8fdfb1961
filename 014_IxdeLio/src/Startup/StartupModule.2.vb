' Starts the application and prepares its shared state. Main first checks that the active device
' can start and that the communication server is installed and recent enough.
' InitializeApplication then loads the menus, calibration lists, user name and client settings
' before the device list is loaded. In command-line mode Main runs at most one job, picked from
' the argument fields in a fixed order, and ends the process with an exit code; otherwise it shows
' the device list window. The other routines serve the forms through menu-text lookup by language
' extension, group-ID editing for a grid bound to a navigator, and navigator tooltips.
Imports DorroLio.EFIDbModule
Imports CalneZa.EvneZa
Imports CalneZa.StringModule
Imports CalneZa.RegistryUtilityModule
Imports CalneZa.VersionModule
Imports CalneZa.BriraLix
Imports CalneZa.FileModule
Imports CalneZa.CommonModuleAC
Imports CalneZa.DataSetUtilitiesModule
Imports CalneZa.FormAndControlModule

Namespace Startup
Partial Module StartupModule
    Public Sub Main()
        ' End stops the process at once, so nothing below runs when the active device refuses to
        ' start.
        If Not RuntimeContext.ActiveDevice.CanStart() Then End
        ' An empty Class value read from the registry is treated as the communication server not
        ' being installed.
        Dim strComServerClass As String = GetEcuComServerRegistryValue("Class")
        Dim currentVersion, requiredVersion As MyVersion
        If strComServerClass = "" Then
            MsgBox("Can't find 'ECServer TCP/IP'!" & vbCrLf & "Install ECServer TCP/IP application.", MsgBoxStyle.Critical, "Error")
            End
        Else
            currentVersion = DeviceDatabaseEvolutionVersion()
            requiredVersion.Major = 4
            requiredVersion.Minor = 12
            requiredVersion.Build = 0
            requiredVersion.Revision = 0
            If VersioneMaggioreOUguale_Main(currentVersion, requiredVersion) Then
                ' The client DLL must export ecbObj_setCommIntefaceSettings; without that export
                ' the server is reported as too old and the process ends.
                If Not FunctionExists_in_DLL("EcbClientDll.dll", "ecbObj_setCommIntefaceSettings") Then
                    MsgBox("This version of ECT requires the ECServer TCP/IP 2.7.0 or higher.", MsgBoxStyle.Critical, "Error")
                    End
                End If
            End If
        End If
        SettingsHolder.AppSettings.SettingsLoaded = False
        ' The user name and language set up during initialization are read later by the project
        ' export branch, so this call must come before the command-line dispatch.
        InitializeApplication()
        Register_WM_ECTDN_x()
        ' Created here and disposed by ReleaseResources.
        WindowMessaging = New IxdeLio.ClsWindowMessaging
        SharedData.LoadDeviceList(MainForm, RemoteManager, AppStateHolder.AppState.GetDeviceListView(), True, False, ConnectOnStart)

        Dim exitCode As Integer
        Dim deviceIndex As Integer
        Dim aborted As Boolean
        Dim filterIndex, identifierIndex, xmlIndex As Integer
        Dim deviceDataSet As DataSet
        Dim modified, readOnlyFlag As Boolean
        Dim statusCode, errorCode As Byte
        Dim hasErrors, settingsError, replaceDisplayId As Boolean
        Dim settingValue As String
        Dim replaceName As Boolean
        Dim errorCount As Integer
        ' Only the first non-empty argument in this chain is acted on: device name, name filter,
        ' device file, identifier, XML device, then the project/output/report triple. If none is
        ' set, exitCode stays 0.
        If IsCommandLineMode Then
            exitCode = 0
            If DeviceNameArg.Length > 0 Then
                deviceIndex = SharedData.GetDevice_Index(DeviceNameArg)
                If Not (deviceIndex < 0) Then
                    aborted = False
                    MacroRunner.MacroRunnerInstance.RunMacro(False, deviceIndex, Nothing, False, aborted)
                End If
                ' Here the exit code depends only on IsDryRun: 0 for a dry run and 1 otherwise,
                ' whether or not the device was found or the macro was aborted.
                If IsDryRun Then
                    exitCode += 0
                Else
                    exitCode += 1
                End If
            ElseIf DeviceNameFilterArg.Length > 0 Then
                ' The exit code follows the result: 0 when ProcessDevice returns True and 1 when
                ' it returns False. A negative index skips the call and leaves the code at 0.
                filterIndex = SharedData.GetDevice_Index(DeviceNameFilterArg)
                If Not (filterIndex < 0) Then
                    If DeviceApi.CalibrationTools.ProcessDevice(filterIndex) Then
                        exitCode += 0
                    Else
                        exitCode += 1
                    End If
                End If
            ElseIf DeviceFileArg.Length > 0 Then
                ' Same rule as the filter branch: a False result from ProcessDeviceFile gives exit
                ' code 1.
                If DeviceApi.CalibrationTools.ProcessDeviceFile(DeviceFileArg, DeviceFileFormat, DeviceFileFilter) Then
                    exitCode += 0
                Else
                    exitCode += 1
                End If
            ElseIf DeviceIdentifierArg.Length > 0 Then
                identifierIndex = SharedData.GetDevice_Index(DeviceIdentifierArg)
                If Not (identifierIndex < 0) Then DeviceApi.CalibrationTools.ProcessVariant(identifierIndex, Nothing, VariantArg)
                If IsDryRun Then
                    exitCode += 0
                Else
                    exitCode += 1
                End If
            ElseIf DeviceXmlArg.Length > 0 Then
                xmlIndex = SharedData.GetDevice_Index(DeviceXmlArg)
                If Not (xmlIndex < 0) Then
                    deviceDataSet = New DataSet
                    aborted = False
                    readOnlyFlag = False
                    statusCode = 0
                    errorCode = 0
                    hasErrors = False
                    settingsError = False
                    ' The DataSet is created just for this call and disposed right after it, and
                    ' the flags are reset before each call, so nothing read here outlives the
                    ' branch.
                    SharedData.MyReadXML_device_MACRO(MainForm, RemoteManager, deviceDataSet, xmlIndex, modified, 0, aborted, readOnlyFlag, statusCode, errorCode, True, hasErrors, settingsError, True)
                    deviceDataSet.Dispose()
                End If
                If IsDryRun Then
                    exitCode += 0
                Else
                    exitCode += 1
                End If
            ElseIf ProjectFileArg <> "" And OutputFolderArg <> "" And ReportFileArg <> "" Then
                replaceDisplayId = False
                settingValue = ""
                settingsError = False
                settingValue = SharedData.Carica_Settaggi(RemoteManager, CurrentUserName, "ASAP2", "ReplaceDisplayIdentifierWithASAP3Name", settingsError)
                ' Only a trimmed value of exactly "1" turns the replacement on; an empty value or
                ' any other text leaves it off.
                If settingValue.Trim() = "1" Then
                    replaceDisplayId = True
                Else
                    replaceDisplayId = False
                End If
                replaceName = False
                settingsError = False
                settingValue = SharedData.Carica_Settaggi(RemoteManager, CurrentUserName, "ASAP2", "ReplaceNameWithASAP3Name", settingsError)
                If settingValue.Trim() = "1" Then
                    replaceName = True
                Else
                    replaceName = False
                End If
                ' -1 is the field's default and means no explicit language, so the language loaded
                ' during initialization is used.
                If LanguageCode = -1 Then LanguageCode = SettingsHolder.AppSettings.CurrentLanguage
                RuntimeContext.ActiveDevice.ExportProject(ProjectFileArg, LanguageCode, replaceDisplayId, replaceName, OutputFolderArg, ReportFileArg, ExcludedItems, IncludeAllFlag, errorCount)
                ' Each export error adds one to the exit code; for example, 3 errors give exit
                ' code 3.
                exitCode += errorCount
            End If
            ' Environment.Exit ends the process with the computed code, so the device list window
            ' is never shown in command-line mode.
            Environment.Exit(exitCode)
        Else
            FormsHost.FormsHostInstance.Forms.FrmDeviceList.Show()
            ' Moves the startup stage from 1 to 2 only; any other stage is left unchanged.
            If AppStateHolder.AppState.StartupStage = 1 Then AppStateHolder.AppState.StartupStage = 2
        End If
    End Sub

    ''' <summary>
    ''' Disposes the objects in a fixed order and ends remoting before the starter object is
    ''' disposed. None of the objects is checked for Nothing, so Main and InitializeApplication must
    ''' have created them first.
    ''' </summary>
    Public Sub ReleaseResources()
        WindowMessaging.Dispose()
        For Each node As TalvaLor.ECTServerNode In ServerNodes
            node.Dispose()
            node = Nothing
        Next
        SharedData.Dispose()
        DeviceScanner.Dispose()
        RemoteManagerStarter.EndRemoting()
        RemoteManagerStarter.Dispose()
    End Sub

    ''' <summary>
    ''' Fills SettingsHolder.AppSettings with the language and the general options. Each boolean
    ''' option is True only when its stored text equals Boolean.TrueString, and an absent option
    ''' falls back to the False text.
    ''' </summary>
    Public Sub LoadClientSettings()
        ClientStartup.ClientStartupInstance.Initialize()
        ClientStartup.ClientStartupInstance.Initialize()
        Try
            ' A missing value defaults to 0, and any failure to read or convert it also falls back
            ' to 0.
            SettingsHolder.AppSettings.CurrentLanguage = CShort(GetJalriRiaSettingRegistryValue("Default Language", 0))
        Catch
            SettingsHolder.AppSettings.CurrentLanguage = 0
        End Try
        ' Str puts a leading space before non-negative numbers and Trim removes it, so language 1
        ' gives the extension "L1".
        SettingsHolder.AppSettings.CurrentLanguageExtension = "L" & Trim(Str(SettingsHolder.AppSettings.CurrentLanguage))
        SettingsHolder.AppSettings.RealTimeSearch = AppLevelSettings.GetGeneralSetting("RealTimeSearch", Boolean.FalseString).settingValue = Boolean.TrueString
        SettingsHolder.AppSettings.ShowOnlyMyLanguage = AppLevelSettings.GetGeneralSetting("ShowOnlyMyLanguage", Boolean.FalseString).settingValue = Boolean.TrueString
        SettingsHolder.AppSettings.IncaCompatibility = AppLevelSettings.GetGeneralSetting("INCACompatibility", Boolean.FalseString).settingValue = Boolean.TrueString
        Dim objValue As Object
        Try
            ' Passing Nothing as the default separates an absent value from a stored one; on first
            ' use the code writes 1 and turns the option on.
            objValue = GetJalriRiaSettingRegistryValue("XMLBeautyMirrorEnable", Nothing)
            If objValue Is Nothing Then
                SetJalriRiaSettingRegistryValue("XMLBeautyMirrorEnable", 1)
                SettingsHolder.AppSettings.XmlBeautyMirrorEnabled = True
            Else
                ' Only a stored value that converts to 1 turns the mirror on. A value that fails
                ' conversion lands in the Catch, which writes 1 again and turns the option on.
                SettingsHolder.AppSettings.XmlBeautyMirrorEnabled = CInt(objValue) = 1
            End If
        Catch ex As Exception
            SetJalriRiaSettingRegistryValue("XMLBeautyMirrorEnable", 1)
            SettingsHolder.AppSettings.XmlBeautyMirrorEnabled = True
        End Try
        SettingsHolder.AppSettings.CheckElfDate = AppLevelSettings.GetGeneralSetting("CheckELFDate", Boolean.FalseString).settingValue = Boolean.TrueString
        Dim settingsError As Boolean
        Try
            settingsError = False
            ' The option is True when the stored value converts to 0; Val of an empty string is 0,
            ' so an empty setting also gives True. If the read throws, "0" is saved and the option
            ' is set to True.
            SettingsHolder.AppSettings.HtmlExportOption = CInt(Val(SharedData.Carica_Settaggi(RemoteManager, CurrentUserName, "HTML", "ExportAllVariables", settingsError))) = 0
        Catch
            ' On failure the default "0" is saved so that later reads find a value.
            settingsError = False
            SharedData.Salva_Settaggi(RemoteManager, CurrentUserName, "HTML", "ExportAllVariables", "0", settingsError, False)
            SettingsHolder.AppSettings.HtmlExportOption = True
        End Try
    End Sub

    ''' <summary>
    ''' Looks up strItem for strForm in the loaded menu DataSet under the current language
    ''' extension, so the language and the menu must be loaded first. strParams is passed through
    ''' unchanged.
    ''' </summary>
    Public Function GetMenuText(ByVal strForm As String, ByVal strItem As String, Optional ByVal strParams() As String = Nothing) As String
        Return GetMenuItem(MenuHost.MenuHostInstance.MenuDataSet, strForm, SettingsHolder.AppSettings.CurrentLanguageExtension, strItem, "", strParams, False)
    End Function

    ''' <summary>
    ''' Both settings files live in the Directory_Common_ECT folder under a fixed file name.
    ''' </summary>
    Public Function GetDeviceSettingsPath() As String
        Return Directory_Common_ECT() & "\DeviceSettings.XML"
    End Function

    Public Function GetChannelNavigationSettingsPath() As String
        Return Directory_Common_ECT() & "\ChannelNavigationBarSettings.XML"
    End Function

    ''' <summary>
    ''' The order matters. The menu DataSets are created before CaricaFileMenu fills them,
    ''' LoadCalibrationTables reads the Lists table from the loaded menu, and GetMenuText at the end
    ''' needs both the menu and the language extension.
    ''' </summary>
    Public Sub InitializeApplication()
        MenuHost.MenuHostInstance.MenuDataSet = New DataSet
        MenuHost.MenuHostInstance.CommonMenuDataSet = New DataSet

        ClientStartup.ClientStartupInstance.EcuUnitName = ""

        SetLanguage(-1)

        CaricaFileMenu("IxdeLio", MenuHost.MenuHostInstance.MenuDataSet)
        CaricaFileMenu("MelsaVik", MenuHost.MenuHostInstance.CommonMenuDataSet)

        LoadCalibrationTables()

        ResolveUserName()

        ' ServerNodes must hold at least one node, because element 0 is used here.
        ServerNodes(0).ECTCommObj.InizializzaVariabiliComunicazioneParallela()

        ParallelCommSetup.FormLocalizer.Initialize()

        LoadClientSettings()

        'Controlla se caricare o meno le properties del device.
        RuntimeContext.ActiveDevice.DebugDeviceProperties = AppLevelSettings.GetGeneralSetting("DeviceProperties", Boolean.FalseString).settingValue = Boolean.TrueString

        FillMenuLanguageNames()

        Dim strParams() As String = {}
        DeviceApi.CalibrationTools.LikeOperatorToolTip = GetMenuText("ToolTip", "LIKEOPERATOR", strParams)
    End Sub

    ''' <summary>
    ''' Chooses CurrentUserName from a per-user folder named &lt;name&gt;.USR under the USER
    ''' directory of Directory_Base_ECT, and writes the chosen name back to the registry in every
    ''' branch.
    ''' </summary>
    Public Sub ResolveUserName() 'Load Username
        Dim s As String = ""
        Try
            s = GetJalriRiaSettingRegistryValue("UserName", "DEFAULT")
        Catch
            s = "DEFAULT"
            SetJalriRiaSettingRegistryValue("UserName", s)
        End Try
        Dim strUserDirectory As String
        strUserDirectory = Directory_Base_ECT() & "\USER\" & s & ".USR"
        ' The stored name is kept only when its folder exists; for example, a UserName of OPERATOR
        ' needs the folder USER\OPERATOR.USR.
        If (s <> "") And (System.IO.Directory.Exists(strUserDirectory)) Then
            CurrentUserName = s
            CorreggiUserName(CurrentUserName)
            SetJalriRiaSettingRegistryValue("UserName", CurrentUserName)
        Else
            ' A missing USER directory is handled by creating it together with DEFAULT.USR and
            ' setting the name to DEFAULT.
            If Not System.IO.Directory.Exists(Directory_Base_ECT() & "\USER\") Then
                System.IO.Directory.CreateDirectory(Directory_Base_ECT() & "\USER\")
                System.IO.Directory.CreateDirectory(Directory_Base_ECT() & "\USER\DEFAULT.USR")
                CurrentUserName = "DEFAULT"
                CorreggiUserName(CurrentUserName)
                SetJalriRiaSettingRegistryValue("UserName", CurrentUserName)
            Else
                ' When USER exists but holds no .USR folders, DEFAULT.USR is created if needed and
                ' the name becomes "DEFAULT.USR", including the suffix.
                If System.IO.Directory.GetDirectories(Directory_Base_ECT() & "\USER\", "*.USR").Length = 0 Then
                    If Not System.IO.Directory.Exists(Directory_Base_ECT() & "\USER\DEFAULT.USR") Then
                        System.IO.Directory.CreateDirectory(Directory_Base_ECT() & "\USER\DEFAULT.USR")
                    End If
                    CurrentUserName = "DEFAULT.USR"
                    CorreggiUserName(CurrentUserName)
                    SetJalriRiaSettingRegistryValue("UserName", CurrentUserName)
                Else
                    ' Otherwise the name is the first entry Dir$ returns for the *.USR pattern,
                    ' converted to upper case.
                    s = UCase$(Dir$(Directory_Base_ECT() & "\USER\" & "\*.USR", vbDirectory))
                    CurrentUserName = s
                    CorreggiUserName(CurrentUserName)
                    SetJalriRiaSettingRegistryValue("UserName", CurrentUserName)
                End If
            End If
        End If
    End Sub

    Public Sub FillMenuLanguageNames()
        MenuLanguageNames(0) = "Italiano"
        MenuLanguageNames(1) = "English"
    End Sub

    ''' <summary>
    ''' Builds ListsDataSet from a copy of the menu's Lists table and derives six filtered
    ''' calibration tables from it. If the menu has no Lists table, ListsDataSet stays empty and the
    ''' calibration tables keep their previous contents.
    ''' </summary>
    Public Sub LoadCalibrationTables()
        Dim temp_t As DataTable

        'Crea il dataset con tutte le tabelle dedicate
        ListsDataSet = New DataSet

        'Copia la tabella LISTS nel nuovo dataset 
        If Not MenuHost.MenuHostInstance.MenuDataSet.Tables.Contains("Lists") Then Exit Sub

        temp_t = New DataTable
        ' Clone copies only the schema, giving CopyTables an empty table with the same columns. A
        ' DataTable can belong to only one DataSet, so the menu's own table could not be added
        ' here.
        temp_t = MenuHost.MenuHostInstance.MenuDataSet.Tables("Lists").Clone

        CopyTables(MenuHost.MenuHostInstance.MenuDataSet.Tables("Lists"), temp_t, "")

        ListsDataSet.Tables.Add(temp_t)

        If ListsDataSet.Tables.Count = 0 Then Exit Sub

        ' Every filter keeps rows of Type CalibrationObjectType. The Short and AltShort tables
        ' keep the first two IDs of the Set and Alt lists respectively.
        FilterTable("(Type='CalibrationObjectType') AND (ID>='12' AND ID<='29')", CalibrationRangeTable)
        FilterTable("(Type='CalibrationObjectType') AND (ID='01' OR ID='06' OR ID='50' OR ID='10')", CalibrationIdTable)
        FilterTable("(Type='CalibrationObjectType') AND (ID='02' OR ID='04' OR ID='07' OR ID='72' OR ID='74')", CalibrationSetTable)
        FilterTable("(Type='CalibrationObjectType') AND (ID='02' OR ID='04')", CalibrationShortTable)
        FilterTable("(Type='CalibrationObjectType') AND (ID='03' OR ID='05' OR ID='08' OR ID='73' OR ID='75')", CalibrationAltTable)
        FilterTable("(Type='CalibrationObjectType') AND (ID='03' OR ID='05')", CalibrationAltShortTable)
    End Sub

    ''' <summary>
    ''' With -1 the language comes from the Default Language registry value, or 0 when it is absent
    ''' or unreadable; any other value is stored as given. In both cases the extension is rebuilt,
    ''' so language 0 gives "L0".
    ''' </summary>
    Public Sub SetLanguage(Optional ByVal intLanguage As Integer = -1)
        'Chiede la lingua da utilizzare
        If intLanguage = -1 Then
            Try
                SettingsHolder.AppSettings.CurrentLanguage = CShort(GetJalriRiaSettingRegistryValue("Default Language", 0))
            Catch
                SettingsHolder.AppSettings.CurrentLanguage = 0
            End Try
        Else
            SettingsHolder.AppSettings.CurrentLanguage = intLanguage
        End If
        'Imposta e determina l'estensione
        SettingsHolder.AppSettings.CurrentLanguageExtension = "L" & Trim(Str(SettingsHolder.AppSettings.CurrentLanguage))
        ' DisplayMode is set to 1 on every call.
        DisplayMode = 1
        If DisplayMode < 1 Then DisplayMode = 1
    End Sub

    ''' <summary>
    ''' Each call copies the whole first table of ListsDataSet and only sets RowFilter on its
    ''' DefaultView. The copy keeps every row, so readers must use DefaultView to see the filtered
    ''' set. Because the parameter is ByRef, the caller's table object is replaced, and anything
    ''' bound to the previous instance is not updated.
    ''' </summary>
    Public Sub FilterTable(ByVal strSelection As String, ByRef tDatatable As DataTable)
        tDatatable = ListsDataSet.Tables(0).Copy
        tDatatable.DefaultView.RowFilter = strSelection
    End Sub

    ''' <summary>
    ''' Rebuilds the semicolon-joined GroupID of the navigator's current row from the grid's ID
    ''' column, dropping strRemovedID and appending strNewID. For example, grid IDs A, B and C with
    ''' strRemovedID "B" and strNewID "d" give "A;C;D" after upper-casing.
    ''' </summary>
    Public Sub UpdateGroupIds(ByVal BindingNavigatorHeader As System.Windows.Forms.BindingNavigator, ByVal DataGridGroups As System.Windows.Forms.DataGridView, Optional ByVal strNewID As String = "", Optional ByVal strRemovedID As String = "")
        Dim rTemp As DataRow
        Dim strIDs(DataGridGroups.Rows.Count - 1) As String
        Dim intLast As Integer = -1
        Dim strGroupIDs As String
        For i As Integer = 0 To DataGridGroups.Rows.Count - 1
            If CStr(DataGridGroups.Rows(i).Cells("ID").Value) <> strRemovedID Then
                intLast += 1
                strIDs(intLast) = CStr(DataGridGroups.Rows(i).Cells("ID").Value)
            End If
        Next
        ' Shrinks the array to the kept IDs so that slots left empty by the removed row do not
        ' reach Join.
        ReDim Preserve strIDs(intLast)
        If strNewID <> "" Then
            intLast += 1
            ReDim Preserve strIDs(intLast)
            strIDs(intLast) = strNewID
        End If
        strGroupIDs = Join(strIDs, ";")
        If strGroupIDs Is Nothing Then strGroupIDs = ""
        rTemp = CType(BindingNavigatorHeader.BindingSource.List(BindingNavigatorHeader.BindingSource.Position), DataRowView).Row
        ' The row is written only when GroupID is null or differs ignoring case, so an unchanged
        ' list does not put the row into an edit.
        If IsDBNull(rTemp("GroupID")) Then
            rTemp.BeginEdit()
            rTemp("GroupID") = strGroupIDs.ToUpper
            rTemp.EndEdit()
        ElseIf StringaNonNull(rTemp, "GroupID").ToUpper <> strGroupIDs.ToUpper Then
            rTemp.BeginEdit()
            rTemp("GroupID") = strGroupIDs.ToUpper
            rTemp.EndEdit()
        End If
        ' After the write, the groups are refreshed and the grid is rebuilt from the stored
        ' GroupID, so the grid shows the saved list.
        DeviceApi.CalibrationTools.RefreshGroups()
        FillGroupsGrid(BindingNavigatorHeader, DataGridGroups)
    End Sub

    ''' <summary>
    ''' Handles three cases. With no record, the grid is cleared. With a null GroupID, the grid is
    ''' cleared and coloured orange unless Type is 10 or 50. Otherwise the ID and Name columns are
    ''' rebuilt, with one row per GroupID entry found in the device's Groups table.
    ''' </summary>
    Public Sub FillGroupsGrid(ByVal BindingNavigatorHeader As System.Windows.Forms.BindingNavigator, ByVal DataGridGroups As System.Windows.Forms.DataGridView)
        DataGridGroups.ColumnHeadersVisible = True

        Dim DisplayID As String = GetMenuText("frmDeviceEditor", "LABEL_CH_DISPLAYID")

        If BindingNavigatorHeader.BindingSource.List.Count = 0 Then
            DataGridGroups.Enabled = False
            'cancella i riferimenti ai dati
            DataGridGroups.DataSource = Nothing
            DataGridGroups.Rows.Clear()
            DataGridGroups.Enabled = True
            DataGridGroups.BackgroundColor = Color.White
        Else
            Dim rTemp As DataRow = CType(BindingNavigatorHeader.BindingSource.Current, DataRowView).Row
            If IsDBNull(rTemp("GroupID")) Then
                'cancella i riferimenti ai dati
                DataGridGroups.Enabled = False
                DataGridGroups.DataSource = Nothing
                DataGridGroups.Rows.Clear()
                DataGridGroups.Enabled = True
                Select Case CInt(rTemp("Type"))
                    Case 10, 50
                        DataGridGroups.BackgroundColor = Color.White
                    Case Else
                        DataGridGroups.BackgroundColor = Color.Orange
                End Select
            Else
                DataGridGroups.Enabled = False
                DataGridGroups.DataSource = Nothing
                DataGridGroups.Rows.Clear()
                DataGridGroups.Columns.Clear()
                DataGridGroups.Columns.Add("ID", "ID")
                DataGridGroups.Columns("ID").Visible = True
                DataGridGroups.Columns.Add("Name", DisplayID)
                ' A GroupID of "G1;G2" gives two lookups. An ID with no match in Groups is
                ' skipped, and the name comes from the VarName column of the current language,
                ' such as VarNameL1.
                Dim x() As String = Split(StringaNonNull(rTemp, "GroupID").ToUpper, ";")
                Dim y(0 To UBound(x)) As String
                Dim dr() As DataRow
                For i As Integer = 0 To UBound(x)
                    dr = RuntimeContext.ActiveDevice.DeviceDataSet.Tables("Groups").Select("ID='" & x(i) & "'")
                    If dr.Length > 0 Then
                        DataGridGroups.Rows.Add()
                        DataGridGroups.Rows(DataGridGroups.Rows.Count - 1).Cells("ID").Value = x(i)
                        DataGridGroups.Rows(DataGridGroups.Rows.Count - 1).Cells("Name").Value = StringaNonNull(dr(0)("VarName" & SettingsHolder.AppSettings.CurrentLanguageExtension))
                    End If
                Next
                DataGridGroups.BackgroundColor = Color.White
                DataGridGroups.Enabled = True
            End If
        End If

        CorreggiRappresentazioneVerticalScrollBarDataGridView(DataGridGroups)

    End Sub

    ''' <summary>
    ''' The tooltip texts are looked up with ActiveNavigatorOwner.Name as the form key, so that
    ''' field must be set before this call.
    ''' </summary>
    Public Sub SetNavigatorTooltips(ByVal BindingNavigatorHeader As System.Windows.Forms.BindingNavigator)
        BindingNavigatorHeader.MoveFirstItem.ToolTipText = GetMenuText(ActiveNavigatorOwner.Name, "CMD4")
        BindingNavigatorHeader.MovePreviousItem.ToolTipText = GetMenuText(ActiveNavigatorOwner.Name, "CMD5")
        BindingNavigatorHeader.MoveNextItem.ToolTipText = GetMenuText(ActiveNavigatorOwner.Name, "CMD6")
        BindingNavigatorHeader.MoveLastItem.ToolTipText = GetMenuText(ActiveNavigatorOwner.Name, "CMD7")
        BindingNavigatorHeader.PositionItem.ToolTipText = GetMenuText(ActiveNavigatorOwner.Name, "TXT80")
        BindingNavigatorHeader.CountItem.ToolTipText = GetMenuText(ActiveNavigatorOwner.Name, "TXT81")
    End Sub

End Module
End Namespace
