Namespace IxdeLio
''' <summary>
''' The editor panels' shared handling of their text boxes: each box's Tag (else its name) is the column of the
''' device table it edits (e.g. the MemoryMap row of the device), its text goes into that column when it
''' is left or Enter is pressed, and the window is then marked as edited. vLockSuMod stops the handlers
''' while the code itself fills the boxes.
''' </summary>
Partial Module CommonModule1

    Public vLockSuMod As Boolean

    ''' <summary>Set by ImpostaInAggiornamentoPerCambioExpertMode while a panel is shown again after the expert mode changed.</summary>
    Public InAggiornamento As Boolean
    Public PerCambioExpertMode As Boolean

    ''' <summary>The panels handle their controls' events once the window is ready and no fill is under way.</summary>
    Public ReadOnly Property AbilitaGestioneEventi As Boolean
        Get
            Return StartupModule.ApplicationReady AndAlso Not vLockSuMod
        End Get
    End Property

    Public Sub ImpostaInAggiornamentoPerCambioExpertMode(ByVal inAggiornamentoValue As Boolean, ByVal perCambioExpertModeValue As Boolean)
        InAggiornamento = inAggiornamentoValue
        PerCambioExpertMode = perCambioExpertModeValue
    End Sub

    ''' <summary>The row recordIndex of table tableName, or Nothing when there is none.</summary>
    Private Function RigaDi(ByVal recordIndex As Integer, ByVal tableName As String) As DataRow
        If DeviceDataSet Is Nothing OrElse Not DeviceDataSet.Tables.Contains(tableName) Then Return Nothing
        Dim t As DataTable = DeviceDataSet.Tables(tableName)
        If recordIndex < 0 OrElse recordIndex >= t.Rows.Count Then Return Nothing
        Return t.Rows(recordIndex)
    End Function

    ''' <summary>The column a box edits: its Tag (the designer's and the panels' column name), else its name.</summary>
    Private Function Colonna(ByVal box As TextBox) As String
        Return If(TypeOf box.Tag Is String AndAlso CStr(box.Tag) <> "", CStr(box.Tag), box.Name)
    End Function

    ''' <summary>While the text differs from the column's value the box shows it as changed.</summary>
    Public Sub TextBoxTextChangedHandler(ByVal box As TextBox, ByVal recordIndex As Integer, ByVal tableName As String)
        Dim row As DataRow = RigaDi(recordIndex, tableName)
        If row Is Nothing OrElse Not row.Table.Columns.Contains(Colonna(box)) Then Exit Sub
        box.ForeColor = If(Convert.ToString(row(Colonna(box))) = box.Text, SystemColors.WindowText, Color.Blue)
    End Sub

    ''' <summary>The text goes into the column named after the box; the window is marked as edited when it changed.</summary>
    Public Sub TextBoxLostFocusHandler(ByVal box As TextBox, ByVal recordIndex As Integer, ByVal tableName As String)
        Dim row As DataRow = RigaDi(recordIndex, tableName)
        If row Is Nothing OrElse Not row.Table.Columns.Contains(Colonna(box)) Then Exit Sub
        box.ForeColor = SystemColors.WindowText
        If Convert.ToString(row(Colonna(box))) = box.Text Then Exit Sub
        row(Colonna(box)) = box.Text
        SetChangedflag(True)
    End Sub

    Public Sub TextBoxKeyDownHandler(ByVal box As TextBox, ByVal e As KeyEventArgs, ByVal recordIndex As Integer, ByVal tableName As String)
        If e.KeyCode = Keys.Enter Then TextBoxLostFocusHandler(box, recordIndex, tableName)
    End Sub

End Module
End Namespace
