Imports System.IO
Imports CalneZa
Imports GallaNor
Imports Xunit

''' <summary>
''' The comm agent (019) as a tool reaches it: GallaNor.ECT32AgentLibrary starts Bin/ECTCommAgent.exe
''' (registry Path = the repository) and every call runs in the agent against the ECU stand-in.
''' </summary>
Public Class CommAgentTests

    <Fact>
    Public Sub ToolStartsTheAgentReadsAChannelThroughItAndTheAgentEndsWithoutToolWindows()
        ' The old Path value is restored in the Finally block below once the start has been tried.
        ' The new value is the directory three levels above the test output directory.
        Dim oldPath As Object = RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path", Nothing)
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", Path.GetFullPath(Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..")))
        ' The ECU: static table at 0x3000 (word at 0), entry 0 = a 2-byte channel at 0x3100 holding 0x1234.
        Dim ecu As New TalvaLor.SyneBex("127.0.0.1", False)
        Assert.True(ecu.SCO_InitComunicazione("tests"))
        Dim device As String = TalvaLor.SyneBex.VirtualDeviceName_InterfacciaParallela
        ' The word at 0 is read most significant byte first: {0, 0, &H30, 0} gives the table
        ' address 0x3000, which the agent reports back later.
        ecu.SCO_WriteCAN_ArrayBytes_Versioni(device, 0UL, New Byte() {0, 0, &H30, 0}, 0, 4)
        ' This is entry 0 of the table. Bytes {0, 0, &H31, 0} give the channel address 0x3100, and
        ' the following 2 is the size the agent's read reports as overall.
        ecu.SCO_WriteCAN_ArrayBytes_Versioni(device, &H3000UL, New Byte() {0, 0, &H31, 0, 2, 0}, 0, 6)
        ' The bytes come back in stored order, so the read value is "0x1234".
        ecu.SCO_WriteCAN_ArrayBytes_Versioni(device, &H3100UL, New Byte() {&H12, &H34}, 0, 2)
        ecu.SCO_ChiudiServerComunicazione()

        ' Both are filled by the agent library's initialisation call.
        Dim startStop As RemotableCOMMStartStopClass = Nothing
        Dim agent As RemotableCOMMInterface = Nothing
        ' An agent that another test's program started ends at its own watchdog's check: wait for it, so the tool starts its own.
        Dim leftOver As RemotableCOMMInterface = Nothing
        ' If InitRemoting succeeds, an agent already answers. The loop polls it every 500 ms until
        ' a call throws or 45 s pass.
        If New RemotableCOMMStartStopClass().InitRemoting(leftOver) Then
            Dim waitStart As Integer = Environment.TickCount
            Do While Environment.TickCount - waitStart < 45000
                Try
                    leftOver.GetCANBitRateList()
                Catch ex As Exception
                    Exit Do
                End Try
                Threading.Thread.Sleep(500)
            Loop
        End If
        Try
            ' The Try block restores Path whether or not the start succeeds. The new value only
            ' has to hold while the agent is being started.
            Assert.True(ECT32AgentLibrary.Inizializzazione32AgentRemoting(startStop, agent))
        Finally
            RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", oldPath)
        End Try
        ' The agent must connect to the communication server before any device is initialised on
        ' it.
        Assert.True(agent.ConnectToCommunicationServer(False))
        Assert.True(agent.InitializeDevice("/ECT/DEVICE/TESTECU.XML", 500, 500, "CAN", 500, 500, "CAN", 0, 0, 0, "", False, False, False, &H600, &H600, &H601, &H601, 244, 244, False, False, False, 0, "", "", 0, "", 0UL))
        Dim isok As Boolean, address As Long
        ' The agent finds the table address through the word at address 0 that was seeded above.
        Assert.True(agent.GetStaticTableStartAddress("TESTECU", isok, address))
        Assert.True(isok)
        Assert.Equal(&H3000L, address)
        Dim hexaddress As String = "", value As String = "", overall As Integer, singleSize As Integer, rx() As Byte = Nothing
        ' The call reads entry 0 of the static table. The address comes back as eight hex digits
        ' and the value as hex text.
        Assert.True(agent.ReadChannelData("TESTECU", False, 0, False, False, 512, "", 1, 0, 1, 0, hexaddress, singleSize, overall, value, rx))
        Assert.Equal("0x00003100", hexaddress)
        Assert.Equal(2, overall)
        Assert.Equal("0x1234", value)
        ' A device that was never initialised: the error comes back to the tool.
        Assert.ThrowsAny(Of Exception)(Function() agent.ReadChannelData("NODEVICE", False, 0, False, False, 512, "", 1, 0, 1, 0, hexaddress, singleSize, overall, value, rx))
        Assert.Equal({"125", "250", "500", "1000"}, agent.GetCANBitRateList())
        ' After the disconnect the agent process stays alive until its watchdog ends it.
        Assert.True(agent.DisconnectFromCommunicationServer())

        ' No tool window is open: the watchdog's first check (after 30 s) ends the agent.
        Dim stopwatch As Stopwatch = Stopwatch.StartNew()
        ' A call that throws means the agent has gone. The loop gives up after 45 s.
        Do While stopwatch.ElapsedMilliseconds < 45000
            Try
                agent.GetCANBitRateList()
            Catch ex As Exception
                Exit Do
            End Try
            Threading.Thread.Sleep(500)
        Loop
        ' If the agent never ended, the loop runs out at 45000 ms or more. That fails this range,
        ' so the check proves the agent ended within 44 s.
        Assert.InRange(stopwatch.ElapsedMilliseconds, 0, 44000)
    End Sub

End Class

''' <summary>
''' The device-database pane (015) on the example host (005_BelnoNor/example): two panes made by
''' GallaDorArray, each job through the pane's own menus, its dialogs answered from the window loop.
''' </summary>
Public Class GallaDorTests
    Implements IDisposable

    ''' <summary>
    ''' The Guid makes the directory unique for each test instance, so MakeDevice files never clash
    ''' between tests.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "ect-gallador-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly host As New GallaDorExampleForm

    Public Sub New()
        Directory.CreateDirectory(dir)
        ' The host is shown so that its panes and their menus exist before any test clicks them.
        host.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        host.Dispose()
        ' The directory is deleted recursively, together with every database and export written
        ' into it.
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>A 4.12 device database: channels with their scalings (S1 gain g1), no shared axes.</summary>
    Private Function MakeDevice(ByVal name As String, ByVal g1 As Double) As String
        ' The DataSet name becomes the root element of the written XML.
        Dim ds As New DataSet("DEVICE")
        Dim version As DataTable = ds.Tables.Add("Version")
        For Each c As String In {"Major", "Minor", "Build", "Revision"}
            version.Columns.Add(c, GetType(Integer))
        Next
        version.Rows.Add(4, 12, 0, 0)
        ds.Tables.Add("TabCan").Columns.Add("Name")
        ds.Tables("TabCan").Rows.Add("ECU")
        Dim channels As DataTable = ds.Tables.Add("Channels")
        channels.Columns.Add("Name")
        channels.Columns.Add("Channel_ScalingID")
        channels.Rows.Add("RPM", "S1")
        channels.Rows.Add("TEMP", "S2")
        Dim scalings As DataTable = ds.Tables.Add("CalibrationScalings")
        scalings.Columns.Add("ID")
        For Each c As String In {"G1", "O1", "G2", "O2"}
            scalings.Columns.Add(c, GetType(Double))
        Next
        ' Only the S1 gain depends on the caller. With gains 1 and 2, two panes differ in G1 of
        ' row 0 alone.
        scalings.Rows.Add("S1", g1, 0, 1, 0)
        scalings.Rows.Add("S2", 0.5, -40, 1, 0)
        ds.Tables.Add("CalibrationSharedAxes").Columns.Add("ID")
        Dim validation As DataTable = ds.Tables.Add("ValidationResult")
        validation.Columns.Add("ChannelsValidationResult")
        validation.Columns.Add("CalibrationSharedAxesValidationResult")
        validation.Rows.Add("OK", "OK")
        Dim file As String = Path.Combine(dir, name & ".XML")
        ' WriteSchema keeps the column types, so reading the file back with ReadSchema returns G1
        ' as a Double.
        ds.WriteXml(file, XmlWriteMode.WriteSchema)
        Return file
    End Function

    ''' <summary>
    ''' Answers the next modal window: a file dialog with the file name, an input box with the
    ''' text, a message box with its default button.
    ''' </summary>
    Private Shared Sub AnswerNext(ByVal text As String)
        ' A Windows Forms timer ticks on the UI thread. It can therefore act inside the modal
        ' dialog's message loop while PerformClick is still blocked.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim f As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Modal)
                                   ' Until a modal form is open, the timer keeps ticking every 100
                                   ' ms.
                                   If f Is Nothing Then Return
                                   ' The timer stops before it acts, so one call answers exactly
                                   ' one window.
                                   timer.Stop()
                                   ' It takes the first text box or editable combo box found in
                                   ' depth-first order.
                                   Dim box As Control = AllControls(f).FirstOrDefault(Function(c) TypeOf c Is TextBox OrElse (TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown))
                                   If box IsNot Nothing Then box.Text = text
                                   ' Clicking AcceptButton runs the form's own OK handling.
                                   ' Without one, setting DialogResult closes the modal form.
                                   If f.AcceptButton IsNot Nothing Then f.AcceptButton.PerformClick() Else f.DialogResult = DialogResult.OK
                               End Sub
        timer.Start()
    End Sub

    Private Shared Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        ' The search is depth first: each control comes before its own descendants.
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>A menu item or tool of the pane that it keeps to itself.</summary>
    Private Shared Function PaneItem(ByVal pane As GallaDor.GallaDorForm, ByVal name As String) As ToolStripItem
        ' Reflection reads the named instance property, public or not, and casts it to
        ' ToolStripItem.
        Return CType(GetType(GallaDor.GallaDorForm).GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(pane), ToolStripItem)
    End Function

    Private Shared Sub Raise(ByVal target As Object, ByVal method As String, ByVal e As EventArgs)
        ' It finds the instance method that takes exactly e's type and calls it, so the control
        ' raises its event as user input would.
        target.GetType().GetMethod(method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, {e.GetType()}, Nothing).Invoke(target, {e})
    End Sub

    Private Shared Sub OpenThroughMenu(ByVal pane As GallaDor.GallaDorForm, ByVal file As String)
        ' The answer is armed before the click, because the click does not return until the dialog
        ' closes.
        AnswerNext(file)
        pane.OpenDatabase.PerformClick()
    End Sub

    <Fact>
    Public Sub PaneEditsARecordAndRenamesAFieldThenSavesTheDatabase()
        Dim file As String = MakeDevice("ENGINE", 1)
        Dim pane As GallaDor.GallaDorForm = host.Panes(0)
        OpenThroughMenu(pane, file)
        Assert.True(pane.Attivo)
        Assert.Equal("CalibrationScalings", pane.NomeTabellaSelezionata)
        ' Row 1 is S2, whose G1 changes from 0.5 to 0.7.
        pane.Tabella.CurrentCell = pane.Tabella.Rows(1).Cells("G1")
        pane.Tabella.BeginEdit(True)
        pane.Tabella.EditingControl.Text = "0.7"
        pane.Tabella.EndEdit()
        Dim o1 As Integer = pane.Tabella.Columns("O1").Index
        ' A right click on cell (O1, row 0) sets the column that the rename menu item then works
        ' on.
        Raise(pane.Tabella, "OnCellMouseClick", New DataGridViewCellMouseEventArgs(o1, 0, 0, 0, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)))
        AnswerNext("OFFSET1")
        pane.ELVENOXdbPOPRenameField.PerformClick()
        ' Reading the file back after the save shows whether the edit and the rename reached the
        ' disk.
        pane.SaveMenu.PerformClick()
        Dim saved As New DataSet
        saved.ReadXml(file, XmlReadMode.ReadSchema)
        Assert.Equal(0.7, CDbl(saved.Tables("CalibrationScalings").Rows(1)("G1")))
        Assert.True(saved.Tables("CalibrationScalings").Columns.Contains("OFFSET1"))
        Assert.False(saved.Tables("CalibrationScalings").Columns.Contains("O1"))
        Assert.False(saved.Tables("CalibrationScalings").Columns.Contains("_ELVENO_SF_FILLER_"))
        ' A row header click tells the host of the row, a column header click of the column alone.
        Dim rowClicks As Integer
        AddHandler pane.TableRowHeaderMouseClick, Sub(e As DataGridViewCellMouseEventArgs) rowClicks += 1
        ' Row index -1 is the column header, which must not count as a row click.
        Raise(pane.Tabella, "OnColumnHeaderMouseClick", New DataGridViewCellMouseEventArgs(o1, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
        Assert.Equal(0, rowClicks)
        ' Column index -1 is the row header of row 1.
        Raise(pane.Tabella, "OnRowHeaderMouseClick", New DataGridViewCellMouseEventArgs(-1, 1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
        Assert.Equal(1, rowClicks)
    End Sub

    <Fact>
    Public Sub TwoPanesColourTheCellsThatDiffer()
        OpenThroughMenu(host.Panes(0), MakeDevice("ENGINE", 1))
        ' G1 of row 0 holds 1 in one pane and 2 in the other, so only that cell is gold. O1 is 0
        ' and row 1's G1 is 0.5 in both panes.
        OpenThroughMenu(host.Panes(1), MakeDevice("ENGINE2", 2))
        For Each pane As GallaDor.GallaDorForm In host.Panes
            Assert.Equal(Color.Gold, pane.Tabella.Rows(0).Cells("G1").Style.BackColor)
            Assert.NotEqual(Color.Gold, pane.Tabella.Rows(0).Cells("O1").Style.BackColor)
            Assert.NotEqual(Color.Gold, pane.Tabella.Rows(1).Cells("G1").Style.BackColor)
        Next
    End Sub

    <Fact>
    Public Sub SearchMovesToTheNextMatchingCell()
        Dim pane As GallaDor.GallaDorForm = host.Panes(0)
        OpenThroughMenu(pane, MakeDevice("ENGINE", 1))
        ' An empty cell on the way is passed over.
        pane.MyDataSet.Tables("CalibrationScalings").Rows(1)("G1") = DBNull.Value
        Dim search As ToolStripTextBox = CType(PaneItem(pane, "RICERCATO_Testo"), ToolStripTextBox)
        ' The text is expected to end the search on row 1's O1 cell, which holds -40.
        search.Text = "-4#"
        Raise(search.TextBox, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.Equal(1, pane.Tabella.CurrentCell.RowIndex)
        Assert.Equal("O1", pane.Tabella.Columns(pane.Tabella.CurrentCell.ColumnIndex).DataPropertyName)
    End Sub

    ''' <summary>
    ''' 4.12 to 4.11 writes the version alone; to 4.10 it drops the shared axes and their validation
    ''' and writes each channel's scaling into the channel.
    ''' </summary>
    <Fact>
    Public Sub ExportBetweenVersionsWritesWhatTheOlderVersionHolds()
        Dim pane As GallaDor.GallaDorForm = host.Panes(0)
        ' The gain is 3. Row 0 of Channels is RPM with scaling S1, so the 4.10 export should put
        ' G1 = 3.0 there, and row 1, TEMP with S2, should get O1 = -40.
        OpenThroughMenu(pane, MakeDevice("ENGINE", 3))
        Dim to411 As String = Path.Combine(dir, "ENGINE411.XML"), to410 As String = Path.Combine(dir, "ENGINE410.XML")
        ' Each export asks for its own target file, so an answer is armed before each click.
        AnswerNext(to411)
        PaneItem(pane, "ExportDevice4_12ToDevice4_11").PerformClick()
        AnswerNext(to410)
        PaneItem(pane, "ExportDevice4_12ToDevice4_10").PerformClick()
        Dim v411 As New DataSet, v410 As New DataSet
        v411.ReadXml(to411, XmlReadMode.ReadSchema)
        v410.ReadXml(to410, XmlReadMode.ReadSchema)
        Assert.Equal(11, CInt(v411.Tables("Version").Rows(0)("Minor")))
        Assert.True(v411.Tables.Contains("CalibrationSharedAxes"))
        Assert.Equal(10, CInt(v410.Tables("Version").Rows(0)("Minor")))
        Assert.False(v410.Tables.Contains("CalibrationSharedAxes"))
        Assert.False(v410.Tables("ValidationResult").Columns.Contains("CalibrationSharedAxesValidationResult"))
        Assert.Equal(3.0, CDbl(v410.Tables("Channels").Rows(0)("G1")))
        Assert.Equal(-40.0, CDbl(v410.Tables("Channels").Rows(1)("O1")))
    End Sub

    <Fact>
    Public Sub RecentDatabaseThatNoLongerExistsIsRefusedAndLeavesTheList()
        Dim pane As GallaDor.GallaDorForm = host.Panes(0)
        Dim device As String = MakeDevice("GONE", 1)
        ' Opening the file adds it to the recent items of databasemenu, and the file is deleted
        ' after that.
        OpenThroughMenu(pane, device)
        File.Delete(device)
        ' First throws if no recent item ends with the deleted path.
        Dim recent As ToolStripItem = pane.databasemenu.DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text.EndsWith(device))
        ' An empty answer only presses the default button of the refusal message.
        AnswerNext("")
        recent.PerformClick()
        Assert.False(pane.Attivo)
        Assert.Equal("", pane.DatabaseFileName)
        Assert.DoesNotContain(pane.databasemenu.DropDownItems.Cast(Of ToolStripItem)(), Function(i) i.Text.EndsWith(device))
    End Sub

    <Fact>
    Public Sub ImportedDatabaseThatLoadsEndsTheOpeningState()
        Dim pane As GallaDor.GallaDorForm = host.Panes(0)
        AnswerNext(MakeDevice("IMPORTED", 1))
        PaneItem(pane, "ImportFromDDB").PerformClick()
        Assert.True(pane.Attivo)
        ' Once the imported database has loaded, the opening-in-progress flag must be back to
        ' False.
        Assert.False(pane.AperturaDatabase_in_corso)
    End Sub

End Class
