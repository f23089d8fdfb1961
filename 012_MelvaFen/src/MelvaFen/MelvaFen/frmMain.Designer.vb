Namespace MelvaFen.MelvaFen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.ribbonControl1 = New DevComponents.DotNetBar.RibbonControl()
        Me.ribbonPanel1 = New DevComponents.DotNetBar.RibbonPanel()
        Me.ribbonBar1 = New DevComponents.DotNetBar.RibbonBar()
        Me.ribbonBar2 = New DevComponents.DotNetBar.RibbonBar()
        Me.ribbonBar3 = New DevComponents.DotNetBar.RibbonBar()
        Me.ribbonBar4 = New DevComponents.DotNetBar.RibbonBar()
        Me.ribbonTabItem1 = New DevComponents.DotNetBar.RibbonTabItem()
        Me.pulseButton = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonNew = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonOpen = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonSave = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonSaveAs = New DevComponents.DotNetBar.ButtonItem()
        Me.aboutBox = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonUndo = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonRedo = New DevComponents.DotNetBar.ButtonItem()
        Me.qatItem1 = New DevComponents.DotNetBar.ButtonItem()
        Me.qatItem2 = New DevComponents.DotNetBar.ButtonItem()
        Me.qatItem3 = New DevComponents.DotNetBar.ButtonItem()
        Me.qatItem4 = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonPaste = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonCut = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonCopy = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonAlignLeft1 = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonAlignCenter = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonAlignRight = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonNumberedList = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonBulletedList = New DevComponents.DotNetBar.ButtonItem()
        Me.comboFont = New DevComponents.DotNetBar.ComboBoxItem()
        Me.comboFontSize = New DevComponents.DotNetBar.ComboBoxItem()
        Me.buttonFontBold = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonFontItalic = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonFontUnderline = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonFontStrike = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonTextForeColor = New DevComponents.DotNetBar.ColorPickerDropDown()
        Me.buttonTextBackColor = New DevComponents.DotNetBar.ColorPickerDropDown()
        Me.buttonFind = New DevComponents.DotNetBar.ButtonItem()
        Me.MenuContestualeEdit = New DevComponents.DotNetBar.ButtonItem()
        Me.MenuContestualeCut = New DevComponents.DotNetBar.ButtonItem()
        Me.MenuContestualeCopy = New DevComponents.DotNetBar.ButtonItem()
        Me.MenuContestualePaste = New DevComponents.DotNetBar.ButtonItem()
        Me.MenuContestualeSelectAll = New DevComponents.DotNetBar.ButtonItem()
        Me.AppCommandNew = New DevComponents.DotNetBar.Command(Me._components)
        Me.AppCommandOpen = New DevComponents.DotNetBar.Command(Me._components)
        Me.AppCommandSave = New DevComponents.DotNetBar.Command(Me._components)
        Me.AppCommandSaveAs = New DevComponents.DotNetBar.Command(Me._components)
        Me.FloatingTaskHelpProvider = New DevComponents.DotNetBar.SuperTooltip(Me._components)
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ribbonControl1.SuspendLayout()
        Me.ribbonPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ribbonControl1
        '
        Me.ribbonControl1.Controls.Add(Me.ribbonPanel1)
        Me.ribbonControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ribbonControl1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.pulseButton, Me.buttonUndo, Me.buttonRedo, Me.ribbonTabItem1})
        Me.ribbonControl1.Location = New System.Drawing.Point(0, 0)
        Me.ribbonControl1.Name = "ribbonControl1"
        Me.ribbonControl1.Size = New System.Drawing.Size(1100, 58)
        Me.ribbonControl1.TabIndex = 0
        '
        'ribbonPanel1
        '
        Me.ribbonPanel1.Controls.Add(Me.ribbonBar4)
        Me.ribbonPanel1.Controls.Add(Me.ribbonBar2)
        Me.ribbonPanel1.Controls.Add(Me.ribbonBar3)
        Me.ribbonPanel1.Controls.Add(Me.ribbonBar1)
        Me.ribbonPanel1.Name = "ribbonPanel1"
        '
        'ribbonBar1
        '
        Me.ribbonBar1.Dock = System.Windows.Forms.DockStyle.Left
        Me.ribbonBar1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.buttonPaste, Me.buttonCut, Me.buttonCopy})
        Me.ribbonBar1.Name = "ribbonBar1"
        Me.ribbonBar1.Size = New System.Drawing.Size(210, 30)
        '
        'ribbonBar3
        '
        Me.ribbonBar3.Dock = System.Windows.Forms.DockStyle.Left
        Me.ribbonBar3.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.comboFont, Me.comboFontSize, Me.buttonFontBold, Me.buttonFontItalic, Me.buttonFontUnderline, Me.buttonFontStrike, Me.buttonTextForeColor, Me.buttonTextBackColor})
        Me.ribbonBar3.Name = "ribbonBar3"
        Me.ribbonBar3.Size = New System.Drawing.Size(560, 30)
        '
        'ribbonBar2
        '
        Me.ribbonBar2.Dock = System.Windows.Forms.DockStyle.Left
        Me.ribbonBar2.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.buttonAlignLeft1, Me.buttonAlignCenter, Me.buttonAlignRight, Me.buttonBulletedList})
        Me.ribbonBar2.Name = "ribbonBar2"
        Me.ribbonBar2.Size = New System.Drawing.Size(240, 30)
        '
        'ribbonBar4
        '
        Me.ribbonBar4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ribbonBar4.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.buttonFind})
        Me.ribbonBar4.Name = "ribbonBar4"
        '
        'ribbonTabItem1
        '
        Me.ribbonTabItem1.Checked = True
        Me.ribbonTabItem1.Name = "ribbonTabItem1"
        Me.ribbonTabItem1.Panel = Me.ribbonPanel1
        '
        'pulseButton
        '
        Me.pulseButton.Name = "pulseButton"
        Me.pulseButton.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.buttonNew, Me.buttonOpen, Me.buttonSave, Me.buttonSaveAs, Me.aboutBox})
        Me.pulseButton.Text = "File"
        '
        'buttonNew
        '
        Me.buttonNew.Command = Me.AppCommandNew
        Me.buttonNew.Name = "buttonNew"
        '
        'buttonOpen
        '
        Me.buttonOpen.Command = Me.AppCommandOpen
        Me.buttonOpen.Name = "buttonOpen"
        '
        'buttonSave
        '
        Me.buttonSave.Command = Me.AppCommandSave
        Me.buttonSave.Name = "buttonSave"
        '
        'buttonSaveAs
        '
        Me.buttonSaveAs.Command = Me.AppCommandSaveAs
        Me.buttonSaveAs.Name = "buttonSaveAs"
        '
        'aboutBox
        '
        Me.aboutBox.Name = "aboutBox"
        '
        'buttonUndo
        '
        Me.buttonUndo.Name = "buttonUndo"
        '
        'buttonRedo
        '
        Me.buttonRedo.Name = "buttonRedo"
        '
        'qatItem1
        '
        Me.qatItem1.Command = Me.AppCommandNew
        Me.qatItem1.Name = "qatItem1"
        '
        'qatItem2
        '
        Me.qatItem2.Command = Me.AppCommandOpen
        Me.qatItem2.Name = "qatItem2"
        '
        'qatItem3
        '
        Me.qatItem3.Command = Me.AppCommandSave
        Me.qatItem3.Name = "qatItem3"
        '
        'qatItem4
        '
        Me.qatItem4.Command = Me.AppCommandSaveAs
        Me.qatItem4.Name = "qatItem4"
        '
        'buttonPaste
        '
        Me.buttonPaste.Name = "buttonPaste"
        '
        'buttonCut
        '
        Me.buttonCut.Name = "buttonCut"
        '
        'buttonCopy
        '
        Me.buttonCopy.Name = "buttonCopy"
        '
        'buttonAlignLeft1
        '
        Me.buttonAlignLeft1.Name = "buttonAlignLeft1"
        Me.buttonAlignLeft1.OptionGroup = "align"
        '
        'buttonAlignCenter
        '
        Me.buttonAlignCenter.Name = "buttonAlignCenter"
        Me.buttonAlignCenter.OptionGroup = "align"
        '
        'buttonAlignRight
        '
        Me.buttonAlignRight.Name = "buttonAlignRight"
        Me.buttonAlignRight.OptionGroup = "align"
        '
        'buttonNumberedList
        '
        Me.buttonNumberedList.Name = "buttonNumberedList"
        '
        'buttonBulletedList
        '
        Me.buttonBulletedList.Name = "buttonBulletedList"
        '
        'comboFont
        '
        Me.comboFont.ComboWidth = 130
        Me.comboFont.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboFont.Name = "comboFont"
        '
        'comboFontSize
        '
        Me.comboFontSize.ComboWidth = 40
        Me.comboFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboFontSize.Items.AddRange(New Object() {"8", "9", "10", "11", "12", "14", "16", "18", "20", "24", "28", "36", "48", "72"})
        Me.comboFontSize.Name = "comboFontSize"
        '
        'buttonFontBold
        '
        Me.buttonFontBold.Name = "buttonFontBold"
        '
        'buttonFontItalic
        '
        Me.buttonFontItalic.Name = "buttonFontItalic"
        '
        'buttonFontUnderline
        '
        Me.buttonFontUnderline.Name = "buttonFontUnderline"
        '
        'buttonFontStrike
        '
        Me.buttonFontStrike.Name = "buttonFontStrike"
        '
        'buttonTextForeColor
        '
        Me.buttonTextForeColor.Name = "buttonTextForeColor"
        Me.buttonTextForeColor.SelectedColor = System.Drawing.Color.Black
        '
        'buttonTextBackColor
        '
        Me.buttonTextBackColor.Name = "buttonTextBackColor"
        Me.buttonTextBackColor.SelectedColor = System.Drawing.Color.Yellow
        '
        'buttonFind
        '
        Me.buttonFind.Name = "buttonFind"
        '
        'MenuContestualeEdit
        '
        Me.MenuContestualeEdit.Name = "MenuContestualeEdit"
        Me.MenuContestualeEdit.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.MenuContestualeCut, Me.MenuContestualeCopy, Me.MenuContestualePaste, Me.MenuContestualeSelectAll})
        '
        'MenuContestualeCut
        '
        Me.MenuContestualeCut.Name = "MenuContestualeCut"
        '
        'MenuContestualeCopy
        '
        Me.MenuContestualeCopy.Name = "MenuContestualeCopy"
        '
        'MenuContestualePaste
        '
        Me.MenuContestualePaste.Name = "MenuContestualePaste"
        '
        'MenuContestualeSelectAll
        '
        Me.MenuContestualeSelectAll.Name = "MenuContestualeSelectAll"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "rtf"
        Me.SaveFileDialog1.Filter = "RTF (*.rtf)|*.rtf"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "RTF (*.rtf)|*.rtf|*.*|*.*"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 600)
        Me.Controls.Add(Me.ribbonControl1)
        Me.IsMdiContainer = True
        Me.Name = "frmMain"
        Me.Text = "MelvaFen"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        AddHandler Me.Load, AddressOf Me.OnFormLoad
        AddHandler Me.FormClosed, AddressOf Me.OnFormClosed
        AddHandler Me.MdiChildActivate, AddressOf Me.OnMdiChildActivated
        For Each c As System.Windows.Forms.Control In Me.Controls
            If TypeOf c Is System.Windows.Forms.MdiClient Then Me._mdiClient = CType(c, System.Windows.Forms.MdiClient)
        Next
        Me.ribbonPanel1.ResumeLayout(False)
        Me.ribbonControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents ribbonControl1 As DevComponents.DotNetBar.RibbonControl
    Private WithEvents ribbonPanel1 As DevComponents.DotNetBar.RibbonPanel
    Private WithEvents ribbonBar1 As DevComponents.DotNetBar.RibbonBar
    Private WithEvents ribbonBar2 As DevComponents.DotNetBar.RibbonBar
    Private WithEvents ribbonBar3 As DevComponents.DotNetBar.RibbonBar
    Private WithEvents ribbonTabItem1 As DevComponents.DotNetBar.RibbonTabItem
    Private ribbonTabGroups As DevComponents.DotNetBar.Bar
    Private WithEvents pulseButton As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonNew As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonOpen As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonSave As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonSaveAs As DevComponents.DotNetBar.ButtonItem
    Private WithEvents aboutBox As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonUndo As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonRedo As DevComponents.DotNetBar.ButtonItem
    Private WithEvents qatItem1 As DevComponents.DotNetBar.ButtonItem
    Private WithEvents qatItem2 As DevComponents.DotNetBar.ButtonItem
    Private WithEvents qatItem3 As DevComponents.DotNetBar.ButtonItem
    Private WithEvents qatItem4 As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonPaste As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonCut As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonCopy As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonAlignLeft1 As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonAlignCenter As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonAlignRight As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonNumberedList As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonBulletedList As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents comboFont As DevComponents.DotNetBar.ComboBoxItem
    Friend WithEvents comboFontSize As DevComponents.DotNetBar.ComboBoxItem
    Friend WithEvents buttonFontBold As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents buttonFontItalic As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents buttonFontUnderline As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents buttonFontStrike As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonTextForeColor As DevComponents.DotNetBar.ColorPickerDropDown
    Private WithEvents buttonTextBackColor As DevComponents.DotNetBar.ColorPickerDropDown
    Private WithEvents MenuContestualeEdit As DevComponents.DotNetBar.ButtonItem
    Private WithEvents MenuContestualeCut As DevComponents.DotNetBar.ButtonItem
    Private WithEvents MenuContestualeCopy As DevComponents.DotNetBar.ButtonItem
    Private WithEvents MenuContestualePaste As DevComponents.DotNetBar.ButtonItem
    Private WithEvents MenuContestualeSelectAll As DevComponents.DotNetBar.ButtonItem
    Private FloatingTaskHelpProvider As DevComponents.DotNetBar.SuperTooltip
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
End Namespace
