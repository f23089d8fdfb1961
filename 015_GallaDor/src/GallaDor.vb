' Declares the controls and handler signatures of a user control that shows a SuperGrid of tables
' with popup-menu, export and toolbar commands. Menu items, separators, toolbar pieces and grid
' columns are held in WithEvents fields, so any method with a Handles clause on them is wired to
' their events. Nested delegate types fix the parameter lists that callbacks must match. A
' value-type structure carries one table's flags and row count.
Imports DevComponents.DotNetBar.SuperGrid

Partial Public Class GallaDorForm
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Public, unlike the Friend export and toolbar fields, so code outside this assembly can reach
    ''' these popup items and separators.
    ''' </summary>
    Public WithEvents ELVENOXdbPOPRemoveRecord As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbPOPRenameField As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbPOPRemoveField As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbPOPResizeTextField As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbPOPSortBySelectedAreaColumns As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportDevice4_11ToDevice4_10 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbPOPCloneTableSize_Separator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ELVENOXdbPOPRemoveRecord_Separator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ELVENOXdbPOPSelectedArea_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cerca As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Search As System.Windows.Forms.ToolStripButton
    Friend WithEvents RICERCATO_Testo As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ExportDevice4_12ToDevice4_11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportDevice4_12ToDevice4_10 As ToolStripMenuItem
    Friend WithEvents ExportToSymbolDatabaseToolStripMenuItem As ToolStripMenuItem
    ''' <summary>
    ''' Four of these columns share names with the TableAttributes fields, so each field of that
    ''' structure has a same-named column, with TableName as the extra one.
    ''' </summary>
    Friend WithEvents TableName As GridColumn
    Friend WithEvents Exists As GridColumn
    Friend WithEvents RowCount As GridColumn
    Friend WithEvents Schema As GridColumn
    Friend WithEvents Content As GridColumn
    ''' <summary>
    ''' Public, unlike the column fields, so callers outside the assembly can reach this grid
    ''' directly.
    ''' </summary>
    Public WithEvents LIstaTabelle As SuperGridControl

#Region "Delegates"
    ''' <summary>
    ''' Each delegate is a nested type, named from outside as GallaDorForm plus its own name, and a
    ''' handler must take exactly the listed parameters.
    ''' </summary>
    Public Delegate Sub OperazioniDiCaricamento_eventEventHandler()

    ''' <summary>
    ''' Both clone signatures add an Integer index after the sender and EventArgs pair, so plain
    ''' EventHandler methods do not match them.
    ''' </summary>
    Public Delegate Sub ClonePOP_eventEventHandler(sender As Object, e As EventArgs, index As Integer)

    Public Delegate Sub CloneSelectedAreaPOP_eventEventHandler(sender As Object, e As EventArgs, index As Integer)

    ''' <summary>
    ''' Two Integer indexes surround the Boolean, so swapping them still compiles.
    ''' </summary>
    Public Delegate Sub EvidenziaDifferenzeTabella_eventEventHandler(indicetabella As Integer, GraficaForzata As Boolean, index As Integer)

    Public Delegate Sub TableSortedEventHandler()
    ''' <summary>
    ''' The index is Short, so an Integer caller must narrow it and values above 32767 cannot be
    ''' passed.
    ''' </summary>
    Public Delegate Sub SettaIndexAttivo_EventEventHandler(ByVal index As Short)
    Public Delegate Sub SettaColoriIndexAttivo_EventEventHandler()

    Public Delegate Sub ListaTabelle_MouseClickkaEventHandler(ByVal e As MouseEventArgs)

    Public Delegate Sub ListaTabelle_ClickkaEventHandler()

    Public Delegate Sub RecordAddedEventHandler()
    Public Delegate Sub RecordRemovedEventHandler()

    Public Delegate Sub TableCellChangedEventHandler(ByVal Rec As Integer, ByVal Fil As Integer)
    Public Delegate Sub MostraTabelleDiverseInLista_eventEventHandler()

    Public Delegate Sub MainSplit_SplitterMoved_exportEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs)
    Public Delegate Sub TableAddedEventHandler()
    Public Delegate Sub TableRemovedEventHandler()
    Public Delegate Sub TableLoadedEventHandler()
    Public Delegate Sub DatabaseClosedEventHandler()
    Public Delegate Sub TableRenamedEventHandler()

    Public Delegate Sub FieldAddedEventHandler()
    Public Delegate Sub FieldRemovedEventHandler()
    Public Delegate Sub FieldRenamedEventHandler()
    Public Delegate Sub AddMRU_EventEventHandler(ByVal file As String)
    Public Delegate Sub RemoveMRU_EventEventHandler(ByVal file As String)
    Public Delegate Sub TextFieldResizedEventHandler()
    Public Delegate Sub Generale_ClickkaEventHandler()
    ''' <summary>
    ''' These take the WinForms DataGridViewCellMouseEventArgs, while the scroll signature below
    ''' takes the SuperGrid GridScrollEventArgs.
    ''' </summary>
    Public Delegate Sub Tabella_CellMouseClickkaEventHandler(ByVal e As DataGridViewCellMouseEventArgs)
    Public Delegate Sub ListaTabelle_ScrollaEventHandler(sender As Object, e As GridScrollEventArgs)
    Public Delegate Sub TableScrollEventHandler()
    Public Delegate Sub TableRowValidatedEventHandler()
    Public Delegate Sub Tabella_ColumnHeaderMouseClickkaEventHandler(ByVal e As DataGridViewCellMouseEventArgs)
    Public Delegate Sub Tabella_RowHeaderMouseClickkaEventHandler(ByVal e As DataGridViewCellMouseEventArgs)
    Public Delegate Sub TableSelectionChangedEventHandler()
#End Region



#Region "proprietà pubbliche"
''' <summary>
''' A Structure, so assigning it copies all four fields. A new instance holds False, 0, False,
''' False.
''' </summary>
Public Structure TableAttributes
    Public Exists As Boolean
    Public RowCount As Integer
    Public Schema As Boolean
    Public Content As Boolean
End Structure
#End Region
End Class
