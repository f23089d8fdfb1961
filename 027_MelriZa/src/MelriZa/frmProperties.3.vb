' Builds the property pages of this form. For each flag passed in as True, one DBDataGridView is
' created, filled with labelled rows and placed on its own tab page in the Prop tab control. Every
' grid is built in the same sequence: two columns, the shared grid settings, a fixed number of
' rows addressed by position, then each row's label, cell type, read-only state and visibility,
' and finally the Enabled state, the tab page and the page handlers. The grids are kept in form
' fields, and each one routes cell dirty-state changes to the same CheckBoxValue_CheckedChanged
' handler. A flag left False adds no page, and this method does not assign that grid's field.
Imports App.DeviceStatus
Imports DevComponents.Instrumentation
Imports TalvaLor
Imports DorroLio
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports ECTSCLibrary
Imports MelriZaCommon


Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

#Region "Enumerations & members"
#Region "Property pages"
    ''' <summary>
    ''' Builds one tab page holding a property grid for each flag that is True. synchroFlag adds no
    ''' page; it only decides whether row 2 of the main grid is shown. In every grid, property
    ''' labels are row headers, values sit in the _valueColumn column and "..." buttons in the
    ''' _defaultMode column. Most rows start hidden, and this method shows only the rows it sets
    ''' Visible = True or, for row 2 of the main grid, synchroFlag.
    ''' </summary>
    Public Sub ConfiguraContenitoriPropertyPage(MainSettingsflag As Boolean, scalingflag As Boolean, lookflag As Boolean, ledflag As Boolean, gaugeflag As Boolean, potflag As Boolean, commandFlag As Boolean, synchroFlag As Boolean, customSliderSettingsFlag As Boolean)

        ' The same TabPage variable serves every page. Each block assigns a new page to it before
        ' using it, so nothing carries over from one block to the next.
        Dim contenitore As TabPage
        ' Holds the Name of the page just added, and is used to find that page again in
        ' Prop.TabPages.
        Dim s As String
        ' One bold font instance is shared by the emphasised rows of every page. Its size follows
        ' MelriZaCommonModule.ZoomFactor, like the grid fonts.
        Dim stile As New Font(Control.DefaultFont.Name, GetCustomFontSize(MelriZaCommonModule.ZoomFactor), System.Drawing.FontStyle.Bold)
        ' Read once and used by the Enabled check of every page, so all grids built in one call
        ' follow the same FormStates entry.
        Dim indice As Integer

        ' Runs before any page is added. Pages are then always added in the same order: main,
        ' scaling, look, LED, gauge, pot, command, custom sliders.
        EliminaContenitoriProperty()

        ' The index selects the MelriZaCommonModule.FormStates entry that controls whether each grid is
        ' enabled. A negative value skips every Enabled assignment below.
        indice = CalibrationTools.GetActiveWindowIndex()

        ' The flag blocks are independent. Any combination of flags gives one page per True flag,
        ' and all False leaves Prop with no property pages after the removal above.
        If MainSettingsflag = True Then

            ' A new grid is created on every call, so the field always refers to the grid of the
            ' page built last. The handler added below is attached to this instance only.
            _mainGrid = New DBDataGridView
            ' The grid font keeps the form's font family. The bold rows use the family named by
            ' Control.DefaultFont, so emphasised rows can appear in a different family from plain
            ' ones.
            _mainGrid.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(MelriZaCommonModule.ZoomFactor))

            ' CurrentCellDirtyStateChanged fires as soon as a cell's content changes, before the
            ' edit is committed. A checkbox or combo change is seen here without waiting for the
            ' user to leave the cell.
            AddHandler _mainGrid.CurrentCellDirtyStateChanged, AddressOf CheckBoxValue_CheckedChanged
            ' Each grid gets its own Name, while all of them share the one dirty-state handler
            ' added above.
            _mainGrid.Name = "MainSettingsGrid"
            ' Only the main grid clears its columns before adding its own. The other pages add
            ' their two columns directly to the new grid.
            _mainGrid.Columns.Clear()
            ' Columns.Add(name, headerText) creates text-box columns. Every value cell therefore
            ' starts as a text cell until a row replaces it with a checkbox, combo or button cell.
            _mainGrid.Columns.Add("PropertyM", Trim(AppContext.LoadPhrase("frmProp", "COL_PROP", Nothing)))
            ' The second column has an empty header and holds the "..." buttons of rows that have
            ' one.
            _mainGrid.Columns.Add("ButtM", "")
            ' _defaultMode and _valueColumn are used as column indices throughout this method. Both
            ' must refer to one of the two columns added here.
            _mainGrid.Columns(_defaultMode).Width = 30

            ' Called after both columns exist and before any row is added. Every page keeps this
            ' order.
            SetPropGridCommonProperties(_mainGrid)

            ' Rows are addressed only by position in this method. The count must be one more than
            ' the highest index used below (0 to 10 here), or the row indexer throws.
            _mainGrid.Rows.Add(11)

            ' Labels are row-header values, so the top-left header cell is the title of that
            ' header column.
            _mainGrid.TopLeftHeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "COL_NAME", Nothing))

            'nome
            _mainGrid.Rows.Item(0).HeaderCell.Style.Font = stile
            _mainGrid.Rows.Item(0).DefaultCellStyle.Font = stile
            ' Labels are looked up by key in the frmProp section and trimmed. Passing Nothing
            ' supplies no format arguments; only the shortcut list on the command page passes one.
            _mainGrid.Rows.Item(0).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT70", Nothing))
            ' The value of row 0 is read-only, so the "..." button beside it is the only cell of
            ' this row the user can act on.
            _mainGrid.Rows.Item(0).Cells(_valueColumn).ReadOnly = True
            _mainGrid.Rows.Item(0).Visible = False

            ' A button cell shows its Value as its caption, here "...".
            Dim bottcham As New DataGridViewButtonCell
            bottcham.Value = "..."
            ' bott is a second reference to the same cell object as bottcham. No copy is made.
            Dim bott As DataGridViewButtonCell = bottcham
            ' The button replaces the default cell in the button column of this row only. The
            ' other rows keep an empty text cell there.
            _mainGrid.Rows.Item(0).Cells(_defaultMode) = bott

            'instrName
            _mainGrid.Rows.Item(1).HeaderCell.Style.Font = stile
            _mainGrid.Rows.Item(1).DefaultCellStyle.Font = stile
            ' Row 1 repeats the layout of row 0: bold, read-only value, hidden, with its own
            ' button.
            _mainGrid.Rows.Item(1).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT71", Nothing))
            _mainGrid.Rows.Item(1).Cells(_valueColumn).ReadOnly = True
            _mainGrid.Rows.Item(1).Visible = False

            ' A new button cell is made for each row because a cell object that already belongs to
            ' a grid cannot be placed in another row. Reusing the same instance would throw
            ' InvalidOperationException.
            bottcham = New DataGridViewButtonCell
            bottcham.Value = "..."
            Dim bott2 As DataGridViewButtonCell = bottcham
            ' Once bott2 sits in row 1, bottcham is free to refer to the next new cell.
            _mainGrid.Rows.Item(1).Cells(_defaultMode) = bott2

            'Synchro with GUI
            _mainGrid.Rows.Item(2).HeaderCell.Style.Font = stile
            _mainGrid.Rows.Item(2).DefaultCellStyle.Font = stile
            ' Row 2 has no button. Its value column holds a checkbox instead of text.
            _mainGrid.Rows.Item(2).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT150", Nothing))
            ' The only main-grid row whose visibility comes from a parameter.
            _mainGrid.Rows.Item(2).Visible = synchroFlag
            Dim chkGuiSynchroEnCell As New DataGridViewCheckBoxCell
            _mainGrid.Rows.Item(2).Cells(_valueColumn) = chkGuiSynchroEnCell
            ' ReadOnly is set after the checkbox cell is assigned because it is state of the cell
            ' object itself. Anything set on the cell being replaced is lost with that cell, and
            ' the same holds for its Style.
            _mainGrid.Rows.Item(2).Cells(_valueColumn).ReadOnly = False


            'abil msg On button
            _mainGrid.Rows.Item(3).HeaderCell.Style.Font = stile
            ' Row 3 keeps an editable text value and also gets a "..." button, unlike rows 0 and
            ' 1, whose values are read-only.
            _mainGrid.Rows.Item(3).DefaultCellStyle.Font = stile
            _mainGrid.Rows.Item(3).Cells(_valueColumn).ReadOnly = False
            _mainGrid.Rows.Item(3).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT72", Nothing))
            _mainGrid.Rows.Item(3).Visible = False

            bottcham = New DataGridViewButtonCell
            bottcham.Value = "..."
            Dim bott3 As DataGridViewButtonCell = bottcham
            ' Row 3 is the last main-grid row that carries a button.
            _mainGrid.Rows.Item(3).Cells(_defaultMode) = bott3


            'num of samples per read
            _mainGrid.Rows.Item(4).HeaderCell.Style.Font = stile
            _mainGrid.Rows.Item(4).DefaultCellStyle.Font = stile
            _mainGrid.Rows.Item(4).Cells(_valueColumn).ReadOnly = False
            ' Row 4 offers the counts 1 to 8 as a combo list in place of free text.
            _mainGrid.Rows.Item(4).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT73", Nothing))

            ' The items are strings, so code that reads this cell gets text such as "3", not a
            ' number.
            Dim Samples As New DataGridViewComboBoxCell
            ' A Byte covers 1 to 8, and Str accepts it like any other numeric type.
            For index As Byte = 1 To 8
                ' Str puts a leading space before non-negative numbers, so Trim is needed for the
                ' items to read "1" to "8".
                Samples.Items.Add(Trim(Str(index)))
            Next
            ' A combo cell's Value must equal one of its items or the grid raises DataError when
            ' it formats the cell. Taking the value from Items(0) keeps it inside the list.
            Samples.Value = Samples.Items(0).ToString
            ' The combo's Value was set before the cell joined the row. That setting belongs to
            ' the cell object, so it survives the assignment.
            _mainGrid.Rows.Item(4).Cells(_valueColumn) = Samples
            _mainGrid.Rows.Item(4).Visible = False

            'num of reads pero sec
            _mainGrid.Rows.Item(5).HeaderCell.Style.Font = stile
            ' Row 5 keeps a plain editable text cell, with no list and no button.
            _mainGrid.Rows.Item(5).DefaultCellStyle.Font = stile
            _mainGrid.Rows.Item(5).Cells(_valueColumn).ReadOnly = False
            _mainGrid.Rows.Item(5).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT74", Nothing))
            _mainGrid.Rows.Item(5).Visible = False


            ' Row 6 is a bold editable row whose value is chosen from powers of two.
            _mainGrid.Rows.Item(6).HeaderCell.Style.Font = stile
            _mainGrid.Rows.Item(6).DefaultCellStyle.Font = stile
            _mainGrid.Rows.Item(6).Cells(_valueColumn).ReadOnly = False

            _mainGrid.Rows.Item(6).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT75", Nothing))

            Dim Samples2 As New DataGridViewComboBoxCell
            For index As Byte = 0 To 4
                ' 2 ^ index is a Double, and Trim removes the space Str adds. The list is "1",
                ' "2", "4", "8", "16".
                Samples2.Items.Add(Trim(Str(2 ^ index)))
            Next
            ' Traced: index 0 gives 2 ^ 0 = 1, Str gives " 1" and Trim gives "1". That is
            ' Items(0), which becomes the default.
            Samples2.Value = Samples2.Items(0).ToString
            _mainGrid.Rows.Item(6).Cells(_valueColumn) = Samples2
            _mainGrid.Rows.Item(6).Visible = False

            'strumento
            _mainGrid.Rows.Item(7).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT76", Nothing))
            ' Every row in this method that gets the header back color is also left without the
            ' bold font.
            _mainGrid.Rows.Item(7).Cells(_valueColumn).ReadOnly = True
            ' Read-only display rows get the row-header back color so they read as labels rather
            ' than inputs.
            _mainGrid.Rows.Item(7).Cells(_valueColumn).Style.BackColor = _mainGrid.RowHeadersDefaultCellStyle.BackColor
            _mainGrid.Rows.Item(7).Visible = False

            'Scala Drive associato
            _mainGrid.Rows.Item(8).HeaderCell.Style.Font = stile
            _mainGrid.Rows.Item(8).DefaultCellStyle.Font = stile
            _mainGrid.Rows.Item(8).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT77", Nothing))
            _mainGrid.Rows.Item(8).Cells(_valueColumn).ReadOnly = False
            _mainGrid.Rows.Item(8).Visible = False

            'porta associata
            _mainGrid.Rows.Item(9).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT78", Nothing))
            _mainGrid.Rows.Item(9).Cells(_valueColumn).ReadOnly = True
            _mainGrid.Rows.Item(9).Cells(_valueColumn).Style.BackColor = _mainGrid.RowHeadersDefaultCellStyle.BackColor
            _mainGrid.Rows.Item(9).Visible = False

            'Settling time
            _mainGrid.Rows.Item(10).HeaderCell.Style.Font = stile
            _mainGrid.Rows.Item(10).DefaultCellStyle.Font = stile
            _mainGrid.Rows.Item(10).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT79", Nothing))
            _mainGrid.Rows.Item(10).Cells(_valueColumn).ReadOnly = False
            _mainGrid.Rows.Item(10).Visible = False

            If indice > -1 Then
                ' VB And evaluates both operands, so FormController.ActiveControl is read even
                ' when editing is not allowed. When indice is below zero this block is skipped and
                ' the grid keeps the Enabled value it started with. The same condition is repeated
                ' for every grid below and must stay the same in each.
                _mainGrid.Enabled = MelriZaCommonModule.FormStates(indice).Modifica_Abilitata And FormController.ActiveControl.CondizioneRispettoADatabase <> 2
            End If

            ' The constructor argument only sets Text, which the translated label replaces below.
            ' The Name set next is the key the page is found by.
            contenitore = New TabPage("MainSettings")
            ' Page names are fixed strings and differ across pages: MainSettings, Scaling, Look,
            ' Led, Gauge, Pot, CommandP and CustomSliderSettingsP.
            contenitore.Name = "MainSettings"
            contenitore.Text = Trim(AppContext.LoadPhrase("frmProp", "TAB0", Nothing))
            ' s takes the name back from the page instead of repeating the literal.
            s = contenitore.Name
            ' The page must be in the collection before the lookup on the next line. Otherwise
            ' Item(s) finds no page and the Controls call fails.
            Prop.TabPages.Add(contenitore)
            ' TabPages.Item(s) searches by Name. If two pages shared a Name, the first match would
            ' receive the grid, so every page name here must be unique.
            Prop.TabPages.Item(s).Controls.Add(_mainGrid)
            ' Page handlers are added last, after the grid sits on its page. Every block follows
            ' this order.
            AddPropertyPageHandlers(_mainGrid)
        End If
        ' When both are requested, the scaling page is added after the main page.
        If scalingflag = True Then

            _scalingGrid = New DBDataGridView
            _scalingGrid.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(MelriZaCommonModule.ZoomFactor))
            AddHandler _scalingGrid.CurrentCellDirtyStateChanged, AddressOf CheckBoxValue_CheckedChanged
            _scalingGrid.Name = "ScalingGrid"
            ' Column names only need to be unique within one grid. Each page has its own grid, so
            ' the same names can recur on different pages.
            _scalingGrid.Columns.Add("PropertyS", Trim(AppContext.LoadPhrase("frmProp", "COL_PROP", Nothing)))
            _scalingGrid.Columns.Add("ButtS", "")
            ' No row of this grid gets a button cell, so the button column is hidden. The main,
            ' look, pot and command grids keep it at 30 pixels.
            _scalingGrid.Columns(_defaultMode).Visible = False

            SetPropGridCommonProperties(_scalingGrid)
            ' 16 rows, indices 0 to 15. The blocks below set rows out of index order, so check the
            ' count against the highest index, not against the last block.
            _scalingGrid.Rows.Add(16)
            _scalingGrid.TopLeftHeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "COL_NAME", Nothing))

            'num ecart-types
            _scalingGrid.Rows.Item(0).HeaderCell.Style.Font = stile
            _scalingGrid.Rows.Item(0).DefaultCellStyle.Font = stile
            ' Row 0 is the first of the bold editable rows of this page.
            _scalingGrid.Rows.Item(0).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT129", Nothing))
            _scalingGrid.Rows.Item(0).Cells(_valueColumn).ReadOnly = False
            _scalingGrid.Rows.Item(0).Visible = False

            'base 
            _scalingGrid.Rows.Item(1).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT80", Nothing))
            _scalingGrid.Rows.Item(1).Cells(_valueColumn).ReadOnly = True
            _scalingGrid.Rows.Item(1).Cells(_valueColumn).Style.BackColor = _scalingGrid.RowHeadersDefaultCellStyle.BackColor
            _scalingGrid.Rows.Item(1).Visible = False

            'Misura minima
            _scalingGrid.Rows.Item(3).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT81", Nothing))
            _scalingGrid.Rows.Item(3).Cells(_valueColumn).ReadOnly = True
            _scalingGrid.Rows.Item(3).Cells(_valueColumn).Style.BackColor = _scalingGrid.RowHeadersDefaultCellStyle.BackColor
            _scalingGrid.Rows.Item(3).Visible = False

            ' Rows 5 and 7 repeat the display pattern, each with its own label.
            _scalingGrid.Rows.Item(5).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT82", Nothing))
            _scalingGrid.Rows.Item(5).Cells(_valueColumn).ReadOnly = True
            _scalingGrid.Rows.Item(5).Cells(_valueColumn).Style.BackColor = _scalingGrid.RowHeadersDefaultCellStyle.BackColor
            _scalingGrid.Rows.Item(5).Visible = False

            _scalingGrid.Rows.Item(7).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT83", Nothing))
            _scalingGrid.Rows.Item(7).Cells(_valueColumn).ReadOnly = True
            _scalingGrid.Rows.Item(7).Cells(_valueColumn).Style.BackColor = _scalingGrid.RowHeadersDefaultCellStyle.BackColor
            _scalingGrid.Rows.Item(7).Visible = False


            'Fattore di conversione sottoinsieme A
            _scalingGrid.Rows.Item(9).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT84", Nothing))
            ' Six conversion choices, from keys LISTCONVDTB0 to LISTCONVDTB5. The first becomes
            ' the default value.
            Dim ConvFactorsA As New DataGridViewComboBoxCell
            ConvFactorsA.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LISTCONVDTB0", Nothing)))
            ConvFactorsA.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LISTCONVDTB1", Nothing)))
            ConvFactorsA.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LISTCONVDTB2", Nothing)))
            ConvFactorsA.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LISTCONVDTB3", Nothing)))
            ConvFactorsA.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LISTCONVDTB4", Nothing)))
            ConvFactorsA.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LISTCONVDTB5", Nothing)))
            ConvFactorsA.Value = ConvFactorsA.Items(0).ToString
            _scalingGrid.Rows.Item(9).Cells(_valueColumn) = ConvFactorsA
            ' ReadOnly is set after the combo replaces the text cell, so the user cannot open this
            ' list. Unlike the other read-only rows, row 9 gets no header back color.
            _scalingGrid.Rows.Item(9).Cells(_valueColumn).ReadOnly = True
            _scalingGrid.Rows.Item(9).Visible = False

            ' Row 11 is a display row like rows 1 to 7.
            _scalingGrid.Rows.Item(11).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT90", Nothing))
            _scalingGrid.Rows.Item(11).Cells(_valueColumn).ReadOnly = True
            _scalingGrid.Rows.Item(11).Cells(_valueColumn).Style.BackColor = _scalingGrid.RowHeadersDefaultCellStyle.BackColor
            _scalingGrid.Rows.Item(11).Visible = False

            'Fattore di conversione sottoinsieme B
            _scalingGrid.Rows.Item(13).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT92", Nothing))
            _scalingGrid.Rows.Item(13).Cells(_valueColumn).ReadOnly = True
            _scalingGrid.Rows.Item(13).Cells(_valueColumn).Style.BackColor = _scalingGrid.RowHeadersDefaultCellStyle.BackColor
            _scalingGrid.Rows.Item(13).Visible = False

            'penson threshold
            _scalingGrid.Rows.Item(2).HeaderCell.Style.Font = stile
            _scalingGrid.Rows.Item(2).DefaultCellStyle.Font = stile
            _scalingGrid.Rows.Item(2).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT85", Nothing))
            _scalingGrid.Rows.Item(2).Cells(_valueColumn).ReadOnly = False
            _scalingGrid.Rows.Item(2).Visible = False

            'penson offset
            _scalingGrid.Rows.Item(4).HeaderCell.Style.Font = stile
            _scalingGrid.Rows.Item(4).DefaultCellStyle.Font = stile
            _scalingGrid.Rows.Item(4).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT86", Nothing))
            _scalingGrid.Rows.Item(4).Cells(_valueColumn).ReadOnly = False
            _scalingGrid.Rows.Item(4).Visible = False

            'text power exp
            _scalingGrid.Rows.Item(6).HeaderCell.Style.Font = stile
            _scalingGrid.Rows.Item(6).DefaultCellStyle.Font = stile
            _scalingGrid.Rows.Item(6).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT87", Nothing))
            _scalingGrid.Rows.Item(6).Cells(_valueColumn).ReadOnly = False
            _scalingGrid.Rows.Item(6).Visible = False

            'text multiplication factor
            _scalingGrid.Rows.Item(8).HeaderCell.Style.Font = stile
            _scalingGrid.Rows.Item(8).DefaultCellStyle.Font = stile
            _scalingGrid.Rows.Item(8).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT88", Nothing))
            _scalingGrid.Rows.Item(8).Cells(_valueColumn).ReadOnly = False
            _scalingGrid.Rows.Item(8).Visible = False

            ' Row 10 is bold and editable, but it holds a combo instead of text.
            _scalingGrid.Rows.Item(10).HeaderCell.Style.Font = stile
            _scalingGrid.Rows.Item(10).DefaultCellStyle.Font = stile
            _scalingGrid.Rows.Item(10).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT89", Nothing))

            ' Conv2 uses the LISTCONV keys, which are a separate set from row 9's LISTCONVDTB
            ' keys. The two lists can differ in text even though both have six entries.
            Dim Conv2 As New DataGridViewComboBoxCell
            Conv2.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LISTCONV0", Nothing)))
            Conv2.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LISTCONV1", Nothing)))
            Conv2.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LISTCONV2", Nothing)))
            Conv2.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LISTCONV3", Nothing)))
            Conv2.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LISTCONV4", Nothing)))
            Conv2.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LISTCONV5", Nothing)))
            Conv2.Value = Conv2.Items(0).ToString
            _scalingGrid.Rows.Item(10).Cells(_valueColumn) = Conv2
            ' Set on the combo itself after it replaces the text cell, so this row's list stays
            ' open to the user.
            _scalingGrid.Rows.Item(10).Cells(_valueColumn).ReadOnly = False
            _scalingGrid.Rows.Item(10).Visible = False


            'text formato subset A
            _scalingGrid.Rows.Item(12).HeaderCell.Style.Font = stile
            _scalingGrid.Rows.Item(12).DefaultCellStyle.Font = stile
            ' Rows 12 and 14 are bold editable text rows.
            _scalingGrid.Rows.Item(12).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT91", Nothing))
            _scalingGrid.Rows.Item(12).Cells(_valueColumn).ReadOnly = False
            _scalingGrid.Rows.Item(12).Visible = False

            'text formato subset B
            _scalingGrid.Rows.Item(14).HeaderCell.Style.Font = stile
            _scalingGrid.Rows.Item(14).DefaultCellStyle.Font = stile
            _scalingGrid.Rows.Item(14).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT93", Nothing))

            _scalingGrid.Rows.Item(14).Cells(_valueColumn).ReadOnly = False
            _scalingGrid.Rows.Item(14).Visible = False


            'abilita test

            _scalingGrid.Rows.Item(15).HeaderCell.Style.Font = stile
            ' Row 15 is the last row and the only checkbox of this page.
            _scalingGrid.Rows.Item(15).DefaultCellStyle.Font = stile
            _scalingGrid.Rows.Item(15).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT94", Nothing))
            Dim chkEnCell As New DataGridViewCheckBoxCell
            _scalingGrid.Rows.Item(15).Cells(_valueColumn) = chkEnCell
            _scalingGrid.Rows.Item(15).Cells(_valueColumn).ReadOnly = False
            _scalingGrid.Rows.Item(15).Visible = False


            ' Example: if the FormStates entry allows editing but CondizioneRispettoADatabase
            ' equals 2, the Scaling page is still added, but its grid is disabled.
            If indice > -1 Then
                _scalingGrid.Enabled = MelriZaCommonModule.FormStates(indice).Modifica_Abilitata And FormController.ActiveControl.CondizioneRispettoADatabase <> 2
            End If


            contenitore = New TabPage("Scaling")
            contenitore.Name = "Scaling"
            ' The Scaling page takes its text from key TAB1.
            contenitore.Text = Trim(AppContext.LoadPhrase("frmProp", "TAB1", Nothing))
            s = contenitore.Name
            Prop.TabPages.Add(contenitore)
            Prop.TabPages.Item(s).Controls.Add(_scalingGrid)
            AddPropertyPageHandlers(_scalingGrid)
        End If


        ' The look page keeps the button column at 30 pixels because five of its rows carry
        ' buttons.
        If lookflag = True Then


            _appearanceGrid = New DBDataGridView

            _appearanceGrid.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(MelriZaCommonModule.ZoomFactor))

            'Tabella parametri
            AddHandler _appearanceGrid.CurrentCellDirtyStateChanged, AddressOf CheckBoxValue_CheckedChanged
            _appearanceGrid.Name = "LookGrid"
            _appearanceGrid.Columns.Add("PropertyL", Trim(AppContext.LoadPhrase("frmProp", "COL_PROP", Nothing)))
            _appearanceGrid.Columns.Add("ButtL", "")
            _appearanceGrid.Columns(_defaultMode).Width = 30
            SetPropGridCommonProperties(_appearanceGrid)
            ' 14 rows, indices 0 to 13, again filled out of index order.
            _appearanceGrid.Rows.Add(14)
            _appearanceGrid.TopLeftHeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "COL_NAME", Nothing))
            'assi e fondoscala

            'text  font dim
            _appearanceGrid.Rows.Item(0).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT95", Nothing))
            ' Row 0 is read-only but keeps the normal cell back color, unlike rows 2 to 8.
            _appearanceGrid.Rows.Item(0).Cells(_valueColumn).ReadOnly = True
            _appearanceGrid.Rows.Item(0).Visible = False

            'graph area color
            _appearanceGrid.Rows.Item(2).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT96", Nothing))
            ' Rows 2, 4, 6 and 8 are read-only display rows in the header color.
            _appearanceGrid.Rows.Item(2).Cells(_valueColumn).ReadOnly = True
            _appearanceGrid.Rows.Item(2).Cells(_valueColumn).Style.BackColor = _appearanceGrid.RowHeadersDefaultCellStyle.BackColor
            _appearanceGrid.Rows.Item(2).Visible = False

            'grid visibility
            _appearanceGrid.Rows.Item(4).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT97", Nothing))
            _appearanceGrid.Rows.Item(4).Cells(_valueColumn).ReadOnly = True
            _appearanceGrid.Rows.Item(4).Cells(_valueColumn).Style.BackColor = _appearanceGrid.RowHeadersDefaultCellStyle.BackColor
            _appearanceGrid.Rows.Item(4).Visible = False

            ' background color
            _appearanceGrid.Rows.Item(6).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT98", Nothing))
            _appearanceGrid.Rows.Item(6).Cells(_valueColumn).ReadOnly = True
            _appearanceGrid.Rows.Item(6).Cells(_valueColumn).Style.BackColor = _appearanceGrid.RowHeadersDefaultCellStyle.BackColor
            _appearanceGrid.Rows.Item(6).Visible = False


            ' bkg visibility
            _appearanceGrid.Rows.Item(8).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT99", Nothing))
            _appearanceGrid.Rows.Item(8).Cells(_valueColumn).ReadOnly = True
            _appearanceGrid.Rows.Item(8).Cells(_valueColumn).Style.BackColor = _appearanceGrid.RowHeadersDefaultCellStyle.BackColor
            _appearanceGrid.Rows.Item(8).Visible = False

            ' border visibility
            _appearanceGrid.Rows.Item(10).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT100", Nothing))
            _appearanceGrid.Rows.Item(10).Cells(_valueColumn).ReadOnly = True
            ' A two-entry list built from the CHK3 and CHK4 phrases. Row 11 below builds the same
            ' list in its own cell.
            Dim chkBorderEn As New DataGridViewComboBoxCell
            chkBorderEn.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "CHK3", Nothing)))
            chkBorderEn.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "CHK4", Nothing)))
            ' The default is Items(1), the CHK4 text, not the first entry.
            chkBorderEn.Value = chkBorderEn.Items(1).ToString
            _appearanceGrid.Rows.Item(10).Cells(_valueColumn) = chkBorderEn
            _appearanceGrid.Rows.Item(10).Visible = False

            ' background visibility

            _appearanceGrid.Rows.Item(12).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT101", Nothing))
            _appearanceGrid.Rows.Item(12).Cells(_valueColumn).ReadOnly = True
            _appearanceGrid.Rows.Item(12).Cells(_valueColumn).Style.BackColor = _appearanceGrid.RowHeadersDefaultCellStyle.BackColor
            ' Row 12 uses the CHK5 and CHK6 pair, the same pair row 13 uses.
            Dim chkBkgEn As New DataGridViewComboBoxCell
            chkBkgEn.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "CHK5", Nothing)))
            chkBkgEn.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "CHK6", Nothing)))
            ' The default is Items(1), the CHK6 text.
            chkBkgEn.Value = chkBkgEn.Items(1).ToString
            _appearanceGrid.Rows.Item(12).Cells(_valueColumn) = chkBkgEn
            _appearanceGrid.Rows.Item(12).Visible = False

            'text color
            _appearanceGrid.Rows.Item(1).HeaderCell.Style.Font = stile
            _appearanceGrid.Rows.Item(1).DefaultCellStyle.Font = stile
            _appearanceGrid.Rows.Item(1).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT102", Nothing))
            _appearanceGrid.Rows.Item(1).Cells(_valueColumn).ReadOnly = True
            _appearanceGrid.Rows.Item(1).Visible = False

            ' Rows 1, 3, 5, 7 and 9 each get a new button cell through bottchamL, following the
            ' one-cell-per-row rule of the main page.
            Dim bottchamL As New DataGridViewButtonCell
            bottchamL.Value = "..."
            Dim bottL As DataGridViewButtonCell = bottchamL
            _appearanceGrid.Rows.Item(1).Cells(_defaultMode) = bottL

            'border color
            _appearanceGrid.Rows.Item(3).HeaderCell.Style.Font = stile
            _appearanceGrid.Rows.Item(3).DefaultCellStyle.Font = stile
            _appearanceGrid.Rows.Item(3).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT103", Nothing))
            ' Row 3 follows row 1: read-only value plus its own button.
            _appearanceGrid.Rows.Item(3).Cells(_valueColumn).ReadOnly = True
            _appearanceGrid.Rows.Item(3).Visible = False

            bottchamL = New DataGridViewButtonCell
            bottchamL.Value = "..."
            Dim bottBC As DataGridViewButtonCell = bottchamL
            _appearanceGrid.Rows.Item(3).Cells(_defaultMode) = bottBC


            'background color
            _appearanceGrid.Rows.Item(5).HeaderCell.Style.Font = stile
            _appearanceGrid.Rows.Item(5).DefaultCellStyle.Font = stile
            _appearanceGrid.Rows.Item(5).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT104", Nothing))
            _appearanceGrid.Rows.Item(5).Cells(_valueColumn).ReadOnly = True
            _appearanceGrid.Rows.Item(5).Visible = False

            bottchamL = New DataGridViewButtonCell
            bottchamL.Value = "..."
            Dim bottBKC As DataGridViewButtonCell = bottchamL
            _appearanceGrid.Rows.Item(5).Cells(_defaultMode) = bottBKC

            'graph background color
            _appearanceGrid.Rows.Item(7).HeaderCell.Style.Font = stile
            _appearanceGrid.Rows.Item(7).DefaultCellStyle.Font = stile
            _appearanceGrid.Rows.Item(7).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT105", Nothing))
            _appearanceGrid.Rows.Item(7).Cells(_valueColumn).ReadOnly = True
            _appearanceGrid.Rows.Item(7).Visible = False

            bottchamL = New DataGridViewButtonCell
            bottchamL.Value = "..."
            Dim bottGKC As DataGridViewButtonCell = bottchamL
            _appearanceGrid.Rows.Item(7).Cells(_defaultMode) = bottGKC

            'graph borders color
            _appearanceGrid.Rows.Item(9).HeaderCell.Style.Font = stile
            _appearanceGrid.Rows.Item(9).DefaultCellStyle.Font = stile
            _appearanceGrid.Rows.Item(9).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT106", Nothing))
            _appearanceGrid.Rows.Item(9).Cells(_valueColumn).ReadOnly = True
            _appearanceGrid.Rows.Item(9).Visible = False

            bottchamL = New DataGridViewButtonCell
            bottchamL.Value = "..."
            Dim bottBC2 As DataGridViewButtonCell = bottchamL
            _appearanceGrid.Rows.Item(9).Cells(_defaultMode) = bottBC2

            'background visibility
            _appearanceGrid.Rows.Item(11).HeaderCell.Style.Font = stile
            _appearanceGrid.Rows.Item(11).DefaultCellStyle.Font = stile
            _appearanceGrid.Rows.Item(11).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT107", Nothing))
            Dim chkGraphBkgEn As New DataGridViewComboBoxCell
            chkGraphBkgEn.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "CHK3", Nothing)))
            chkGraphBkgEn.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "CHK4", Nothing)))
            ' Same CHK3/CHK4 list as row 10, defaulting to the CHK4 text.
            chkGraphBkgEn.Value = chkGraphBkgEn.Items(1).ToString
            _appearanceGrid.Rows.Item(11).Cells(_valueColumn) = chkGraphBkgEn
            _appearanceGrid.Rows.Item(11).Cells(_valueColumn).ReadOnly = False
            _appearanceGrid.Rows.Item(11).Visible = False

            'Graio visibility

            _appearanceGrid.Rows.Item(13).HeaderCell.Style.Font = stile
            _appearanceGrid.Rows.Item(13).DefaultCellStyle.Font = stile
            _appearanceGrid.Rows.Item(13).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT108", Nothing))
            Dim chkgren As New DataGridViewComboBoxCell
            chkgren.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "CHK5", Nothing)))
            chkgren.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "CHK6", Nothing)))
            ' Same CHK5/CHK6 list as row 12, defaulting to the CHK6 text.
            chkgren.Value = chkgren.Items(1).ToString
            _appearanceGrid.Rows.Item(13).Cells(_valueColumn) = chkgren
            _appearanceGrid.Rows.Item(13).Cells(_valueColumn).ReadOnly = False
            _appearanceGrid.Rows.Item(13).Visible = False


            If indice > -1 Then
                _appearanceGrid.Enabled = MelriZaCommonModule.FormStates(indice).Modifica_Abilitata And FormController.ActiveControl.CondizioneRispettoADatabase <> 2
            End If

            contenitore = New TabPage("Look")
            contenitore.Name = "Look"
            ' The Look page takes its text from key TAB2.
            contenitore.Text = Trim(AppContext.LoadPhrase("frmProp", "TAB2", Nothing))
            s = contenitore.Name
            Prop.TabPages.Add(contenitore)
            Prop.TabPages.Item(s).Controls.Add(_appearanceGrid)
            AddPropertyPageHandlers(_appearanceGrid)


        End If

        ' The LED page hides the button column because none of its rows gets a button cell.
        If ledflag = True Then

            _ledGrid = New DBDataGridView
            _ledGrid.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(MelriZaCommonModule.ZoomFactor))
            AddHandler _ledGrid.CurrentCellDirtyStateChanged, AddressOf CheckBoxValue_CheckedChanged
            _ledGrid.Name = "LedGrid"
            _ledGrid.Columns.Add("PropertyLed", Trim(AppContext.LoadPhrase("frmProp", "COL_PROP", Nothing)))
            _ledGrid.Columns.Add("ButtLed", "")
            _ledGrid.Columns(_defaultMode).Visible = False

            SetPropGridCommonProperties(_ledGrid)
            ' 9 rows, indices 0 to 8. Row 8 is set before rows 1 to 7.
            _ledGrid.Rows.Add(9)
            _ledGrid.TopLeftHeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "COL_NAME", Nothing))

            ' Main title
            _ledGrid.Rows.Item(0).HeaderCell.Style.Font = stile
            _ledGrid.Rows.Item(0).DefaultCellStyle.Font = stile
            _ledGrid.Rows.Item(0).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT109", Nothing))

            ' Six LED colours from the LED_ keys. The default is Items(0), the LED_RED text.
            Dim LEdColorChoice As New DataGridViewComboBoxCell
            LEdColorChoice.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LED_RED", Nothing)))
            LEdColorChoice.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LED_ORANGE", Nothing)))
            LEdColorChoice.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LED_YELLOW", Nothing)))
            LEdColorChoice.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LED_GREEN", Nothing)))
            LEdColorChoice.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LED_BLUE", Nothing)))
            LEdColorChoice.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "LED_MAGENTA", Nothing)))
            LEdColorChoice.Value = LEdColorChoice.Items(0).ToString
            _ledGrid.Rows.Item(0).Cells(_valueColumn) = LEdColorChoice
            _ledGrid.Rows.Item(0).Cells(_valueColumn).ReadOnly = False
            _ledGrid.Rows.Item(0).Visible = False

            'visibile
            _ledGrid.Rows.Item(8).HeaderCell.Style.Font = stile
            _ledGrid.Rows.Item(8).DefaultCellStyle.Font = stile
            _ledGrid.Rows.Item(8).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT130", Nothing))
            _ledGrid.Rows.Item(8).Cells(_valueColumn).ReadOnly = False
            _ledGrid.Rows.Item(8).Visible = False

            ' tipo allarme
            _ledGrid.Rows.Item(1).HeaderCell.Style.Font = stile
            _ledGrid.Rows.Item(1).DefaultCellStyle.Font = stile
            _ledGrid.Rows.Item(1).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT110", Nothing))
            Dim AlarmType As New DataGridViewComboBoxCell
            AlarmType.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "ALARMBETWEEN0", Nothing)))
            AlarmType.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "ALARMBETWEEN1", Nothing)))
            AlarmType.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "ALARMBETWEEN2", Nothing)))
            AlarmType.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "ALARMBETWEEN3", Nothing)))
            AlarmType.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "ALARMBETWEEN4", Nothing)))
            AlarmType.Value = AlarmType.Items(0).ToString
            _ledGrid.Rows.Item(1).Cells(_valueColumn) = AlarmType
            _ledGrid.Rows.Item(1).Cells(_valueColumn).ReadOnly = False
            _ledGrid.Rows.Item(1).Visible = False


            ' soglia 1
            _ledGrid.Rows.Item(2).HeaderCell.Style.Font = stile
            _ledGrid.Rows.Item(2).DefaultCellStyle.Font = stile
            _ledGrid.Rows.Item(2).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT111", Nothing))
            _ledGrid.Rows.Item(2).Cells(_valueColumn).ReadOnly = False
            _ledGrid.Rows.Item(2).Visible = False

            'soglia 2
            _ledGrid.Rows.Item(3).HeaderCell.Style.Font = stile
            _ledGrid.Rows.Item(3).DefaultCellStyle.Font = stile
            _ledGrid.Rows.Item(3).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT112", Nothing))
            _ledGrid.Rows.Item(3).Cells(_valueColumn).ReadOnly = False
            _ledGrid.Rows.Item(3).Visible = False

            'Led visible
            _ledGrid.Rows.Item(4).HeaderCell.Style.Font = stile
            _ledGrid.Rows.Item(4).DefaultCellStyle.Font = stile
            _ledGrid.Rows.Item(4).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT125", Nothing))
            Dim chkLEDen As New DataGridViewCheckBoxCell
            _ledGrid.Rows.Item(4).Cells(_valueColumn) = chkLEDen
            _ledGrid.Rows.Item(4).Cells(_valueColumn).ReadOnly = False
            _ledGrid.Rows.Item(4).Visible = False

            ' background off color
            _ledGrid.Rows.Item(5).HeaderCell.Style.Font = stile
            _ledGrid.Rows.Item(5).DefaultCellStyle.Font = stile
            _ledGrid.Rows.Item(5).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT113", Nothing))
            _ledGrid.Rows.Item(5).Cells(_valueColumn).ReadOnly = False
            _ledGrid.Rows.Item(5).Visible = False

            'Led Border
            _ledGrid.Rows.Item(6).HeaderCell.Style.Font = stile
            _ledGrid.Rows.Item(6).DefaultCellStyle.Font = stile
            _ledGrid.Rows.Item(6).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT126", Nothing))
            Dim chkLEDBorder As New DataGridViewCheckBoxCell
            _ledGrid.Rows.Item(6).Cells(_valueColumn) = chkLEDBorder
            _ledGrid.Rows.Item(6).Cells(_valueColumn).ReadOnly = False
            _ledGrid.Rows.Item(6).Visible = False

            ' background on color
            _ledGrid.Rows.Item(7).HeaderCell.Style.Font = stile
            _ledGrid.Rows.Item(7).DefaultCellStyle.Font = stile
            _ledGrid.Rows.Item(7).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT128", Nothing))

            _ledGrid.Rows.Item(7).Cells(_valueColumn).ReadOnly = False
            _ledGrid.Rows.Item(7).Visible = False

            If indice > -1 Then
                _ledGrid.Enabled = MelriZaCommonModule.FormStates(indice).Modifica_Abilitata And FormController.ActiveControl.CondizioneRispettoADatabase <> 2
            End If

            contenitore = New TabPage("Led")
            contenitore.Name = "Led"
            ' The Led page takes its text from key TAB3.
            contenitore.Text = Trim(AppContext.LoadPhrase("frmProp", "TAB3", Nothing))
            s = contenitore.Name
            Prop.TabPages.Add(contenitore)
            Prop.TabPages.Item(s).Controls.Add(_ledGrid)
            AddPropertyPageHandlers(_ledGrid)


        End If

        ' The gauge page has no combo, checkbox or button cells. Every value is a plain text cell.
        If gaugeflag = True Then

            _limitsGrid = New DBDataGridView
            _limitsGrid.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(MelriZaCommonModule.ZoomFactor))
            AddHandler _limitsGrid.CurrentCellDirtyStateChanged, AddressOf CheckBoxValue_CheckedChanged
            _limitsGrid.Name = "GaugeGrid"
            _limitsGrid.Columns.Add("PropertyGauge", Trim(AppContext.LoadPhrase("frmProp", "COL_PROP", Nothing)))
            _limitsGrid.Columns.Add("ButtGauge", "")
            _limitsGrid.Columns(_defaultMode).Visible = False


            SetPropGridCommonProperties(_limitsGrid)
            ' 11 rows, indices 0 to 10.
            _limitsGrid.Rows.Add(11)
            _limitsGrid.TopLeftHeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "COL_NAME", Nothing))


            'tipo selezionato: tick oppure value
            _limitsGrid.Rows.Item(0).HeaderCell.Style.Font = stile
            _limitsGrid.Rows.Item(0).DefaultCellStyle.Font = stile

            _limitsGrid.Rows.Item(0).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT140", Nothing))
            _limitsGrid.Rows.Item(0).Cells(_valueColumn).ReadOnly = False

            _limitsGrid.Rows.Item(0).Visible = False

            ' numero ticks
            _limitsGrid.Rows.Item(5).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT155", Nothing))
            ' BackColor comes before ReadOnly here, the reverse of the other pages. Both act on
            ' the same cell, so the order has no effect.
            _limitsGrid.Rows.Item(5).Cells(_valueColumn).Style.BackColor = _limitsGrid.RowHeadersDefaultCellStyle.BackColor
            _limitsGrid.Rows.Item(5).Cells(_valueColumn).ReadOnly = True
            _limitsGrid.Rows.Item(5).Visible = False

            ' first label
            _limitsGrid.Rows.Item(6).HeaderCell.Style.Font = stile
            _limitsGrid.Rows.Item(6).DefaultCellStyle.Font = stile
            _limitsGrid.Rows.Item(6).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT156", Nothing))
            _limitsGrid.Rows.Item(6).Cells(_valueColumn).ReadOnly = False
            _limitsGrid.Rows.Item(6).Visible = False

            ' value label
            _limitsGrid.Rows.Item(7).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT157", Nothing))
            _limitsGrid.Rows.Item(7).Cells(_valueColumn).Style.BackColor = _limitsGrid.RowHeadersDefaultCellStyle.BackColor
            _limitsGrid.Rows.Item(7).Cells(_valueColumn).ReadOnly = True
            _limitsGrid.Rows.Item(7).Visible = False

            ' interval label
            _limitsGrid.Rows.Item(8).HeaderCell.Style.Font = stile
            _limitsGrid.Rows.Item(8).DefaultCellStyle.Font = stile
            _limitsGrid.Rows.Item(8).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT158", Nothing))
            _limitsGrid.Rows.Item(8).Cells(_valueColumn).ReadOnly = False
            _limitsGrid.Rows.Item(8).Visible = False


            ' thermo=true, needle=false
            _limitsGrid.Rows.Item(1).HeaderCell.Style.Font = stile
            _limitsGrid.Rows.Item(1).DefaultCellStyle.Font = stile
            _limitsGrid.Rows.Item(1).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT141", Nothing))
            _limitsGrid.Rows.Item(1).Cells(_valueColumn).ReadOnly = False
            _limitsGrid.Rows.Item(1).Visible = False

            ' bar's height
            _limitsGrid.Rows.Item(2).HeaderCell.Style.Font = stile
            _limitsGrid.Rows.Item(2).DefaultCellStyle.Font = stile
            _limitsGrid.Rows.Item(2).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT142", Nothing))
            _limitsGrid.Rows.Item(2).Cells(_valueColumn).ReadOnly = False
            _limitsGrid.Rows.Item(2).Visible = False


            'bar's color
            _limitsGrid.Rows.Item(3).HeaderCell.Style.Font = stile
            _limitsGrid.Rows.Item(3).DefaultCellStyle.Font = stile
            _limitsGrid.Rows.Item(3).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT143", Nothing))
            _limitsGrid.Rows.Item(3).Cells(_valueColumn).ReadOnly = False
            _limitsGrid.Rows.Item(3).Visible = False


            'needle's color
            _limitsGrid.Rows.Item(4).HeaderCell.Style.Font = stile
            _limitsGrid.Rows.Item(4).DefaultCellStyle.Font = stile
            _limitsGrid.Rows.Item(4).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT144", Nothing))
            _limitsGrid.Rows.Item(4).Cells(_valueColumn).ReadOnly = False
            _limitsGrid.Rows.Item(4).Visible = False

            'display's color
            _limitsGrid.Rows.Item(9).HeaderCell.Style.Font = stile
            _limitsGrid.Rows.Item(9).DefaultCellStyle.Font = stile
            _limitsGrid.Rows.Item(9).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT146", Nothing))
            _limitsGrid.Rows.Item(9).Cells(_valueColumn).ReadOnly = False
            _limitsGrid.Rows.Item(9).Visible = False

            'units' color
            _limitsGrid.Rows.Item(10).HeaderCell.Style.Font = stile
            _limitsGrid.Rows.Item(10).DefaultCellStyle.Font = stile
            _limitsGrid.Rows.Item(10).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT145", Nothing))
            _limitsGrid.Rows.Item(10).Cells(_valueColumn).ReadOnly = False
            _limitsGrid.Rows.Item(10).Visible = False


            If indice > -1 Then
                _limitsGrid.Enabled = MelriZaCommonModule.FormStates(indice).Modifica_Abilitata And FormController.ActiveControl.CondizioneRispettoADatabase <> 2
            End If

            contenitore = New TabPage("Gauge")
            contenitore.Name = "Gauge"
            ' The Gauge page uses TAB6 although it is added after Led. Page text keys run TAB0,
            ' TAB1, TAB2, TAB3, TAB6, TAB4, TAB5, TAB7 in the order pages are added.
            contenitore.Text = Trim(AppContext.LoadPhrase("frmProp", "TAB6", Nothing))
            s = contenitore.Name
            Prop.TabPages.Add(contenitore)
            Prop.TabPages.Item(s).Controls.Add(_limitsGrid)
            AddPropertyPageHandlers(_limitsGrid)


        End If

        ' The pot page keeps the button column at 30 pixels because row 12 carries a "..." button.
        If potflag = True Then

            _potGrid = New DBDataGridView
            _potGrid.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(MelriZaCommonModule.ZoomFactor))

            AddHandler _potGrid.CurrentCellDirtyStateChanged, AddressOf CheckBoxValue_CheckedChanged
            _potGrid.Name = "PotGrid"
            _potGrid.Columns.Add("PropertyPot", Trim(AppContext.LoadPhrase("frmProp", "COL_PROP", Nothing)))
            _potGrid.Columns.Add("ButtPot", "")
            _potGrid.Columns(_defaultMode).Width = 30

            SetPropGridCommonProperties(_potGrid)
            ' 14 rows, indices 0 to 13.
            _potGrid.Rows.Add(14)
            _potGrid.TopLeftHeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "COL_NAME", Nothing))

            ' Row 0 offers seven choices, from OPT10 to OPT16, and defaults to the OPT10 text.
            _potGrid.Rows.Item(0).HeaderCell.Style.Font = stile
            _potGrid.Rows.Item(0).DefaultCellStyle.Font = stile

            _potGrid.Rows.Item(0).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT114", Nothing))
            Dim ClassiAtt As New DataGridViewComboBoxCell
            ClassiAtt.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "OPT10", Nothing)))
            ClassiAtt.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "OPT11", Nothing)))
            ClassiAtt.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "OPT12", Nothing)))
            ClassiAtt.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "OPT13", Nothing)))
            ClassiAtt.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "OPT14", Nothing)))
            ClassiAtt.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "OPT15", Nothing)))
            ClassiAtt.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "OPT16", Nothing)))


            ClassiAtt.Value = ClassiAtt.Items(0).ToString
            _potGrid.Rows.Item(0).Cells(_valueColumn) = ClassiAtt
            _potGrid.Rows.Item(0).Cells(_valueColumn).ReadOnly = False
            _potGrid.Rows.Item(0).Visible = False

            'single value? or average?
            _potGrid.Rows.Item(8).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT115", Nothing))
            Dim chkSingPoint As New DataGridViewCheckBoxCell
            _potGrid.Rows.Item(8).Cells(_valueColumn) = chkSingPoint
            ' ReadOnly follows the checkbox assignment, so it applies to the checkbox itself.
            _potGrid.Rows.Item(8).Cells(_valueColumn).ReadOnly = True
            _potGrid.Rows.Item(8).Cells(_valueColumn).Style.BackColor = _potGrid.RowHeadersDefaultCellStyle.BackColor
            _potGrid.Rows.Item(8).Visible = False


            'singlepointEnabled
            _potGrid.Rows.Item(9).HeaderCell.Style.Font = stile
            _potGrid.Rows.Item(9).DefaultCellStyle.Font = stile
            _potGrid.Rows.Item(9).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT115", Nothing))
            Dim chkSingPointEn As New DataGridViewCheckBoxCell
            _potGrid.Rows.Item(9).Cells(_valueColumn) = chkSingPointEn
            _potGrid.Rows.Item(9).Cells(_valueColumn).ReadOnly = False
            _potGrid.Rows.Item(9).Visible = False

            'verticale o orizzontale'

            _potGrid.Rows.Item(1).Cells(_valueColumn).ReadOnly = False
            _potGrid.Rows.Item(1).Visible = False


            _potGrid.Rows.Item(1).HeaderCell.Style.Font = stile
            _potGrid.Rows.Item(1).DefaultCellStyle.Font = stile
            _potGrid.Rows.Item(1).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT116", Nothing))
            Dim chkHorVert As New DataGridViewComboBoxCell
            chkHorVert.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "CHK2", Nothing)))
            ' CHK2 is added before CHK1, so index 0 is the CHK2 text and the default Items(1) is
            ' the CHK1 text.
            chkHorVert.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "CHK1", Nothing)))

            chkHorVert.Value = chkHorVert.Items(1).ToString
            _potGrid.Rows.Item(1).Cells(_valueColumn) = chkHorVert
            ' This is the ReadOnly setting that takes effect. It is made on the combo cell, while
            ' the earlier one was made on the text cell the combo replaced.
            _potGrid.Rows.Item(1).Cells(_valueColumn).ReadOnly = False

            _potGrid.Rows.Item(1).Visible = False


            'Centro di rotazione

            _potGrid.Rows.Item(2).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT166", Nothing))
            _potGrid.Rows.Item(2).Cells(_valueColumn).Style.BackColor = _potGrid.RowHeadersDefaultCellStyle.BackColor
            _potGrid.Rows.Item(2).Cells(_valueColumn).ReadOnly = True
            _potGrid.Rows.Item(2).Visible = False


            'numero gradi
            _potGrid.Rows.Item(3).HeaderCell.Style.Font = stile
            _potGrid.Rows.Item(3).DefaultCellStyle.Font = stile
            _potGrid.Rows.Item(3).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT36", Nothing))

            _potGrid.Rows.Item(3).Cells(_valueColumn).ReadOnly = False
            _potGrid.Rows.Item(3).Visible = False

            'vMax
            _potGrid.Rows.Item(4).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT167", Nothing))
            _potGrid.Rows.Item(4).Cells(_valueColumn).Style.BackColor = _potGrid.RowHeadersDefaultCellStyle.BackColor
            _potGrid.Rows.Item(4).Cells(_valueColumn).ReadOnly = True
            _potGrid.Rows.Item(4).Visible = False

            'VMin

            _potGrid.Rows.Item(5).HeaderCell.Style.Font = stile
            _potGrid.Rows.Item(5).DefaultCellStyle.Font = stile
            _potGrid.Rows.Item(5).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT37", Nothing))
            _potGrid.Rows.Item(5).Cells(_valueColumn).ReadOnly = False
            _potGrid.Rows.Item(5).Visible = False


            'middle label
            _potGrid.Rows.Item(6).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT119", Nothing))
            _potGrid.Rows.Item(6).Cells(_valueColumn).ReadOnly = True
            _potGrid.Rows.Item(6).Cells(_valueColumn).Style.BackColor = _potGrid.RowHeadersDefaultCellStyle.BackColor
            _potGrid.Rows.Item(6).Visible = False

            _potGrid.Rows.Item(7).HeaderCell.Style.Font = stile
            _potGrid.Rows.Item(7).DefaultCellStyle.Font = stile
            _potGrid.Rows.Item(7).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT119", Nothing))
            _potGrid.Rows.Item(7).Cells(_valueColumn).ReadOnly = False
            _potGrid.Rows.Item(7).Visible = False

            'capsule color
            _potGrid.Rows.Item(11).HeaderCell.Style.Font = stile
            _potGrid.Rows.Item(11).DefaultCellStyle.Font = stile
            _potGrid.Rows.Item(11).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT120", Nothing))
            Dim chkcapsulecolor As New DataGridViewCheckBoxCell
            _potGrid.Rows.Item(11).Cells(_valueColumn) = chkcapsulecolor
            _potGrid.Rows.Item(11).Cells(_valueColumn).ReadOnly = False
            _potGrid.Rows.Item(11).Visible = False

            'capsulevisibility
            _potGrid.Rows.Item(10).HeaderCell.Style.Font = stile
            _potGrid.Rows.Item(10).DefaultCellStyle.Font = stile
            _potGrid.Rows.Item(10).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT121", Nothing))
            Dim chkcapsulevisible As New DataGridViewCheckBoxCell
            _potGrid.Rows.Item(10).Cells(_valueColumn) = chkcapsulevisible
            _potGrid.Rows.Item(10).Cells(_valueColumn).ReadOnly = False
            _potGrid.Rows.Item(10).Visible = False

            'correction type
            _potGrid.Rows.Item(12).HeaderCell.Style.Font = stile
            _potGrid.Rows.Item(12).DefaultCellStyle.Font = stile
            _potGrid.Rows.Item(12).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT122", Nothing))
            _potGrid.Rows.Item(12).Cells(_valueColumn).ReadOnly = False
            _potGrid.Rows.Item(12).Visible = False

            ' This bottcham is local to the pot block. The variable of the same name in the main
            ' block lives in a sibling If block, so the two never clash.
            Dim bottcham As New DataGridViewButtonCell
            bottcham.Value = "..."
            Dim bottCapsule As DataGridViewButtonCell = bottcham
            _potGrid.Rows.Item(12).Cells(_defaultMode) = bottCapsule

            'correction value
            _potGrid.Rows.Item(13).HeaderCell.Style.Font = stile
            _potGrid.Rows.Item(13).DefaultCellStyle.Font = stile
            _potGrid.Rows.Item(13).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TXT123", Nothing))

            Dim comboItems As New DataGridViewComboBoxCell
            ' ord is the numeric suffix of the next key to read, starting at 0.
            Dim ord As Byte = 0
            Dim stringa As String
            ' continua starts False, and the first lookup decides whether the loop runs at all. If
            ' the key with suffix 0 is missing, the list stays empty.
            Dim continua As Boolean = False
            ' The empty string is replaced by the first lookup on the next line.
            stringa = ""
            ' Keys are built as LISTCORRTDTB0, LISTCORRTDTB1 and so on. Format(ord, "#0") adds no
            ' padding, so ord 10 gives LISTCORRTDTB10.
            stringa = EvneZa.GetMenuItem(AppContext.LanguageData, "frmProp", MelriZaCommonModule.OperatorName, "LISTCORRTDTB" & Format(ord, "#0"), "", Nothing, continua)
            ' The loop ends only when the lookup leaves continua False, so the list length comes
            ' from how many consecutive keys exist, not from a fixed count. A gap in the numbering
            ' ends the list at the gap.
            Do While continua
                ' Example: with keys 0 to 3 present, ord runs 0, 1, 2, 3, four items are added,
                ' and the lookup for ord 4 leaves continua False. Items go in as returned, without
                ' the Trim used for the LoadPhrase lists.
                comboItems.Items.Add(stringa)
                ' ord is a Byte, so a 256th entry would overflow and throw OverflowException.
                ord = ord + 1
                stringa = EvneZa.GetMenuItem(AppContext.LanguageData, "frmProp", MelriZaCommonModule.OperatorName, "LISTCORRTDTB" & Format(ord, "#0"), "", Nothing, continua)
            Loop


            ' Items(1) is the second entry read by the loop above. At least two LISTCORRTDTB
            ' entries must exist, or this line throws ArgumentOutOfRangeException.
            comboItems.Value = comboItems.Items(1).ToString
            ' The combo, holding its second entry as its value, replaces row 13's text cell.
            _potGrid.Rows.Item(13).Cells(_valueColumn) = comboItems
            ' The correction list is shown read-only, with its tooltip as the explanation.
            _potGrid.Rows.Item(13).Cells(_valueColumn).ReadOnly = True
            ' The tooltip text is used as returned, without the Trim applied to labels.
            _potGrid.Rows.Item(13).Cells(_valueColumn).ToolTipText = AppContext.LoadPhrase("frmProp", "TOOLTIP_CORRECTIONTYPE", Nothing)

            ' Every row of the pot page starts hidden, this one included.
            _potGrid.Rows.Item(13).Visible = False


            If indice > -1 Then
                _potGrid.Enabled = MelriZaCommonModule.FormStates(indice).Modifica_Abilitata And FormController.ActiveControl.CondizioneRispettoADatabase <> 2
            End If

            contenitore = New TabPage("Pot")
            contenitore.Name = "Pot"
            ' The Pot page takes its text from key TAB4.
            contenitore.Text = Trim(AppContext.LoadPhrase("frmProp", "TAB4", Nothing))
            s = contenitore.Name
            Prop.TabPages.Add(contenitore)
            Prop.TabPages.Item(s).Controls.Add(_potGrid)
            AddPropertyPageHandlers(_potGrid)


        End If

        ' The hue row reads FormController.ActiveControl directly, outside the indice check. An
        ' active control must therefore exist whenever commandFlag is True, even if indice is
        ' negative.
        If commandFlag = True Then

            _commandGrid = New DBDataGridView
            _commandGrid.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(MelriZaCommonModule.ZoomFactor))

            AddHandler _commandGrid.CurrentCellDirtyStateChanged, AddressOf CheckBoxValue_CheckedChanged
            _commandGrid.Name = "CommandGrid"
            _commandGrid.Columns.Add("PropertyCommand", Trim(AppContext.LoadPhrase("frmProp", "COL_PROP", Nothing)))
            ' ButtM repeats a column name of the main grid, and the slider grid later reuses
            ' PropertyCommand. Names only need to be unique within one grid.
            _commandGrid.Columns.Add("ButtM", "")
            _commandGrid.Columns(_defaultMode).Width = 30
            ' Visible is set explicitly here, although a newly added column is already visible.
            _commandGrid.Columns(_defaultMode).Visible = True


            SetPropGridCommonProperties(_commandGrid)
            ' 7 rows, indices 0 to 6.
            _commandGrid.Rows.Add(7)
            _commandGrid.TopLeftHeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "COL_NAME", Nothing))


            ' Row 0 holds an editable checkbox.
            _commandGrid.Rows.Item(0).HeaderCell.Style.Font = stile
            _commandGrid.Rows.Item(0).DefaultCellStyle.Font = stile
            _commandGrid.Rows.Item(0).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "LABEL_COMMANDENABLE", Nothing))
            Dim chkCommandEnableGui As New DataGridViewCheckBoxCell
            _commandGrid.Rows.Item(0).Cells(_valueColumn) = chkCommandEnableGui
            _commandGrid.Rows.Item(0).Cells(_valueColumn).ReadOnly = False
            ' Unlike the other pages, most command rows start visible. Only rows 5 and 6 start
            ' hidden.
            _commandGrid.Rows.Item(0).Visible = True


            ' Rows 1 and 2 are plain editable text rows, labelled from LABEL_COMMANDVALUE_ON and
            ' LABEL_COMMANDVALUE_OFF.
            _commandGrid.Rows.Item(1).HeaderCell.Style.Font = stile
            _commandGrid.Rows.Item(1).DefaultCellStyle.Font = stile
            _commandGrid.Rows.Item(1).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "LABEL_COMMANDVALUE_ON", Nothing))

            _commandGrid.Rows.Item(1).Cells(_valueColumn).ReadOnly = False

            _commandGrid.Rows.Item(1).Visible = True

            _commandGrid.Rows.Item(2).HeaderCell.Style.Font = stile
            _commandGrid.Rows.Item(2).DefaultCellStyle.Font = stile
            _commandGrid.Rows.Item(2).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "LABEL_COMMANDVALUE_OFF", Nothing))

            _commandGrid.Rows.Item(2).Cells(_valueColumn).ReadOnly = False

            _commandGrid.Rows.Item(2).Visible = True

            _commandGrid.Rows.Item(3).HeaderCell.Style.Font = stile
            _commandGrid.Rows.Item(3).DefaultCellStyle.Font = stile
            _commandGrid.Rows.Item(3).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "LABEL_COMMANDIMAGE_TYPE", Nothing))
            ' Two image types, from COMMANDIMAGE_BUTTON and COMMANDIMAGE_SWITCH. Items(0), the
            ' button text, is the default.
            Dim comboItemsTypes As New DataGridViewComboBoxCell
            comboItemsTypes.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "COMMANDIMAGE_BUTTON", Nothing)))
            comboItemsTypes.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "COMMANDIMAGE_SWITCH", Nothing)))

            comboItemsTypes.Value = comboItemsTypes.Items(0).ToString
            _commandGrid.Rows.Item(3).Cells(_valueColumn) = comboItemsTypes
            _commandGrid.Rows.Item(3).Cells(_valueColumn).ReadOnly = False

            _commandGrid.Rows.Item(3).Visible = True

            _commandGrid.Rows.Item(4).HeaderCell.Style.Font = stile
            _commandGrid.Rows.Item(4).DefaultCellStyle.Font = stile
            _commandGrid.Rows.Item(4).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "LABEL_COMMANDSHORTCUT", Nothing))
            ' The list ends with ten items: "-" followed by nine phrase entries.
            Dim comboShortcuts As New DataGridViewComboBoxCell
            ' One-element argument array reused for every lookup. Its element is overwritten
            ' before each call.
            Dim myStr(0) As String
            comboShortcuts.Items.Add("-")
            ' An Integer loop here, where the main page used Byte loops; either type covers 1 to
            ' 9.
            For index As Integer = 1 To 9
                ' Traced: Str(5) gives " 5", and Trim leaves "5" as the argument passed to the
                ' phrase lookup.
                myStr(0) = Trim(Str(index))
                ' Index 0 is "-", and index n from 1 to 9 is the COMMANDSHORTCUT text formatted
                ' with the digit n. An item's position therefore equals its digit.
                comboShortcuts.Items.Add(Trim(AppContext.LoadPhrase("frmProp", "COMMANDSHORTCUT", myStr)))
            Next
            ' The default is "-", a literal string not taken from the language data.
            comboShortcuts.Value = comboShortcuts.Items(0).ToString
            _commandGrid.Rows.Item(4).Cells(_valueColumn) = comboShortcuts
            _commandGrid.Rows.Item(4).Cells(_valueColumn).ReadOnly = False

            _commandGrid.Rows.Item(4).Visible = True

            ' Row 5 is an editable text row that starts hidden.
            _commandGrid.Rows.Item(5).HeaderCell.Style.Font = stile
            _commandGrid.Rows.Item(5).DefaultCellStyle.Font = stile
            _commandGrid.Rows.Item(5).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "LABEL_COMMANDSIZE", Nothing))


            _commandGrid.Rows.Item(5).Cells(_valueColumn).ReadOnly = False

            _commandGrid.Rows.Item(5).Visible = False


            ' Row 6 shows the command hue both as a value and as a color swatch.
            _commandGrid.Rows.Item(6).HeaderCell.Style.Font = stile
            _commandGrid.Rows.Item(6).DefaultCellStyle.Font = stile
            _commandGrid.Rows.Item(6).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "LABEL_COMMANDHUE", Nothing))

            ' This is the only button on the command page, which is why the button column stays
            ' visible.
            Dim bottchamCmm As New DataGridViewButtonCell
            bottchamCmm.Value = "..."
            Dim bottBlink As DataGridViewButtonCell = bottchamCmm
            ' The hue button is the only editable part of this row, because the value cell is set
            ' read-only below.
            _commandGrid.Rows.Item(6).Cells(_defaultMode) = bottBlink

            ' The swatch is the average color GetAverageColor returns for the hue-shifted
            ' pressedQFlat image. The four size arguments are a quarter and a half of its width
            ' and height, e.g. 10, 20, 10, 20 for a 40 by 40 image. CInt rounds halves to even, so
            ' a width of 10 gives 2 and 5.
            _commandGrid.Rows.Item(6).Cells(_valueColumn).Style.BackColor = (GetAverageColor(ChangeHue(FormController.ActiveControl.CommandHue, My.Resources.pressedQFlat), CInt(My.Resources.pressedQFlat.Width * 0.25), CInt(My.Resources.pressedQFlat.Width * 0.5), CInt(My.Resources.pressedQFlat.Height * 0.25), CInt(My.Resources.pressedQFlat.Height * 0.5)))
            ' The cell holds the raw hue while its back color shows the result. Both come from the
            ' same CommandHue and must change together.
            _commandGrid.Rows.Item(6).Cells(_valueColumn).Value = FormController.ActiveControl.CommandHue
            _commandGrid.Rows.Item(6).Cells(_valueColumn).ReadOnly = True

            _commandGrid.Rows.Item(6).Visible = False

            ' Disabling the grid also blocks the hue button of row 6, since that button is one of
            ' its cells.
            If indice > -1 Then
                _commandGrid.Enabled = MelriZaCommonModule.FormStates(indice).Modifica_Abilitata And FormController.ActiveControl.CondizioneRispettoADatabase <> 2
            End If

            contenitore = New TabPage("CommandP")
            contenitore.Name = "CommandP"
            ' The CommandP page takes its text from key TAB5.
            contenitore.Text = Trim(AppContext.LoadPhrase("frmProp", "TAB5", Nothing))
            s = contenitore.Name
            Prop.TabPages.Add(contenitore)
            Prop.TabPages.Item(s).Controls.Add(_commandGrid)
            AddPropertyPageHandlers(_commandGrid)
        End If


        ' The custom slider page has no buttons, so its button column is hidden, as on the
        ' scaling, LED and gauge pages.
        If customSliderSettingsFlag = True Then

            _sliderGrid = New DBDataGridView

            _sliderGrid.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(MelriZaCommonModule.ZoomFactor))

            AddHandler _sliderGrid.CurrentCellDirtyStateChanged, AddressOf CheckBoxValue_CheckedChanged
            _sliderGrid.Name = "CustomSliderSettingsGrid"

            _sliderGrid.Columns.Add("PropertyCommand", Trim(AppContext.LoadPhrase("frmProp", "COL_PROP", Nothing)))
            _sliderGrid.Columns.Add("ButtCommand", "")
            _sliderGrid.Columns(_defaultMode).Visible = False

            SetPropGridCommonProperties(_sliderGrid)
            ' 5 rows, indices 0 to 4.
            _sliderGrid.Rows.Add(5)
            _sliderGrid.TopLeftHeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "COL_NAME", Nothing))

            ' Every row of this page is bold. Rows 0, 1, 2 and 4 hold editable checkboxes, and row
            ' 3 is a plain editable text cell.
            _sliderGrid.Rows.Item(0).HeaderCell.Style.Font = stile
            _sliderGrid.Rows.Item(0).DefaultCellStyle.Font = stile

            _sliderGrid.Rows.Item(0).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "LABEL_CUSTOMSLIDERMANAGEMENT", Nothing))
            Dim chkEnableCustomSliders As New DataGridViewCheckBoxCell
            _sliderGrid.Rows.Item(0).Cells(_valueColumn) = chkEnableCustomSliders
            _sliderGrid.Rows.Item(0).Cells(_valueColumn).ReadOnly = False
            ' Rows 0, 1, 2 and 4 start visible, and row 3 starts hidden.
            _sliderGrid.Rows.Item(0).Visible = True

            _sliderGrid.Rows.Item(1).HeaderCell.Style.Font = stile
            _sliderGrid.Rows.Item(1).DefaultCellStyle.Font = stile

            _sliderGrid.Rows.Item(1).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "LABEL_CUSTOMSLIDERENABLED", Nothing))
            Dim chkEnableCustomSlidersCommon As New DataGridViewCheckBoxCell
            _sliderGrid.Rows.Item(1).Cells(_valueColumn) = chkEnableCustomSlidersCommon
            _sliderGrid.Rows.Item(1).Cells(_valueColumn).ReadOnly = False
            _sliderGrid.Rows.Item(1).Visible = True

            _sliderGrid.Rows.Item(2).HeaderCell.Style.Font = stile
            _sliderGrid.Rows.Item(2).DefaultCellStyle.Font = stile
            _sliderGrid.Rows.Item(2).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "LABEL_CUSTOMSLIDERMANUALDISABLING", Nothing))
            Dim chkEnableCustomSlidersManualDisabling As New DataGridViewCheckBoxCell
            _sliderGrid.Rows.Item(2).Cells(_valueColumn) = chkEnableCustomSlidersManualDisabling
            _sliderGrid.Rows.Item(2).Cells(_valueColumn).ReadOnly = False
            _sliderGrid.Rows.Item(2).Visible = True

            _sliderGrid.Rows.Item(3).HeaderCell.Style.Font = stile
            _sliderGrid.Rows.Item(3).DefaultCellStyle.Font = stile
            ' Row 3, the only text row, is the row that starts hidden.
            _sliderGrid.Rows.Item(3).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "LABEL_CUSTOMSLIDERMAXSTEP", Nothing))
            _sliderGrid.Rows.Item(3).Cells(_valueColumn).ReadOnly = False
            _sliderGrid.Rows.Item(3).Visible = False

            _sliderGrid.Rows.Item(4).HeaderCell.Style.Font = stile
            _sliderGrid.Rows.Item(4).DefaultCellStyle.Font = stile
            _sliderGrid.Rows.Item(4).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "LABEL_CUSTOMSLIDERCHANGESINSTANTLYAPPLIED", Nothing))
            Dim chkChangesInstantlyApplied As New DataGridViewCheckBoxCell
            _sliderGrid.Rows.Item(4).Cells(_valueColumn) = chkChangesInstantlyApplied
            _sliderGrid.Rows.Item(4).Cells(_valueColumn).ReadOnly = False
            _sliderGrid.Rows.Item(4).Visible = True


            If indice > -1 Then
                _sliderGrid.Enabled = MelriZaCommonModule.FormStates(indice).Modifica_Abilitata And FormController.ActiveControl.CondizioneRispettoADatabase <> 2
            End If

            contenitore = New TabPage("CustomSliderSettingsP")
            contenitore.Name = "CustomSliderSettingsP"
            ' The custom slider page is always added last when requested, with its text from key
            ' TAB7.
            contenitore.Text = Trim(AppContext.LoadPhrase("frmProp", "TAB7", Nothing))
            s = contenitore.Name
            Prop.TabPages.Add(contenitore)
            Prop.TabPages.Item(s).Controls.Add(_sliderGrid)
            AddPropertyPageHandlers(_sliderGrid)

        End If

    End Sub

#End Region
#End Region

End Class
End Namespace
