Namespace MelriZa
''' <summary>
''' The memory dump of a display page (control type 13): its title over a grid of the bytes read
''' (DumpDimensionato once the grid has its rows and columns).
''' </summary>
Public Class Controllo_tipo_memorydump
    Inherits UserControl

    Public CtrlWinKey As String
    Public DumpDimensionato As Boolean
    Public ReadOnly MyLayout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 2}
    Public ReadOnly MyMemoryDumpTitle As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}
    Public ReadOnly MyDump As New CalneZa.DBDataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .RowHeadersVisible = False, .ReadOnly = True}

    Public Sub New()
        Size = New Size(300, 160)
        MyLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))
        MyLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        MyLayout.Controls.Add(MyMemoryDumpTitle, 0, 0)
        MyLayout.Controls.Add(MyDump, 0, 1)
        Controls.Add(MyLayout)
    End Sub
End Class
End Namespace
