using System;
using System.Windows.Forms;

namespace ZentaRio;

public partial class EFIChart : UserControl
{
	private struct ChartPoint
	{
		public double XCoordinate;

		public double YCoordinate;

		public ChartPoint(double e, double o)
		{
			XCoordinate = e;
			YCoordinate = o;
		}
	}

	[Serializable]
	private sealed class PointSelectors
	{
		public static readonly PointSelectors Instance = new PointSelectors();

		public static Func<Arction.WinForms.Charting.AreaSeriesPoint, double> XSelector;

		public static Func<Arction.WinForms.Charting.AreaSeriesPoint, double> YSelector;

		public static Func<Arction.WinForms.Charting.AreaSeriesPoint, double> XValueSelector;

		public static Func<Arction.WinForms.Charting.AreaSeriesPoint, double> YValueSelector;

		internal double PickX(Arction.WinForms.Charting.AreaSeriesPoint item)
		{
			return item.X;
		}

		internal double PickY(Arction.WinForms.Charting.AreaSeriesPoint item)
		{
			return item.Y;
		}

		internal double ReadX(Arction.WinForms.Charting.AreaSeriesPoint item)
		{
			return item.X;
		}

		internal double ReadY(Arction.WinForms.Charting.AreaSeriesPoint item)
		{
			return item.Y;
		}
	}

	public enum ChartMode
	{
		FILEMODE,
		OSCILLOSCOPEMODE
	}

	public delegate int GetSeriesIndexFromGUIDDelegate(string GUID);

	public delegate void GridRefreshDelegate();

	public delegate int GridRowCountDelegate();

	public delegate object ReadGridFieldDelegate(int RowIndex, string FieldName);

	public delegate void SetCursorXDelegate(double X);

	public enum WORKERSTATUS
	{
		STILL,
		BOOKED,
		RUNNING
	}

	public delegate void WriteGridFieldDelegate(int RowIndex, string FieldName, object Value);
}

public partial class EFIChart
{
	/// <summary>
	/// Builds the control: on the left the channel panel (tool strip, search box, series grid,
	/// layout templates and the quick properties bar under its splitter), a splitter, and on the
	/// right the main and overview charts (made by InitializeChart) over the cursor readings.
	/// </summary>
	private void InitializeComponent()
	{
		components = new System.ComponentModel.Container();
		MainLayoutPanel = new TableLayoutPanel();
		MainToolStrip = new ToolStrip();
		OpenFileButton = new ToolStripButton();
		SaveButton = new ToolStripButton();
		ExportButton = new ToolStripButton();
		FirstSeparator = new ToolStripSeparator();
		PrintButton = new ToolStripButton();
		compactButton = new ToolStripButton();
		SecondSeparator = new ToolStripSeparator();
		ExpandButton = new ToolStripButton();
		ThirdSeparator = new ToolStripSeparator();
		ExportTemplateButton = new ToolStripButton();
		CursorButton = new ToolStripButton();
		PlayButton = new ToolStripButton();
		seriesGrid = new DevComponents.DotNetBar.Controls.DataGridViewX();
		ChartLayoutPanel = new TableLayoutPanel();
		LogoPictureBox = new PictureBox();
		SearchTextBox = new TextBox();
		refreshTimer = new Timer(components);
		bottomLayoutPanel = new TableLayoutPanel();
		CursorLayoutPanel = new TableLayoutPanel();
		Cursor1ValueLabel = new Label();
		CursorYLabel = new Label();
		Cursor2ValueLabel = new Label();
		OrientationButton = new Button();
		chartSplitContainer = new SplitContainer();
		superTooltip = new DevComponents.DotNetBar.SuperTooltip();
		GridContextMenu = new ContextMenuStrip(components);
		channelPanel = new DevComponents.DotNetBar.PanelEx();
		ChannelSplitter = new DevComponents.DotNetBar.ExpandableSplitter();
		detailsToolStrip = new ToolStrip();
		detailsSeparator = new ToolStripSeparator();
		RemoveTemplateButton = new ToolStripButton();
		detailsGroupBox = new GroupBox();
		detailsLayoutPanel = new TableLayoutPanel();
		filterButton = new ToolStripButton();
		RightSeparator = new ToolStripSeparator();
		TemplateComboBox = new ToolStripComboBox();
		propertiesPanel = new DevComponents.DotNetBar.PanelEx();
		DetailsSplitter = new DevComponents.DotNetBar.ExpandableSplitter();
		channelProperties = new ChannelPropertiesControl2();

		// Series grid: one column for each field the code reads or writes by name.
		visibleColumn = new DataGridViewCheckBoxColumn { Name = "VisibleC", Width = 28 };
		detailsButtonColumn = new DataGridViewButtonColumn { Name = "ColorC", Width = 22, FlatStyle = FlatStyle.Flat };
		channelNameColumn = new DataGridViewTextBoxColumn { Name = "ChannelDisplayNameC", Width = 150 };
		descriptionColumn = new DataGridViewTextBoxColumn { Name = "ChannelNameC", Width = 150 };
		labelColumn = new DataGridViewTextBoxColumn { Name = "Value1C", Width = 80 };
		scaleColumn = new DataGridViewTextBoxColumn { Name = "Value2C", Width = 80 };
		unitColumn = new DataGridViewTextBoxColumn { Name = "UnitC", Width = 50 };
		minValueColumn = new DataGridViewTextBoxColumn { Name = "MinimumC", Width = 70 };
		maxValueColumn = new DataGridViewTextBoxColumn { Name = "MaximumC", Width = 70 };
		showChartColumn = new DataGridViewCheckBoxColumn { Name = "AxisIsVisibleC", Width = 28 };
		markerColumn = new DataGridViewComboBoxColumn { Name = "SegmentC", Width = 50, DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing };
		axisColumn = new DataGridViewComboBoxColumn { Name = "ThicknessC", Width = 50, DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing };
		sideColumn = new DataGridViewComboBoxColumn { Name = "LineTypeC", Width = 110, DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing };
		for (int i = 1; i <= 10; i++)
		{
			markerColumn.Items.Add(i.ToString());
			axisColumn.Items.Add(i.ToString());
		}
		formatColumn = new DataGridViewTextBoxColumn { Name = "FormatC", Width = 60 };
		colorColumn = new DataGridViewTextBoxColumn { Name = "MinimumValueC", Width = 70, ReadOnly = true };
		lineWidthColumn = new DataGridViewTextBoxColumn { Name = "MaximumValueC", Width = 70, ReadOnly = true };
		patternColumn = new DataGridViewTextBoxColumn { Name = "MinimumBetweenCursorsC", Width = 80, ReadOnly = true };
		typeColumn = new DataGridViewTextBoxColumn { Name = "MaximumBetweenCursorsC", Width = 80, ReadOnly = true };
		offsetColumn = new DataGridViewTextBoxColumn { Name = "AverageBetweenCursorsC", Width = 80, ReadOnly = true };
		commentColumn = new DataGridViewTextBoxColumn { Name = "DifferenceC", Width = 80, ReadOnly = true };
		sourceColumn = new DataGridViewTextBoxColumn { Name = "SamplingRateC", Width = 70, ReadOnly = true };
		indexColumn = new DataGridViewTextBoxColumn { Name = "DeviceNameC", Width = 90, ReadOnly = true };
		sessionColumn = new DataGridViewTextBoxColumn { Name = "SideC", Width = 40, ReadOnly = true };
		precisionColumn = new DataGridViewTextBoxColumn { Name = "FormulaC", Width = 100, ReadOnly = true };
		groupColumn = new DataGridViewTextBoxColumn { Name = "IDSymbolC", Width = 90, ReadOnly = true };
		enabledColumn = new DataGridViewCheckBoxColumn { Name = "ManagedC", Visible = false };
		orderColumn = new DataGridViewTextBoxColumn { Name = "GUIDC", Visible = false };
		foreach (DataGridViewColumn column in new DataGridViewColumn[] { channelNameColumn, descriptionColumn, labelColumn, scaleColumn, unitColumn, minValueColumn, maxValueColumn, formatColumn, precisionColumn, groupColumn, indexColumn, sessionColumn })
			column.SortMode = DataGridViewColumnSortMode.NotSortable;
		seriesGrid.Columns.AddRange(new DataGridViewColumn[] { visibleColumn, detailsButtonColumn, channelNameColumn, descriptionColumn, labelColumn, scaleColumn, unitColumn, minValueColumn, maxValueColumn, showChartColumn, markerColumn, axisColumn, sideColumn, formatColumn, colorColumn, lineWidthColumn, patternColumn, typeColumn, offsetColumn, commentColumn, sourceColumn, indexColumn, sessionColumn, precisionColumn, groupColumn, enabledColumn, orderColumn });
		seriesGrid.Name = "seriesGrid";
		seriesGrid.Dock = DockStyle.Fill;
		seriesGrid.AllowUserToAddRows = false;
		seriesGrid.AllowUserToDeleteRows = false;
		seriesGrid.AllowUserToResizeRows = false;
		seriesGrid.RowHeadersVisible = false;
		seriesGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
		seriesGrid.EditMode = DataGridViewEditMode.EditOnEnter;
		seriesGrid.ContextMenuStrip = GridContextMenu;

		SearchTextBox.Name = "SearchTextBox";
		SearchTextBox.Dock = DockStyle.Top;
		SearchTextBox.KeyDown += ScanaTesto;

		// The channel panel's tool strip: hide all, show all, manage, compact channels and
		// details, column configuration and file properties.
		detailsToolStrip.Name = "detailsToolStrip";
		detailsToolStrip.GripStyle = ToolStripGripStyle.Hidden;
		detailsToolStrip.Items.AddRange(new ToolStripItem[] { OpenFileButton, SaveButton, FirstSeparator, ExportButton, PrintButton, compactButton, SecondSeparator, ExpandButton, ThirdSeparator, PlayButton, detailsSeparator });
		OpenFileButton.Name = "OpenFileButton";
		OpenFileButton.Click += (s, e) => SetAllSeriesVisible(false);
		SaveButton.Name = "SaveButton";
		SaveButton.Click += (s, e) => SetAllSeriesVisible(true);
		ExportButton.Name = "ExportButton";
		ExportButton.Click += (s, e) => ManageFileChannels();
		PrintButton.Name = "PrintButton";
		PrintButton.Click += OnChannelListToggled;
		compactButton.Name = "compactButton";
		compactButton.Click += OnDetailsToggled;
		ExpandButton.Name = "ExpandButton";
		ExpandButton.Text = "...";
		ExpandButton.Click += OnSettingsClicked;
		PlayButton.Name = "PlayButton";
		PlayButton.Text = "i";
		PlayButton.Click += ShowFileProperties;

		// Layout templates: the template list, import, export and removal.
		MainToolStrip.Name = "MainToolStrip";
		MainToolStrip.Dock = DockStyle.Fill;
		MainToolStrip.GripStyle = ToolStripGripStyle.Hidden;
		MainToolStrip.Items.AddRange(new ToolStripItem[] { TemplateComboBox, CursorButton, ExportTemplateButton, RemoveTemplateButton, filterButton, RightSeparator });
		MainToolStrip.ItemClicked += OnToolStripItemClicked;
		MainToolStrip.Resize += OnToolStripResized;
		TemplateComboBox.Name = "TemplateComboBox";
		TemplateComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
		TemplateComboBox.Items.Add("");
		TemplateComboBox.SelectedIndexChanged += OnTemplateSelectionChanged;
		CursorButton.Name = "CursorButton";
		CursorButton.Text = "+";
		CursorButton.Click += ImportTemplate;
		ExportTemplateButton.Name = "ExportTemplateButton";
		ExportTemplateButton.Text = "S";
		ExportTemplateButton.Click += ExportTemplate;
		RemoveTemplateButton.Name = "RemoveTemplateButton";
		RemoveTemplateButton.Text = "-";
		RemoveTemplateButton.Enabled = false;
		RemoveTemplateButton.Click += OnRefreshLayout;
		filterButton.Name = "filterButton";
		filterButton.Visible = false;

		detailsLayoutPanel.Name = "detailsLayoutPanel";
		detailsLayoutPanel.Dock = DockStyle.Fill;
		detailsLayoutPanel.ColumnCount = 1;
		detailsLayoutPanel.RowCount = 2;
		detailsLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 28f));
		detailsLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 30f));
		detailsLayoutPanel.Controls.Add(MainToolStrip, 0, 0);
		detailsGroupBox.Name = "detailsGroupBox";
		detailsGroupBox.Dock = DockStyle.Bottom;
		detailsGroupBox.Height = 80;
		detailsGroupBox.Controls.Add(detailsLayoutPanel);

		channelProperties.Name = "channelProperties";
		channelProperties.Dock = DockStyle.Bottom;
		propertiesPanel.Name = "propertiesPanel";
		propertiesPanel.Dock = DockStyle.Bottom;
		propertiesPanel.Height = 200;
		propertiesPanel.Controls.Add(channelProperties);
		DetailsSplitter.Name = "DetailsSplitter";
		DetailsSplitter.Dock = DockStyle.Bottom;
		DetailsSplitter.ExpandableControl = propertiesPanel;
		DetailsSplitter.SplitterMoved += OnDetailsSplitterMoved;

		channelPanel.Name = "channelPanel";
		channelPanel.Dock = DockStyle.Left;
		channelPanel.Width = 360;
		channelPanel.Paint += OnChannelPaint;
		channelPanel.Controls.Add(seriesGrid);
		channelPanel.Controls.Add(SearchTextBox);
		channelPanel.Controls.Add(detailsToolStrip);
		channelPanel.Controls.Add(DetailsSplitter);
		channelPanel.Controls.Add(propertiesPanel);
		channelPanel.Controls.Add(detailsGroupBox);
		ChannelSplitter.Name = "ChannelSplitter";
		ChannelSplitter.Dock = DockStyle.Left;
		ChannelSplitter.ExpandableControl = channelPanel;

		// Charts over the cursor readings.
		chartSplitContainer.Name = "chartSplitContainer";
		chartSplitContainer.Dock = DockStyle.Fill;
		chartSplitContainer.Orientation = Orientation.Horizontal;
		chartSplitContainer.SplitterDistance = 300;
		chartSplitContainer.SplitterMoved += (s, e) => OnSplitterMoved(s, e);
		Cursor1ValueLabel.Name = "Cursor1ValueLabel";
		Cursor1ValueLabel.AutoSize = true;
		Cursor1ValueLabel.Click += OnShowFirstCursor;
		CursorYLabel.Name = "CursorYLabel";
		CursorYLabel.AutoSize = true;
		Cursor2ValueLabel.Name = "Cursor2ValueLabel";
		Cursor2ValueLabel.AutoSize = true;
		Cursor2ValueLabel.Click += OnShowSecondCursor;
		OrientationButton.Name = "OrientationButton";
		OrientationButton.Size = new System.Drawing.Size(24, 24);
		OrientationButton.Click += OnSplitOrientationChanged;
		CursorLayoutPanel.Name = "CursorLayoutPanel";
		CursorLayoutPanel.Dock = DockStyle.Fill;
		CursorLayoutPanel.ColumnCount = 4;
		CursorLayoutPanel.RowCount = 1;
		CursorLayoutPanel.Controls.Add(Cursor1ValueLabel, 0, 0);
		CursorLayoutPanel.Controls.Add(CursorYLabel, 1, 0);
		CursorLayoutPanel.Controls.Add(Cursor2ValueLabel, 2, 0);
		CursorLayoutPanel.Controls.Add(OrientationButton, 3, 0);
		ChartLayoutPanel.Name = "ChartLayoutPanel";
		ChartLayoutPanel.Dock = DockStyle.Fill;
		ChartLayoutPanel.ColumnCount = 1;
		ChartLayoutPanel.RowCount = 2;
		ChartLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
		ChartLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 30f));
		ChartLayoutPanel.Controls.Add(chartSplitContainer, 0, 0);
		ChartLayoutPanel.Controls.Add(CursorLayoutPanel, 0, 1);

		var hostPanel = new Panel { Dock = DockStyle.Fill };
		hostPanel.Controls.Add(ChartLayoutPanel);
		hostPanel.Controls.Add(ChannelSplitter);
		hostPanel.Controls.Add(channelPanel);
		bottomLayoutPanel.Name = "bottomLayoutPanel";
		bottomLayoutPanel.Dock = DockStyle.Fill;
		LogoPictureBox.Name = "LogoPictureBox";
		LogoPictureBox.Dock = DockStyle.Fill;
		MainLayoutPanel.Name = "MainLayoutPanel";
		MainLayoutPanel.Dock = DockStyle.Fill;
		MainLayoutPanel.ColumnCount = 1;
		MainLayoutPanel.RowCount = 5;
		MainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
		MainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 0f));
		MainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 0f));
		MainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 0f));
		MainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 0f));
		MainLayoutPanel.Controls.Add(hostPanel, 0, 0);
		MainLayoutPanel.Controls.Add(bottomLayoutPanel, 0, 1);
		MainLayoutPanel.Controls.Add(LogoPictureBox, 0, 4);

		refreshTimer.Interval = 100;
		refreshTimer.Tick += OnWorkerTimerTick;

		Name = "EFIChart";
		Controls.Add(MainLayoutPanel);
	}
}
