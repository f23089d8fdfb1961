' Packs a gauge control window's size, divider, delay and major settings into a one-row DataSet,
' writes it as XML, and returns that XML as Base64 text of its UTF-8 bytes.
Imports DevComponents.DotNetBar
Imports System.Text
Imports System.IO
Imports System.Xml.Serialization
Imports TalvaLor, DorroLio
Imports RemotableInterfaceLib

Namespace App.DeviceWorkspace
Partial Friend Module CalibrationWindowLoader

    Private Function SerializeGaugeProperties(tmpControlWin As CtrlWinClass) As String

        Dim controlPropertiesDS = New DataSet
        controlPropertiesDS.DataSetName = "ControlProperties"

        Dim gaugeElementString = "Gauge"
        Dim gaugePropertiesDT As New DataTable(gaugeElementString)
        gaugePropertiesDT.TableName = gaugeElementString
        controlPropertiesDS.Tables.Add(gaugePropertiesDT)
        ' The four columns filled below must exist before NewRow, since the DataRow indexer throws
        ' on an unknown column name.
        CreateTableColumns(controlPropertiesDS, gaugeElementString)

        Dim newRow As DataRow
        newRow = controlPropertiesDS.Tables(gaugeElementString).NewRow
        newRow("GaugeSize") = tmpControlWin.LedOrGaugeSize
        newRow("GaugeDivider") = tmpControlWin.GaugeRequestedDivider
        newRow("GaugeDelay") = tmpControlWin.GaugeDelay
        newRow("GaugeMajor") = tmpControlWin.GaugeMajor
        controlPropertiesDS.Tables(gaugeElementString).Rows.Add(newRow)
        Dim sw As New StringWriter()
        ' WriteXml without a mode writes data only, no schema, giving a ControlProperties root
        ' holding one Gauge element.
        controlPropertiesDS.WriteXml(sw)
        Dim xmlString As String = sw.ToString()
        ' Readers must decode the Base64 and then UTF-8 before parsing the XML.
        Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(xmlString.ToCharArray)
        Return Convert.ToBase64String(byteArray)

    End Function

End Module
End Namespace
