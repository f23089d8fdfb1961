' Packs a gauge control's size, divider, delay and major settings into a one-row DataSet, writes
' it as XML and returns that XML's UTF-8 bytes as Base64 text.
Namespace App.DeviceStatus

    Partial Module CalibrationTools

        Private Function SerializeGaugeProperties(ByVal control As TalvaLor.CtrlWinClass) As String
            Dim ds As New DataSet() With {.DataSetName = "ControlProperties"}
            Dim tableName As String = "Gauge"
            Dim table As New DataTable(tableName) With {.TableName = tableName}
            ds.Tables.Add(table)
            ds.Tables(tableName).Columns.Add("GaugeSize", System.Type.GetType("System.Int32"))
            ' The row assignments below need GaugeDivider, GaugeDelay and GaugeMajor columns to
            ' exist after this call, since indexing a DataRow by an unknown column name throws.
            CreateGaugeColumns(ds, tableName)
            Dim row As DataRow = ds.Tables(tableName).NewRow()
            row("GaugeSize") = control.LedOrGaugeOrCustomControlSize
            row("GaugeDivider") = control.GaugeRequestedDivider
            row("GaugeDelay") = control.GaugeDelay
            row("GaugeMajor") = control.GaugeMajor
            ds.Tables(tableName).Rows.Add(row)
            Dim writer As New System.IO.StringWriter()
            ds.WriteXml(writer)
            Dim xml As String = writer.ToString()
            ' Base64 turns the XML into ASCII-only text.
            Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(xml.ToCharArray())
            Return Convert.ToBase64String(bytes)
        End Function

    End Module

End Namespace
