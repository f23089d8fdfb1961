Namespace IxdeLio
' The ELF the editor has loaded (the window's ElfClassObject; the panels and ELF tools read its lists as
' ElfCaricato's and as their own), and the helpers of the ELF variable lists.
Partial Module DeviceModule

    Public ElfClassObject As ElfClass

    ''' <summary>Set when the editor closes: the open ELF lists close with it.</summary>
    Public ClosingApplication As Boolean

    Public Const SearchToolTipText As String = "* = any characters, ? = one character"

    ''' <summary>The search text as a Like pattern: * and ? stay wildcards, [ and # are matched as they are.</summary>
    Public Function LikeStringWildcardsPlain(ByVal testo As String) As String
        Return testo.Replace("[", "[[]").Replace("#", "[#]")
    End Function

    ''' <summary>Enter in a list's search box reaches its KeyDown (the search) instead of the dialog's buttons.</summary>
    Public Sub SearchText_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs)
        If e.KeyCode = Keys.Enter Then e.IsInputKey = True
    End Sub

    ''' <summary>Adds each value of the column of the table (when there is one) as a key, once.</summary>
    Public Sub CreateUnorderedKeyCollection(ByVal chiavi As Dictionary(Of String, String), ByVal tabella As DataTable, ByVal colonna As String, ByVal svuota As Boolean)
        If svuota Then chiavi.Clear()
        If tabella Is Nothing OrElse Not tabella.Columns.Contains(colonna) Then Exit Sub
        For Each riga As DataRow In tabella.Rows
            If riga.RowState <> DataRowState.Deleted AndAlso Not chiavi.ContainsKey(CStr(riga(colonna))) Then chiavi.Add(CStr(riga(colonna)), CStr(riga(colonna)))
        Next
    End Sub

    ''' <summary>A dialog of the editor: centred on the window that opens it, out of the task bar.</summary>
    Public Sub SetModaleFromParent(ByVal finestra As Form)
        finestra.ShowInTaskbar = False
        finestra.StartPosition = FormStartPosition.CenterParent
    End Sub

    ''' <summary>
    ''' The menu file's lists (table Lists of IxdeLio.SDBX: ID, Type, a text per language L0, L1 ...), as the panels' type
    ''' lists read them: the first table of the set. Read once from SharedVars.ApplicationMenu.
    ''' </summary>
    Private _listsDataSet As DataSet
    Public ReadOnly Property ListsDataSet As DataSet
        Get
            If _listsDataSet Is Nothing Then
                _listsDataSet = New DataSet
                If SharedVars.ApplicationMenu IsNot Nothing AndAlso SharedVars.ApplicationMenu.Tables.Contains("Lists") Then _listsDataSet.Tables.Add(SharedVars.ApplicationMenu.Tables("Lists").Copy)
            End If
            Return _listsDataSet
        End Get
    End Property

    ''' <summary>A new copy of the lists whose DefaultView shows the rows of the selection (IDs are two-digit text).</summary>
    Public Sub FilterTable(ByVal strSelection As String, ByRef tDatatable As DataTable)
        tDatatable = ListsDataSet.Tables(0).Copy
        tDatatable.DefaultView.RowFilter = strSelection
    End Sub

    ''' <summary>The types a calibration value takes (the lists' CalibrationObjectType 01, 06, 10 and 50).</summary>
    Public ReadOnly Property CalibrationIdTable As DataTable
        Get
            Dim tabella As DataTable = Nothing
            FilterTable("(Type='CalibrationObjectType') AND (ID='01' OR ID='06' OR ID='50' OR ID='10')", tabella)
            Return tabella
        End Get
    End Property

    ''' <summary>True commits the device's pending row changes (the panels mark the device changed through SetChangedflag).</summary>
    Public Sub SalvataggioFlagSoloCommit(ByVal commit As Boolean)
        If commit AndAlso DeviceDataSet IsNot Nothing Then DeviceDataSet.AcceptChanges()
    End Sub

End Module
End Namespace
