' Shows and edits the channel settings of the active window's strip chart. Each channel appears in
' two grids, a standard DataGridView and a SuperGrid, with its title, description, device, limits,
' axis flags and colour. Edits go straight back to the channel's CtrlWinClass, and the item
' controller's Modified flag is set only when a stored value actually changes. LoadRows rebuilds
' both grids from ChartPane._channelIds, and every row carries its 1-based position in that array
' so handlers can find the control again. Add and Delete disable the form and hand the work to the
' item controller; the timer re-enables it and reloads the rows later.
Imports DevComponents.DotNetBar.SuperGrid
Imports CalneZa.EvneZa
Imports CalneZa.StringModule
Imports CalneZa.FormAndControlModule
Imports CalneZa.CommonModuleAC
Imports TalvaLor
Imports CalneZa
Imports App.DeviceStatus
Imports MelriZaCommon
Imports StripChartRefresh
Imports PropertiesPanel

Namespace MelriZa
Public Class FrmStripChartProp2

    ''' <summary>
    ''' False while LoadRows rebuilds the grids. The cell-edit handlers of both grids exit at once
    ''' while it is false, so filling cells in code is not treated as a user edit that writes back
    ''' or sets Modified.
    ''' </summary>
    Private CanLoad As Boolean

    ''' <summary>
    ''' Escape closes the form without touching StripChartTimer.RefreshEnabled. OK sets that flag to
    ''' True and Cancel sets it to False.
    ''' </summary>
    Private Sub FrmStripChartProp2_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub

    Private Sub FrmStripChartProp2_Load(sender As Object, e As EventArgs) Handles Me.Load
        LoadRows()
    End Sub
    ''' <summary>
    ''' Rebuilds both grids from the current channel list. It runs on Load, at the end of
    ''' Delete_Click, and from the timer once an add or delete has finished. CanLoad stays False for
    ''' the whole fill and becomes True only after both grids are complete.
    ''' </summary>
    Sub LoadRows()
        Dim NumTask As Integer = CalibrationTools.GetActiveWindowIndex()
        CanLoad = False

        ' Carica le lingue
        Call CalneZa.EvneZa.Carico_lingua_form(AppContext.LanguageData, MelriZaCommonModule.OperatorName, Me, Me.Name, False)

        ' The menu captions come from the window editor's phrase group, not from this form's own
        ' group.
        AddMeasure.Text = AppContext.LoadPhrase("frmWinEditor", "WINEDITOR_POPUP_MEASURE", Nothing)
        AddMemoryAddress.Text = AppContext.LoadPhrase("frmWinEditor", "WINEDITOR_POPUP_MEMORYADDRESS", Nothing)
        Delete.Text = AppContext.LoadPhrase("frmWinEditor", "WINEDITOR_POPUP_DELETE", Nothing)

        CreateDgv1DataGrid()
        CreateDgv2DataGrid()
        CanLoad = True
        ' Adding is capped at 12 channels from this form. With 11 rows both add items stay
        ' enabled; with 12 or more they are disabled.
        AddMeasure.Enabled = ElementiGrid.Rows.Count < 12
        AddMemoryAddress.Enabled = ElementiGrid.Rows.Count < 12
    End Sub

    ''' <summary>
    ''' Fills the DataGridView. Header texts come from the phrase table with every colon removed, so
    ''' a label such as "Minimum:" becomes the header "Minimum". The rows are then rebuilt with one
    ''' row per chart channel.
    ''' </summary>
    Private Sub CreateDgv1DataGrid()
        Dim NumTask As Integer = CalibrationTools.GetActiveWindowIndex()

        ' Colonne trend1
        ElementiGrid.Columns.Item("NameC").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT4", Nothing).Replace(":", "")
        ElementiGrid.Columns.Item("DescC").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT1", Nothing).Replace(":", "")
        ElementiGrid.Columns.Item("DeviceC").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT0", Nothing).Replace(":", "")
        ElementiGrid.Columns.Item("AlignC").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT7", Nothing).Replace(":", "")
        ElementiGrid.Columns.Item("MinimumC").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT2", Nothing).Replace(":", "")
        ElementiGrid.Columns.Item("MaximumC").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT3", Nothing).Replace(":", "")
        ElementiGrid.Columns.Item("LeftaxisC").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT5", Nothing).Replace(":", "")
        ElementiGrid.Columns.Item("RightaxisC").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT6", Nothing).Replace(":", "")


        ElementiGrid.Columns.Item("ColourC").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "CMD0", Nothing).Replace(":", "")
        ElementiGrid.Columns.Item("PropertiesC").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "CMD10", Nothing).Replace(":", "")
        ElementiGrid.Columns.Item("AutomaticAxisMinimumValue").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT8", Nothing).Replace(":", "")
        ElementiGrid.Columns.Item("AutomaticAxisMaximumValue").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT9", Nothing).Replace(":", "")

        ' The rows are cleared while CanLoad is still False, so any change events this raises are
        ' ignored by the handlers.
        ElementiGrid.Rows.Clear()

        Dim n As Integer
        Dim k As Integer
        Dim NotUsed As Boolean
        Dim CW As CtrlWinClass

        ' Colonne variabili
        For n = 1 To UBound(MelriZaCommonModule.ItemControllers(NumTask).ChartPane._channelIds)
            ' _channelIds is read as 1-based: the loop runs from 1 to UBound, so element 0 is
            ' never listed, and an array with UBound 0 leaves the grid empty. k is a control id,
            ' resolved through FindControlById; its Boolean output is not used here.
            k = MelriZaCommonModule.ItemControllers(NumTask).ChartPane._channelIds(n)
            CW = CalibrationTools.FindControlById(NumTask, k, NotUsed)

            ' The values are positional and must follow the grid's column order. The first value,
            ' n as text, is what the handlers later read back with CInt from the
            ' IndiceBase1ChartList cell to index _channelIds. Limits are formatted with the
            ' channel's CustomFormat.
            Dim a As Integer = ElementiGrid.Rows.Add( _
                                    Trim(Str(n)), _
                                    MelriZaCommonModule.ItemControllers(NumTask).ChartPane.GetChannelTitle(CW), _
                                    CW.CustomDescription, _
                                    System.IO.Path.GetFileNameWithoutExtension(CW.DbMisCompleto_get), _
                                    CW.AlignToDB, _
                                    NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled, CW.CustomFormat), _
                                    CW.GraphAutomaticMinimum, _
                                    NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled, CW.CustomFormat), _
                                    CW.GraphAutomaticMaximum, _
                                    CW.LeftAxisIsVisible, _
                                    CW.RightAxisIsVisible _
                                )

            ' Colore
            DirectCast(ElementiGrid.Rows(a).Cells("ColourC"), DataGridViewButtonCell).FlatStyle = FlatStyle.Flat
            ' The button cell uses flat style so that its back colour is painted. That back colour
            ' shows the channel's colour converted from its integer form.
            DirectCast(ElementiGrid.Rows(a).Cells("ColourC"), DataGridViewButtonCell).Style.BackColor = GetNETColorFromInt(CW.GraphColor)

            ' When a channel is aligned to the database, its custom limits are overwritten on the
            ' control itself with the database limits. The cells are then locked and greyed;
            ' Modified is not set by this copy. Unaligned rows get editable white limit cells.
            If CW.AlignToDB Then
                CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled = CW.DtbLimMinimum_ING_scaled
                CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled = CW.DtbLimMaximum_ING_scaled

                ElementiGrid.Rows(a).Cells("MinimumC").Value = NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled, CW.CustomFormat)
                ElementiGrid.Rows(a).Cells("MaximumC").Value = NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled, CW.CustomFormat)
                ElementiGrid.Rows(a).Cells("MinimumC").ReadOnly = True
                ElementiGrid.Rows(a).Cells("MinimumC").Style.BackColor = System.Drawing.Color.Gray
                ElementiGrid.Rows(a).Cells("MaximumC").ReadOnly = True
                ElementiGrid.Rows(a).Cells("MaximumC").Style.BackColor = System.Drawing.Color.Gray
            Else
                ElementiGrid.Rows(a).Cells("MinimumC").ReadOnly = False
                ElementiGrid.Rows(a).Cells("MinimumC").Style.BackColor = System.Drawing.Color.White
                ElementiGrid.Rows(a).Cells("MaximumC").ReadOnly = False
                ElementiGrid.Rows(a).Cells("MaximumC").Style.BackColor = System.Drawing.Color.White
            End If
        Next n

        ' In the frozen state the device column is hidden.
        If MelriZaCommonModule.FormStates(NumTask).Frozen Then
            ElementiGrid.Columns("DeviceC").Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Fills the SuperGrid with the same data. The headers of most columns also have every space
    ''' replaced by a line break, so a multi-word label wraps over several lines. Name, description
    ''' and device headers keep their spaces.
    ''' </summary>
    Private Sub CreateDgv2DataGrid()
        Dim NumTask As Integer = CalibrationTools.GetActiveWindowIndex()

        ElementSuperGrid.PrimaryGrid.Columns.Item("NameCS").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT4", Nothing).Replace(":", "")
        ElementSuperGrid.PrimaryGrid.Columns.Item("DescCS").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT1", Nothing).Replace(":", "")
        ElementSuperGrid.PrimaryGrid.Columns.Item("DeviceCS").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT0", Nothing).Replace(":", "")
        ElementSuperGrid.PrimaryGrid.Columns.Item("AlignCS").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT7", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)
        ElementSuperGrid.PrimaryGrid.Columns.Item("MinimumCS").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT2", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)
        ElementSuperGrid.PrimaryGrid.Columns.Item("MaximumCS").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT3", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)
        ElementSuperGrid.PrimaryGrid.Columns.Item("LeftaxisCS").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT5", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)
        ElementSuperGrid.PrimaryGrid.Columns.Item("RightaxisCS").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT6", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)
        ElementSuperGrid.PrimaryGrid.Columns.Item("ColourCS").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "CMD0", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)
        ElementSuperGrid.PrimaryGrid.Columns.Item("PropertiesCS").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "CMD10", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)
        ElementSuperGrid.PrimaryGrid.Columns.Item("AutomaticAxisMinimumValueCS").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT8", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)
        ElementSuperGrid.PrimaryGrid.Columns.Item("AutomaticAxisMaximumValueCS").HeaderText = AppContext.LoadPhrase("frmStripChartProp", "TXT9", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)

        Dim ct As GridColumn
        ' The Properties column gets the nested PropertiesButtonEditor, so clicking its button
        ' selects that row's control, as the Properties column of the DataGridView does.
        ct = ElementSuperGrid.PrimaryGrid.Columns.Item("PropertiesCS")
        ct.EditorType = GetType(PropertiesButtonEditor)

        ElementSuperGrid.PrimaryGrid.Rows.Clear()

        Dim n As Integer
        Dim k As Integer
        Dim NotUsed As Boolean
        Dim CW As CtrlWinClass
        Dim gr As GridRow
        ' Colonne variabili
        For n = 1 To UBound(MelriZaCommonModule.ItemControllers(NumTask).ChartPane._channelIds)
            k = MelriZaCommonModule.ItemControllers(NumTask).ChartPane._channelIds(n)
            CW = CalibrationTools.FindControlById(NumTask, k, NotUsed)

            ' A new row is built and filled by column name before it is added. The 1-based channel
            ' position is stored explicitly in IndiceBase1ChartListCS for the handlers to read.
            gr = ElementSuperGrid.PrimaryGrid.NewRow

            gr.Cells("IndiceBase1ChartListCS").Value = Trim(Str(n))
            gr.Cells("NameCS").Value = MelriZaCommonModule.ItemControllers(NumTask).ChartPane.GetChannelTitle(CW)
            gr.Cells("DescCS").Value = CW.CustomDescription
            gr.Cells("DeviceCS").Value = System.IO.Path.GetFileNameWithoutExtension(CW.DbMisCompleto_get)
            gr.Cells("AlignCS").Value = CW.AlignToDB
            gr.Cells("MinimumCS").Value = NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled, CW.CustomFormat)
            gr.Cells("AutomaticAxisMinimumValueCS").Value = CW.GraphAutomaticMinimum
            gr.Cells("MaximumCS").Value = NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled, CW.CustomFormat)
            gr.Cells("AutomaticAxisMaximumValueCS").Value = CW.GraphAutomaticMaximum
            gr.Cells("LeftaxisCS").Value = CW.LeftAxisIsVisible
            gr.Cells("RightaxisCS").Value = CW.RightAxisIsVisible

            ' Colore
            gr.Cells("ColourCS").Value = GetNETColorFromInt(CW.GraphColor)

            ElementSuperGrid.PrimaryGrid.Rows.Add(gr)
            ' Rows.Add appends, so Count - 1 is the row just added. For example, after the third
            ' channel is added, a is 2.
            Dim a As Integer = ElementSuperGrid.PrimaryGrid.Rows.Count - 1

            ' Same rule as in the DataGridView: aligned channels take the database limits onto the
            ' control and get read-only grey cells; the others get editable white cells.
            If CW.AlignToDB Then
                CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled = CW.DtbLimMinimum_ING_scaled
                CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled = CW.DtbLimMaximum_ING_scaled

                CType(ElementSuperGrid.PrimaryGrid.Rows(a), GridRow).Cells("MinimumCS").Value = NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled, CW.CustomFormat)
                CType(ElementSuperGrid.PrimaryGrid.Rows(a), GridRow).Cells("MaximumCS").Value = NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled, CW.CustomFormat)
                CType(ElementSuperGrid.PrimaryGrid.Rows(a), GridRow).Cells("MinimumCS").ReadOnly = True
                CType(ElementSuperGrid.PrimaryGrid.Rows(a), GridRow).Cells("MinimumCS").CellStyles.Default.Background.Color1 = System.Drawing.Color.Gray
                CType(ElementSuperGrid.PrimaryGrid.Rows(a), GridRow).Cells("MaximumCS").ReadOnly = True
                CType(ElementSuperGrid.PrimaryGrid.Rows(a), GridRow).Cells("MaximumCS").CellStyles.Default.Background.Color1 = System.Drawing.Color.Gray
            Else
                CType(ElementSuperGrid.PrimaryGrid.Rows(a), GridRow).Cells("MinimumCS").ReadOnly = False
                CType(ElementSuperGrid.PrimaryGrid.Rows(a), GridRow).Cells("MinimumCS").CellStyles.Default.Background.Color1 = System.Drawing.Color.White
                CType(ElementSuperGrid.PrimaryGrid.Rows(a), GridRow).Cells("MaximumCS").ReadOnly = False
                CType(ElementSuperGrid.PrimaryGrid.Rows(a), GridRow).Cells("MaximumCS").CellStyles.Default.Background.Color1 = System.Drawing.Color.White
            End If
        Next n

        ' The frozen state hides the SuperGrid's device column too.
        If MelriZaCommonModule.FormStates(NumTask).Frozen Then
            ElementSuperGrid.PrimaryGrid.Columns("DeviceCS").Visible = False
        End If
    End Sub
    ''' <summary>
    ''' The cell handlers have already written every change to the controls. Closing here only
    ''' decides the strip chart refresh flag.
    ''' </summary>
    Private Sub Ok_button_Click(sender As Object, e As EventArgs) Handles Ok_button.Click
        StripChartTimer.RefreshEnabled = True
        Me.Close()
    End Sub

    Private Sub cancel_button_Click(sender As Object, e As EventArgs) Handles cancel_button.Click
        annulla()
    End Sub
    ''' <summary>
    ''' Public, so it can also be called from outside. The timer calls it to close the form while
    ''' the database is in use or an import runs.
    ''' </summary>
    Public Sub annulla()
        StripChartTimer.RefreshEnabled = False
        Me.Close()
    End Sub
    ''' <summary>
    ''' The form stays disabled while the property controller or a device-channel form is visible.
    ''' Once neither is visible, a form that is still disabled (as Add, Add memory address and
    ''' Delete leave it) is refreshed: the controls are renumbered, the chart's channel list is
    ''' rebuilt, the grids are reloaded, and then the form is enabled again. The database and import
    ''' check runs on every tick, whatever the visibility state.
    ''' </summary>
    Private Sub StripChartPropTimer_Tick(sender As Object, e As EventArgs) Handles StripChartPropTimer.Tick
        Dim CanClose As Boolean = False
        If Not AppContext.PropertyController Is Nothing Then
            If AppContext.PropertyController.Visible Then
                CanClose = True
            End If
        End If
        If Not CanClose Then
            Dim oopenform As Form
            ' Open forms are matched by Name against the device-channel form's name, and only a
            ' visible one keeps this form disabled.
            For Each oopenform In My.Application.OpenForms
                Select Case oopenform.Name
                    Case frmDeviceChannel.Name
                        If oopenform.Visible Then
                            CanClose = True
                        End If
                End Select

            Next
        End If
        If Not CanClose Then
            If Me.Enabled = False Then
                Dim NumTask As Integer = CalibrationTools.GetActiveWindowIndex()
                ' With no active window (a negative index) the rebuild is skipped, but the form is
                ' still re-enabled below.
                If NumTask >= 0 Then
                    Call CalibrationTools.RenumberControlsOrder(NumTask)
                    MelriZaCommonModule.ItemControllers(NumTask).ChartPane.BuildChannelList()
                    LoadRows()
                End If
                Me.Enabled = True
            End If
        Else
            If Me.Enabled Then
                Me.Enabled = False
            End If
        End If
        If MelriZaCommonModule.DatabaseInUse Or MelriZaCommonModule.IsImporting Then
            annulla()
        End If
    End Sub

    ''' <summary>
    ''' row is the 1-based channel position. The chosen colour is stored as an integer on the
    ''' control and shown in the grid only when it differs from the current one, and only then is
    ''' Modified set.
    ''' </summary>
    Private Sub ShowColorPicker(row As Integer)
        Dim NumTask As Integer = CalibrationTools.GetActiveWindowIndex()
        Dim kr As Integer = MelriZaCommonModule.ItemControllers(NumTask).ChartPane._channelIds(row)
        Dim NotUsed As Boolean
        Dim CW As CtrlWinClass = CalibrationTools.FindControlById(NumTask, kr, NotUsed)
        If row < 1 Then Exit Sub
        ColoreCMD.Color = GetNETColorFromInt(CW.GraphColor)
        ColoreCMD.SolidColorOnly = True
        ' The previous IsModalOpen value is saved and restored instead of being reset to False, so
        ' a modal state set before this dialog opened survives it.
        Dim S As Boolean = AppContext.IsModalOpen
        AppContext.IsModalOpen = True
        ColoreCMD.ShowDialog(frmMDI)
        AppContext.IsModalOpen = S
        If CW.GraphColor <> GetIntColorFromNET(ColoreCMD.Color) Then
            CW.GraphColor = GetIntColorFromNET(ColoreCMD.Color)
            ' row - 1 turns the 1-based channel position into the 0-based grid row. This holds
            ' because LoadRows adds rows in _channelIds order; for example, channel 3 is grid row
            ' 2.
            ElementiGrid.Rows(row - 1).Cells("ColourC").Style.BackColor = ColoreCMD.Color
            MelriZaCommonModule.ItemControllers(NumTask).Modified = True
        End If
    End Sub
    ''' <summary>
    ''' Applies a colour chosen in the SuperGrid cell to the channel's control and sets Modified
    ''' only if the colour changed. The cell already shows the new colour, so no grid update is
    ''' made.
    ''' </summary>
    Private Sub MODIFY_StripChart_COLOR_FROM_GRID_dgv1(row As Integer, color1 As Color)
        Dim NumTask As Integer = CalibrationTools.GetActiveWindowIndex()
        Dim kr As Integer = MelriZaCommonModule.ItemControllers(NumTask).ChartPane._channelIds(row)
        Dim NotUsed As Boolean
        Dim CW As CtrlWinClass = CalibrationTools.FindControlById(NumTask, kr, NotUsed)
        If row < 1 Then Exit Sub
        If CW.GraphColor <> GetIntColorFromNET(color1) Then
            CW.GraphColor = GetIntColorFromNET(color1)
            MelriZaCommonModule.ItemControllers(NumTask).Modified = True
        End If
    End Sub
    ''' <summary>
    ''' A click in the colour column opens the picker for that row's channel. A click in the
    ''' Properties column selects that channel's control alone and asks the item controller to
    ''' refresh its selection.
    ''' </summary>
    Private Sub ElementiGrid_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles ElementiGrid.CellClick
        If Not CanLoad Then Exit Sub
        Select Case e.ColumnIndex
            Case ElementiGrid.Columns("ColourC").Index
                Dim row As Integer = CInt(ElementiGrid.Rows(e.RowIndex).Cells("IndiceBase1ChartList").Value)

                ShowColorPicker(row)
            Case ElementiGrid.Columns("PropertiesC").Index
                Dim row As Integer = CInt(ElementiGrid.Rows(e.RowIndex).Cells("IndiceBase1ChartList").Value)

                Dim NumTask As Integer = CalibrationTools.GetActiveWindowIndex()
                Dim kr As Integer = MelriZaCommonModule.ItemControllers(NumTask).ChartPane._channelIds(row)
                Dim NotUsed As Boolean
                Dim CW As CtrlWinClass = CalibrationTools.FindControlById(NumTask, kr, NotUsed)

                Dim cv As CtrlWinClass

                ' Each cached control is set explicitly, so every control whose key differs is
                ' deselected and only those matching the clicked channel's key stay selected.
                For Each cv In MelriZaCommonModule.ControlCache(NumTask).Values
                    cv.Selected = (cv.MyKeyInCollection = CW.MyKeyInCollection)
                Next

                FormController.ActiveControl = Nothing
                MelriZaCommonModule.ItemControllers(NumTask).PendingItems.Clear()
                MelriZaCommonModule.ItemControllers(NumTask).RefreshSelection(2, True)
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Checks a finished min or max edit. Both cells are parsed every time, because the new limit
    ''' is accepted only if min is strictly less than max. Commas become dots because Val reads only
    ''' a dot as the decimal point: "2,5" would give 2, while "2.5" gives 2.5. An empty cell makes
    ''' the Replace call throw; the exception is logged and that limit stays 0.
    ''' </summary>
    Private Sub ElementiGrid_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles ElementiGrid.CellEndEdit
        If Not CanLoad Then Exit Sub
        Dim NumTask As Integer = CalibrationTools.GetActiveWindowIndex()

        Dim wmin As Double
        Dim wmax As Double
        Dim smin As String
        Dim smax As String

        Try
            smin = CType(ElementiGrid.Rows(e.RowIndex).Cells("MinimumC").Value, String).Replace(",", ".")
            wmin = Val(smin)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        Try
            smax = CType(ElementiGrid.Rows(e.RowIndex).Cells("MaximumC").Value, String).Replace(",", ".")
            wmax = Val(smax)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        ' The grid row's stored 1-based position selects the channel in _channelIds.
        Dim row As Integer = CInt(ElementiGrid.Rows(e.RowIndex).Cells("IndiceBase1ChartList").Value)
        Dim kr As Integer = MelriZaCommonModule.ItemControllers(NumTask).ChartPane._channelIds(row)
        Dim NotUsed As Boolean
        Dim CW As CtrlWinClass = CalibrationTools.FindControlById(NumTask, kr, NotUsed)

        Select Case e.ColumnIndex

            Case ElementiGrid.Columns("MinimumC").Index
                ' For example, entering Minimum "150" with Maximum "100" fails 150 < 100, so
                ' nothing is stored, and the line after the If rewrites the cell with the old
                ' stored limit. An equal pair is also rejected.
                If wmin < wmax Then
                    If CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled <> wmin Then
                        CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled = wmin
                        MelriZaCommonModule.ItemControllers(NumTask).Modified = True
                    End If
                End If
                ' The cell is always rewritten from the stored value. A rejected entry therefore
                ' reverts, and an accepted one is shown in the channel's CustomFormat.
                ElementiGrid.Rows(e.RowIndex).Cells("MinimumC").Value = CalneZa.StringModule.NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled, CW.CustomFormat)
            Case ElementiGrid.Columns("MaximumC").Index
                If wmin < wmax Then
                    If CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled <> wmax Then
                        CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled = wmax
                        MelriZaCommonModule.ItemControllers(NumTask).Modified = True
                    End If
                End If
                ElementiGrid.Rows(e.RowIndex).Cells("MaximumC").Value = CalneZa.StringModule.NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled, CW.CustomFormat)
            Case Else
        End Select


    End Sub
    ''' <summary>
    ''' Handles the checkbox columns of the DataGridView. Each one is compared with the control,
    ''' written back and marks Modified only on a real change. Minimum and maximum text edits fall
    ''' through to Case Else here and are handled in CellEndEdit.
    ''' </summary>
    Private Sub ElementiGrid_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles ElementiGrid.CellValueChanged
        If Not CanLoad Then Exit Sub
        Dim NumTask As Integer = CalibrationTools.GetActiveWindowIndex()
        Dim row As Integer = CInt(ElementiGrid.Rows(e.RowIndex).Cells("IndiceBase1ChartList").Value)
        Dim kr As Integer = MelriZaCommonModule.ItemControllers(NumTask).ChartPane._channelIds(row)
        Dim NotUsed As Boolean
        Dim CW As CtrlWinClass = CalibrationTools.FindControlById(NumTask, kr, NotUsed)
        Select Case e.ColumnIndex
            Case ElementiGrid.Columns("AlignC").Index
                If CW.AlignToDB <> CBool(ElementiGrid.Rows(e.RowIndex).Cells("AlignC").Value) Then
                    CW.AlignToDB = CBool(ElementiGrid.Rows(e.RowIndex).Cells("AlignC").Value)
                    MelriZaCommonModule.ItemControllers(NumTask).Modified = True
                    ' Turning alignment on copies the database limits into the custom limits and
                    ' locks the cells. Turning it off only unlocks the cells; the limits copied
                    ' earlier stay in place.
                    If CW.AlignToDB Then
                        CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled = CW.DtbLimMinimum_ING_scaled
                        CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled = CW.DtbLimMaximum_ING_scaled
                        ElementiGrid.Rows(e.RowIndex).Cells("MinimumC").Value = CalneZa.StringModule.NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled, CW.CustomFormat)
                        ElementiGrid.Rows(e.RowIndex).Cells("MaximumC").Value = CalneZa.StringModule.NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled, CW.CustomFormat)
                        ElementiGrid.Rows(e.RowIndex).Cells("MinimumC").ReadOnly = True
                        ElementiGrid.Rows(e.RowIndex).Cells("MinimumC").Style.BackColor = System.Drawing.Color.Gray
                        ElementiGrid.Rows(e.RowIndex).Cells("MaximumC").ReadOnly = True
                        ElementiGrid.Rows(e.RowIndex).Cells("MaximumC").Style.BackColor = System.Drawing.Color.Gray
                    Else
                        ElementiGrid.Rows(e.RowIndex).Cells("MinimumC").ReadOnly = False
                        ElementiGrid.Rows(e.RowIndex).Cells("MinimumC").Style.BackColor = System.Drawing.Color.White
                        ElementiGrid.Rows(e.RowIndex).Cells("MaximumC").ReadOnly = False
                        ElementiGrid.Rows(e.RowIndex).Cells("MaximumC").Style.BackColor = System.Drawing.Color.White
                    End If
                End If
            Case ElementiGrid.Columns("LeftaxisC").Index
                If CW.LeftAxisIsVisible <> CBool(ElementiGrid.Rows(e.RowIndex).Cells("LeftaxisC").Value) Then
                    CW.LeftAxisIsVisible = CBool(ElementiGrid.Rows(e.RowIndex).Cells("LeftaxisC").Value)
                    MelriZaCommonModule.ItemControllers(NumTask).Modified = True
                End If
            Case ElementiGrid.Columns("RightaxisC").Index
                If CW.RightAxisIsVisible <> CBool(ElementiGrid.Rows(e.RowIndex).Cells("RightaxisC").Value) Then
                    CW.RightAxisIsVisible = CBool(ElementiGrid.Rows(e.RowIndex).Cells("RightaxisC").Value)
                    MelriZaCommonModule.ItemControllers(NumTask).Modified = True
                End If
            Case ElementiGrid.Columns("AutomaticAxisMinimumValue").Index
                If CW.GraphAutomaticMinimum <> CBool(ElementiGrid.Rows(e.RowIndex).Cells("AutomaticAxisMinimumValue").Value) Then
                    CW.GraphAutomaticMinimum = CBool(ElementiGrid.Rows(e.RowIndex).Cells("AutomaticAxisMinimumValue").Value)
                    MelriZaCommonModule.ItemControllers(NumTask).Modified = True
                End If
            Case ElementiGrid.Columns("AutomaticAxisMaximumValue").Index
                If CW.GraphAutomaticMaximum <> CBool(ElementiGrid.Rows(e.RowIndex).Cells("AutomaticAxisMaximumValue").Value) Then
                    CW.GraphAutomaticMaximum = CBool(ElementiGrid.Rows(e.RowIndex).Cells("AutomaticAxisMaximumValue").Value)
                    MelriZaCommonModule.ItemControllers(NumTask).Modified = True
                End If
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Commits the current cell as soon as it becomes dirty, so a checkbox click raises
    ''' CellValueChanged at once instead of when the user leaves the cell. Enabled is restored to
    ''' its saved value rather than forced to True, so a form already disabled by Add or Delete
    ''' stays disabled until the timer re-enables it.
    ''' </summary>
    Private Sub ElementiGrid_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles ElementiGrid.CurrentCellDirtyStateChanged
        If Not CanLoad Then Exit Sub
        If CType(sender, DataGridView).IsCurrentCellDirty Then
            Dim SaveEnable As Boolean = Me.Enabled
            Me.Enabled = False
            Try
                CType(sender, DataGridView).CommitEdit(DataGridViewDataErrorContexts.Commit)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            Me.Enabled = SaveEnable
        End If
    End Sub

    Private Sub ElementiGrid_SelectionChanged(sender As Object, e As EventArgs) Handles ElementiGrid.SelectionChanged
        ' Delete is enabled only when some rows are selected and at least one row stays
        ' unselected. For example, with 3 rows, selecting 2 enables it and selecting all 3
        ' disables it.
        Delete.Enabled = ElementiGrid.SelectedRows.Count > 0 And ElementiGrid.Rows.Count > ElementiGrid.SelectedRows.Count
    End Sub

    ''' <summary>
    ''' The form stays disabled until the timer finds no property or device-channel window visible;
    ''' then it reloads the rows. The third argument grows by 25 for each existing row, for example
    ''' 100 with 4 rows.
    ''' </summary>
    Private Sub AddMeasure_Click(sender As Object, e As EventArgs) Handles AddMeasure.Click
        Me.Enabled = False
        Dim NumTask As Integer = CalibrationTools.GetActiveWindowIndex()
        MelriZaCommonModule.ItemControllers(NumTask).AddRightClickAction(2, 0, ElementiGrid.Rows.Count * 25)
    End Sub

    ''' <summary>
    ''' Same flow as AddMeasure, with action code 11 instead of 2.
    ''' </summary>
    Private Sub AddMemoryAddress_Click(sender As Object, e As EventArgs) Handles AddMemoryAddress.Click
        Me.Enabled = False
        Dim NumTask As Integer = CalibrationTools.GetActiveWindowIndex()
        MelriZaCommonModule.ItemControllers(NumTask).AddRightClickAction(11, 0, ElementiGrid.Rows.Count * 25)
    End Sub

    ''' <summary>
    ''' Marks the controls of the selected rows as selected and passes them to
    ''' ArrangeCalibrationItems, then reloads the grids. All controls are deselected first, so no
    ''' leftover selection is included.
    ''' </summary>
    Private Sub Delete_Click(sender As Object, e As EventArgs) Handles Delete.Click
        Me.Enabled = False
        Dim NumTask As Integer = CalibrationTools.GetActiveWindowIndex()
        For Each ct As CtrlWinClass In MelriZaCommonModule.ControlCache(NumTask).Values
            ct.Selected = False
        Next
        Dim kr As Integer
        Dim row As DataGridViewRow
        Dim CW As CtrlWinClass
        Dim NotUsed As Boolean

        Dim ll As New List(Of String)

        For Each row In ElementiGrid.SelectedRows
            ' row.Index + 1 maps the 0-based grid row to the 1-based _channelIds position. This
            ' relies on the grid rows staying in the order LoadRows added them.
            kr = MelriZaCommonModule.ItemControllers(NumTask).ChartPane._channelIds(row.Index + 1)
            CW = CalibrationTools.FindControlById(NumTask, kr, NotUsed)
            ll.Add(CW.MyKeyInCollection)
        Next

        ' Keys are collected before any control is marked. For each key, only the first cached
        ' control with that key is selected, because Exit For ends the search there.
        For Each st As String In ll
            For Each ct As CtrlWinClass In MelriZaCommonModule.ControlCache(NumTask).Values
                If ct.MyKeyInCollection = st Then
                    ct.Selected = True
                    Exit For
                End If
            Next
        Next

        MelriZaCommonModule.ItemControllers(NumTask).ArrangeCalibrationItems()
        ' The form is left disabled here. The timer's next tick with no property or device-channel
        ' window visible renumbers the controls, rebuilds the channel list, reloads the rows once
        ' more and re-enables the form.
        LoadRows()

    End Sub

    Private Sub ToolStrip2_ItemClicked(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' The SuperGrid's counterpart of the DataGridView handlers. It handles colour, alignment, axis
    ''' and automatic-limit columns the same way. Minimum and maximum are checked here on value
    ''' change, with the same rule: the value is stored only when min is strictly less than max.
    ''' </summary>
    Private Sub ElementSuperGrid_CellValueChanged(sender As Object, e As DevComponents.DotNetBar.SuperGrid.GridCellValueChangedEventArgs) Handles ElementSuperGrid.CellValueChanged
        If Not CanLoad Then Exit Sub
        Dim wmin As Double
        Dim wmax As Double
        Dim NumTask As Integer = CalibrationTools.GetActiveWindowIndex()

        ' The row is taken from the sender's primary grid, and its IndiceBase1ChartListCS cell
        ' gives the 1-based position in _channelIds.
        Dim gr As DevComponents.DotNetBar.SuperGrid.GridRow = CType(CType(sender, SuperGridControl).PrimaryGrid.Rows(e.GridCell.RowIndex), GridRow)
        Dim row As Integer = CInt(gr.Cells("IndiceBase1ChartListCS").Value)
        Dim kr As Integer = MelriZaCommonModule.ItemControllers(NumTask).ChartPane._channelIds(row)
        Dim NotUsed As Boolean
        Dim CW As CtrlWinClass = CalibrationTools.FindControlById(NumTask, kr, NotUsed)

        Select Case e.GridCell.ColumnIndex
            Case CType(sender, SuperGridControl).PrimaryGrid.Columns("ColourCS").ColumnIndex
                ' The colour cell holds a Color value, as set by CreateDgv2DataGrid, so it is cast
                ' back directly.
                MODIFY_StripChart_COLOR_FROM_GRID_dgv1(row, CType(gr.Cells("ColourCS").Value, Color))
            Case CType(sender, SuperGridControl).PrimaryGrid.Columns("AlignCS").ColumnIndex
                If CW.AlignToDB <> CBool(gr.Cells("AlignCS").Value) Then
                    CW.AlignToDB = CBool(gr.Cells("AlignCS").Value)
                    MelriZaCommonModule.ItemControllers(NumTask).Modified = True
                    If CW.AlignToDB Then
                        CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled = CW.DtbLimMinimum_ING_scaled
                        CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled = CW.DtbLimMaximum_ING_scaled
                        gr.Cells("MinimumCS").Value = CalneZa.StringModule.NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled, CW.CustomFormat)
                        gr.Cells("MaximumCS").Value = CalneZa.StringModule.NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled, CW.CustomFormat)
                        gr.Cells("MinimumCS").ReadOnly = True
                        gr.Cells("MinimumCS").CellStyles.Default.Background.Color1 = System.Drawing.Color.Gray
                        gr.Cells("MaximumCS").ReadOnly = True
                        gr.Cells("MaximumCS").CellStyles.Default.Background.Color1 = System.Drawing.Color.Gray
                    Else
                        gr.Cells("MinimumCS").ReadOnly = False
                        gr.Cells("MinimumCS").CellStyles.Default.Background.Color1 = System.Drawing.Color.White
                        gr.Cells("MaximumCS").ReadOnly = False
                        gr.Cells("MaximumCS").CellStyles.Default.Background.Color1 = System.Drawing.Color.White
                    End If
                End If
            Case CType(sender, SuperGridControl).PrimaryGrid.Columns("LeftaxisCS").ColumnIndex
                If CW.LeftAxisIsVisible <> CBool(gr.Cells("LeftaxisCS").Value) Then
                    CW.LeftAxisIsVisible = CBool(gr.Cells("LeftaxisCS").Value)
                    MelriZaCommonModule.ItemControllers(NumTask).Modified = True
                End If
            Case CType(sender, SuperGridControl).PrimaryGrid.Columns("RightaxisCS").ColumnIndex
                If CW.RightAxisIsVisible <> CBool(gr.Cells("RightaxisCS").Value) Then
                    CW.RightAxisIsVisible = CBool(gr.Cells("RightaxisCS").Value)
                    MelriZaCommonModule.ItemControllers(NumTask).Modified = True
                End If
            Case CType(sender, SuperGridControl).PrimaryGrid.Columns("AutomaticAxisMinimumValueCS").ColumnIndex
                If CW.GraphAutomaticMinimum <> CBool(gr.Cells("AutomaticAxisMinimumValueCS").Value) Then
                    CW.GraphAutomaticMinimum = CBool(gr.Cells("AutomaticAxisMinimumValueCS").Value)
                    MelriZaCommonModule.ItemControllers(NumTask).Modified = True
                End If
            Case CType(sender, SuperGridControl).PrimaryGrid.Columns("AutomaticAxisMaximumValueCS").ColumnIndex
                If CW.GraphAutomaticMaximum <> CBool(gr.Cells("AutomaticAxisMaximumValueCS").Value) Then
                    CW.GraphAutomaticMaximum = CBool(gr.Cells("AutomaticAxisMaximumValueCS").Value)
                    MelriZaCommonModule.ItemControllers(NumTask).Modified = True
                End If
            ' Both limit cells are parsed with commas turned into dots before Val. A cell whose
            ' value is not a string makes the CType or Replace call throw; the exception is logged
            ' and that limit stays 0. For example, Minimum "3,5" with Maximum "10" stores 3.5.
            Case CType(sender, SuperGridControl).PrimaryGrid.Columns("MinimumCS").ColumnIndex
                Try
                    wmin = Val(CType(gr.Cells("MinimumCS").Value, String).Replace(",", "."))
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
                Try
                    wmax = Val(CType(gr.Cells("MaximumCS").Value, String).Replace(",", "."))
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
                If wmin < wmax Then
                    If CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled <> wmin Then
                        CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled = wmin
                        MelriZaCommonModule.ItemControllers(NumTask).Modified = True
                    End If
                End If
                ' Writing the formatted stored value back reverts a rejected entry and reformats
                ' an accepted one.
                gr.Cells("MinimumCS").Value = CalneZa.StringModule.NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMinimum_ING_scaled, CW.CustomFormat)

            Case CType(sender, SuperGridControl).PrimaryGrid.Columns("MaximumCS").ColumnIndex
                Try
                    wmin = Val(CType(gr.Cells("MinimumCS").Value, String).Replace(",", "."))
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
                Try
                    wmax = Val(CType(gr.Cells("MaximumCS").Value, String).Replace(",", "."))
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try

                ' The Maximum column applies the same min-less-than-max rule before storing wmax.
                If wmin < wmax Then
                    If CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled <> wmax Then
                        CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled = wmax
                        MelriZaCommonModule.ItemControllers(NumTask).Modified = True
                    End If
                End If
                gr.Cells("MaximumCS").Value = CalneZa.StringModule.NUM_to_STRINGA_formato(CW.Custom_TEXTCONTROL_LimMaximum_ING_scaled, CW.CustomFormat)
            Case Else
        End Select
    End Sub

    Private Sub ElementSuperGrid_CellValidated(sender As Object, e As GridCellValidatedEventArgs) Handles ElementSuperGrid.CellValidated
    End Sub

    Private Sub ElementSuperGrid_Click(sender As Object, e As EventArgs) Handles ElementSuperGrid.Click
    End Sub

    ''' <summary>
    ''' Button editor for the SuperGrid's Properties column. A click selects the row's control
    ''' alone, the same as clicking the Properties column of the DataGridView.
    ''' </summary>
    Private Class PropertiesButtonEditor
        Inherits GridButtonXEditControl

        Public Overrides Sub InitializeContext(CE As GridCell, Style As DevComponents.DotNetBar.SuperGrid.Style.CellVisualStyle)
            MyBase.InitializeContext(CE, Style)
        End Sub

        ''' <summary>
        ''' The row's 1-based position comes from the edited cell's row. Every cached control is
        ''' then set to selected only if its key matches, and the item controller refreshes its
        ''' selection after pending items are cleared.
        ''' </summary>
        Private Sub PropertiesButtonEditor_Click(sender As Object, e As EventArgs) Handles Me.Click
            Dim rw As Integer = CInt(EditorCell.GridRow.Cells("IndiceBase1ChartListCS").Value)
            Dim NumTask As Integer = CalibrationTools.GetActiveWindowIndex()
            Dim kr As Integer = MelriZaCommonModule.ItemControllers(NumTask).ChartPane._channelIds(rw)
            Dim NotUsed As Boolean
            Dim CW As CtrlWinClass = CalibrationTools.FindControlById(NumTask, kr, NotUsed)

            Dim cv As CtrlWinClass

            For Each cv In MelriZaCommonModule.ControlCache(NumTask).Values
                cv.Selected = (cv.MyKeyInCollection = CW.MyKeyInCollection)
            Next

            FormController.ActiveControl = Nothing
            MelriZaCommonModule.ItemControllers(NumTask).PendingItems.Clear()
            MelriZaCommonModule.ItemControllers(NumTask).RefreshSelection(2, True)
        End Sub
    End Class

End Class

End Namespace
