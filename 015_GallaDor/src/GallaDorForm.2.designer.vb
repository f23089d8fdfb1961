Partial Class GallaDorForm
    Inherits System.Windows.Forms.UserControl

    Public WithEvents IdGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents nomelab As System.Windows.Forms.Label
    Public WithEvents Tabella As System.Windows.Forms.DataGridView
    Public WithEvents LayoutPanel As TableLayoutPanel
    Public WithEvents MainSplit As SplitContainer
    Friend WithEvents MainLayout As TableLayoutPanel
    Friend WithEvents ToolStrip1 As ToolStrip
    Public WithEvents databasemenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents OpenDatabase As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ImportFromDDB As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Public WithEvents SaveMenu As ToolStripMenuItem
    Public WithEvents SaveAsMenu As ToolStripMenuItem
    Friend WithEvents Export As ToolStripMenuItem
    Friend WithEvents ExportToDDB As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Public WithEvents CloseDatabaseMenu As ToolStripMenuItem
    Friend WithEvents EditMenu As ToolStripMenuItem
    Friend WithEvents UndoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RedoToolStripMenuItem As ToolStripMenuItem
    Public WithEvents TablesMenu As ToolStripMenuItem
    Public WithEvents AddTableMenu As ToolStripMenuItem
    Public WithEvents ELVENOXdbRenameTableMenu As ToolStripMenuItem
    Public WithEvents ELVENOXdbRemoveTableMenu As ToolStripMenuItem
    Public WithEvents FieldsMenu As ToolStripMenuItem
    Public WithEvents ELVENOXdbMainMenuAddFieldMenu As ToolStripMenuItem
    Public WithEvents ELVENOXdbMainMenuRenameFieldMenu As ToolStripMenuItem
    Public WithEvents ELVENOXdbMainMenuRemoveFieldMenu As ToolStripMenuItem
    Public WithEvents RecordMenu As ToolStripMenuItem
    Friend WithEvents ELVENOXdbMainMenuAddRecordMenu As ToolStripMenuItem
    Public WithEvents ELVENOXdbMainMenuRemoveRecord As ToolStripMenuItem
    Public WithEvents ColumnSizeAdjust As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents ChangeParolaMenuItem As ToolStripMenuItem
    Public WithEvents ClonePOP As ToolStripMenuItem
    Public WithEvents ELVENOXdbRenameTablePOP As ToolStripMenuItem
    Public WithEvents ELVENOXdbRemoveTablePOP As ToolStripMenuItem
    Public WithEvents popmenuTableList As ContextMenuStrip
    Public WithEvents popmenuGrid As ContextMenuStrip
    Public WithEvents ELVENOXdbPOPCloneTableSize As ToolStripMenuItem
    Public WithEvents ELVENOXdbPOPCloneSelectedArea As ToolStripMenuItem
End Class
