Imports System.IO
Imports System.Reflection
Imports DorroLio
Imports Xunit

' The device editor's window (IxdeLio2.exe) in this process, opened on a device as its start opens it: a
' channel and a scaling added through the panels' own buttons and dialogs, Save, and the device file read back.
' IxdeLio2.exe holds the same linked classes as IxdeLio.exe (which this project references), so it is reached
' by reflection.
Public Class IxdeLioEditorSaveTests
    Implements IClassFixture(Of IxdeLioData)

    Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(System.AppContext.BaseDirectory, "..", "..", ".."))
    Private ReadOnly data As IxdeLioData
    Private editor As Assembly

    Public Sub New(ByVal data As IxdeLioData)
        Me.data = data
    End Sub

    ''' <summary>Member name (field or property) of target, an object or, for the editor's modules, their type name.</summary>
    Friend Function Member(ByVal target As Object, ByVal name As String) As Object
        Dim owner As Type = If(TypeOf target Is String, editor.GetType(CStr(target)), target.GetType())
        Dim instance As Object = If(TypeOf target Is String, Nothing, target)
        Dim field As FieldInfo = owner.GetField(name, AnyMember)
        If field IsNot Nothing Then Return field.GetValue(instance)
        Return owner.GetProperty(name, AnyMember).GetValue(instance)
    End Function

    Private Sub SetMember(ByVal moduleName As String, ByVal name As String, ByVal value As Object)
        editor.GetType(moduleName).GetField(name, AnyMember).SetValue(Nothing, value)
    End Sub

    Private Function CallModule(ByVal moduleName As String, ByVal name As String, ParamArray args() As Object) As Object
        Return editor.GetType(moduleName).GetMethod(name, AnyMember).Invoke(Nothing, args)
    End Function

    ''' <summary>Once a visible form of type typeName is open, act on it (from the window loop its dialog runs).</summary>
    Private Shared Sub OnDialog(ByVal typeName As String, ByVal act As Action(Of Object))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.GetType().Name = typeName AndAlso f.Visible Then
                                           timer.Stop()
                                           act(f)
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>The editor's start (EditorStart) up to its window on device name, the device list's server object in this process.</summary>
    Friend Function OpenWindow(ByVal name As String) As Form
        editor = Assembly.LoadFrom(Path.Combine(Root, "Bin", "IxdeLio2.exe"))
        Dim vars As Object = Member("IxdeLio.Generico", "SharedVars")
        SetMember("IxdeLio.Generico", "ApplicationLevelSettingsObj", New CalneZa.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "IxdeLio"))
        vars.MyRemotableDatabaseManagementInterfaceObj = New RemoteDeviceManagementTypeLib.RemoteDeviceManagementTypeLibClass()
        vars.ECTDevicesXMLClassObj = New EvmeLor()
        Dim menu As New DataSet, common As New DataSet
        CalneZa.EvneZa.CaricaFileMenu("IxdeLio", menu)
        CalneZa.EvneZa.CaricaFileMenu("MelsaVik", common)
        vars.ApplicationMenu = menu
        vars.CommonMenu = common
        CallModule("IxdeLio.Generico", "IndividuaLingua", -1)
        CallModule("IxdeLio.Generico", "Setta_user")
        CallModule("IxdeLio.Generico", "SetLanguagesArray")
        vars.ECTDevicesXMLClassObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(vars.MyRemotableDatabaseManagementInterfaceObj, Nothing, vars.MyAlterParameter, "IxdeLio2", True, False, True)
        Dim index As Integer = vars.ECTDevicesXMLClassObj.GetDevice_MainIndex(name)
        Dim device As Object = Activator.CreateInstance(editor.GetType("DorroLio.ECTDevice"), vars, False, index)
        Assert.True(CBool(device.Loaded))
        SetMember("IxdeLio.Generico", "extern_shared_IndiceDevice", index)
        SetMember("IxdeLio.DeviceModule", "DeviceDataSet", device.DeviceDataSet)
        SetMember("IxdeLio.DeviceModule", "DeviceFileName", device.DeviceFileName)
        ' A window made anew gets its panels anew (the editor's pages keep one of each, placed in the window of before).
        For Each field As FieldInfo In editor.GetType("IxdeLio.EditorPages").GetFields(BindingFlags.NonPublic Or BindingFlags.Static)
            field.SetValue(Nothing, If(field.FieldType.IsArray, Array.CreateInstance(field.FieldType.GetElementType(), 4), Nothing))
        Next
        Dim forms As Object = Member("My.MyProject", "Forms")
        Dim window As Form = CType(Member(forms, "frmDeviceEditor"), Form)
        window.Show()
        Application.DoEvents()
        Return window
    End Function

    <Fact>
    Public Sub AChannelAndAScalingAddedInTheWindowAreInTheDeviceFileAfterSave()
        Assert.Equal(0, data.Run("/CREATE INJECTOR 6"))
        Dim window As Form = OpenWindow("INJECTOR")

        ' Channels: Add asks how many (1); the new channel's name, address, type and scaling typed in its grid row.
        Dim channels As Object = CallModule("IxdeLio.EditorPages", "GetChannelsControl")
        MainMenuStart.AnswerNextDialog("1")
        CType(Member(channels, "ChannelsNavigator_AddNewItem"), ToolStripItem).PerformClick()
        Dim row As DataGridViewRow = CType(Member(channels, "CHANNELS_ALL"), DataGridView).Rows(0)
        row.Cells("FactoryName").Value = "RPM"
        row.Cells("Address").Value = "4096"
        row.Cells("Type").Value = 2
        row.Cells("Channel_ScalingID").Value = "RPM_SCALE"

        ' Scalings: Add opens FrmScalingEdit, where y = (0.25 x + 0) / (0 x + 1) is typed and confirmed; then its name is asked.
        Dim scalings As Object = CallModule("IxdeLio.EditorPages", "GetScalingsControl")
        OnDialog("FrmScalingEdit", Sub(edit As Object)
                                       ' Each field typed and Enter pressed (its KeyDown writes it into the scaling).
                                       For Each field As String() In {({"SCALING_G1", "0.25"}), ({"SCALING_G2", "0"}), ({"SCALING_O2", "1"})}
                                           Dim box As TextBox = CType(Member(edit, field(0)), TextBox)
                                           box.Text = field(1)
                                           edit.GetType().GetMethod(field(0) & "_KeyDown", AnyMember).Invoke(edit, {box, New KeyEventArgs(Keys.Enter)})
                                       Next
                                       ' Enter in a limit box while both limits read the same leaves the scaling as typed.
                                       CType(Member(edit, "ScalingPreviewMin"), TextBox).Text = "5"
                                       CType(Member(edit, "ScalingPreviewMax"), TextBox).Text = "5"
                                       edit.GetType().GetMethod("ScalingPreviewMax_KeyDown", AnyMember).Invoke(edit, {Member(edit, "ScalingPreviewMax"), New KeyEventArgs(Keys.Enter)})
                                       MainMenuStart.AnswerNextDialog("RPM_SCALE")
                                       CType(Member(edit, "_cmd_0"), Button).PerformClick()
                                   End Sub)
        CType(Member(scalings, "Scalings_Navigator_Aggiungi"), ToolStripItem).PerformClick()

        ' The general page's description: its button (expert mode) asks it.
        CType(Member(window, "ExpertMode"), ToolStripItem).PerformClick()
        MainMenuStart.AnswerNextDialog("Injector driver")
        CType(Member(window, "ModificaDes"), Button).PerformClick()

        ' Save writes the device through the device list; the editor then ends with 10 (the list reloads it).
        CType(Member(window, "salvaToolStripMenuItem"), ToolStripItem).PerformClick()
        Assert.Equal(10, CInt(Member("IxdeLio.DeviceModule", "EditorExitCode")))
        window.Close()

        Dim saved As New DataSet
        saved.ReadXml(data.DeviceFile("INJECTOR"), XmlReadMode.InferSchema)
        Dim channel As DataRow = saved.Tables("Channels").Select("FactoryName = 'RPM'").Single()
        Assert.Equal("4096", channel("Address"))
        Assert.Equal("2", channel("Type"))
        Assert.Equal("RPM_SCALE", channel("Channel_ScalingID"))
        Dim scaling As DataRow = saved.Tables("CalibrationScalings").Select("ID = 'RPM_SCALE'").Single()
        Assert.Equal({"0.25", "0", "0", "1"}, {scaling("G1"), scaling("O1"), scaling("G2"), scaling("O2")})
        Assert.Equal("Injector driver", saved.Tables("TabCan").Rows(0)("Descrizione"))
    End Sub

    <Fact>
    Public Sub AValueAddedInTheValuesPanelIsShownOnItsBarAndSaved()
        Assert.Equal(0, data.Run("/CREATE SENSOR 3"))
        Dim window As Form = OpenWindow("SENSOR")
        CType(Member(window, "MainTabs"), TabControl).SelectedTab = CType(Member(window, "TabPageCalibrations"), TabPage)
        CType(Member(window, "TabCalibrationsObjects"), TabControl).SelectedTab = CType(Member(window, "TabPageCalibrationValues"), TabPage)
        Application.DoEvents()
        Dim values As Object = CallModule("IxdeLio.EditorPages", "GetCalibrationValuesControl")
        CType(Member(values, "Values_Pulsante_Aggiungi"), ToolStripItem).PerformClick()
        ' The new value's limits are shown on its bar (items 21 and 26, labels).
        Assert.Equal("0", Member(values, "ValuesBar").GetItemvalue(21))
        CType(Member(window, "salvaToolStripMenuItem"), ToolStripItem).PerformClick()
        window.Close()
        Dim saved As New DataSet
        saved.ReadXml(data.DeviceFile("SENSOR"), XmlReadMode.InferSchema)
        Assert.Equal(1, saved.Tables("CalibrationValues").Rows.Count)
    End Sub

    <Fact>
    Public Sub TheElfSymbolsWindowClosesOverAValueAddedBeforeIt()
        Assert.Equal(0, data.Run("/CREATE CHECKS 3"))
        Dim window As Form = OpenWindow("CHECKS")
        CType(Member(window, "MainTabs"), TabControl).SelectedTab = CType(Member(window, "TabPageCalibrations"), TabPage)
        CType(Member(window, "TabCalibrationsObjects"), TabControl).SelectedTab = CType(Member(window, "TabPageCalibrationValues"), TabPage)
        Application.DoEvents()
        CType(Member(CallModule("IxdeLio.EditorPages", "GetCalibrationValuesControl"), "Values_Pulsante_Aggiungi"), ToolStripItem).PerformClick()
        ' The ELF symbols' window (Complete with device) opened on the values and closed: it closes (it stayed open
        ' while the new row's missing original version threw) and commits the table's changes.
        Dim values As DataTable = CType(Member("IxdeLio.DeviceModule", "DeviceDataSet"), DataSet).Tables("CalibrationValues")
        Assert.NotNull(values.GetChanges())
        OnDialog("FrmELFSymbolsCheck", Sub(check As Object) check.Close())
        CallModule("IxdeLio.CommonModule", "ScegliVariabiliElf", "CalibrationValues", window)
        Assert.Null(values.GetChanges())
        ' Opened again, it only shows the rows: the device stays unchanged; a row added in it changes the device.
        CallModule("IxdeLio.CommonModule", "SetChangedflag", False)
        OnDialog("FrmELFSymbolsCheck", Sub(check As Object) check.Close())
        CallModule("IxdeLio.CommonModule", "ScegliVariabiliElf", "CalibrationValues", window)
        Assert.False(CBool(Member("IxdeLio.CommonModule", "DeviceChanged")))
        OnDialog("FrmELFSymbolsCheck", Sub(check As Object)
                                           CType(Member(check, "Aggiungi"), Button).PerformClick()
                                           check.Close()
                                       End Sub)
        CallModule("IxdeLio.CommonModule", "ScegliVariabiliElf", "CalibrationValues", window)
        Assert.True(CBool(Member("IxdeLio.CommonModule", "DeviceChanged")))
        window.Dispose()
    End Sub

    <Fact>
    Public Sub ADataLoggerAddedByTheSpecialFunctionsGetsItsPageAndIsSaved()
        Assert.Equal(0, data.Run("/CREATE LOGGER 4"))
        Dim window As Form = OpenWindow("LOGGER")
        ' Expert mode, special tables: the data logger's switch offers the templates (the first, ECT_dataloggertemplate, chosen).
        CType(Member(window, "ExpertMode"), ToolStripItem).PerformClick()
        OnDialog("FrmSpecialFunctions", Sub(functions As Object)
                                            OnDialog("FrmListaStringhePlain", Sub(list As Object) CType(Member(list, "OK"), Button).PerformClick())
                                            functions.GetType().GetMethod("DataloggerPictureBox_Click", AnyMember).Invoke(functions, {Nothing, EventArgs.Empty})
                                            functions.Close()
                                        End Sub)
        CType(Member(window, "SpeTabManToolStripMenuItem"), ToolStripItem).PerformClick()
        Dim page As TabPage = CType(Member(window, "CustomTabPage1"), TabPage)
        Assert.Contains(page, CType(Member(window, "MainTabs"), TabControl).TabPages.Cast(Of TabPage))
        Assert.Equal("DataLoggerControl", page.Controls(0).GetType().Name)
        CType(Member(window, "salvaToolStripMenuItem"), ToolStripItem).PerformClick()
        window.Close()
        Dim saved As New DataSet
        saved.ReadXml(data.DeviceFile("LOGGER"), XmlReadMode.InferSchema)
        Assert.Equal(1, saved.Tables("TabDatalogger").Rows.Count)
    End Sub

    <Fact>
    Public Sub AMapAddedInExpertModeIsSavedWithItsBreakpoints()
        Assert.Equal(0, data.Run("/CREATE MAPS 7"))
        Dim window As Form = OpenWindow("MAPS")
        ' The arrays' Add shows in expert mode; the new map's name and breakpoints typed in its grid row.
        Dim maps As Object = CallModule("IxdeLio.EditorPages", "GetCalibrationMapsControl")
        Dim add As ToolStripItem = CType(Member(maps, "Array_Navigator_Aggiungi"), ToolStripItem)
        Assert.False(add.Available)
        CType(Member(window, "ExpertMode"), ToolStripItem).PerformClick()
        Assert.True(add.Available)
        add.PerformClick()
        Dim row As DataGridViewRow = CType(Member(maps, "ARRAY_ALL"), DataGridView).Rows(0)
        row.Cells("FactoryName").Value = "MAP1"
        row.Cells("BreakPoint1_Count").Value = 8
        row.Cells("BreakPoint2_Max").Value = 6000
        CType(Member(window, "salvaToolStripMenuItem"), ToolStripItem).PerformClick()
        window.Close()
        Dim saved As New DataSet
        saved.ReadXml(data.DeviceFile("MAPS"), XmlReadMode.InferSchema)
        Dim map As DataRow = saved.Tables("CalibrationMaps").Select("FactoryName = 'MAP1'").Single()
        Assert.Equal({"8", "6000"}, {map("BreakPoint1_Count"), map("BreakPoint2_Max")})
    End Sub

    <Fact>
    Public Sub TheChannelsBarShowsTheChannelChosenInTheListAndAnAddressTypedInItsRowIsSaved()
        Assert.Equal(0, data.Run("/CREATE PUMP 9"))
        Dim window As Form = OpenWindow("PUMP")
        CType(Member(window, "MainTabs"), TabControl).SelectedTab = CType(Member(window, "TabPageChannels"), TabPage)
        Application.DoEvents()
        Dim channels As Object = CallModule("IxdeLio.EditorPages", "GetChannelsControl")
        ' Text typed in the filter box while the list is empty, no channel being current, is taken.
        CType(Member(channels, "FiltratoChannel"), ToolStripTextBox).Text = "R"
        MainMenuStart.AnswerNextDialog("2")
        CType(Member(channels, "ChannelsNavigator_AddNewItem"), ToolStripItem).PerformClick()
        Dim grid As DataGridView = CType(Member(channels, "CHANNELS_ALL"), DataGridView)
        grid.Rows(0).Cells("FactoryName").Value = "RPM"
        grid.Rows(1).Cells("FactoryName").Value = "TPS"
        ' Moving in the list shows the chosen channel's name on the bar (item 0).
        For Each name As String In {"RPM", "TPS", "RPM"}
            grid.CurrentCell = grid.Rows(If(name = "RPM", 0, 1)).Cells("FactoryName")
            Assert.Equal(name, Member(channels, "ChannelsBar").GetItemvalue(0))
        Next
        ' The second row's Address made current from the first row, edited and typed into as a user does.
        grid.CurrentCell = grid.Rows(1).Cells("Address")
        Assert.True(grid.BeginEdit(True))
        grid.EditingControl.Text = "8192"
        Assert.True(grid.EndEdit())
        CType(Member(window, "salvaToolStripMenuItem"), ToolStripItem).PerformClick()
        window.Close()
        Dim saved As New DataSet
        saved.ReadXml(data.DeviceFile("PUMP"), XmlReadMode.InferSchema)
        Assert.Equal("8192", saved.Tables("Channels").Select("FactoryName = 'TPS'").Single()("Address"))
    End Sub

    <Fact>
    Public Sub AFormulaTypedInTheFormulasPanelIsSaved()
        Assert.Equal(0, data.Run("/CREATE MIXER 8"))
        Dim window As Form = OpenWindow("MIXER")
        CType(Member(window, "MainTabs"), TabControl).SelectedTab = CType(Member(window, "TabPageCalibrations"), TabPage)
        CType(Member(window, "TabCalibrationsObjects"), TabControl).SelectedTab = CType(Member(window, "TabPageCalibrationFormulas"), TabPage)
        Application.DoEvents()
        Dim formulas As Object = CallModule("IxdeLio.EditorPages", "GetFormulasControl")
        MainMenuStart.AnswerNextDialog("F1")
        CType(Member(formulas, "Formulas_Navigator_Aggiungi"), ToolStripItem).PerformClick()
        ' The new formula's name is shown on its ID label; its text typed in the formula box.
        Assert.Equal("F1", CType(Member(formulas, "FORMULA_ID"), Label).Text)
        CType(Member(formulas, "FORMULA_CONTENT"), TextBox).Text = "X*2"
        CType(Member(window, "salvaToolStripMenuItem"), ToolStripItem).PerformClick()
        window.Close()
        Dim saved As New DataSet
        saved.ReadXml(data.DeviceFile("MIXER"), XmlReadMode.InferSchema)
        Assert.Equal("X*2", saved.Tables("CalibrationFormulas").Select("ID = 'F1'").Single()("Formula"))
    End Sub

    <Fact>
    Public Sub AnIncrementRenamedInItsPanelIsRenamedInTheMapsThatUseIt()
        Assert.Equal(0, data.Run("/CREATE RAMPS 6"))
        Dim window As Form = OpenWindow("RAMPS")
        CType(Member(window, "MainTabs"), TabControl).SelectedTab = CType(Member(window, "TabPageIncrements"), TabPage)
        Application.DoEvents()
        Dim increments As Object = CallModule("IxdeLio.EditorPages", "GetIncrementsControl")
        MainMenuStart.AnswerNextDialog("INC1")
        CType(Member(increments, "Increments_Navigator_Aggiungi"), ToolStripItem).PerformClick()
        ' A map whose first axis steps by INC1, then INC1 renamed INC2 (Change name, the name asked).
        Dim maps As DataTable = CType(Member("IxdeLio.DeviceModule", "DeviceDataSet"), DataSet).Tables("CalibrationMaps")
        Dim map As DataRow = maps.NewRow()
        map("FactoryName") = "MAP1"
        map("BreakPoint1_IncrementID") = "INC1"
        maps.Rows.Add(map)
        MainMenuStart.AnswerNextDialog("INC2")
        CType(Member(increments, "BUTTON_CHANGEIncrementNAME"), Button).PerformClick()
        CType(Member(window, "salvaToolStripMenuItem"), ToolStripItem).PerformClick()
        window.Close()
        Dim saved As New DataSet
        saved.ReadXml(data.DeviceFile("RAMPS"), XmlReadMode.InferSchema)
        Assert.Equal("INC2", saved.Tables("Increments").Rows(0)("ID"))
        Assert.Equal("INC2", saved.Tables("CalibrationMaps").Select("FactoryName = 'MAP1'").Single()("BreakPoint1_IncrementID"))
    End Sub

    <Fact>
    Public Sub AGroupAddedInTheGroupsPanelIsShownAndSaved()
        Assert.Equal(0, data.Run("/CREATE VALVE 2"))
        Dim window As Form = OpenWindow("VALVE")
        ' A channel first: the panel lists the channels in no group beside the calibration objects.
        MainMenuStart.AnswerNextDialog("1")
        CType(Member(CallModule("IxdeLio.EditorPages", "GetChannelsControl"), "ChannelsNavigator_AddNewItem"), ToolStripItem).PerformClick()
        CType(Member(window, "MainTabs"), TabControl).SelectedTab = CType(Member(window, "TabPageGroups"), TabPage)
        Application.DoEvents()
        Dim groups As Object = CallModule("IxdeLio.EditorPages", "GetGroupsControl")
        MainMenuStart.AnswerNextDialog("G1")
        CType(Member(groups, "Groups_Navigator_Aggiungi"), ToolStripItem).PerformClick()
        ' The new group's name on its ID label, visible.
        Assert.Equal("G1", CType(Member(groups, "GROUP_ID"), Label).Text)
        Assert.True(CType(Member(groups, "GROUP_VISIBLE"), CheckBox).Checked)
        CType(Member(window, "salvaToolStripMenuItem"), ToolStripItem).PerformClick()
        window.Close()
        Dim saved As New DataSet
        saved.ReadXml(data.DeviceFile("VALVE"), XmlReadMode.InferSchema)
        Assert.Equal("true", saved.Tables("Groups").Select("ID = 'G1'").Single()("Visible"))
    End Sub

    <Fact>
    Public Sub ADescriptorAddedInTheTypesPanelIsShownAndSaved()
        Assert.Equal(0, data.Run("/CREATE FILTER 1"))
        Dim window As Form = OpenWindow("FILTER")
        CType(Member(window, "MainTabs"), TabControl).SelectedTab = CType(Member(window, "TabPageCalibrations"), TabPage)
        Application.DoEvents()
        Dim types As Object = CallModule("IxdeLio.EditorPages", "GetTypesControl")
        MainMenuStart.AnswerNextDialog("MAIN")
        CType(Member(types, "AggiungiNuovoDescrittore"), ToolStripItem).PerformClick()
        Assert.Equal("MAIN", CType(Member(types, "TYPE_CODE"), Label).Text)
        CType(Member(window, "salvaToolStripMenuItem"), ToolStripItem).PerformClick()
        window.Close()
        Dim saved As New DataSet
        saved.ReadXml(data.DeviceFile("FILTER"), XmlReadMode.InferSchema)
        Assert.Equal(1, saved.Tables("CalibrationTypes").Select("ID = 'MAIN'").Length)
    End Sub
End Class
