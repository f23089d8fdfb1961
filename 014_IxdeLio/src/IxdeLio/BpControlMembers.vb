Imports CalneZa
Imports CalneZa.StringModule

Namespace IxdeLio
Partial Public Class BpControl

    ''' <summary>The breakpoint's change is the device's: the editor marks it changed.</summary>
    Private Sub UpdateDB(ByVal modificato As Boolean)
        SetChangedflag(modificato)
    End Sub

    ''' <summary>The breakpoint's monotonicity ID (its Monotonicity column), 0 when it has none.</summary>
    Private Function GetMonotonicy(ByVal riga As DataRow) As Integer
        Return CInt(Val(StringaNonNull(riga, PrefissoCalibrations & "Monotonicity")))
    End Function

    ''' <summary>The edit limits off: the row's limits worked out again from its scaling and MinEdit, MaxEdit opened to them.</summary>
    Private Sub DBSetCalibrationLimitsOFF(ByVal riga As DataRow)
        RicalcolaLimitiRiga(riga)
        If Not riga.Table.Columns.Contains(PrefissoCalibrations & "MinEdit") Then Exit Sub
        riga(PrefissoCalibrations & "MinEdit") = riga(PrefissoCalibrations & "Min")
        riga(PrefissoCalibrations & "MaxEdit") = riga(PrefissoCalibrations & "Max")
    End Sub

    ''' <summary>A value typed for the breakpoint kept inside its Min..Max (where both are numbers).</summary>
    Private Sub GET_range_variabile(ByVal prefisso As String, ByVal riga As DataRowView, ByRef valore As Double)
        If riga Is Nothing OrElse Not riga.Row.Table.Columns.Contains(prefisso & "Min") Then Exit Sub
        Dim minimo, massimo As Double
        If Double.TryParse(CStr(riga(prefisso & "Min")), minimo) AndAlso valore < minimo Then valore = minimo
        If Double.TryParse(CStr(riga(prefisso & "Max")), massimo) AndAlso valore > massimo Then valore = massimo
    End Sub

    ''' <summary>The row that holds this breakpoint's scaling and formula, and their prefix: the navigator's own record, under the control's prefix.</summary>
    Private Function GetLegacyRow(ByVal riga As DataRow, ByVal prefissoControllo As String, ByRef prefisso As String) As DataRow
        prefisso = prefissoControllo
        Return riga
    End Function

End Class
End Namespace
