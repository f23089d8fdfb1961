' Exposes the main window's designer controls through read-only properties and functions, often
' several names for the same control, and switches its layout from the start panel to the
' calibration windows' row.
Namespace CalibrationEditorUi
''' <summary>
''' The main window's parts under the names the editor's modules give them.
''' </summary>
Partial Class MainForm
    Public ReadOnly Property SaveDialog As SaveFileDialog
        Get
            Return FiledialogSave
        End Get
    End Property
    Public Function GetSaveDialog() As SaveFileDialog
        Return FiledialogSave
    End Function
    Public ReadOnly Property OpenDialog As OpenFileDialog
        Get
            Return FiledialogOpen
        End Get
    End Property
    ''' <summary>
    ''' NewDialog and CalibrationFileDialog return the same FiledialogOpen object as OpenDialog, so
    ''' a filter or title set through one name is still set when reached through the others.
    ''' </summary>
    Public Function NewDialog() As OpenFileDialog
        Return FiledialogOpen
    End Function
    Public Function CalibrationFileDialog() As OpenFileDialog
        Return FiledialogOpen
    End Function
    Public Function GetMainTimer() As Timer
        Return MainTime
    End Function
    Public Function GetEndTimer() As Timer
        Return EndTimer
    End Function
    ''' <summary>
    ''' StatusTimer, GetStatusTimer and GetMainTimer all return MainTime, and only GetEndTimer
    ''' reaches EndTimer, so stopping the status timer stops the main one.
    ''' </summary>
    Public ReadOnly Property StatusTimer As Timer
        Get
            Return MainTime
        End Get
    End Property
    Public Function GetStatusTimer() As Timer
        Return MainTime
    End Function
    Public ReadOnly Property MainToolbar As ToolStrip
        Get
            Return MainToolStrip
        End Get
    End Property
    Public ReadOnly Property SideMenuShortCut As ToolStrip
        Get
            Return CommonToolStrip
        End Get
    End Property
    Public ReadOnly Property MenuBar As TableLayoutPanel
        Get
            Return MainBarLayout
        End Get
    End Property
    Public Function GetMainMenuBar() As TableLayoutPanel
        Return MainBarLayout
    End Function
    Public Function GetMainMenu() As TableLayoutPanel
        Return MainBarLayout
    End Function
    Public ReadOnly Property MyStatusStrip As StatusStrip
        Get
            Return StatusBar
        End Get
    End Property

    ''' <summary>The start panel gives way to the calibration windows' row.</summary>
    Public Sub PrepareCalibrationHost()
        Start1.Visible = False
        ' The rows are reached by index: rows 0 and 2 drop to height 0 and row 1 gets 100, so
        ' reordering ContainerSContainer's rows would collapse the wrong ones.
        ContainerSContainer.RowStyles(0).Height = 0
        ContainerSContainer.RowStyles(1).Height = 100
        ContainerSContainer.RowStyles(2).Height = 0
    End Sub
End Class
End Namespace
