' Declares, as one part of the partial user-control class, the public events that host code can
' subscribe to with Handles or AddHandler; this part declares no fields or methods.
Partial Public Class GallaDorForm
    Inherits System.Windows.Forms.UserControl   ' Supporta l'ereditarietà da UserControl

#Region "  Variables  "

#End Region

#Region "  Public Events  "

    ''' <summary>
    ''' Each event names an explicit delegate type, so that delegate fixes the handler signature and
    ''' subscribers must match it exactly.
    ''' </summary>
    Public Event ListaTabelle_MouseClickka As ListaTabelle_MouseClickkaEventHandler

    Public Event ListaTabelle_Scrolla As ListaTabelle_ScrollaEventHandler

    Public Event Tabella_CellMouseClickka As Tabella_CellMouseClickkaEventHandler
    Public Event Tabella_ColumnHeaderMouseClickka As Tabella_ColumnHeaderMouseClickkaEventHandler
    Public Event Tabella_RowHeaderMouseClickka As Tabella_RowHeaderMouseClickkaEventHandler
    Public Event MainSplit_SplitterMoved_export As MainSplit_SplitterMoved_exportEventHandler

    ''' <summary>
    ''' evento di tabella aggiunta
    ''' </summary>
    Public Event TableAdded As TableAddedEventHandler
    ''' <summary>
    ''' Visual Basic lets only code inside GallaDorForm raise these events; outside code can only
    ''' attach or detach handlers.
    ''' </summary>
    Public Event TableLoaded As TableLoadedEventHandler
    Public Event TableSorted As TableSortedEventHandler
    Public Event TableCellChanged As TableCellChangedEventHandler
    Public Event TableSelectionChanged As TableSelectionChangedEventHandler
    Public Event TableScroll As TableScrollEventHandler

    ''' <summary>
    ''' eventi di campo e record aggiunti
    ''' </summary>
    Public Event FieldAdded As FieldAddedEventHandler
    Public Event FieldRenamed As FieldRenamedEventHandler
    Public Event FieldRemoved As FieldRemovedEventHandler
    Public Event RecordAdded As RecordAddedEventHandler
    Public Event RecordRemoved As RecordRemovedEventHandler
    Public Event TextFieldResized As TextFieldResizedEventHandler

    ''' <summary>
    ''' eventi di tabella rimossa, tabella rinominata
    ''' </summary>
    Public Event TableRemoved As TableRemovedEventHandler
    Public Event TableRowValidated As TableRowValidatedEventHandler
    Public Event TableRenamed As TableRenamedEventHandler

#End Region

End Class
