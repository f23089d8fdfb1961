Imports CalneZa
Imports AppState.CalibrationGlobals

Namespace XdfExport
''' <summary>
''' A calibration's objects as the XML data file (.XDF) the CDFX export and the XML import use:
''' CalibrationValues (single values), CalibrationCurves and CalibrationMaps (with their rows in
''' CalibrationArrayTopRow / CalibrationArrayDataRow, values separated by ";"), each entry named by
''' its factory name, display name and ASAP name and valued as the window shows it.
''' </summary>
Module XdfExporter

    Private Function NewTable(ByVal ds As DataSet, ByVal name As String, ByVal ParamArray columns() As String) As DataTable
        Dim table As DataTable = ds.Tables.Add(name)
        For Each column As String In columns
            table.Columns.Add(column, If(column = "ArrayIndex" OrElse column = "Index", GetType(Integer), GetType(String)))
        Next
        Return table
    End Function

    ''' <summary>The object's elements first to last (scaled by its row row, in that row's format), in table order.</summary>
    Private Function ObjectValues(ByVal calIndex As Integer, ByVal item As OggettoDescrittoreClass, ByVal first As Integer, ByVal last As Integer, ByVal row As Integer) As List(Of String)
        Dim values As New List(Of String)
        Dim size As Integer = Math.Max(1, CInt(item.BytesSingolaVar))
        row = Math.Min(row, UBound(item.riga))
        With Calibrations(calIndex).BasicCalibrationInfo
            For v As Integer = first To last
                Dim raw As ULong = 0
                App.Calibration.CalibrationGridHelper.ReadPackedValue(calIndex, item, CInt(item.byte_inizio.QByte) + v * size, .Devicename, .IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), raw, False)
                values.Add(App.Calibration.CalibrationGridHelper.PackedValueText(item, row, raw).Replace(",", "."))
            Next
        End With
        Return values
    End Function

    ''' <summary>
    ''' Writes the file; only the objects listed in include are written when it is given. False
    ''' when the file can't be written.
    ''' </summary>
    Public Function WriteXdf(ByVal calIndex As Integer, ByVal fileName As String, ByVal title As String, ByVal withValues As Boolean, ByVal a As Boolean, ByVal b As Boolean,
                             ByVal withCurves As Boolean, ByVal withMaps As Boolean, ByVal withAxes As Boolean, ByVal withSchema As Boolean, ByVal c As Boolean, ByVal target As Object,
                             ByVal groupIndex As Integer, ByVal include As List(Of Integer), ByVal d As Boolean, ByVal breaking As Boolean) As Boolean
        Dim ds As New DataSet("XDF")
        Dim valuesTable As DataTable = NewTable(ds, "CalibrationValues", "FactoryName", "VarName", "ASAPName", "Var_Unit", "Var_Value")
        NewTable(ds, "CalibrationSharedAxes", "FactoryName", "VarName", "ASAPName", "BreakPoint1_Unit", "BreakPoint1_Count", "ArrayIndex")
        Dim curves As DataTable = NewTable(ds, "CalibrationCurves", "FactoryName", "VarName", "ASAPName", "Var_Unit", "BreakPoint1_FactoryName", "BreakPoint1_Unit", "BreakPoint1_Count", "ArrayIndex")
        Dim maps As DataTable = NewTable(ds, "CalibrationMaps", "FactoryName", "VarName", "ASAPName", "Var_Unit", "BreakPoint1_FactoryName", "BreakPoint1_Unit", "BreakPoint2_FactoryName", "BreakPoint2_Unit", "BreakPoint1_Count", "BreakPoint2_Count", "ArrayIndex")
        Dim topRows As DataTable = NewTable(ds, "CalibrationArrayTopRow", "ArrayIndex", "Values")
        Dim dataRows As DataTable = NewTable(ds, "CalibrationArrayDataRow", "ArrayIndex", "Index", "RowHeader", "Values")
        Dim arrayIndex As Integer = 0
        With Calibrations(calIndex)
            For objectIndex As Integer = 1 To .num_oggetti
                If include IsNot Nothing AndAlso Not include.Contains(objectIndex) Then Continue For
                Dim item As OggettoDescrittoreClass = .OGGETTI_ARRAY(objectIndex)
                If item.tipo = 50 OrElse item.tipo = 51 OrElse item.tipo = 0 Then Continue For
                Dim names() As Object = {item.FactoryName, item.DisplayIdentifierOggetto(LanguageId + 1), item.ASAPName}
                Dim row As Integer = Math.Min(2, UBound(item.riga))
                Dim unit As String = StringModule.StringaNonNull(item.riga(row).Unita)
                If item.Bp1Count <= 1 AndAlso item.Bp2Count <= 1 Then
                    valuesTable.Rows.Add(names(0), names(1), names(2), unit, ObjectValues(calIndex, item, 0, 0, 2)(0))
                    Continue For
                End If
                ' An array's breakpoints (X, then Z for a map) and values (Y) as the table holds
                ' them and the CDFX import reads them back; an axis not stored is numbered 1, 2, ...
                Dim t0, t1, x0, x1, y0, y1, z0, z1 As Integer
                .AreeDiMemoriaPerXYZ(item, t0, t1, x0, x1, y0, y1, z0, z1)
                Dim values As List(Of String) = ObjectValues(calIndex, item, y0, y1, 2)
                Dim bp1 As List(Of String) = If(x0 >= 0, ObjectValues(calIndex, item, x0, x1, 3), Enumerable.Range(1, item.Bp1Count).Select(Function(i) CStr(i)).ToList())
                Dim bp2 As List(Of String) = If(z0 >= 0, ObjectValues(calIndex, item, z0, z1, 4), Enumerable.Range(1, Math.Max(1, item.Bp2Count)).Select(Function(i) CStr(i)).ToList())
                arrayIndex += 1
                topRows.Rows.Add(arrayIndex, String.Join(";", bp1))
                If item.Bp2Count <= 1 Then
                    curves.Rows.Add(names(0), names(1), names(2), unit, "", "", CStr(item.Bp1Count), arrayIndex)
                    dataRows.Rows.Add(arrayIndex, 0, "", String.Join(";", values.Take(item.Bp1Count)))
                Else
                    maps.Rows.Add(names(0), names(1), names(2), unit, "", "", "", "", CStr(item.Bp1Count), CStr(item.Bp2Count), arrayIndex)
                    For r As Integer = 0 To item.Bp2Count - 1
                        dataRows.Rows.Add(arrayIndex, r, bp2(r), String.Join(";", values.Skip(r * item.Bp1Count).Take(item.Bp1Count)))
                    Next
                End If
            Next
        End With
        Try
            ds.WriteXml(fileName, If(withSchema, XmlWriteMode.WriteSchema, XmlWriteMode.IgnoreSchema))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module
End Namespace
