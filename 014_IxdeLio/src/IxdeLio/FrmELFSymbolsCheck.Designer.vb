Namespace IxdeLio
Partial Class FrmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

    Friend WithEvents NameSearchGroupBox As GroupBox
    Friend WithEvents LayoutListe As TableLayoutPanel
    Friend WithEvents UpdateDatabase As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents ArrayPortionScrollbar As HScrollBar
    Friend WithEvents NewName As TextBox
    Friend WithEvents SizeLab As Label
    Friend WithEvents ListsTabControl As TabControl
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents TableLayoutPanel4 As TableLayoutPanel
    Friend WithEvents PanelModifiche As Panel
    Friend WithEvents CurrentTableGrid As DataGridView
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents EliminaSelezionati As Button
    Friend WithEvents Aggiungi As Button
    Friend WithEvents EliminaErrori As Button
    Friend WithEvents LayOutErrori As TableLayoutPanel
    Friend WithEvents LabelErroriTot As Label
    Friend WithEvents BarErrori As HScrollBar
    Friend WithEvents LabelTitoloErrori As Label
    Friend WithEvents ListaLayout As TableLayoutPanel
    Friend WithEvents MyObjectsNavigator As BindingNavigator
    Friend WithEvents BindingNavigatorCountItem As ToolStripLabel
    Friend WithEvents BindingNavigatorMoveFirstItem As ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem As ToolStripButton
    Friend WithEvents BindingNavigatorSeparator As ToolStripSeparator
    Friend WithEvents Navigator_text As ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator1 As ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem As ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem As ToolStripButton
    Friend WithEvents BindingNavigatorSeparator2 As ToolStripSeparator
    Friend WithEvents BindingNavigatorAddNewItem As ToolStripButton
    Friend WithEvents BindingNavigatorDeleteItem As ToolStripButton
    Friend WithEvents aggiungi_selezione_variabili_elf As Button
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents Ricercatostrip As ToolStrip
    Friend WithEvents RicercatoIcon As ToolStripLabel
    Friend WithEvents RICERCATO As ToolStripTextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents LabelErroreCorrente As Label
    Friend WithEvents GridPanel As Panel
    Friend WithEvents UpdateProgressBar As ProgressBar
    Friend WithEvents RealTimeSearch As CheckBox
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents SearchModeGroupBox As GroupBox
    Friend WithEvents LayoutSearchAndName As TableLayoutPanel
    Friend WithEvents LayoutSearch As TableLayoutPanel
    Friend WithEvents LayoutSearchMode As TableLayoutPanel
    Friend WithEvents SearchModeRegExp As RadioButton
    Friend WithEvents SearchModePrefix As RadioButton
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents LayoutUpdate As TableLayoutPanel
    Friend WithEvents LayoutUpdateParts As TableLayoutPanel
    Friend WithEvents LayoutSize As TableLayoutPanel
    Friend WithEvents frmELFSymbolsCheck_UseMaxSize As CheckBox
    Friend WithEvents Label_ByteCount As Label
    Friend WithEvents GroupBox1 As GroupBox
End Class
End Namespace
