Namespace DeviceApi
''' <summary>The export window's work on the device's tables: its name grids, the scalings and groups an HTML page keeps.</summary>
Module CalibrationTools

    ''' <summary>A names grid of the export window takes the editor's grid rows (tall enough for their text) and its table's name.</summary>
    Public Sub PrepareNamesGrid(ByVal tableName As String, ByVal grid As DataGridView)
        grid.Name = tableName
        grid.RowTemplate.Height = IxdeLio.AltezzaRigaDgv
    End Sub

    ''' <summary>Only the scalings that a table left in the set names (its *_ScalingID columns) stay.</summary>
    Public Sub KeepUsedScalings(ByVal device As DataSet)
        If Not device.Tables.Contains("CalibrationScalings") Then Exit Sub
        Dim used As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each table As DataTable In device.Tables
            For Each column As DataColumn In table.Columns
                If Not column.ColumnName.EndsWith("_ScalingID") Then Continue For
                For Each row As DataRow In table.Select()
                    used.Add(Convert.ToString(row(column)))
                Next
            Next
        Next
        For Each scaling As DataRow In device.Tables("CalibrationScalings").Select()
            If Not used.Contains(Convert.ToString(scaling("ID"))) Then scaling.Delete()
        Next
        device.AcceptChanges()
    End Sub

    ''' <summary>True when an object of the set belongs to group groupId (its GroupID, one group a row by then).</summary>
    Public Function GroupIsUsed(ByVal device As DataSet, ByVal groupId As String) As Boolean
        For Each table As DataTable In device.Tables
            If table.TableName = "Groups" OrElse Not table.Columns.Contains("GroupID") Then Continue For
            For Each row As DataRow In table.Select()
                If String.Equals(Convert.ToString(row("GroupID")), groupId, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
        Next
        Return False
    End Function

End Module
End Namespace
