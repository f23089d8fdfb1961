Imports System.IO
Imports System.Reflection
Imports Xunit

' The device editor's window (IxdeLio2.exe, opened in this process as IxdeLioEditorSaveTests opens it): the general
' page's CAN ids (the extended id built in frmBits, the multi-device id list), the interface page's colours and the
' memory download's page, each edited as a user edits it, saved, and read back from the device file; and the pages'
' names, read from the lang file.
<CollectionDefinition("IxdeLioEditorPages", DisableParallelization:=True)>
Public Class IxdeLioEditorPagesCollection
End Class

<Collection("IxdeLioEditorPages")>
Public Class IxdeLioEditorPagesTests
    Implements IClassFixture(Of IxdeLioData)

    Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
    Private ReadOnly data As IxdeLioData
    Private ReadOnly editor As IxdeLioEditorSaveTests

    Public Sub New(ByVal data As IxdeLioData)
        Me.data = data
        editor = New IxdeLioEditorSaveTests(data)
    End Sub

    Private Function Member(ByVal target As Object, ByVal name As String) As Object
        Return editor.Member(target, name)
    End Function

    ''' <summary>A private handler of target called as its control's event calls it.</summary>
    Private Shared Sub Raise(ByVal target As Object, ByVal handler As String, ByVal sender As Object)
        target.GetType().GetMethod(handler, AnyMember).Invoke(target, {sender, EventArgs.Empty})
    End Sub

    ''' <summary>Each time a modal window other than the editor's opens, act on it (from the window loop its dialog runs), once each.</summary>
    Private Shared Sub OnDialogs(ByVal window As Form, ParamArray acts() As Action(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        Dim done As New List(Of Form), n As Integer = 0
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f IsNot window AndAlso f.Visible AndAlso f.Modal AndAlso Not done.Contains(f) Then
                                           done.Add(f)
                                           acts(n)(f)
                                           n += 1
                                           If n = acts.Length Then timer.Stop()
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>An input box answered with text.</summary>
    Private Shared Function Answer(ByVal text As String) As Action(Of Form)
        Return Sub(box As Object)
                   box.Testo.Text = text
                   box._comandi_0.PerformClick()
               End Sub
    End Function

    Private Function Save(ByVal window As Form, ByVal name As String) As DataSet
        CType(Member(window, "salvaToolStripMenuItem"), ToolStripItem).PerformClick()
        window.Close()
        Dim saved As New DataSet
        saved.ReadXml(data.DeviceFile(name), XmlReadMode.InferSchema)
        Return saved
    End Function

    <Fact>
    Public Sub AnExtendedApplicationIdIsBuiltInFrmBitsAndSaved()
        Assert.Equal(0, data.Run("/CREATE BITS 5"))
        Dim window As Form = editor.OpenWindow("BITS")
        CType(Member(window, "ExpertMode"), ToolStripItem).PerformClick()
        ' Extended frame format: frmBits opens on the 18 upper bits all set; bit 28 cleared, OK.
        OnDialogs(window, Sub(bits As Form)
                              CType(Member(bits, "X28"), CheckBox).Checked = False
                              CType(Member(bits, "OK_Button"), Button).PerformClick()
                          End Sub)
        CType(Member(window, "CANFRAMEFORMATLIST_APP"), ComboBox).SelectedIndex = 1
        Dim ecu As TextBox = CType(Member(window, "CanIDBaseToEcu_App"), TextBox)
        Dim pc As TextBox = CType(Member(window, "CanIDBaseToPC_App"), TextBox)
        Assert.Equal({"0xFFFF828", "0xFFFF809"}, {ecu.Text, pc.Text})
        ' Both ids share the extended prefix, so both are valid; a PC id of another prefix marks both red.
        Assert.Equal({Color.White, Color.White}, {ecu.BackColor, pc.BackColor})
        pc.Text = "0x7FF809"
        Assert.Equal({Color.Red, Color.Red}, {ecu.BackColor, pc.BackColor})
        pc.Text = "0xFFFF809"
        Assert.Equal(Color.White, ecu.BackColor)
        ' An ECU id past the Integer range (ten characters) is red.
        ecu.Text = "0x80000000"
        Assert.Equal(Color.Red, ecu.BackColor)
        ecu.Text = "0xFFFF828"
        Dim ids As DataRow = Save(window, "BITS").Tables("CAN_Id").Rows(0)
        Assert.Equal({"true", "0xFFFF828", "0xFFFF809"}, {ids("App_Extended_CAN_Id_Flag"), ids("ToEcu_App_CAN_Id"), ids("App_CAN_Id")})
    End Sub

    <Fact>
    Public Sub AMultiDeviceIdAddedInTheGeneralPagesListIsSaved()
        Assert.Equal(0, data.Run("/CREATE MULTI 5"))
        Dim window As Form = editor.OpenWindow("MULTI")
        Dim list As Control = CType(Member(window, "IDListLayout"), Control)
        Assert.False(list.Visible)
        ' Expert mode, special tables: the multi-device switch gives the device its CAN-id list, shown on the general page.
        CType(Member(window, "ExpertMode"), ToolStripItem).PerformClick()
        OnDialogs(window, Sub(functions As Form)
                              Raise(functions, "MultiDevicePictureBox_Click", Nothing)
                              functions.Close()
                          End Sub)
        CType(Member(window, "SpeTabManToolStripMenuItem"), ToolStripItem).PerformClick()
        Assert.True(list.Visible)
        ' + asks the four ids; the device's own application id (0x28) is refused and asked again.
        OnDialogs(window, Answer("0x28"), Answer("0x30"), Answer("0x31"), Answer("0x40"), Answer("0x41"))
        CType(Member(window, "AddID"), Button).PerformClick()
        Assert.Equal("6 (0x6)", CType(Member(window, "IDGrid"), DataGridView).Rows(0).Cells("APP_EFI_ID").Value)
        Dim ids As DataRow = Save(window, "MULTI").Tables("CAN_Id_List").Rows.Cast(Of DataRow).Single()
        Assert.Equal({"0x30", "0x31", "0x40", "0x41"}, {ids("ToEcu_App_CAN_Id"), ids("App_CAN_Id"), ids("ToEcu_Kernel_CAN_Id"), ids("Kernel_CAN_Id")})
    End Sub

    <Fact>
    Public Sub AColourPickedInTheInterfacePageIsSaved()
        Assert.Equal(0, data.Run("/CREATE COLOURS 4"))
        Dim window As Form = editor.OpenWindow("COLOURS")
        Dim tabs As TabControl = CType(Member(window, "MainTabs"), TabControl)
        tabs.SelectedTab = tabs.TabPages.Cast(Of TabPage).Single(Function(p) p.Controls.Count > 0 AndAlso p.Controls(0).GetType().Name = "InterfaceControl")
        Application.DoEvents()
        Dim colours As Control = tabs.SelectedTab.Controls(0)
        Dim value As Label = CType(Member(colours, "valuetxt"), Label)
        ' The sample shows the device's colours; the value's background picked in the colour dialog.
        Assert.Equal(Color.White.ToArgb(), value.BackColor.ToArgb())
        OnDialogs(window, Sub(dialog As Form)
                              CType(Member(colours, "dlgColor"), ColorDialog).Color = Color.Yellow
                              dialog.DialogResult = DialogResult.OK
                          End Sub)
        CType(Member(colours, "ColoreValoreBack"), Button).PerformClick()
        Assert.Equal(Color.Yellow.ToArgb(), value.BackColor.ToArgb())
        Dim device As DataRow = Save(window, "COLOURS").Tables("TabCan").Rows(0)
        Assert.Equal({"0", "16777215", "0", CStr(&HFFFF)}, {device("ColoreTestoMisure"), device("ColoreSfondoMisure"), device("ColoreTestoValori"), device("ColoreSfondoValori")})
    End Sub

    <Fact>
    Public Sub ADownloadAddressAddedInTheMemoryDownloadPageIsSaved()
        Assert.Equal(0, data.Run("/CREATE DUMP 6"))
        Dim window As Form = editor.OpenWindow("DUMP")
        Dim page As TabPage = CType(Member(window, "CustomTabPage2"), TabPage)
        CType(Member(window, "MainTabs"), TabControl).SelectedTab = page
        Application.DoEvents()
        Dim download As Control = page.Controls(0)
        ' The page is edited in expert mode.
        Assert.False(download.Enabled)
        CType(Member(window, "ExpertMode"), ToolStripItem).PerformClick()
        Assert.True(download.Enabled)
        CType(Member(download, "BindingNavigatorAddNewItem"), ToolStripItem).PerformClick()
        Dim size As TextBox = CType(Member(download, "Value_Size"), TextBox)
        ' A size that is no whole number above 0 is marked red.
        size.Text = "0"
        Assert.Equal(Color.Red, size.BackColor)
        For Each field As String() In {({"Value_Description", "Calibration"}), ({"Value_Type", "CAL"}), ({"Value_XA_StartAddress", "0x4000"}), ({"Value_Size", "256"})}
            Dim box As TextBox = CType(Member(download, field(0)), TextBox)
            box.Text = field(1)
            Raise(download, field(0) & "_LostFocus", box)
        Next
        Assert.Equal(Color.White, size.BackColor)
        Dim address As DataRow = Save(window, "DUMP").Tables("TabDownloadAddresses").Rows.Cast(Of DataRow).Single()
        Assert.Equal({"Calibration", "CAL", "0x4000", "256", "8192"}, {address("Description"), address("Type"), address("XA_StartAddress"), address("Size"), address("MaxDownloadBuffer")})
    End Sub

    <Fact>
    Public Sub TheGeneralPagesGroupsAndTheChannelsBarsRowsShowTheirNames()
        Assert.Equal(0, data.Run("/CREATE NAMES 3"))
        Dim window As Form = editor.OpenWindow("NAMES")
        ' The general page's groups take their texts from lang/IxdeLio.SDBX over the designer's placeholders.
        For Each group As String() In {({"GroupDesc", "des"}), ({"ByteOrderGroup", "bog"}), ({"CommunicationGroup", "CP"})}
            Dim text As String = CType(Member(window, group(0)), Control).Text
            Assert.NotEqual(group(1), text)
            Assert.NotEqual("", text)
        Next
        ' Channels: each row of the bar beside the grid has its name (the read button's row has none of its own).
        CType(Member(window, "MainTabs"), TabControl).SelectedTab = CType(Member(window, "TabPageChannels"), TabPage)
        Application.DoEvents()
        Dim channels As Object = window.GetType().Assembly.GetType("IxdeLio.EditorPages").GetMethod("GetChannelsControl", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        Dim rows As List(Of DataGridViewRow) = CType(Member(Member(channels, "ChannelsBar"), "propertyGrid"), DataGridView).Rows.Cast(Of DataGridViewRow).Where(Function(r) r.Visible AndAlso r.Tag.ToString() <> "COMMAND").ToList()
        Assert.True(rows.Count > 20)
        Assert.All(rows, Sub(r) Assert.NotEqual("", CStr(r.Cells(0).Value)))
        Save(window, "NAMES")
    End Sub

    <Fact>
    Public Sub AChannelsDataTypeAndConversionChosenOnItsBarArePackedInItsSavedType()
        Assert.Equal(0, data.Run("/CREATE LISTS 4"))
        Dim window As Form = editor.OpenWindow("LISTS")
        CType(Member(window, "MainTabs"), TabControl).SelectedTab = CType(Member(window, "TabPageChannels"), TabPage)
        Application.DoEvents()
        Dim channels As Object = window.GetType().Assembly.GetType("IxdeLio.EditorPages").GetMethod("GetChannelsControl", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        MainMenuStart.AnswerNextDialog("1")
        CType(Member(channels, "ChannelsNavigator_AddNewItem"), ToolStripItem).PerformClick()
        ' The bar's drop-downs (data type, conversion, correction, logger period) offer their items by name.
        Dim lists As List(Of DataGridViewComboBoxCell) = CType(Member(Member(channels, "ChannelsBar"), "propertyGrid"), DataGridView).Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(1)).OfType(Of DataGridViewComboBoxCell).ToList()
        Assert.Equal(4, lists.Count)
        Assert.All(lists, Sub(list) Assert.True(list.Items.Count > 1 AndAlso list.Items.Cast(Of Object).All(Function(item) CStr(item) <> "")))
        ' The first data type and the third conversion chosen: the new channel's Type 1 becomes 0 + 2 * 256.
        lists(0).Value = lists(0).Items(0)
        lists(1).Value = lists(1).Items(2)
        Assert.Equal("512", Save(window, "LISTS").Tables("Channels").Rows(0)("Type"))
    End Sub

    <Fact>
    Public Sub AFormulaNameAlreadyUsedIsRefusedWithItsMessage()
        Assert.Equal(0, data.Run("/CREATE TWINS 8"))
        Dim window As Form = editor.OpenWindow("TWINS")
        Member("IxdeLio.Generico", "SharedVars").Extern_LinguaSel = "L1"
        CType(Member(window, "MainTabs"), TabControl).SelectedTab = CType(Member(window, "TabPageCalibrations"), TabPage)
        CType(Member(window, "TabCalibrationsObjects"), TabControl).SelectedTab = CType(Member(window, "TabPageCalibrationFormulas"), TabPage)
        Application.DoEvents()
        Dim formulas As Object = window.GetType().Assembly.GetType("IxdeLio.EditorPages").GetMethod("GetFormulasControl", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        ' F1 added, then F1 again: refused with its message (message 11), the name asked again and given up (empty).
        Dim shown As String = Nothing
        OnDialogs(window, Answer("F1"), Answer("F1"), Sub(box As Form)
                                                          shown = CStr(box.GetType().GetField("msgbox_text", AnyMember).GetValue(box))
                                                          box.Close()
                                                      End Sub, Answer(""))
        CType(Member(formulas, "Formulas_Navigator_Aggiungi"), ToolStripItem).PerformClick()
        CType(Member(formulas, "Formulas_Navigator_Aggiungi"), ToolStripItem).PerformClick()
        Assert.Equal("The name is already used.", shown)
        Assert.Equal(1, Save(window, "TWINS").Tables("CalibrationFormulas").Select("ID = 'F1'").Length)
    End Sub
    <Fact>
    Public Sub DeleteUnusedAfterAFormulaDeletedRemovesTheOthersAndLeavesTheWindowEnabled()
        Assert.Equal(0, data.Run("/CREATE UNUSED 8"))
        Dim window As Form = editor.OpenWindow("UNUSED")
        CType(Member(window, "MainTabs"), TabControl).SelectedTab = CType(Member(window, "TabPageCalibrations"), TabPage)
        CType(Member(window, "TabCalibrationsObjects"), TabControl).SelectedTab = CType(Member(window, "TabPageCalibrationFormulas"), TabPage)
        Application.DoEvents()
        Dim formulas As Object = window.GetType().Assembly.GetType("IxdeLio.EditorPages").GetMethod("GetFormulasControl", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        For Each name As String In {"F1", "F2"}
            MainMenuStart.AnswerNextDialog(name)
            CType(Member(formulas, "Formulas_Navigator_Aggiungi"), ToolStripItem).PerformClick()
        Next
        ' Saved (the changes accepted), the first formula deleted (only marked Deleted), then Delete unused.
        CType(Member(window, "salvaToolStripMenuItem"), ToolStripItem).PerformClick()
        CType(Member(formulas, "Formulas_Navigator"), BindingNavigator).BindingSource.Position = 0
        CType(Member(formulas, "Formulas_Navigator_Elimina"), ToolStripItem).PerformClick()
        CType(Member(formulas, "Formulas_Navigator_EliminaInutilizzati"), ToolStripItem).PerformClick()
        Assert.True(window.Enabled)
        ' No formula left: the saved file holds no CalibrationFormulas row.
        Assert.Null(Save(window, "UNUSED").Tables("CalibrationFormulas"))
    End Sub

    <Fact>
    Public Sub RescaleFindsAnAnalogChannelWhoseTypesLowByteIsHigh()
        Assert.Equal(0, data.Run("/CREATE RESCALE 4"))
        Dim window As Form = editor.OpenWindow("RESCALE")
        Member("IxdeLio.Generico", "SharedVars").Extern_LinguaSel = "L1"
        CType(Member(window, "MainTabs"), TabControl).SelectedTab = CType(Member(window, "TabPageChannels"), TabPage)
        Application.DoEvents()
        Dim channels As Object = window.GetType().Assembly.GetType("IxdeLio.EditorPages").GetMethod("GetChannelsControl", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        MainMenuStart.AnswerNextDialog("1")
        CType(Member(channels, "ChannelsNavigator_AddNewItem"), ToolStripItem).PerformClick()
        ' Type 384: conversion 1 (high byte), data type 128; its graph limits inside its limits.
        Dim channel As DataRow = CType(Member("IxdeLio.DeviceModule", "DeviceDataSet"), DataSet).Tables("Channels").Rows(0)
        For Each field As Object() In {({"Type", 384}), ({"ELFVarType", 0}), ({"Min", 0}), ({"Max", 100}), ({"MinGraph", 10}), ({"MaxGraph", 50})}
            channel(CStr(field(0))) = field(1)
        Next
        Dim grid As DataGridView = CType(Member(channels, "CHANNELS_ALL"), DataGridView)
        grid.CurrentCell = grid.Rows(0).Cells("FactoryName")
        Dim shown As String = Nothing
        OnDialogs(window, Sub(box As Form)
                              shown = CStr(box.GetType().GetField("msgbox_text", AnyMember).GetValue(box))
                              box.Close()
                          End Sub)
        channels.RiscalaAlMassimoCanali_Click(Nothing, EventArgs.Empty)
        Assert.StartsWith("Set the limits of 1 ", shown)
        Save(window, "RESCALE")
    End Sub

    <Fact>
    Public Sub AVirtualChannelMovedToAnotherScalingMovesAlone()
        Assert.Equal(0, data.Run("/CREATE VIRTUAL 3"))
        Dim window As Form = editor.OpenWindow("VIRTUAL")
        ' Two virtual channels on the template's scaling IDENTITY, and a second scaling S2.
        Dim device As DataSet = CType(Member("IxdeLio.DeviceModule", "DeviceDataSet"), DataSet)
        Dim virtuals As DataTable = device.Tables.Add("VirtualChannels")
        virtuals.Columns.Add("ID")
        virtuals.Columns.Add("VirtualChannel_ScalingID")
        virtuals.Rows.Add("V1", "IDENTITY")
        virtuals.Rows.Add("V2", "IDENTITY")
        Dim s2 As DataRow = device.Tables("CalibrationScalings").NewRow()
        s2.ItemArray = device.Tables("CalibrationScalings").Rows(0).ItemArray
        s2("ID") = "S2"
        device.Tables("CalibrationScalings").Rows.Add(s2)
        CType(Member(window, "MainTabs"), TabControl).SelectedTab = CType(Member(window, "TabPageScalings"), TabPage)
        Application.DoEvents()
        Dim scalings As Object = window.GetType().Assembly.GetType("IxdeLio.EditorPages").GetMethod("GetScalingsControl", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        scalings.AggiornaListaScalingCollegati()
        ' V1 chosen in the list of the objects that use IDENTITY, moved to S2 (its context menu's item).
        Dim list As DataGridView = CType(Member(scalings, "ScalingRelatedObjectsList"), DataGridView)
        Dim v1 As DataGridViewRow = list.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells("FactoryName").Value) = "V1")
        list.ClearSelection()
        v1.Cells("FactoryName").Selected = True
        scalings.spostainscalatura_Click(New ToolStripMenuItem("S2"), EventArgs.Empty)
        Assert.Equal({"S2", "IDENTITY"}, virtuals.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("VirtualChannel_ScalingID"))).ToArray())
        Save(window, "VIRTUAL")
    End Sub


    <Fact>
    Public Sub AFreeObjectRightClickedWhileNoGroupExistsOpensNoMenu()
        Assert.Equal(0, data.Run("/CREATE FREE 5"))
        Dim device As New DataSet
        device.ReadXml(data.DeviceFile("FREE"), XmlReadMode.ReadSchema)
        Dim channel As DataRow = device.Tables("Channels").NewRow()
        channel("FactoryName") = "RPM"
        channel("Address") = "0x1000"
        device.Tables("Channels").Rows.Add(channel)
        device.WriteXml(data.DeviceFile("FREE"), XmlWriteMode.WriteSchema)
        Dim window As Form = editor.OpenWindow("FREE")
        CType(Member(window, "MainTabs"), TabControl).SelectedTab = CType(Member(window, "TabPageGroups"), TabPage)
        Application.DoEvents()
        Dim groups As Object = window.GetType().Assembly.GetType("IxdeLio.EditorPages").GetMethod("GetGroupsControl", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        groups.Aggiorna_ListaOggettiCollegatiANessunGruppo()
        ' The template's device has no group: its channel is in the free list, chosen and right-clicked.
        Dim free As DataGridView = CType(Member(groups, "GroupFreeObjectsList"), DataGridView)
        free.Rows(0).Cells("FactoryName").Selected = True
        groups.GetType().GetMethod("GroupFreeObjectsList_MouseDown", AnyMember).Invoke(groups, {free, New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
        Assert.Equal(0, CType(Member(groups, "ContextMenuStrip1"), ContextMenuStrip).Items.Count)
        Save(window, "FREE")
    End Sub

    ''' <summary>
    ''' The interface key's programming right (byte 15, bit 1) in every key read of this process while a test holds the
    ''' patch (Harmony): the stand-in's key grants nothing, and the page reads the key anew each time.
    ''' </summary>
    Public Shared Sub GrantProgramming(ByRef arrayAutorizzazioni As Byte())
        arrayAutorizzazioni(15) = arrayAutorizzazioni(15) Or CByte(2)
    End Sub

    <Fact>
    Public Sub TheMemoryMapPagesAreasKeepTheirOwnValuesBehindTheKey()
        Assert.Equal(0, data.Run("/CREATE MMAP 5"))
        Dim harmony As New HarmonyLib.Harmony(NameOf(IxdeLioEditorPagesTests))
        harmony.Patch(GetType(TalvaLor.SyneBex).GetMethod("SCO_LeggiAutorizzazioni"), postfix:=New HarmonyLib.HarmonyMethod(GetType(IxdeLioEditorPagesTests).GetMethod(NameOf(GrantProgramming))))
        Try
            Dim window As Form = editor.OpenWindow("MMAP")
            CType(Member(window, "ExpertMode"), ToolStripItem).PerformClick()
            Dim page As TabPage = CType(Member(window, "TabPageMemoryMap"), TabPage)
            CType(Member(window, "MainTabs"), TabControl).SelectedTab = page
            Application.DoEvents()
            Dim map As Control = page.Controls(0)
            Dim box = Function(name As String) CType(Member(map, name), TextBox)
            Dim mode As ComboBox = CType(Member(map, "ModeComboBox"), ComboBox)
            ' The template's area: its ID, mode (main calibration), start, size and groups.
            Assert.Equal({"TAB", "0x1000", "e(256)"}, {box("IDBox").Text, box("XA_AMMStartAddress").Text, box("XAV_SizeBox").Text})
            Assert.Equal({4, 1}, {mode.Items.Count, mode.SelectedIndex})
            Dim tabs As Object = Member(map, "MM_tabControl")
            For Each group As String() In {({"CalibrationEditingTab", "MMAddressGB"}), ({"MMainCalibrationParametersTab", "MainCalibrationParametersGroup"})}
                tabs.SelectedTab = Member(map, group(0))
                Application.DoEvents()
                Assert.True(CType(Member(map, group(1)), Control).Visible, group(1))
            Next
            Dim type = Sub(name As String, text As String)
                           box(name).Text = text
                           Raise(map, If(name = "IDBox", "IDBox_LostFocus", "XA_FlashStartAddress_EvidenziaNome_LostFocus"), box(name))
                       End Sub
            type("XA_AMMStartAddress", "0x1100")
            ' An area added and filled, then the first chosen again (the navigator's position box) and its boxes left untyped.
            Dim add As ToolStripItem = CType(Member(map, "BindingNavigatorAddNewItem"), ToolStripItem)
            add.PerformClick()
            type("IDBox", "LRN")
            type("XA_AMMStartAddress", "0x4000")
            CType(Member(map, "MemoryMapNavigatorPositionItem"), ToolStripItem).Text = "1"
            Assert.Equal({"TAB", "0x1100"}, {box("IDBox").Text, box("XA_AMMStartAddress").Text})
            type("IDBox", box("IDBox").Text)
            type("XA_AMMStartAddress", box("XA_AMMStartAddress").Text)
            ' A second Add works: the first one's lock has ended.
            add.PerformClick()
            Assert.Equal(3, CType(Member(map, "MemoryMapNavigator"), BindingNavigator).BindingSource.Count)
            ' A fourth added, the third deleted, then one more added: it takes a counter no area holds.
            add.PerformClick()
            CType(Member(map, "MemoryMapNavigatorPositionItem"), ToolStripItem).Text = "3"
            CType(Member(map, "BindingNavigatorDeleteItem"), ToolStripItem).PerformClick()
            add.PerformClick()
            Dim areas As DataRow() = Save(window, "MMAP").Tables("MemoryMap").Rows.Cast(Of DataRow).ToArray()
            Assert.Equal({"TAB", "0x1100", "LRN", "0x4000"}, areas.Take(2).SelectMany(Function(r) {CStr(r("ID")), CStr(r("XA_AMMStartAddress"))}).ToArray())
            Assert.Equal({"1", "2", "4", "5"}, areas.Select(Function(r) CStr(r("Counter"))).ToArray())
        Finally
            harmony.UnpatchAll(NameOf(IxdeLioEditorPagesTests))
        End Try
    End Sub
End Class
