Imports CalneZa
Imports CalneZa.StringModule

Namespace IxdeLio
''' <summary>The rule the panels' text boxes check their values by, and the texts of their property grids.</summary>
Partial Module CommonModule1

    ''' <summary>
    ''' The property grids' and their text boxes' menu texts (ValnoTix: CUT, COPY, PASTE), one table for every panel; the
    ''' menu files hold none, so the grids show the keys.
    ''' </summary>
    Public ReadOnly PropertyControlFontSize As New Dictionary(Of String, String)

    ''' <summary>
    ''' A box's value: an address or memory-map value an 0x hex number, a value any number, a size a whole number above 0
    ''' (hex or decimal); any of the kinds asked passes; with none asked, any text but empty.
    ''' </summary>
    Public Function checkValueRule(ByVal valore As String, ByVal IsMemMap As Boolean, ByVal IsAddress As Boolean, ByVal IsValue As Boolean, ByVal IsSize As Boolean, ByVal IsSigned As Boolean, ByVal unita As String) As Boolean
        If valore = "" Then Return False
        If Not (IsMemMap Or IsAddress Or IsValue Or IsSize) Then Return True
        If ValidEsa0x(valore) Then Return True
        If IsValue AndAlso IsNumeric(valore) Then Return True
        Return IsSize AndAlso IsInt(valore) AndAlso Val(valore) > 0
    End Function

    ''' <summary>A double click on an address or value box turns its number between hex (0x...) and decimal.</summary>
    Public featureConf As Boolean = True

    ''' <summary>The bounds a number is taken within by EBC_003_StrToDec (its callers set them first).</summary>
    Public UInt32min As Long
    Public UInt32Max As Long = UInteger.MaxValue

    ''' <summary>A number between its notations: an 0x hex number in decimal, a decimal one in hex; other text as it is.</summary>
    Public Function ECT_150_EsaDec(ByVal owner As Control, ByVal testo As String, ByVal indirizzo As Boolean, ByVal maiuscolo As Boolean) As String
        If ValidEsa0x(testo) Then Return CStr(ValEsa(testo))
        If IsInt(testo) AndAlso Val(testo) >= 0 Then Return "0x" & If(maiuscolo, Hex(CULng(Val(testo))), LCase(Hex(CULng(Val(testo)))))
        Return testo
    End Function

    ''' <summary>A number (hex or decimal) in decimal, when it lies within UInt32min..UInt32Max; other text as it is.</summary>
    Public Function EBC_003_StrToDec(ByVal owner As Control, ByVal testo As String) As String
        Dim errore As Boolean
        Dim valore As Double = ValTollerante_EsaDecSeparatori(testo, errore)
        If errore OrElse testo = "" OrElse valore < UInt32min OrElse valore > UInt32Max Then Return testo
        Return CStr(CLng(valore))
    End Function

    ''' <summary>
    ''' True sets the invariant culture on the thread (a point as decimal separator) while a panel reads and writes its
    ''' numbers, False the culture the editor started with; gives back whether it was set before.
    ''' </summary>
    Private ReadOnly CulturaIniziale As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Public Function ForceCulture(ByVal forza As Boolean) As Boolean
        Dim prima As Boolean = Threading.Thread.CurrentThread.CurrentCulture Is Globalization.CultureInfo.InvariantCulture
        Threading.Thread.CurrentThread.CurrentCulture = If(forza, Globalization.CultureInfo.InvariantCulture, CulturaIniziale)
        Return prima
    End Function

    ''' <summary>An S-record box's number: 0x hex or a whole decimal number.</summary>
    Public Function ValidEsa3OD(ByVal testo As String) As Boolean
        Return ValidEsa0x(testo) OrElse IsInt(testo)
    End Function


    ''' <summary>The languages of the menu texts and of the devices' VarNameL/DescL columns: L0 Italian, L1 English.</summary>
    Public Enum LanguageEnum
        it = 0
        en = 1
    End Enum

    ''' <summary>
    ''' A row of the device's table picked from its list (the plain string list): id is the current one and, when a row is
    ''' picked, its ID on return; False when the list is closed without one.
    ''' </summary>
    Public Function SelezionaIDDaLista(ByVal tabella As String, ByVal titolo As String, ByRef id As String) As Boolean
        If Not DeviceDataSet.Tables.Contains(tabella) Then Return False
        Dim lista As New FrmListaStringhePlain
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, lista, "frmListaStringhePlain", True)
        lista.Text = GetLangItem("frmDeviceEditor", titolo)
        lista.My_MultiSelectFlag = False
        lista.My_List = DeviceDataSet.Tables(tabella).Copy
        lista.My_ColumnNameToSort = "ID"
        lista.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {{"ID", "ID"}}
        lista.CaricaValori()
        lista.ShowDialog(frmDeviceEditor)
        Dim scelto As Boolean = lista.My_Record IsNot Nothing AndAlso lista.My_Record.Length > 0
        If scelto Then id = CStr(lista.My_Record(0)("ID"))
        lista.Dispose()
        Return scelto
    End Function

    Public Function SelezionaScalings_Code(ByRef id As String) As Boolean
        Return SelezionaIDDaLista("CalibrationScalings", "BUTTON_COMMON_SCALING_LIST", id)
    End Function

    Public Function SelezionaFormula_Code(ByRef id As String) As Boolean
        Return SelezionaIDDaLista("CalibrationFormulas", "BUTTON_COMMON_FORMULA_LIST", id)
    End Function

    Public Function SelezionaIncrement_Code(ByRef id As String) As Boolean
        Return SelezionaIDDaLista("Increments", "BUTTON_COMMON_INCREMENT_LIST", id)
    End Function


    ''' <summary>An empty field of the row (DBNull) takes its column's default, else 0, False or an empty text.</summary>
    Public Sub RiempiCampiVuoti(ByVal riga As DataRow)
        For Each colonna As DataColumn In riga.Table.Columns
            If Not IsDBNull(riga(colonna)) OrElse colonna.ReadOnly Then Continue For
            If Not IsDBNull(colonna.DefaultValue) Then
                riga(colonna) = colonna.DefaultValue
            ElseIf colonna.DataType Is GetType(String) Then
                riga(colonna) = ""
            ElseIf colonna.DataType Is GetType(Boolean) Then
                riga(colonna) = False
            ElseIf colonna.DataType.IsPrimitive OrElse colonna.DataType Is GetType(Decimal) Then
                riga(colonna) = Convert.ChangeType(0, colonna.DataType)
            End If
        Next
    End Sub


    ''' <summary>The grid's shown columns and rows written to a text file (tab-separated) the user chooses.</summary>
    Public Sub ExportFormDataGridView(ByVal nomeTabella As String, ByVal griglia As DataGridView, ByVal navigatore As BindingNavigator)
        Using dialogo As New SaveFileDialog With {.FileName = nomeTabella & ".txt", .Filter = "Text (*.txt)|*.txt|All (*.*)|*.*"}
            If dialogo.ShowDialog(griglia.FindForm()) <> DialogResult.OK Then Exit Sub
            Dim colonne As List(Of DataGridViewColumn) = griglia.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
            Dim testo As New System.Text.StringBuilder
            testo.AppendLine(String.Join(vbTab, colonne.Select(Function(c) c.HeaderText)))
            For Each riga As DataGridViewRow In griglia.Rows
                testo.AppendLine(String.Join(vbTab, colonne.Select(Function(c) CStr(If(riga.Cells(c.Index).FormattedValue, "")))))
            Next
            IO.File.WriteAllText(dialogo.FileName, testo.ToString)
        End Using
    End Sub

    ''' <summary>The address (hexadecimal) and size (a whole number above 0) of a record of a device without ELF checked.</summary>
    Public Sub FormatoAddressESizePerDatabaseNonELF(ByVal riga As DataRow, ByRef indirizzoOk As Boolean, ByRef dimensioneOk As Boolean)
        indirizzoOk = ValidEsa3OD(StringaNonNull(riga, "Address"))
        dimensioneOk = CInt(Val(StringaNonNull(riga, "NByte"))) > 0 OrElse CInt(riga("Type")) = 9
    End Sub

    ''' <summary>A record of a panel's grid with an error (its ELF name unknown) drawn red.</summary>
    Public Sub VariablesGrid_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs)
        Dim griglia As DataGridView = CType(sender, DataGridView)
        If e.RowIndex < 0 OrElse e.RowIndex >= griglia.Rows.Count Then Exit Sub
        Dim vista As DataRowView = TryCast(griglia.Rows(e.RowIndex).DataBoundItem, DataRowView)
        If vista IsNot Nothing AndAlso vista.Row.HasErrors Then e.CellStyle.ForeColor = Color.Red
    End Sub

    ''' <summary>A right click in a panel's grid makes the cell current (the context menu acts on its record).</summary>
    Public Sub VariablesGrid_CellMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs)
        Dim griglia As DataGridView = CType(sender, DataGridView)
        If e.Button = MouseButtons.Right AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then griglia.CurrentCell = griglia.Rows(e.RowIndex).Cells(e.ColumnIndex)
    End Sub

End Module
End Namespace
