Namespace CalibrationUi
''' <summary>
''' Brings a window or one of its parts back to the state it shows after a change or a failed
''' read: the part is drawn again from the data it holds.
''' </summary>
Module CalibrationStateReset
    Public Sub ResetCalibrationMenu(ByVal window As DalmeTra.CalibC)
        window.Cursor = Cursors.Default
        window.Refresh()
    End Sub
    ''' <summary>A window whose table could not be read or written: the wait ends and the window is drawn again.</summary>
    Public Sub VariabileCalibrazioneTerminata(ByVal window As DalmeTra.CalibC)
        ResetCalibrationMenu(window)
    End Sub
    Public Sub ResetMenuState(ByVal window As DalmeTra.CalibC)
        window.ToolStripVettore.Refresh()
        window.MenuStrip2d.Refresh()
    End Sub
    Public Sub ResetDisplay(ByVal window As DalmeTra.CalibC)
        window.Refresh()
    End Sub
    Public Sub RefreshGridState(ByVal window As DalmeTra.CalibC)
        window.Grid_New.Refresh()
    End Sub
    Public Sub ResetGridState(ByVal grid As DataGridView)
        grid.Refresh()
    End Sub
    Public Sub ResetTree(ByVal tree As Control)
        tree.Refresh()
    End Sub
    ''' <summary>The tree's nodes lose their check marks (the map of the previous selection is emptied).</summary>
    Public Sub svuotamentodimappa(ByVal tree As DevComponents.AdvTree.AdvTree)
        For Each node As DevComponents.AdvTree.Node In tree.Nodes
            node.Checked = False
        Next
        tree.Refresh()
    End Sub
    ''' <summary>A field with a value out of range is shown in red and selected.</summary>
    Public Sub MarkInvalid(ByVal box As TextBox)
        box.BackColor = Color.Red
        box.Focus()
        box.SelectAll()
    End Sub
    ''' <summary>The main window in its starting state: its font scaled to the screen.</summary>
    Public Sub InitializeMainForm(ByVal form As Form)
        CalneZa.FormAndControlModule.SettaFontMenu(form, False, AppState.CalibrationGlobals.DisplayScale)
    End Sub
End Module
End Namespace
