' Stand-in for the AdvancedDataGridView TreeGridView control (outside code that no package serves):
' a DataGridView whose rows are tree nodes. Every node is shown as a row under its parent, indented
' in its first cell; only the members the suite calls are here.
Public Class TreeGridView
    Inherits DataGridView

    Private ReadOnly _nodes As TreeGridNodeCollection
    ''' <summary>
    ''' The stub only stores this list and never reads it. In AdvancedDataGridView, the tree column
    ''' draws node images taken from the grid's ImageList.
    ''' </summary>
    Public Property ImageList As ImageList
    Public Event NodeExpanded As EventHandler
    Public Event NodeCollapsed(sender As Object, e As CollapsedEventArgs)
    Public Event NodeCollapsing(sender As Object, e As CollapsingEventArgs)

    Public Sub New()
        _nodes = New TreeGridNodeCollection(Nothing, Me)
    End Sub

    Public ReadOnly Property Nodes As TreeGridNodeCollection
        Get
            Return _nodes
        End Get
    End Property

    Public ReadOnly Property CurrentNode As TreeGridNode
        Get
            If CurrentRow Is Nothing Then Return Nothing
            Return GetNodeForRow(CurrentRow.Index)
        End Get
    End Property

    Public Function GetNodeForRow(index As Integer) As TreeGridNode
        Return TryCast(Rows(index), TreeGridNode)
    End Function

    Public Function GetNodeForRow(row As DataGridViewRow) As TreeGridNode
        Return TryCast(row, TreeGridNode)
    End Function

    ' -1 when no row is shown (Mono's DataGridView gives 0 then).
    Public Shadows Property FirstDisplayedScrollingRowIndex As Integer
        Get
            If Rows.GetRowCount(DataGridViewElementStates.Visible) = 0 Then Return -1
            Return MyBase.FirstDisplayedScrollingRowIndex
        End Get
        Set(value As Integer)
            MyBase.FirstDisplayedScrollingRowIndex = value
        End Set
    End Property

    ' Mono's DataGridView binds again when its window is made or its binding context set: it clears the selection and
    ' selects its first row (.NET keeps the selection). A selection changed on the way is reported once, at the end.
    ' Its disposal clears the selection too, which .NET does not report.
    Private _rebinding As Boolean

    Protected Overrides Sub Dispose(disposing As Boolean)
        _rebinding = True
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        Rebind(Sub() MyBase.OnHandleCreated(e))
    End Sub

    Protected Overrides Sub OnBindingContextChanged(e As EventArgs)
        Rebind(Sub() MyBase.OnBindingContextChanged(e))
    End Sub

    Protected Overrides Sub OnSelectionChanged(e As EventArgs)
        If Not _rebinding Then MyBase.OnSelectionChanged(e)
    End Sub

    Private Sub Rebind(rebinding As Action)
        If _rebinding Then rebinding() : Return
        Dim before As String = String.Join(",", SelectedRows.Cast(Of DataGridViewRow)().Select(Function(r) r.Index))
        _rebinding = True
        Try
            rebinding()
        Finally
            _rebinding = False
        End Try
        If String.Join(",", SelectedRows.Cast(Of DataGridViewRow)().Select(Function(r) r.Index)) <> before Then MyBase.OnSelectionChanged(EventArgs.Empty)
    End Sub

    Public Sub CollapseAll()
        For Each n As TreeGridNode In _nodes
            n.Collapse()
        Next
    End Sub

    ' Shows node and its visible children as rows, starting at row position at; returns the next position.
    Friend Function ShowNode(node As TreeGridNode, at As Integer) As Integer
        If node.Cells.Count = 0 AndAlso Columns.Count > 0 Then node.CreateCells(Me)
        Rows.Insert(at, node)
        at += 1
        For Each child As TreeGridNode In node.Nodes
            at = ShowNode(child, at)
            child.Visible = node.IsExpanded AndAlso node.Visible
        Next
        Return at
    End Function

    Friend Sub HideNode(node As TreeGridNode)
        For Each child As TreeGridNode In node.Nodes
            HideNode(child)
        Next
        If node.DataGridView Is Me Then Rows.Remove(node)
    End Sub

    Friend Sub RaiseExpanded(node As TreeGridNode, expanded As Boolean)
        If expanded Then RaiseEvent NodeExpanded(node, EventArgs.Empty) Else RaiseEvent NodeCollapsed(Me, New CollapsedEventArgs(node))
    End Sub

    ' Asks the handlers before a node collapses; True when none cancelled it.
    Friend Function RaiseCollapsing(node As TreeGridNode) As Boolean
        Dim e As New CollapsingEventArgs(node)
        RaiseEvent NodeCollapsing(Me, e)
        Return Not e.Cancel
    End Function
End Class

Public Class TreeGridNode
    Inherits DataGridViewRow

    Friend Grid As TreeGridView
    Private _nodes As TreeGridNodeCollection
    Public Property Parent As TreeGridNode
    Public Property Image As Image
    Public Property IsExpanded As Boolean = True

    Public ReadOnly Property Nodes As TreeGridNodeCollection
        Get
            If _nodes Is Nothing Then _nodes = New TreeGridNodeCollection(Me, Nothing)
            Return _nodes
        End Get
    End Property

    Public ReadOnly Property HasChildren As Boolean
        Get
            Return _nodes IsNot Nothing AndAlso _nodes.Count > 0
        End Get
    End Property

    Public ReadOnly Property Level As Integer
        Get
            If Parent Is Nothing Then Return 1
            Return Parent.Level + 1
        End Get
    End Property

    ' Position just past this node and all its shown descendants.
    Friend Function EndRow() As Integer
        Dim last As Integer = Index
        If _nodes IsNot Nothing Then
            For Each child As TreeGridNode In _nodes
                If child.DataGridView IsNot Nothing Then last = Math.Max(last, child.EndRow() - 1)
            Next
        End If
        Return last + 1
    End Function

    Public Function Expand() As Boolean
        SetExpanded(True)
        Return True
    End Function

    Public Function Collapse() As Boolean
        SetExpanded(False)
        Return True
    End Function

    Private Sub SetExpanded(value As Boolean)
        If Not value AndAlso IsExpanded AndAlso Grid IsNot Nothing AndAlso Not Grid.RaiseCollapsing(Me) Then Return
        IsExpanded = value
        If Grid Is Nothing Then Return
        For Each child As TreeGridNode In Nodes
            child.Visible = value
            If Not value Then child.Collapse()
        Next
        Grid.RaiseExpanded(Me, value)
    End Sub
End Class

Public Class TreeGridNodeCollection
    Inherits System.Collections.ObjectModel.Collection(Of TreeGridNode)

    Private ReadOnly _owner As TreeGridNode
    Private ReadOnly _grid As TreeGridView

    Friend Sub New(owner As TreeGridNode, grid As TreeGridView)
        _owner = owner
        _grid = grid
    End Sub

    Private ReadOnly Property Grid As TreeGridView
        Get
            If _grid IsNot Nothing Then Return _grid
            Return _owner.Grid
        End Get
    End Property

    Protected Overrides Sub InsertItem(index As Integer, item As TreeGridNode)
        MyBase.InsertItem(index, item)
        item.Parent = _owner
        SetGrid(item, Grid)
        Dim g As TreeGridView = Grid
        If g Is Nothing Then Return
        If _owner Is Nothing Then
            g.ShowNode(item, g.Rows.Count)
        ElseIf _owner.DataGridView Is g Then
            g.ShowNode(item, _owner.EndRow())
            item.Visible = _owner.IsExpanded AndAlso _owner.Visible
        End If
    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
        Dim item As TreeGridNode = Me(index)
        If Grid IsNot Nothing Then Grid.HideNode(item)
        SetGrid(item, Nothing)
        item.Parent = Nothing
        MyBase.RemoveItem(index)
    End Sub

    Protected Overrides Sub ClearItems()
        For i As Integer = Count - 1 To 0 Step -1
            RemoveItem(i)
        Next
    End Sub

    Private Shared Sub SetGrid(node As TreeGridNode, grid As TreeGridView)
        node.Grid = grid
        For Each child As TreeGridNode In node.Nodes
            SetGrid(child, grid)
        Next
    End Sub
End Class

''' <summary>
''' This is a plain text column in the stub. In AdvancedDataGridView, the TreeGridColumn's cells
''' paint each node's indentation, its expand and collapse glyph and its image, and clicking the
''' glyph toggles the node. Here nothing is painted, and a node opens or closes only through Expand,
''' Collapse or CollapseAll.
''' </summary>
Public Class TreeGridColumn
    Inherits DataGridViewTextBoxColumn
End Class

Public Class CollapsingEventArgs
    Inherits System.ComponentModel.CancelEventArgs
    Public ReadOnly Property Node As TreeGridNode

    Public Sub New(node As TreeGridNode)
        Me.Node = node
    End Sub
End Class

Public Class CollapsedEventArgs
    Inherits EventArgs
    Public ReadOnly Property Node As TreeGridNode

    Public Sub New(node As TreeGridNode)
        Me.Node = node
    End Sub
End Class
