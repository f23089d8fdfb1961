Imports DevComponents.DotNetBar

Namespace MelriZa
''' <summary>
''' A page of docked display windows (a tab of the main window, or the fixed area): its dock site
''' holds document bars side by side, each bar one tab per window (the window's ScreenContent). The
''' bars are named by their place, and a layout file keeps their names and widths.
''' </summary>
Public Class UserControlTabContainer
    Inherits UserControl

    Public PageKey As String
    Public ReadOnly DockSite9 As New DockSite With {.Dock = DockStyle.Fill}
    Private ReadOnly _barManager As New DotNetBarManager()

    Public Sub New()
        Controls.Add(DockSite9)
    End Sub

    Public Function GetBarManager() As DotNetBarManager
        Return _barManager
    End Function

    Public Sub CreateNBars(ByVal count As Integer)
        For i As Integer = 1 To count
            Dim newBar As New Bar With {.Name = "Bar" & (_barManager.Bars.Count + 1), .Dock = DockStyle.Left, .Width = Math.Max(1, DockSite9.Width \ Math.Max(1, count))}
            _barManager.Bars.Add(newBar)
            DockSite9.Controls.Add(newBar)
            newBar.BringToFront()
        Next
        FillLastBar()
    End Sub

    Public Sub EliminoTutteLeDockBar()
        For Each oldBar As Bar In _barManager.Bars
            DockSite9.Controls.Remove(oldBar)
        Next
        _barManager.Bars.Clear()
    End Sub

    Public Function GetFirstDocumentBar() As Bar
        If _barManager.Bars.Count = 0 Then CreateNBars(1)
        Return _barManager.Bars(0)
    End Function

    Public Function GetBarByName(ByVal barName As String) As Bar
        Return _barManager.Bars.FirstOrDefault(Function(b) b.Name = barName)
    End Function

    Public Function GetUsedBarCount() As Integer
        Return _barManager.Bars.Where(Function(b) b.Items.Count > 0).Count()
    End Function

    ''' <summary>Names the bars that hold windows Bar1, Bar2… in their order (the workspace finds a window's bar by its index + 1), dropping the empty ones.</summary>
    Public Sub RenameBars()
        For Each emptyBar As Bar In _barManager.Bars.Where(Function(b) b.Items.Count = 0).ToList()
            DockSite9.Controls.Remove(emptyBar)
            _barManager.Bars.Remove(emptyBar)
        Next
        For i As Integer = 0 To _barManager.Bars.Count - 1
            _barManager.Bars(i).Name = "Bar" & (i + 1)
        Next
        FillLastBar()
    End Sub

    Public Function GetDockItemFromWindowIndex(ByVal windowIndex As Integer) As DockContainerItem
        For Each dockBar As Bar In _barManager.Bars
            For Each item As BaseItem In dockBar.Items
                Dim screen As ScreenContent = TryCast(TryCast(item, DockContainerItem)?.Control, ScreenContent)
                If screen IsNot Nothing AndAlso screen.GetwindowIndex() = windowIndex Then Return DirectCast(item, DockContainerItem)
            Next
        Next
        Return Nothing
    End Function

    Public Function GetBarFromWindowIndex(ByVal windowIndex As Integer) As Bar
        Dim item As DockContainerItem = GetDockItemFromWindowIndex(windowIndex)
        Return _barManager.Bars.FirstOrDefault(Function(b) item IsNot Nothing AndAlso b.Items.Contains(item))
    End Function

    ''' <summary>The index of the bar holding the window, as the workspace stores it (from 0); -1 when none.</summary>
    Public Function GetBarIndexFromWindowIndex(ByVal windowIndex As Integer) As Integer
        Dim dockBar As Bar = GetBarFromWindowIndex(windowIndex)
        Return If(dockBar Is Nothing, -1, _barManager.Bars.IndexOf(dockBar))
    End Function

    Public Sub CustomSaveLayout(ByVal fileName As String)
        Dim layout As New XElement("Layout", _barManager.Bars.Select(Function(b) New XElement("Bar", New XAttribute("Name", b.Name), New XAttribute("Width", b.Width))))
        layout.Save(fileName)
    End Sub

    Public Sub CustomLoadLayout(ByVal fileName As String)
        If Not IO.File.Exists(fileName) Then Exit Sub
        For Each saved As XElement In XElement.Load(fileName).Elements("Bar")
            Dim dockBar As Bar = GetBarByName(CStr(saved.@Name))
            If dockBar IsNot Nothing Then dockBar.Width = CInt(saved.@Width)
        Next
        FillLastBar()
    End Sub

    Private Sub FillLastBar()
        For i As Integer = 0 To _barManager.Bars.Count - 1
            _barManager.Bars(i).Dock = If(i = _barManager.Bars.Count - 1, DockStyle.Fill, DockStyle.Left)
        Next
    End Sub
    ''' <summary>Each document bar of the page shows a window: its first tab when none is selected.</summary>
    Public Sub AttivaDocumentiTabbati()
        For Each documentBar As Bar In _barManager.Bars
            If documentBar.Items.Count > 0 AndAlso documentBar.SelectedDockTab < 0 Then documentBar.SelectedDockTab = 0
        Next
    End Sub
End Class
End Namespace
