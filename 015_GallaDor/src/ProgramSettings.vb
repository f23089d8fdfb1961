''' <summary>What the pane keeps for the program: Dt, its tables (one empty slot once the pane starts).</summary>
Friend Module ProgramSettings
    Public Dt() As DataTable
End Module
