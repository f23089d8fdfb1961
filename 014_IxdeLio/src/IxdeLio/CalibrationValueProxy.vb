Imports CalneZa
Imports CalneZa.EvneZa
Imports CalneZa.DataSetUtilitiesModule
Imports CalneZa.StringModule

Namespace IxdeLio
''' <summary>
''' The values panel's conversions of a value's physical and stored (raw) forms, with the scaling of the record (its
''' prefisso &amp; ScalingID in CalibrationScalings, its element size and sign).
''' </summary>
Public Module CalibrationValueProxy

    ''' <summary>A physical value typed for the record made the nearest one its stored form can hold (to raw and back).</summary>
    Public Sub ValoreT_to_ValoreV_floating(ByVal prefisso As String, ByVal riga As DataRowView, ByRef valore As Double)
        If riga Is Nothing Then Exit Sub
        Dim g1, o1, g2, o2 As Double
        If StringaNonNull(riga.Row, prefisso & "FormulaID") <> "" OrElse Not GetScalingParameters(riga, DeviceDataSet.Tables("CalibrationScalings"), prefisso & "ScalingID", g1, o1, g2, o2) Then Exit Sub
        Dim nByte As Integer = Math.Max(1, CInt(Val(StringaNonNull(riga.Row, "NByteSingleValue"))))
        Dim segno As Boolean = StringaNonNull(riga.Row, "Signed") = "True"
        valore = Bintoing_X(Ingtobin_X(valore, g1, o1, g2, o2, nByte, segno), g1, o1, g2, o2, nByte, segno)
    End Sub

    ''' <summary>After a type change the record's limits follow its scaling again and its edit limits stay inside them.</summary>
    Public Sub UTIL070_Azz_Var_Ridotte_da_Riga_Su_BindingSource(ByVal riga As DataRow)
        RicalcolaLimitiRiga(riga)
        If Not riga.Table.Columns.Contains("Var_MinEdit") Then Exit Sub
        If DoubleNonNull(riga, "Var_MinEdit") < DoubleNonNull(riga, "Var_Min") OrElse DoubleNonNull(riga, "Var_MinEdit") > DoubleNonNull(riga, "Var_Max") Then riga("Var_MinEdit") = riga("Var_Min")
        If DoubleNonNull(riga, "Var_MaxEdit") > DoubleNonNull(riga, "Var_Max") OrElse DoubleNonNull(riga, "Var_MaxEdit") < DoubleNonNull(riga, "Var_Min") Then riga("Var_MaxEdit") = riga("Var_Max")
    End Sub

    ''' <summary>
    ''' The record's format shows as many decimals as its scaling's step needs when that step is a power of ten
    ''' (0.1: one, 0.01: two …); another step leaves the format as it is.
    ''' </summary>
    Public Sub CambiaScalingOSoloDecimalsSEPotenzaDello10PassaA123ETroncamentoNELLARIGA(ByVal riga As DataRow)
        Dim g1, o1, g2, o2 As Double
        If Not riga.Table.Columns.Contains("Var_Format") OrElse StringaNonNull(riga, "Var_FormulaID") <> "" OrElse Not GetScalingParameters(riga, DeviceDataSet.Tables("CalibrationScalings"), "Var_ScalingID", g1, o1, g2, o2) Then Exit Sub
        Dim nByte As Integer = Math.Max(1, CInt(Val(StringaNonNull(riga, "NByteSingleValue"))))
        Dim passo As Double = Math.Abs(Bintoing_X(1, g1, o1, g2, o2, nByte, False) - Bintoing_X(0, g1, o1, g2, o2, nByte, False))
        If passo <= 0 OrElse passo > 1 Then Exit Sub
        Dim decimali As Double = -Math.Log10(passo)
        If Math.Abs(decimali - Math.Round(decimali)) > 0.000001 Then Exit Sub
        Dim formato As String = If(decimali < 0.5, "0", "0." & New String("0"c, CInt(Math.Round(decimali))))
        If StringaNonNull(riga, "Var_Format") <> formato Then riga("Var_Format") = formato
    End Sub

    ''' <summary>True when the value of that name may not be deleted: another record of the device names it as its reference channel.</summary>
    Public Function VerificaSeRecordEModificabile(ByVal nome As String) As Boolean
        For Each tabella As DataTable In DeviceDataSet.Tables
            For Each colonna As DataColumn In tabella.Columns
                If Not colonna.ColumnName.EndsWith("ReferenceChannel") Then Continue For
                For Each riga As DataRow In tabella.Rows
                    If riga.RowState <> DataRowState.Deleted AndAlso StringaNonNull(riga, colonna.ColumnName) = nome Then Return True
                Next
            Next
        Next
        Return False
    End Function

End Module
End Namespace
