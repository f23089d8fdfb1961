Imports CalneZa
Imports CalneZa.StringModule

Namespace IxdeLio
Partial Public Class BpControl

    ''' <summary>
    ''' A row of the device's table picked from its list (the plain string list): id is the current one and, when a row is
    ''' picked, its ID on return; False when the list is closed without one.
    ''' </summary>
    Private Function SelezionaIDDaLista(ByVal tabella As String, ByVal titolo As String, ByRef id As String) As Boolean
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

    Private Function SelezionaScalings_Code(ByRef id As String) As Boolean
        Return SelezionaIDDaLista("CalibrationScalings", "BUTTON_COMMON_SCALING_LIST", id)
    End Function

    Private Function SelezionaFormula_Code(ByRef id As String) As Boolean
        Return SelezionaIDDaLista("CalibrationFormulas", "BUTTON_COMMON_FORMULA_LIST", id)
    End Function

    Private Function SelezionaIncrement_Code(ByRef id As String) As Boolean
        Return SelezionaIDDaLista("Increments", "BUTTON_COMMON_INCREMENT_LIST", id)
    End Function

    ''' <summary>The breakpoint's change is the device's: the editor marks it changed.</summary>
    Private Sub UpdateDB(ByVal modificato As Boolean)
        SetChangedflag(modificato)
    End Sub

    ''' <summary>The breakpoint's monotonicity ID (its Monotonicity column), 0 when it has none.</summary>
    Private Function GetMonotonicy(ByVal riga As DataRow) As Integer
        Return CInt(Val(StringaNonNull(riga, PrefissoCalibrations & "Monotonicity")))
    End Function

End Class
End Namespace
