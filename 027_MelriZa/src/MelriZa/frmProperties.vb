' Builds a topmost, centred properties dialog. A one-cell table fills the form, and inside it a
' panel holds a tab control of eight pages above a bottom menu strip with ok and cancel items.
' InitializeComponent suspends layout while it sets properties and resumes it at the end, so the
' controls are laid out once. The timer and the style manager get _components as their container,
' which ties their lifetime to Dispose. Clicking ok passes control to Apply_gen.
Option Explicit On
Imports System.Drawing.Drawing2D
Imports TalvaLor
Imports CalneZa
Imports System.ComponentModel
Imports Nevron.Chart.WinForm
Imports DevComponents.DotNetBar.Metro

Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    ''' <summary>
    ''' Prop is added to Panel1 before MenuStrip1, so it sits at the front of the z-order and is
    ''' docked last. Its Fill dock then takes only the space left above the 24-pixel strip, which is
    ''' 584 - 24 = 560 pixels high. Reversing the add order would let the tabs run under the strip.
    ''' </summary>
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    ''' <summary>
    ''' Tabs appear in the order they are added in InitializeComponent.
    ''' </summary>
    Friend WithEvents Prop As System.Windows.Forms.TabControl
    ''' <summary>
    ''' The TabControl sets each page's bounds itself when it lays out, so the differing page sizes
    ''' given in InitializeComponent, 776 wide here against 616 for the others, have no visible
    ''' effect.
    ''' </summary>
    Friend WithEvents MainSettings As System.Windows.Forms.TabPage
    Friend WithEvents Scaling As System.Windows.Forms.TabPage
    Friend WithEvents Look As System.Windows.Forms.TabPage
    Friend WithEvents Led As System.Windows.Forms.TabPage
    Friend WithEvents Pot As System.Windows.Forms.TabPage
    Friend WithEvents MyFontDialog As System.Windows.Forms.FontDialog
    Friend WithEvents MyColorDialog As System.Windows.Forms.ColorDialog
    Friend WithEvents MyOpenFileDialog As System.Windows.Forms.OpenFileDialog
    ''' <summary>
    ''' Enabled from construction and ticks every 500 ms, so ticks can arrive before the form is
    ''' shown.
    ''' </summary>
    Friend WithEvents PropTimer As System.Windows.Forms.Timer
    Friend WithEvents Command As System.Windows.Forms.TabPage
    Friend WithEvents Gauge As System.Windows.Forms.TabPage
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents apply_command As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Shown as "cancel" and aligned to the right end of the menu strip.
    ''' </summary>
    Friend WithEvents exit_Command As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StyleManager1 As DevComponents.DotNetBar.StyleManager
    Friend WithEvents CustomSliderSettings As System.Windows.Forms.TabPage

    Private _isBusy As Boolean
    Private _isCellDirty As Boolean
    Private _hasChanges As Boolean
    Private _clonedControl As TalvaLor.CtrlWinClass
    Public extern_PropResizeMouseDownStatus As Boolean
    Public extern_PropResizeMouseDown_x As Integer

    Public WaitPlease As Boolean
    Dim _isInitialized As Boolean
    Dim _currentMode As Byte
    Dim _ledGrid As DBDataGridView
    Dim _commandGrid As DBDataGridView
    Dim _gaugeGrid As DBDataGridView

    Private _isValidating As Boolean
    Private _isSaved As Boolean

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base form is disposed even if disposing the container throws.
        Try
            ' _components owns PropTimer and StyleManager1, so this also stops the timer. When
            ' disposing is False, managed objects are left alone.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProperties))
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Prop = New System.Windows.Forms.TabControl()
        Me.MainSettings = New System.Windows.Forms.TabPage()
        Me.Scaling = New System.Windows.Forms.TabPage()
        Me.Look = New System.Windows.Forms.TabPage()
        Me.Led = New System.Windows.Forms.TabPage()
        Me.Pot = New System.Windows.Forms.TabPage()
        Me.Command = New System.Windows.Forms.TabPage()
        Me.Gauge = New System.Windows.Forms.TabPage()
        Me.CustomSliderSettings = New System.Windows.Forms.TabPage()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.apply_command = New System.Windows.Forms.ToolStripMenuItem()
        Me.exit_Command = New System.Windows.Forms.ToolStripMenuItem()
        Me.MyFontDialog = New System.Windows.Forms.FontDialog()
        Me.MyColorDialog = New System.Windows.Forms.ColorDialog()
        Me.MyOpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.PropTimer = New System.Windows.Forms.Timer(Me._components)
        Me.StyleManager1 = New DevComponents.DotNetBar.StyleManager(Me._components)
        Me.TableLayoutPanel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Prop.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.ForeColor = System.Drawing.Color.Black
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(784, 584)
        Me.TableLayoutPanel2.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.Panel1.Controls.Add(Me.Prop)
        Me.Panel1.Controls.Add(Me.MenuStrip1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.ForeColor = System.Drawing.Color.Black
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(784, 584)
        Me.Panel1.TabIndex = 3
        '
        'Prop
        '
        Me.Prop.Controls.Add(Me.MainSettings)
        Me.Prop.Controls.Add(Me.Scaling)
        Me.Prop.Controls.Add(Me.Look)
        Me.Prop.Controls.Add(Me.Led)
        Me.Prop.Controls.Add(Me.Pot)
        Me.Prop.Controls.Add(Me.Command)
        Me.Prop.Controls.Add(Me.Gauge)
        Me.Prop.Controls.Add(Me.CustomSliderSettings)
        Me.Prop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Prop.ForeColor = System.Drawing.Color.Black
        Me.Prop.Location = New System.Drawing.Point(0, 0)
        Me.Prop.Name = "Prop"
        Me.Prop.SelectedIndex = 0
        Me.Prop.Size = New System.Drawing.Size(784, 560)
        Me.Prop.TabIndex = 2
        '
        'MainSettings
        '
        Me.MainSettings.ForeColor = System.Drawing.Color.Black
        Me.MainSettings.Location = New System.Drawing.Point(4, 22)
        Me.MainSettings.Name = "MainSettings"
        Me.MainSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.MainSettings.Size = New System.Drawing.Size(776, 534)
        Me.MainSettings.TabIndex = 0
        Me.MainSettings.Text = "Main Settings"
        Me.MainSettings.UseVisualStyleBackColor = True
        '
        'Scaling
        '
        Me.Scaling.ForeColor = System.Drawing.Color.Black
        Me.Scaling.Location = New System.Drawing.Point(4, 22)
        Me.Scaling.Name = "Scaling"
        Me.Scaling.Padding = New System.Windows.Forms.Padding(3)
        Me.Scaling.Size = New System.Drawing.Size(616, 534)
        Me.Scaling.TabIndex = 1
        Me.Scaling.Text = "Scaling"
        Me.Scaling.UseVisualStyleBackColor = True
        '
        'Look
        '
        Me.Look.ForeColor = System.Drawing.Color.Black
        Me.Look.Location = New System.Drawing.Point(4, 22)
        Me.Look.Name = "Look"
        Me.Look.Padding = New System.Windows.Forms.Padding(3)
        Me.Look.Size = New System.Drawing.Size(616, 534)
        Me.Look.TabIndex = 2
        Me.Look.Text = "look"
        Me.Look.UseVisualStyleBackColor = True
        '
        'Led
        '
        Me.Led.ForeColor = System.Drawing.Color.Black
        Me.Led.Location = New System.Drawing.Point(4, 22)
        Me.Led.Name = "Led"
        Me.Led.Padding = New System.Windows.Forms.Padding(3)
        Me.Led.Size = New System.Drawing.Size(616, 534)
        Me.Led.TabIndex = 3
        Me.Led.Text = "Led"
        Me.Led.UseVisualStyleBackColor = True
        '
        'Pot
        '
        Me.Pot.ForeColor = System.Drawing.Color.Black
        Me.Pot.Location = New System.Drawing.Point(4, 22)
        Me.Pot.Name = "Pot"
        Me.Pot.Padding = New System.Windows.Forms.Padding(3)
        Me.Pot.Size = New System.Drawing.Size(616, 534)
        Me.Pot.TabIndex = 4
        Me.Pot.Text = "Pot"
        Me.Pot.UseVisualStyleBackColor = True
        '
        'Command
        '
        Me.Command.ForeColor = System.Drawing.Color.Black
        Me.Command.Location = New System.Drawing.Point(4, 22)
        Me.Command.Name = "Command"
        Me.Command.Padding = New System.Windows.Forms.Padding(3)
        Me.Command.Size = New System.Drawing.Size(616, 534)
        Me.Command.TabIndex = 5
        Me.Command.Text = "Command"
        Me.Command.UseVisualStyleBackColor = True
        '
        'Gauge
        '
        Me.Gauge.ForeColor = System.Drawing.Color.Black
        Me.Gauge.Location = New System.Drawing.Point(4, 22)
        Me.Gauge.Name = "Gauge"
        Me.Gauge.Padding = New System.Windows.Forms.Padding(3)
        Me.Gauge.Size = New System.Drawing.Size(616, 534)
        Me.Gauge.TabIndex = 6
        Me.Gauge.Text = "Gauge"
        Me.Gauge.UseVisualStyleBackColor = True
        '
        'CustomSliderSettings
        '
        Me.CustomSliderSettings.Location = New System.Drawing.Point(4, 22)
        Me.CustomSliderSettings.Name = "CustomSliderSettings"
        Me.CustomSliderSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.CustomSliderSettings.Size = New System.Drawing.Size(616, 534)
        Me.CustomSliderSettings.TabIndex = 7
        Me.CustomSliderSettings.Text = "CustomSliderSettings"
        Me.CustomSliderSettings.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.apply_command, Me.exit_Command})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 560)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(784, 24)
        Me.MenuStrip1.TabIndex = 3
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'apply_command
        '
        Me.apply_command.Name = "apply_command"
        Me.apply_command.Size = New System.Drawing.Size(32, 20)
        Me.apply_command.Text = "ok"
        '
        'exit_Command
        '
        Me.exit_Command.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.exit_Command.Name = "exit_Command"
        Me.exit_Command.Size = New System.Drawing.Size(53, 20)
        Me.exit_Command.Text = "cancel"
        '
        'MyOpenFileDialog
        '
        Me.MyOpenFileDialog.FileName = " "
        '
        'PropTimer
        '
        Me.PropTimer.Enabled = True
        Me.PropTimer.Interval = 500
        '
        'StyleManager1
        '
        Me.StyleManager1.ManagerStyle = CType(5, DevComponents.DotNetBar.eStyle)
        Me.StyleManager1.MetroColorParameters = New DevComponents.DotNetBar.Metro.ColorTables.MetroColorGeneratorParameters(System.Drawing.Color.White, System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(87, Byte), Integer), CType(CType(154, Byte), Integer)))
        '
        'frmProperties
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(784, 584)
        Me.ControlBox = False
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(510, 550)
        Me.Name = "frmProperties"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "P"
        Me.TopMost = True
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Prop.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Bound through Handles, so apply_command must stay declared WithEvents or this handler stops
    ''' firing.
    ''' </summary>
    Private Sub OnApplyCommandClick(ByVal sender As Object, ByVal e As EventArgs) Handles apply_command.Click
        ' The handler does nothing but call Apply_gen with True, so changing what ok does means
        ' changing Apply_gen or this argument.
        Apply_gen(True)
    End Sub

End Class
End Namespace
