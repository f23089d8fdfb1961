Imports CalneZa.StringModule

Namespace IxdeLio
Partial Public Class Values_Control

    ''' <summary>Set while the panel rewrites its fields from the current record: the record's own change events wait.</summary>
    Private flag_dataSetChanging As Boolean

    ''' <summary>Sets the flag above and gives back its value before.</summary>
    Private Function SetFlagDataSetChanging(ByVal valore As Boolean) As Boolean
        Dim prima As Boolean = flag_dataSetChanging
        flag_dataSetChanging = valore
        Return prima
    End Function

    ''' <summary>The scaling ID of a record of the values (its column prefisso &amp; ScalingID).</summary>
    Private Function ScalingIDFromRow(ByVal riga As DataRow, ByVal prefisso As String) As String
        Return StringaNonNull(riga, prefisso & "ScalingID")
    End Function

    ''' <summary>The formula ID of a record of the values (its column prefisso &amp; FormulaID).</summary>
    Private Function FormulaIDFromRow(ByVal riga As DataRow, ByVal prefisso As String) As String
        Return StringaNonNull(riga, prefisso & "FormulaID")
    End Function

    ''' <summary>The type code of a record of the values (its Type column).</summary>
    Private Function Leggi_Il_TypeCodeNumber(ByVal riga As DataRow) As Integer
        Return CInt(riga("Type"))
    End Function

    ''' <summary>The checksum subtype of a record of the values (its SubType column).</summary>
    Private Function Leggi_Il_SubTypeCodeNumber(ByVal riga As DataRow) As Integer
        Return CInt(riga("SubType"))
    End Function

    ''' <summary>The grid's cell being edited committed into its record.</summary>
    Private Sub ComunicaAValuesAll_COMMIT_IN_MODIFY(ByVal griglia As DataGridView)
        If griglia.IsCurrentCellDirty Then griglia.CommitEdit(DataGridViewDataErrorContexts.Commit)
        griglia.EndEdit()
    End Sub

    ''' <summary>
    ''' A new record of the table for the current calibration type (each field its default), made current; the device is
    ''' marked changed.
    ''' </summary>
    Private Sub AggiungiRecord(ByVal nomeTabella As String)
        Dim riga As DataRow = DeviceDataSet.Tables(nomeTabella).NewRow
        RiempiCampiVuoti(riga)
        If riga.Table.Columns.Contains("CalibrationTypeID") Then riga("CalibrationTypeID") = CurrentCalibrationTypeID
        DeviceDataSet.Tables(nomeTabella).Rows.Add(riga)
        Values_Navigator.BindingSource.Position = Values_Navigator.BindingSource.Count - 1
        SetChangedflag(True)
        CambiaRecordSecco()
    End Sub

    ''' <summary>The bar's Signed item (8): the current record's Signed column.</summary>
    Private Function TipoEncoding() As Boolean
        Return CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Signed"))
    End Function

    ''' <summary>The bar's Float item (9): the current record's Float column.</summary>
    Private Function TipoVar() As Boolean
        Return CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Float"))
    End Function

End Class
End Namespace
