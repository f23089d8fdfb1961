Namespace IxdeLio
Partial Class frmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmELFSymbolsCheck))
        Me.NameSearchGroupBox = New System.Windows.Forms.GroupBox()
        Me.LayoutListe = New System.Windows.Forms.TableLayoutPanel()
        Me.ListsTabControl = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.LayoutSearchAndName = New System.Windows.Forms.TableLayoutPanel()
        Me.LayoutSearch = New System.Windows.Forms.TableLayoutPanel()
        Me.RealTimeSearch = New System.Windows.Forms.CheckBox()
        Me.SearchModeGroupBox = New System.Windows.Forms.GroupBox()
        Me.LayoutSearchMode = New System.Windows.Forms.TableLayoutPanel()
        Me.SearchModePrefix = New System.Windows.Forms.RadioButton()
        Me.SearchModeRegExp = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LayoutUpdate = New System.Windows.Forms.TableLayoutPanel()
        Me.UpdateDatabase = New System.Windows.Forms.Button()
        Me.LayoutUpdateParts = New System.Windows.Forms.TableLayoutPanel()
        Me.LayoutSize = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel_label = New System.Windows.Forms.Panel()
        Me.Label_ByteCount = New System.Windows.Forms.Label()
        Me.Panel_size = New System.Windows.Forms.Panel()
        Me.SizeLab = New System.Windows.Forms.Label()
        Me.Panel_Scroll = New System.Windows.Forms.Panel()
        Me.ArrayPortionScrollbar = New System.Windows.Forms.HScrollBar()
        Me.Panel_UseMaxSize = New System.Windows.Forms.Panel()
        Me.frmELFSymbolsCheck_UseMaxSize = New System.Windows.Forms.CheckBox()
        Me.NewName = New System.Windows.Forms.TextBox()
        Me.Dimensionslayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BreakPoint2_CountPlusSign = New System.Windows.Forms.Label()
        Me.SizeEqual = New System.Windows.Forms.Label()
        Me.BreakPoint1_CountPlusSign = New System.Windows.Forms.Label()
        Me.BreakPoint1_CountPlusValue = New DevComponents.DotNetBar.LabelX()
        Me.BreakPoint2_CountPlusValue = New DevComponents.DotNetBar.LabelX()
        Me.ValueCountResult = New DevComponents.DotNetBar.LabelX()
        Me.multibyte = New DevComponents.DotNetBar.LabelX()
        Me.NByteSingleValueMultiplier = New DevComponents.DotNetBar.LabelX()
        Me.SuperEqual = New DevComponents.DotNetBar.LabelX()
        Me.SizeResult = New DevComponents.DotNetBar.LabelX()
        Me.bp1panel = New System.Windows.Forms.Panel()
        Me.BreakPoint1_Count = New DevComponents.Editors.IntegerInput()
        Me.bp2panel = New System.Windows.Forms.Panel()
        Me.BreakPoint2_Count = New DevComponents.Editors.IntegerInput()
        Me.TypeLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.EquiSpacedCheckBox = New System.Windows.Forms.CheckBox()
        Me.Label_Type = New System.Windows.Forms.Label()
        Me.TYPES_LIST = New System.Windows.Forms.ComboBox()
        Me.Label_Equispaced = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.ListaLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Ricercatostrip = New System.Windows.Forms.ToolStrip()
        Me.RicercatoIcon = New System.Windows.Forms.ToolStripLabel()
        Me.RICERCATO = New System.Windows.Forms.ToolStripTextBox()
        Me.GridPanel = New System.Windows.Forms.Panel()
        Me.UpdateProgressBar = New System.Windows.Forms.ProgressBar()
        Me.CurrentTableGrid = New System.Windows.Forms.DataGridView()
        Me.PanelModifiche = New System.Windows.Forms.Panel()
        Me.aggiungi_selezione_variabili_elf = New System.Windows.Forms.Button()
        Me.LayOutErrori = New System.Windows.Forms.TableLayoutPanel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LabelErroreCorrente = New System.Windows.Forms.Label()
        Me.LabelTitoloErrori = New System.Windows.Forms.Label()
        Me.LabelErroriTot = New System.Windows.Forms.Label()
        Me.BarErrori = New System.Windows.Forms.HScrollBar()
        Me.EliminaErrori = New System.Windows.Forms.Button()
        Me.EliminaSelezionati = New System.Windows.Forms.Button()
        Me.Aggiungi = New System.Windows.Forms.Button()
        Me.MyObjectsNavigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorCountItem = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorMoveFirstItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.Navigator_text = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorAddNewItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorDeleteItem = New System.Windows.Forms.ToolStripButton()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TimerChiusura = New System.Windows.Forms.Timer(Me.components)
        Me.NameSearchGroupBox.SuspendLayout()
        Me.LayoutListe.SuspendLayout()
        Me.ListsTabControl.SuspendLayout()
        Me.LayoutSearchAndName.SuspendLayout()
        Me.LayoutSearch.SuspendLayout()
        Me.SearchModeGroupBox.SuspendLayout()
        Me.LayoutSearchMode.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.LayoutUpdate.SuspendLayout()
        Me.LayoutUpdateParts.SuspendLayout()
        Me.LayoutSize.SuspendLayout()
        Me.Panel_label.SuspendLayout()
        Me.Panel_size.SuspendLayout()
        Me.Panel_Scroll.SuspendLayout()
        Me.Panel_UseMaxSize.SuspendLayout()
        Me.Dimensionslayout.SuspendLayout()
        Me.bp1panel.SuspendLayout()
        CType(Me.BreakPoint1_Count, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.bp2panel.SuspendLayout()
        CType(Me.BreakPoint2_Count, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TypeLayout.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.ListaLayout.SuspendLayout()
        Me.Ricercatostrip.SuspendLayout()
        Me.GridPanel.SuspendLayout()
        CType(Me.CurrentTableGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelModifiche.SuspendLayout()
        Me.LayOutErrori.SuspendLayout()
        CType(Me.MyObjectsNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MyObjectsNavigator.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'NameSearchGroupBox
        '
        Me.NameSearchGroupBox.BackColor = System.Drawing.Color.White
        Me.NameSearchGroupBox.Controls.Add(Me.LayoutListe)
        Me.NameSearchGroupBox.Controls.Add(Me.Label5)
        Me.NameSearchGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NameSearchGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.NameSearchGroupBox.Name = "NameSearchGroupBox"
        Me.NameSearchGroupBox.Size = New System.Drawing.Size(454, 683)
        Me.NameSearchGroupBox.TabIndex = 0
        Me.NameSearchGroupBox.TabStop = False
        Me.NameSearchGroupBox.Tag = "TXT1"
        Me.NameSearchGroupBox.Text = "name search"
        Me.NameSearchGroupBox.Visible = False
        '
        'LayoutListe
        '
        Me.LayoutListe.BackColor = System.Drawing.Color.White
        Me.LayoutListe.ColumnCount = 1
        Me.LayoutListe.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutListe.Controls.Add(Me.ListsTabControl, 0, 1)
        Me.LayoutListe.Controls.Add(Me.LayoutSearchAndName, 0, 0)
        Me.LayoutListe.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutListe.Location = New System.Drawing.Point(3, 16)
        Me.LayoutListe.Name = "LayoutListe"
        Me.LayoutListe.RowCount = 2
        Me.LayoutListe.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 178.0!))
        Me.LayoutListe.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutListe.Size = New System.Drawing.Size(448, 664)
        Me.LayoutListe.TabIndex = 0
        '
        'ListsTabControl
        '
        Me.ListsTabControl.Controls.Add(Me.TabPage1)
        Me.ListsTabControl.Controls.Add(Me.TabPage2)
        Me.ListsTabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListsTabControl.Location = New System.Drawing.Point(0, 178)
        Me.ListsTabControl.Margin = New System.Windows.Forms.Padding(0)
        Me.ListsTabControl.Name = "ListsTabControl"
        Me.ListsTabControl.SelectedIndex = 0
        Me.ListsTabControl.Size = New System.Drawing.Size(448, 486)
        Me.ListsTabControl.TabIndex = 8
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(440, 460)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(440, 460)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'LayoutSearchAndName
        '
        Me.LayoutSearchAndName.ColumnCount = 1
        Me.LayoutSearchAndName.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutSearchAndName.Controls.Add(Me.LayoutSearch, 0, 0)
        Me.LayoutSearchAndName.Controls.Add(Me.GroupBox1, 0, 1)
        Me.LayoutSearchAndName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutSearchAndName.Location = New System.Drawing.Point(0, 0)
        Me.LayoutSearchAndName.Margin = New System.Windows.Forms.Padding(0)
        Me.LayoutSearchAndName.Name = "LayoutSearchAndName"
        Me.LayoutSearchAndName.RowCount = 2
        Me.LayoutSearchAndName.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.LayoutSearchAndName.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 76.0!))
        Me.LayoutSearchAndName.Size = New System.Drawing.Size(448, 178)
        Me.LayoutSearchAndName.TabIndex = 9
        '
        'LayoutSearch
        '
        Me.LayoutSearch.ColumnCount = 2
        Me.LayoutSearch.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.LayoutSearch.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.LayoutSearch.Controls.Add(Me.RealTimeSearch, 1, 0)
        Me.LayoutSearch.Controls.Add(Me.SearchModeGroupBox, 0, 0)
        Me.LayoutSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutSearch.Location = New System.Drawing.Point(0, 0)
        Me.LayoutSearch.Margin = New System.Windows.Forms.Padding(0)
        Me.LayoutSearch.Name = "LayoutSearch"
        Me.LayoutSearch.RowCount = 1
        Me.LayoutSearch.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutSearch.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.LayoutSearch.Size = New System.Drawing.Size(448, 44)
        Me.LayoutSearch.TabIndex = 6
        '
        'RealTimeSearch
        '
        Me.RealTimeSearch.AutoSize = True
        Me.RealTimeSearch.CheckAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.RealTimeSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RealTimeSearch.Location = New System.Drawing.Point(271, 3)
        Me.RealTimeSearch.Margin = New System.Windows.Forms.Padding(3, 3, 3, 9)
        Me.RealTimeSearch.Name = "RealTimeSearch"
        Me.RealTimeSearch.Size = New System.Drawing.Size(174, 32)
        Me.RealTimeSearch.TabIndex = 0
        Me.RealTimeSearch.Tag = "CHECKBOXLABEL_REALTIMESEARCH"
        Me.RealTimeSearch.Text = "rts"
        Me.RealTimeSearch.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.RealTimeSearch.UseVisualStyleBackColor = True
        '
        'SearchModeGroupBox
        '
        Me.SearchModeGroupBox.Controls.Add(Me.LayoutSearchMode)
        Me.SearchModeGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchModeGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.SearchModeGroupBox.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.SearchModeGroupBox.Name = "SearchModeGroupBox"
        Me.SearchModeGroupBox.Size = New System.Drawing.Size(266, 44)
        Me.SearchModeGroupBox.TabIndex = 6
        Me.SearchModeGroupBox.TabStop = False
        Me.SearchModeGroupBox.Tag = "SEARCHMODEGROUP"
        Me.SearchModeGroupBox.Text = "Search mode"
        '
        'LayoutSearchMode
        '
        Me.LayoutSearchMode.ColumnCount = 2
        Me.LayoutSearchMode.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.LayoutSearchMode.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.LayoutSearchMode.Controls.Add(Me.SearchModePrefix, 0, 0)
        Me.LayoutSearchMode.Controls.Add(Me.SearchModeRegExp, 1, 0)
        Me.LayoutSearchMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutSearchMode.Location = New System.Drawing.Point(3, 16)
        Me.LayoutSearchMode.Margin = New System.Windows.Forms.Padding(0)
        Me.LayoutSearchMode.Name = "LayoutSearchMode"
        Me.LayoutSearchMode.RowCount = 1
        Me.LayoutSearchMode.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutSearchMode.Size = New System.Drawing.Size(260, 25)
        Me.LayoutSearchMode.TabIndex = 0
        '
        'SearchModePrefix
        '
        Me.SearchModePrefix.AutoSize = True
        Me.SearchModePrefix.Checked = True
        Me.SearchModePrefix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchModePrefix.Location = New System.Drawing.Point(0, 0)
        Me.SearchModePrefix.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchModePrefix.Name = "SearchModePrefix"
        Me.SearchModePrefix.Size = New System.Drawing.Size(104, 25)
        Me.SearchModePrefix.TabIndex = 1
        Me.SearchModePrefix.TabStop = True
        Me.SearchModePrefix.Tag = "SEARCHMODEPREFIX"
        Me.SearchModePrefix.Text = "-"
        Me.SearchModePrefix.UseVisualStyleBackColor = True
        '
        'SearchModeRegExp
        '
        Me.SearchModeRegExp.AutoSize = True
        Me.SearchModeRegExp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchModeRegExp.Location = New System.Drawing.Point(104, 0)
        Me.SearchModeRegExp.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchModeRegExp.Name = "SearchModeRegExp"
        Me.SearchModeRegExp.Size = New System.Drawing.Size(156, 25)
        Me.SearchModeRegExp.TabIndex = 0
        Me.SearchModeRegExp.Tag = "SEARCHMODEREGEXP"
        Me.SearchModeRegExp.Text = "-"
        Me.SearchModeRegExp.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LayoutUpdate)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 44)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(448, 134)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        '
        'LayoutUpdate
        '
        Me.LayoutUpdate.ColumnCount = 2
        Me.LayoutUpdate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutUpdate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.LayoutUpdate.Controls.Add(Me.UpdateDatabase, 1, 0)
        Me.LayoutUpdate.Controls.Add(Me.LayoutUpdateParts, 0, 0)
        Me.LayoutUpdate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutUpdate.Location = New System.Drawing.Point(3, 16)
        Me.LayoutUpdate.Margin = New System.Windows.Forms.Padding(0)
        Me.LayoutUpdate.Name = "LayoutUpdate"
        Me.LayoutUpdate.RowCount = 1
        Me.LayoutUpdate.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutUpdate.Size = New System.Drawing.Size(442, 115)
        Me.LayoutUpdate.TabIndex = 7
        '
        'UpdateDatabase
        '
        Me.UpdateDatabase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UpdateDatabase.Location = New System.Drawing.Point(373, 1)
        Me.UpdateDatabase.Margin = New System.Windows.Forms.Padding(1)
        Me.UpdateDatabase.Name = "UpdateDatabase"
        Me.UpdateDatabase.Size = New System.Drawing.Size(68, 113)
        Me.UpdateDatabase.TabIndex = 4
        Me.UpdateDatabase.Tag = "CMD1"
        Me.UpdateDatabase.Text = "update database"
        Me.UpdateDatabase.UseVisualStyleBackColor = True
        '
        'LayoutUpdateParts
        '
        Me.LayoutUpdateParts.ColumnCount = 1
        Me.LayoutUpdateParts.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutUpdateParts.Controls.Add(Me.LayoutSize, 0, 1)
        Me.LayoutUpdateParts.Controls.Add(Me.Panel_UseMaxSize, 0, 0)
        Me.LayoutUpdateParts.Controls.Add(Me.NewName, 0, 4)
        Me.LayoutUpdateParts.Controls.Add(Me.Dimensionslayout, 0, 3)
        Me.LayoutUpdateParts.Controls.Add(Me.TypeLayout, 0, 2)
        Me.LayoutUpdateParts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutUpdateParts.Location = New System.Drawing.Point(0, 0)
        Me.LayoutUpdateParts.Margin = New System.Windows.Forms.Padding(0)
        Me.LayoutUpdateParts.Name = "LayoutUpdateParts"
        Me.LayoutUpdateParts.RowCount = 5
        Me.LayoutUpdateParts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.LayoutUpdateParts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.LayoutUpdateParts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.LayoutUpdateParts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.LayoutUpdateParts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.LayoutUpdateParts.Size = New System.Drawing.Size(372, 115)
        Me.LayoutUpdateParts.TabIndex = 2
        '
        'LayoutSize
        '
        Me.LayoutSize.ColumnCount = 3
        Me.LayoutSize.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.LayoutSize.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.LayoutSize.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.LayoutSize.Controls.Add(Me.Panel_label, 0, 0)
        Me.LayoutSize.Controls.Add(Me.Panel_size, 1, 0)
        Me.LayoutSize.Controls.Add(Me.Panel_Scroll, 2, 0)
        Me.LayoutSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutSize.Location = New System.Drawing.Point(0, 22)
        Me.LayoutSize.Margin = New System.Windows.Forms.Padding(0)
        Me.LayoutSize.Name = "LayoutSize"
        Me.LayoutSize.RowCount = 1
        Me.LayoutSize.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutSize.Size = New System.Drawing.Size(372, 22)
        Me.LayoutSize.TabIndex = 1
        '
        'Panel_label
        '
        Me.Panel_label.Controls.Add(Me.Label_ByteCount)
        Me.Panel_label.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_label.Location = New System.Drawing.Point(0, 0)
        Me.Panel_label.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel_label.Name = "Panel_label"
        Me.Panel_label.Size = New System.Drawing.Size(148, 22)
        Me.Panel_label.TabIndex = 0
        '
        'Label_ByteCount
        '
        Me.Label_ByteCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_ByteCount.Location = New System.Drawing.Point(0, 0)
        Me.Label_ByteCount.Name = "Label_ByteCount"
        Me.Label_ByteCount.Size = New System.Drawing.Size(148, 22)
        Me.Label_ByteCount.TabIndex = 3
        Me.Label_ByteCount.Tag = "BYTECOUNT"
        Me.Label_ByteCount.Text = "bc"
        Me.Label_ByteCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel_size
        '
        Me.Panel_size.Controls.Add(Me.SizeLab)
        Me.Panel_size.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_size.Location = New System.Drawing.Point(148, 0)
        Me.Panel_size.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel_size.Name = "Panel_size"
        Me.Panel_size.Size = New System.Drawing.Size(74, 22)
        Me.Panel_size.TabIndex = 1
        '
        'SizeLab
        '
        Me.SizeLab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SizeLab.Location = New System.Drawing.Point(0, 0)
        Me.SizeLab.Name = "SizeLab"
        Me.SizeLab.Size = New System.Drawing.Size(74, 22)
        Me.SizeLab.TabIndex = 2
        Me.SizeLab.Text = "0"
        Me.SizeLab.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel_Scroll
        '
        Me.Panel_Scroll.Controls.Add(Me.ArrayPortionScrollbar)
        Me.Panel_Scroll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_Scroll.Location = New System.Drawing.Point(222, 0)
        Me.Panel_Scroll.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel_Scroll.Name = "Panel_Scroll"
        Me.Panel_Scroll.Size = New System.Drawing.Size(150, 22)
        Me.Panel_Scroll.TabIndex = 2
        '
        'ArrayPortionScrollbar
        '
        Me.ArrayPortionScrollbar.Cursor = System.Windows.Forms.Cursors.Default
        Me.ArrayPortionScrollbar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArrayPortionScrollbar.LargeChange = 1
        Me.ArrayPortionScrollbar.Location = New System.Drawing.Point(0, 0)
        Me.ArrayPortionScrollbar.Maximum = 1
        Me.ArrayPortionScrollbar.Minimum = 1
        Me.ArrayPortionScrollbar.Name = "ArrayPortionScrollbar"
        Me.ArrayPortionScrollbar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ArrayPortionScrollbar.Size = New System.Drawing.Size(150, 22)
        Me.ArrayPortionScrollbar.TabIndex = 1
        Me.ArrayPortionScrollbar.TabStop = True
        Me.ArrayPortionScrollbar.Value = 1
        '
        'Panel_UseMaxSize
        '
        Me.Panel_UseMaxSize.Controls.Add(Me.frmELFSymbolsCheck_UseMaxSize)
        Me.Panel_UseMaxSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_UseMaxSize.Location = New System.Drawing.Point(0, 0)
        Me.Panel_UseMaxSize.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel_UseMaxSize.Name = "Panel_UseMaxSize"
        Me.Panel_UseMaxSize.Size = New System.Drawing.Size(372, 22)
        Me.Panel_UseMaxSize.TabIndex = 3
        '
        'frmELFSymbolsCheck_UseMaxSize
        '
        Me.frmELFSymbolsCheck_UseMaxSize.AutoSize = True
        Me.frmELFSymbolsCheck_UseMaxSize.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.frmELFSymbolsCheck_UseMaxSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.frmELFSymbolsCheck_UseMaxSize.Location = New System.Drawing.Point(0, 0)
        Me.frmELFSymbolsCheck_UseMaxSize.Name = "frmELFSymbolsCheck_UseMaxSize"
        Me.frmELFSymbolsCheck_UseMaxSize.Size = New System.Drawing.Size(372, 22)
        Me.frmELFSymbolsCheck_UseMaxSize.TabIndex = 0
        Me.frmELFSymbolsCheck_UseMaxSize.Tag = "CHECKBOXLABEL_USEMAXSIZE"
        Me.frmELFSymbolsCheck_UseMaxSize.Text = "UMS"
        Me.frmELFSymbolsCheck_UseMaxSize.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.frmELFSymbolsCheck_UseMaxSize.UseVisualStyleBackColor = True
        '
        'NewName
        '
        Me.NewName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NewName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NewName.Location = New System.Drawing.Point(1, 89)
        Me.NewName.Margin = New System.Windows.Forms.Padding(1)
        Me.NewName.Name = "NewName"
        Me.NewName.Size = New System.Drawing.Size(370, 20)
        Me.NewName.TabIndex = 2
        '
        'Dimensionslayout
        '
        Me.Dimensionslayout.ColumnCount = 14
        Me.Dimensionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.0!))
        Me.Dimensionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.Dimensionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.0!))
        Me.Dimensionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.Dimensionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 13.0!))
        Me.Dimensionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.Dimensionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 13.0!))
        Me.Dimensionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.Dimensionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 13.0!))
        Me.Dimensionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.Dimensionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 8.0!))
        Me.Dimensionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.Dimensionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 17.0!))
        Me.Dimensionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.Dimensionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.Dimensionslayout.Controls.Add(Me.Label1, 1, 0)
        Me.Dimensionslayout.Controls.Add(Me.BreakPoint2_CountPlusSign, 5, 0)
        Me.Dimensionslayout.Controls.Add(Me.SizeEqual, 7, 0)
        Me.Dimensionslayout.Controls.Add(Me.BreakPoint1_CountPlusSign, 3, 0)
        Me.Dimensionslayout.Controls.Add(Me.BreakPoint1_CountPlusValue, 4, 0)
        Me.Dimensionslayout.Controls.Add(Me.BreakPoint2_CountPlusValue, 6, 0)
        Me.Dimensionslayout.Controls.Add(Me.ValueCountResult, 8, 0)
        Me.Dimensionslayout.Controls.Add(Me.multibyte, 9, 0)
        Me.Dimensionslayout.Controls.Add(Me.NByteSingleValueMultiplier, 10, 0)
        Me.Dimensionslayout.Controls.Add(Me.SuperEqual, 11, 0)
        Me.Dimensionslayout.Controls.Add(Me.SizeResult, 12, 0)
        Me.Dimensionslayout.Controls.Add(Me.bp1panel, 0, 0)
        Me.Dimensionslayout.Controls.Add(Me.bp2panel, 2, 0)
        Me.Dimensionslayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dimensionslayout.Location = New System.Drawing.Point(0, 66)
        Me.Dimensionslayout.Margin = New System.Windows.Forms.Padding(0)
        Me.Dimensionslayout.Name = "Dimensionslayout"
        Me.Dimensionslayout.RowCount = 1
        Me.Dimensionslayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Dimensionslayout.Size = New System.Drawing.Size(372, 22)
        Me.Dimensionslayout.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(39, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(14, 22)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "*"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BreakPoint2_CountPlusSign
        '
        Me.BreakPoint2_CountPlusSign.AutoSize = True
        Me.BreakPoint2_CountPlusSign.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BreakPoint2_CountPlusSign.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BreakPoint2_CountPlusSign.Location = New System.Drawing.Point(141, 0)
        Me.BreakPoint2_CountPlusSign.Name = "BreakPoint2_CountPlusSign"
        Me.BreakPoint2_CountPlusSign.Size = New System.Drawing.Size(14, 22)
        Me.BreakPoint2_CountPlusSign.TabIndex = 2
        Me.BreakPoint2_CountPlusSign.Text = "+"
        Me.BreakPoint2_CountPlusSign.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SizeEqual
        '
        Me.SizeEqual.AutoSize = True
        Me.SizeEqual.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SizeEqual.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SizeEqual.Location = New System.Drawing.Point(187, 0)
        Me.SizeEqual.Name = "SizeEqual"
        Me.SizeEqual.Size = New System.Drawing.Size(14, 22)
        Me.SizeEqual.TabIndex = 4
        Me.SizeEqual.Text = "="
        Me.SizeEqual.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BreakPoint1_CountPlusSign
        '
        Me.BreakPoint1_CountPlusSign.AutoSize = True
        Me.BreakPoint1_CountPlusSign.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BreakPoint1_CountPlusSign.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BreakPoint1_CountPlusSign.Location = New System.Drawing.Point(95, 0)
        Me.BreakPoint1_CountPlusSign.Name = "BreakPoint1_CountPlusSign"
        Me.BreakPoint1_CountPlusSign.Size = New System.Drawing.Size(14, 22)
        Me.BreakPoint1_CountPlusSign.TabIndex = 5
        Me.BreakPoint1_CountPlusSign.Text = "+"
        Me.BreakPoint1_CountPlusSign.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BreakPoint1_CountPlusValue
        '
        '
        '
        '
        Me.BreakPoint1_CountPlusValue.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.BreakPoint1_CountPlusValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BreakPoint1_CountPlusValue.Location = New System.Drawing.Point(115, 3)
        Me.BreakPoint1_CountPlusValue.Name = "BreakPoint1_CountPlusValue"
        Me.BreakPoint1_CountPlusValue.Size = New System.Drawing.Size(20, 16)
        Me.BreakPoint1_CountPlusValue.TabIndex = 6
        Me.BreakPoint1_CountPlusValue.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'BreakPoint2_CountPlusValue
        '
        '
        '
        '
        Me.BreakPoint2_CountPlusValue.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.BreakPoint2_CountPlusValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BreakPoint2_CountPlusValue.Location = New System.Drawing.Point(161, 3)
        Me.BreakPoint2_CountPlusValue.Name = "BreakPoint2_CountPlusValue"
        Me.BreakPoint2_CountPlusValue.Size = New System.Drawing.Size(20, 16)
        Me.BreakPoint2_CountPlusValue.TabIndex = 7
        Me.BreakPoint2_CountPlusValue.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'ValueCountResult
        '
        '
        '
        '
        Me.ValueCountResult.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ValueCountResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ValueCountResult.Location = New System.Drawing.Point(207, 3)
        Me.ValueCountResult.Name = "ValueCountResult"
        Me.ValueCountResult.Size = New System.Drawing.Size(20, 16)
        Me.ValueCountResult.TabIndex = 8
        Me.ValueCountResult.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'multibyte
        '
        '
        '
        '
        Me.multibyte.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.multibyte.Dock = System.Windows.Forms.DockStyle.Fill
        Me.multibyte.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.multibyte.Location = New System.Drawing.Point(233, 3)
        Me.multibyte.Name = "multibyte"
        Me.multibyte.Size = New System.Drawing.Size(14, 16)
        Me.multibyte.TabIndex = 9
        Me.multibyte.Text = "*"
        '
        'NByteSingleValueMultiplier
        '
        '
        '
        '
        Me.NByteSingleValueMultiplier.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.NByteSingleValueMultiplier.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NByteSingleValueMultiplier.Location = New System.Drawing.Point(253, 3)
        Me.NByteSingleValueMultiplier.Name = "NByteSingleValueMultiplier"
        Me.NByteSingleValueMultiplier.Size = New System.Drawing.Size(10, 16)
        Me.NByteSingleValueMultiplier.TabIndex = 10
        Me.NByteSingleValueMultiplier.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'SuperEqual
        '
        '
        '
        '
        Me.SuperEqual.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.SuperEqual.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuperEqual.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SuperEqual.Location = New System.Drawing.Point(269, 3)
        Me.SuperEqual.Name = "SuperEqual"
        Me.SuperEqual.Size = New System.Drawing.Size(14, 16)
        Me.SuperEqual.TabIndex = 11
        Me.SuperEqual.Text = "="
        '
        'SizeResult
        '
        '
        '
        '
        Me.SizeResult.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.SizeResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SizeResult.Location = New System.Drawing.Point(289, 3)
        Me.SizeResult.Name = "SizeResult"
        Me.SizeResult.Size = New System.Drawing.Size(28, 16)
        Me.SizeResult.TabIndex = 12
        Me.SizeResult.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'bp1panel
        '
        Me.bp1panel.Controls.Add(Me.BreakPoint1_Count)
        Me.bp1panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bp1panel.Location = New System.Drawing.Point(0, 0)
        Me.bp1panel.Margin = New System.Windows.Forms.Padding(0)
        Me.bp1panel.Name = "bp1panel"
        Me.bp1panel.Size = New System.Drawing.Size(36, 22)
        Me.bp1panel.TabIndex = 13
        '
        'BreakPoint1_Count
        '
        '
        '
        '
        Me.BreakPoint1_Count.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.BreakPoint1_Count.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.BreakPoint1_Count.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.BreakPoint1_Count.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BreakPoint1_Count.Location = New System.Drawing.Point(0, 0)
        Me.BreakPoint1_Count.Margin = New System.Windows.Forms.Padding(0)
        Me.BreakPoint1_Count.MinValue = 1
        Me.BreakPoint1_Count.Name = "BreakPoint1_Count"
        Me.BreakPoint1_Count.ShowUpDown = True
        Me.BreakPoint1_Count.Size = New System.Drawing.Size(36, 20)
        Me.BreakPoint1_Count.TabIndex = 0
        Me.BreakPoint1_Count.Value = 1
        '
        'bp2panel
        '
        Me.bp2panel.Controls.Add(Me.BreakPoint2_Count)
        Me.bp2panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bp2panel.Location = New System.Drawing.Point(56, 0)
        Me.bp2panel.Margin = New System.Windows.Forms.Padding(0)
        Me.bp2panel.Name = "bp2panel"
        Me.bp2panel.Size = New System.Drawing.Size(36, 22)
        Me.bp2panel.TabIndex = 14
        '
        'BreakPoint2_Count
        '
        '
        '
        '
        Me.BreakPoint2_Count.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.BreakPoint2_Count.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.BreakPoint2_Count.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.BreakPoint2_Count.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BreakPoint2_Count.Location = New System.Drawing.Point(0, 0)
        Me.BreakPoint2_Count.Margin = New System.Windows.Forms.Padding(0)
        Me.BreakPoint2_Count.MinValue = 1
        Me.BreakPoint2_Count.Name = "BreakPoint2_Count"
        Me.BreakPoint2_Count.ShowUpDown = True
        Me.BreakPoint2_Count.Size = New System.Drawing.Size(36, 20)
        Me.BreakPoint2_Count.TabIndex = 1
        Me.BreakPoint2_Count.Value = 1
        '
        'TypeLayout
        '
        Me.TypeLayout.ColumnCount = 4
        Me.TypeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TypeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TypeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TypeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TypeLayout.Controls.Add(Me.EquiSpacedCheckBox, 3, 0)
        Me.TypeLayout.Controls.Add(Me.Label_Type, 0, 0)
        Me.TypeLayout.Controls.Add(Me.TYPES_LIST, 1, 0)
        Me.TypeLayout.Controls.Add(Me.Label_Equispaced, 2, 0)
        Me.TypeLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TypeLayout.Location = New System.Drawing.Point(0, 44)
        Me.TypeLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.TypeLayout.Name = "TypeLayout"
        Me.TypeLayout.RowCount = 1
        Me.TypeLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TypeLayout.Size = New System.Drawing.Size(372, 22)
        Me.TypeLayout.TabIndex = 6
        '
        'EquiSpacedCheckBox
        '
        Me.EquiSpacedCheckBox.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.EquiSpacedCheckBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EquiSpacedCheckBox.Location = New System.Drawing.Point(335, 3)
        Me.EquiSpacedCheckBox.Name = "EquiSpacedCheckBox"
        Me.EquiSpacedCheckBox.Size = New System.Drawing.Size(34, 16)
        Me.EquiSpacedCheckBox.TabIndex = 10
        Me.EquiSpacedCheckBox.UseVisualStyleBackColor = True
        '
        'Label_Type
        '
        Me.Label_Type.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_Type.Location = New System.Drawing.Point(3, 0)
        Me.Label_Type.Name = "Label_Type"
        Me.Label_Type.Size = New System.Drawing.Size(44, 22)
        Me.Label_Type.TabIndex = 1
        Me.Label_Type.Tag = "LABEL_C_TYPE"
        Me.Label_Type.Text = "TYPE"
        Me.Label_Type.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TYPES_LIST
        '
        Me.TYPES_LIST.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TYPES_LIST.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TYPES_LIST.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.TYPES_LIST.FormattingEnabled = True
        Me.TYPES_LIST.Location = New System.Drawing.Point(50, 0)
        Me.TYPES_LIST.Margin = New System.Windows.Forms.Padding(0)
        Me.TYPES_LIST.Name = "TYPES_LIST"
        Me.TYPES_LIST.Size = New System.Drawing.Size(192, 21)
        Me.TYPES_LIST.TabIndex = 4
        '
        'Label_Equispaced
        '
        Me.Label_Equispaced.AutoSize = True
        Me.Label_Equispaced.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_Equispaced.Location = New System.Drawing.Point(245, 0)
        Me.Label_Equispaced.Name = "Label_Equispaced"
        Me.Label_Equispaced.Size = New System.Drawing.Size(84, 22)
        Me.Label_Equispaced.TabIndex = 5
        Me.Label_Equispaced.Tag = "LABEL_C_EQUISPACED"
        Me.Label_Equispaced.Text = "equi"
        Me.Label_Equispaced.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(171, 1)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(68, 15)
        Me.Label5.TabIndex = 3
        Me.Label5.Tag = "TXT21"
        Me.Label5.Text = "New name"
        Me.Label5.Visible = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TableLayoutPanel4)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox3.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(373, 683)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Tag = "TXT0"
        Me.GroupBox3.Text = "current dtb"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 1
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.ListaLayout, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.PanelModifiche, 0, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.MyObjectsNavigator, 0, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 3
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 180.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(367, 664)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'ListaLayout
        '
        Me.ListaLayout.ColumnCount = 1
        Me.ListaLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ListaLayout.Controls.Add(Me.Ricercatostrip, 0, 0)
        Me.ListaLayout.Controls.Add(Me.GridPanel, 0, 1)
        Me.ListaLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaLayout.Location = New System.Drawing.Point(0, 30)
        Me.ListaLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ListaLayout.Name = "ListaLayout"
        Me.ListaLayout.RowCount = 2
        Me.ListaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.ListaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ListaLayout.Size = New System.Drawing.Size(367, 454)
        Me.ListaLayout.TabIndex = 2
        '
        'Ricercatostrip
        '
        Me.Ricercatostrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Ricercatostrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RicercatoIcon, Me.RICERCATO})
        Me.Ricercatostrip.Location = New System.Drawing.Point(0, 0)
        Me.Ricercatostrip.Name = "Ricercatostrip"
        Me.Ricercatostrip.Size = New System.Drawing.Size(367, 25)
        Me.Ricercatostrip.TabIndex = 0
        Me.Ricercatostrip.Text = "ToolStrip1"
        '
        'RicercatoIcon
        '
        Me.RicercatoIcon.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RicercatoIcon.Image = My.Resources.Resources.find_1196_16
        Me.RicercatoIcon.Name = "RicercatoIcon"
        Me.RicercatoIcon.Size = New System.Drawing.Size(16, 22)
        '
        'RICERCATO
        '
        Me.RICERCATO.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RICERCATO.Name = "RICERCATO"
        Me.RICERCATO.Size = New System.Drawing.Size(200, 25)
        '
        'GridPanel
        '
        Me.GridPanel.Controls.Add(Me.UpdateProgressBar)
        Me.GridPanel.Controls.Add(Me.CurrentTableGrid)
        Me.GridPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridPanel.Location = New System.Drawing.Point(0, 25)
        Me.GridPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.GridPanel.Name = "GridPanel"
        Me.GridPanel.Size = New System.Drawing.Size(367, 429)
        Me.GridPanel.TabIndex = 1
        '
        'UpdateProgressBar
        '
        Me.UpdateProgressBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.UpdateProgressBar.Location = New System.Drawing.Point(0, 408)
        Me.UpdateProgressBar.Name = "UpdateProgressBar"
        Me.UpdateProgressBar.Size = New System.Drawing.Size(367, 21)
        Me.UpdateProgressBar.TabIndex = 2
        Me.UpdateProgressBar.Visible = False
        '
        'CurrentTableGrid
        '
        Me.CurrentTableGrid.AllowUserToAddRows = False
        Me.CurrentTableGrid.AllowUserToDeleteRows = False
        Me.CurrentTableGrid.AllowUserToResizeRows = False
        Me.CurrentTableGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.CurrentTableGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.CurrentTableGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CurrentTableGrid.Location = New System.Drawing.Point(0, 0)
        Me.CurrentTableGrid.Name = "CurrentTableGrid"
        Me.CurrentTableGrid.ReadOnly = True
        Me.CurrentTableGrid.RowHeadersVisible = False
        Me.CurrentTableGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.CurrentTableGrid.RowTemplate.Height = 17
        Me.CurrentTableGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.CurrentTableGrid.Size = New System.Drawing.Size(367, 429)
        Me.CurrentTableGrid.StandardTab = True
        Me.CurrentTableGrid.TabIndex = 1
        '
        'PanelModifiche
        '
        Me.PanelModifiche.Controls.Add(Me.aggiungi_selezione_variabili_elf)
        Me.PanelModifiche.Controls.Add(Me.LayOutErrori)
        Me.PanelModifiche.Controls.Add(Me.EliminaErrori)
        Me.PanelModifiche.Controls.Add(Me.EliminaSelezionati)
        Me.PanelModifiche.Controls.Add(Me.Aggiungi)
        Me.PanelModifiche.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelModifiche.Location = New System.Drawing.Point(0, 484)
        Me.PanelModifiche.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelModifiche.Name = "PanelModifiche"
        Me.PanelModifiche.Size = New System.Drawing.Size(367, 180)
        Me.PanelModifiche.TabIndex = 1
        '
        'aggiungi_selezione_variabili_elf
        '
        Me.aggiungi_selezione_variabili_elf.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.aggiungi_selezione_variabili_elf.Location = New System.Drawing.Point(3, 64)
        Me.aggiungi_selezione_variabili_elf.Name = "aggiungi_selezione_variabili_elf"
        Me.aggiungi_selezione_variabili_elf.Size = New System.Drawing.Size(361, 24)
        Me.aggiungi_selezione_variabili_elf.TabIndex = 4
        Me.aggiungi_selezione_variabili_elf.Tag = "CMD7"
        Me.aggiungi_selezione_variabili_elf.Text = "aggiungi selezione multipla"
        Me.aggiungi_selezione_variabili_elf.UseVisualStyleBackColor = True
        '
        'LayOutErrori
        '
        Me.LayOutErrori.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LayOutErrori.ColumnCount = 5
        Me.LayOutErrori.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.LayOutErrori.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.LayOutErrori.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
        Me.LayOutErrori.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.LayOutErrori.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayOutErrori.Controls.Add(Me.Label4, 0, 0)
        Me.LayOutErrori.Controls.Add(Me.LabelErroreCorrente, 0, 0)
        Me.LayOutErrori.Controls.Add(Me.LabelTitoloErrori, 0, 0)
        Me.LayOutErrori.Controls.Add(Me.LabelErroriTot, 3, 0)
        Me.LayOutErrori.Controls.Add(Me.BarErrori, 4, 0)
        Me.LayOutErrori.Location = New System.Drawing.Point(3, 3)
        Me.LayOutErrori.Name = "LayOutErrori"
        Me.LayOutErrori.RowCount = 1
        Me.LayOutErrori.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayOutErrori.Size = New System.Drawing.Size(361, 25)
        Me.LayOutErrori.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Location = New System.Drawing.Point(123, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(9, 25)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "/"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelErroreCorrente
        '
        Me.LabelErroreCorrente.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelErroreCorrente.Location = New System.Drawing.Point(73, 0)
        Me.LabelErroreCorrente.Name = "LabelErroreCorrente"
        Me.LabelErroreCorrente.Size = New System.Drawing.Size(44, 25)
        Me.LabelErroreCorrente.TabIndex = 10
        Me.LabelErroreCorrente.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelTitoloErrori
        '
        Me.LabelTitoloErrori.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelTitoloErrori.Location = New System.Drawing.Point(3, 0)
        Me.LabelTitoloErrori.Name = "LabelTitoloErrori"
        Me.LabelTitoloErrori.Size = New System.Drawing.Size(64, 25)
        Me.LabelTitoloErrori.TabIndex = 9
        Me.LabelTitoloErrori.Tag = "TXT2"
        Me.LabelTitoloErrori.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelErroriTot
        '
        Me.LabelErroriTot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelErroriTot.Location = New System.Drawing.Point(138, 0)
        Me.LabelErroriTot.Name = "LabelErroriTot"
        Me.LabelErroriTot.Size = New System.Drawing.Size(44, 25)
        Me.LabelErroriTot.TabIndex = 8
        Me.LabelErroriTot.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BarErrori
        '
        Me.BarErrori.Cursor = System.Windows.Forms.Cursors.Default
        Me.BarErrori.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BarErrori.Enabled = False
        Me.BarErrori.LargeChange = 1
        Me.BarErrori.Location = New System.Drawing.Point(188, 0)
        Me.BarErrori.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.BarErrori.Maximum = 1
        Me.BarErrori.Minimum = 1
        Me.BarErrori.Name = "BarErrori"
        Me.BarErrori.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BarErrori.Size = New System.Drawing.Size(170, 25)
        Me.BarErrori.TabIndex = 7
        Me.BarErrori.TabStop = True
        Me.BarErrori.Value = 1
        '
        'EliminaErrori
        '
        Me.EliminaErrori.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EliminaErrori.Location = New System.Drawing.Point(3, 124)
        Me.EliminaErrori.Name = "EliminaErrori"
        Me.EliminaErrori.Size = New System.Drawing.Size(361, 24)
        Me.EliminaErrori.TabIndex = 6
        Me.EliminaErrori.Tag = "CMD5"
        Me.EliminaErrori.Text = "elimina errori"
        Me.EliminaErrori.UseVisualStyleBackColor = True
        '
        'EliminaSelezionati
        '
        Me.EliminaSelezionati.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EliminaSelezionati.Location = New System.Drawing.Point(3, 94)
        Me.EliminaSelezionati.Name = "EliminaSelezionati"
        Me.EliminaSelezionati.Size = New System.Drawing.Size(361, 24)
        Me.EliminaSelezionati.TabIndex = 5
        Me.EliminaSelezionati.Tag = "CMD4"
        Me.EliminaSelezionati.Text = "elimina selezionati"
        Me.EliminaSelezionati.UseVisualStyleBackColor = True
        '
        'Aggiungi
        '
        Me.Aggiungi.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Aggiungi.Location = New System.Drawing.Point(3, 34)
        Me.Aggiungi.Name = "Aggiungi"
        Me.Aggiungi.Size = New System.Drawing.Size(361, 24)
        Me.Aggiungi.TabIndex = 3
        Me.Aggiungi.Tag = "CMD3"
        Me.Aggiungi.Text = "aggiungi 1 variabile nuova"
        Me.Aggiungi.UseVisualStyleBackColor = True
        '
        'MyObjectsNavigator
        '
        Me.MyObjectsNavigator.AddNewItem = Nothing
        Me.MyObjectsNavigator.CountItem = Me.BindingNavigatorCountItem
        Me.MyObjectsNavigator.DeleteItem = Nothing
        Me.MyObjectsNavigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MyObjectsNavigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem, Me.BindingNavigatorMovePreviousItem, Me.BindingNavigatorSeparator, Me.Navigator_text, Me.BindingNavigatorCountItem, Me.BindingNavigatorSeparator1, Me.BindingNavigatorMoveNextItem, Me.BindingNavigatorMoveLastItem, Me.BindingNavigatorSeparator2, Me.BindingNavigatorAddNewItem, Me.BindingNavigatorDeleteItem})
        Me.MyObjectsNavigator.Location = New System.Drawing.Point(0, 0)
        Me.MyObjectsNavigator.MoveFirstItem = Me.BindingNavigatorMoveFirstItem
        Me.MyObjectsNavigator.MoveLastItem = Me.BindingNavigatorMoveLastItem
        Me.MyObjectsNavigator.MoveNextItem = Me.BindingNavigatorMoveNextItem
        Me.MyObjectsNavigator.MovePreviousItem = Me.BindingNavigatorMovePreviousItem
        Me.MyObjectsNavigator.Name = "MyObjectsNavigator"
        Me.MyObjectsNavigator.PositionItem = Me.Navigator_text
        Me.MyObjectsNavigator.Size = New System.Drawing.Size(367, 25)
        Me.MyObjectsNavigator.TabIndex = 0
        Me.MyObjectsNavigator.Text = "BindingNavigator1"
        '
        'BindingNavigatorCountItem
        '
        Me.BindingNavigatorCountItem.Name = "BindingNavigatorCountItem"
        Me.BindingNavigatorCountItem.Size = New System.Drawing.Size(35, 22)
        Me.BindingNavigatorCountItem.Text = "of {0}"
        Me.BindingNavigatorCountItem.ToolTipText = "Total number of items"
        '
        'BindingNavigatorMoveFirstItem
        '
        Me.BindingNavigatorMoveFirstItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveFirstItem.Image = CType(resources.GetObject("BindingNavigatorMoveFirstItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveFirstItem.Name = "BindingNavigatorMoveFirstItem"
        Me.BindingNavigatorMoveFirstItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveFirstItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMoveFirstItem.Text = "Move first"
        '
        'BindingNavigatorMovePreviousItem
        '
        Me.BindingNavigatorMovePreviousItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMovePreviousItem.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMovePreviousItem.Name = "BindingNavigatorMovePreviousItem"
        Me.BindingNavigatorMovePreviousItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMovePreviousItem.Text = "Move previous"
        '
        'BindingNavigatorSeparator
        '
        Me.BindingNavigatorSeparator.Name = "BindingNavigatorSeparator"
        Me.BindingNavigatorSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'Navigator_text
        '
        Me.Navigator_text.AccessibleName = "Position"
        Me.Navigator_text.AutoSize = False
        Me.Navigator_text.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Navigator_text.Name = "Navigator_text"
        Me.Navigator_text.Size = New System.Drawing.Size(50, 23)
        Me.Navigator_text.Text = "0"
        Me.Navigator_text.ToolTipText = "Current position"
        '
        'BindingNavigatorSeparator1
        '
        Me.BindingNavigatorSeparator1.Name = "BindingNavigatorSeparator1"
        Me.BindingNavigatorSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'BindingNavigatorMoveNextItem
        '
        Me.BindingNavigatorMoveNextItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveNextItem.Image = CType(resources.GetObject("BindingNavigatorMoveNextItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveNextItem.Name = "BindingNavigatorMoveNextItem"
        Me.BindingNavigatorMoveNextItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveNextItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMoveNextItem.Text = "Move next"
        '
        'BindingNavigatorMoveLastItem
        '
        Me.BindingNavigatorMoveLastItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveLastItem.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveLastItem.Name = "BindingNavigatorMoveLastItem"
        Me.BindingNavigatorMoveLastItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMoveLastItem.Text = "Move last"
        '
        'BindingNavigatorSeparator2
        '
        Me.BindingNavigatorSeparator2.Name = "BindingNavigatorSeparator2"
        Me.BindingNavigatorSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'BindingNavigatorAddNewItem
        '
        Me.BindingNavigatorAddNewItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorAddNewItem.Image = CType(resources.GetObject("BindingNavigatorAddNewItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorAddNewItem.Name = "BindingNavigatorAddNewItem"
        Me.BindingNavigatorAddNewItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorAddNewItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorAddNewItem.Text = "Add new"
        Me.BindingNavigatorAddNewItem.Visible = False
        '
        'BindingNavigatorDeleteItem
        '
        Me.BindingNavigatorDeleteItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorDeleteItem.Image = CType(resources.GetObject("BindingNavigatorDeleteItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorDeleteItem.Name = "BindingNavigatorDeleteItem"
        Me.BindingNavigatorDeleteItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorDeleteItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorDeleteItem.Text = "Delete"
        Me.BindingNavigatorDeleteItem.Visible = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox3)
        Me.SplitContainer1.Panel1MinSize = 250
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.NameSearchGroupBox)
        Me.SplitContainer1.Size = New System.Drawing.Size(831, 683)
        Me.SplitContainer1.SplitterDistance = 373
        Me.SplitContainer1.TabIndex = 1
        '
        'ToolTip
        '
        Me.ToolTip1.AutomaticDelay = 100
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 100
        Me.ToolTip1.ReshowDelay = 20
        Me.ToolTip1.ShowAlways = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TextBox1, 3, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(200, 100)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.BackColor = System.Drawing.Color.White
        Me.TextBox1.Location = New System.Drawing.Point(170, 0)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(30, 20)
        Me.TextBox1.TabIndex = 3
        Me.TextBox1.Text = "0"
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(3, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(126, 14)
        Me.Label3.TabIndex = 0
        Me.Label3.Tag = "TXT22"
        Me.Label3.Text = "max result count dddasd"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CloseTimer
        '
        Me.TimerChiusura.Enabled = True
        Me.TimerChiusura.Interval = 250
        '
        'frmELFSymbolsCheck
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(831, 683)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(830, 722)
        Me.Name = "frmELFSymbolsCheck"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Selezione Da Lista Variabili"
        Me.NameSearchGroupBox.ResumeLayout(False)
        Me.LayoutListe.ResumeLayout(False)
        Me.ListsTabControl.ResumeLayout(False)
        Me.LayoutSearchAndName.ResumeLayout(False)
        Me.LayoutSearch.ResumeLayout(False)
        Me.LayoutSearch.PerformLayout()
        Me.SearchModeGroupBox.ResumeLayout(False)
        Me.LayoutSearchMode.ResumeLayout(False)
        Me.LayoutSearchMode.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.LayoutUpdate.ResumeLayout(False)
        Me.LayoutUpdateParts.ResumeLayout(False)
        Me.LayoutUpdateParts.PerformLayout()
        Me.LayoutSize.ResumeLayout(False)
        Me.Panel_label.ResumeLayout(False)
        Me.Panel_size.ResumeLayout(False)
        Me.Panel_Scroll.ResumeLayout(False)
        Me.Panel_UseMaxSize.ResumeLayout(False)
        Me.Panel_UseMaxSize.PerformLayout()
        Me.Dimensionslayout.ResumeLayout(False)
        Me.Dimensionslayout.PerformLayout()
        Me.bp1panel.ResumeLayout(False)
        CType(Me.BreakPoint1_Count, System.ComponentModel.ISupportInitialize).EndInit()
        Me.bp2panel.ResumeLayout(False)
        CType(Me.BreakPoint2_Count, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TypeLayout.ResumeLayout(False)
        Me.TypeLayout.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.ListaLayout.ResumeLayout(False)
        Me.ListaLayout.PerformLayout()
        Me.Ricercatostrip.ResumeLayout(False)
        Me.Ricercatostrip.PerformLayout()
        Me.GridPanel.ResumeLayout(False)
        CType(Me.CurrentTableGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelModifiche.ResumeLayout(False)
        Me.LayOutErrori.ResumeLayout(False)
        CType(Me.MyObjectsNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MyObjectsNavigator.ResumeLayout(False)
        Me.MyObjectsNavigator.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
