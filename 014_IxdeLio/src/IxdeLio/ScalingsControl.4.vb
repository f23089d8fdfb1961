' Moves objects from one scaling to another in a device's data set. A right-click on the
' related-objects grid builds a context menu. Its submenu lists every other scaling ID in
' CalibrationScalings. Choosing one rewrites the scaling-ID column of each object selected in the
' grid: calibration rows, channels and virtual channels. The old ID is always the row at the
' navigator's current position, so the grid and the navigator must show the same scaling. After
' the changes, the related-objects list is rebuilt and the calibration tables are redrawn.
Imports CalneZa

Namespace IxdeLio
Partial Public Class ScalingsControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The menu opens only for a right button press, when SharedVars allows device changes, when a
    ''' binding source exists and when at least one grid cell is selected; otherwise nothing
    ''' happens.
    ''' </summary>
    Private Sub ScalingRelatedObjectsList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ScalingRelatedObjectsList.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If SharedVars.MyAlterParameter = EvmeLor.AlterDeviceEnum.CanAlterDevice Then
                If ScalingsNavigator IsNot Nothing Then
                    If ScalingsNavigator.BindingSource IsNot Nothing Then
                        If ScalingRelatedObjectsList.SelectedCells.Count > 0 Then
                            ' The menu is rebuilt on every right-click, so items from an earlier
                            ' click never remain.
                            ContextMenuStrip1.Items.Clear()
                            Dim itemToScaling As New ToolStripMenuItem(GetLangItem("frmDeviceEditor", "MENU_MOVEITEMTOSCALING", Nothing))
                            ContextMenuStrip1.Items.Add(itemToScaling)
                            Dim CurrentRowView As DataRowView = ScalingsNavigator.BindingSource.Current
                            Dim CurrentRow As DataRow = CurrentRowView.Row
                            ' The current scaling is left out of the submenu, so an object cannot
                            ' be moved to the scaling it already uses. For example, with scalings
                            ' A, B and C and B current, the submenu offers A and C.
                            Dim ScalingID As String = CurrentRow("ID")
                            For i = 0 To DeviceDataSet.Tables("CalibrationScalings").Rows.Count - 1
                                Dim scaling As String = DeviceDataSet.Tables("CalibrationScalings").Rows(i)("ID")
                                If scaling <> ScalingID Then
                                    itemToScaling.DropDownItems.Add(scaling, Nothing, AddressOf spostainscalatura_Click)
                                End If
                            Next
                            ' X and Y are relative to the grid that raised the event, so the menu
                            ' opens at the pointer.
                            ContextMenuStrip1.Show(sender, e.X, e.Y)
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The clicked item's text is the target scaling ID. Each selected cell is handled by its row,
    ''' so several cells in one row reach the same row again. The second pass finds nothing, because
    ''' the Select filters on the old ID, which has already been replaced.
    ''' </summary>
    Public Sub spostainscalatura_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim CurrentToolStripMenuItem As ToolStripMenuItem = sender
        Dim scalatura As String = CurrentToolStripMenuItem.Text
        If scalatura = "" Then Exit Sub
        Dim Pos As Integer = -1
        ' If the position cannot be read, the handler returns before any row is touched.
        Try
            Pos = ScalingsNavigator.BindingSource.Position
        Catch
            Exit Sub
        End Try
        Dim oldScalingID As String = CType(ScalingsNavigator.BindingSource.List(Pos), DataRowView).Row("ID").ToString
        ' ciclo per ogni oggetto collegato con un id scalatura
        For Each cellaSelezionata As DataGridViewCell In ScalingRelatedObjectsList.SelectedCells
            Dim rigaselezionata As Integer = cellaSelezionata.RowIndex
            Dim FactoryName As String = ScalingRelatedObjectsList.Rows(rigaselezionata).Cells("FactoryName").Value.ToString
            Dim tableName As String = ScalingRelatedObjectsList.Rows(rigaselezionata).Cells("TableName").Value.ToString
            Dim Descriptor As String = ScalingRelatedObjectsList.Rows(rigaselezionata).Cells("Descriptor").Value.ToString
            ' The Offset cell is matched against OffsetByte in calibration tables and against
            ' TabAdr in Channels.
            Dim Offset As Integer = ScalingRelatedObjectsList.Rows(rigaselezionata).Cells("Offset").Value
            ' Any table whose name contains "Calibration" takes this branch. Other tables are
            ' checked only for the exact names Channels and VirtualChannels; names matching none
            ' of these are skipped.
            If tableName.Contains("Calibration") Then
                Dim DimensionIndex As Integer = ScalingRelatedObjectsList.Rows(rigaselezionata).Cells("DimensionIndex").Value
                Dim cdtTable As DataTable = DeviceDataSet.Tables(tableName)
                ' cerco l'index cella da modificare
                Select Case DimensionIndex
                    Case -1, 0 ' Var_ScalingID
                        ' Tables lacking the column are skipped rather than letting Select fail on
                        ' an unknown column.
                        If cdtTable.Columns.Contains("Var_ScalingID") Then
                            ' Single quotes are doubled so IDs with apostrophes keep the filter
                            ' valid. For example, O'K becomes 'O''K'. Offset is numeric and goes
                            ' in unquoted.
                            Dim rows() As DataRow = cdtTable.Select("OffsetByte = " & Offset & " AND CalibrationTypeID = '" & Descriptor.Replace("'", "''") & "' AND Var_ScalingID = '" & oldScalingID.Replace("'", "''") & "'")
                            For Each row As DataRow In rows
                                ' DataTable.Select compares strings according to the table's
                                ' CaseSensitive setting, so the value is compared again in code
                                ' before it is changed.
                                If StringaNonNull(row, "Var_ScalingID") = oldScalingID Then
                                    row.BeginEdit()
                                    row("Var_ScalingID") = scalatura
                                    row.EndEdit()
                                    ' SetEditedFromRow and SetChangedflag run once per changed
                                    ' row, after EndEdit has committed the new ID.
                                    frmDeviceEditor.SetEditedFromRow(row)
                                    SetChangedflag(True)
                                End If
                            Next
                        End If
                    Case 1 'BreakPoint1_ScalingID
                        If cdtTable.Columns.Contains("BreakPoint1_ScalingID") Then
                            Dim rows() As DataRow = cdtTable.Select("OffsetByte = " & Offset & " AND CalibrationTypeID = '" & Descriptor.Replace("'", "''") & "' AND BreakPoint1_ScalingID = '" & oldScalingID.Replace("'", "''") & "'")
                            For Each row As DataRow In rows
                                If StringaNonNull(row, "BreakPoint1_ScalingID") = oldScalingID Then
                                    row.BeginEdit()
                                    row("BreakPoint1_ScalingID") = scalatura
                                    row.EndEdit()
                                    frmDeviceEditor.SetEditedFromRow(row)
                                    SetChangedflag(True)
                                End If
                            Next
                        End If
                    Case 2 'BreakPoint2_ScalingID
                        If cdtTable.Columns.Contains("BreakPoint2_ScalingID") Then
                            Dim rows() As DataRow = cdtTable.Select("OffsetByte = " & Offset & " AND CalibrationTypeID = '" & Descriptor.Replace("'", "''") & "' AND BreakPoint2_ScalingID = '" & oldScalingID.Replace("'", "''") & "'")
                            For Each row As DataRow In rows
                                If StringaNonNull(row, "BreakPoint2_ScalingID") = oldScalingID Then
                                    row.BeginEdit()
                                    row("BreakPoint2_ScalingID") = scalatura
                                    row.EndEdit()
                                    frmDeviceEditor.SetEditedFromRow(row)
                                    SetChangedflag(True)
                                End If
                            Next
                        End If
                    Case 3 ' BreakPoint3_ScalingID
                        If cdtTable.Columns.Contains("BreakPoint3_ScalingID") Then
                            Dim rows() As DataRow = cdtTable.Select("OffsetByte = " & Offset & " AND CalibrationTypeID = '" & Descriptor.Replace("'", "''") & "' AND BreakPoint3_ScalingID = '" & oldScalingID.Replace("'", "''") & "'")
                            For Each row As DataRow In rows
                                If StringaNonNull(row, "BreakPoint3_ScalingID") = oldScalingID Then
                                    row.BeginEdit()
                                    row("BreakPoint3_ScalingID") = scalatura
                                    row.EndEdit()
                                    frmDeviceEditor.SetEditedFromRow(row)
                                    SetChangedflag(True)
                                End If
                            Next
                        End If
                End Select
            ElseIf tableName = "Channels" Then
                Dim cdtTable As DataTable = DeviceDataSet.Tables(tableName)
                ' Every channel at that address that still uses the old scaling is moved, not only
                ' one.
                Dim rows() As DataRow = cdtTable.Select("TabAdr = " & Offset & " AND Channel_ScalingID = '" & oldScalingID.Replace("'", "''") & "'")
                For Each row As DataRow In rows
                    If StringaNonNull(row, "Channel_ScalingID") = oldScalingID Then
                        row.BeginEdit()
                        row("Channel_ScalingID") = scalatura
                        row.EndEdit()
                        ' The checksum routine gets the row only after EndEdit, so it sees the new
                        ' scaling ID.
                        UpdateChannelCheckSum(True, row, DeviceDataSet, False)
                        SetChangedflag(True)
                    End If
                Next
            ElseIf tableName = "VirtualChannels" Then
                Dim cdtTable As DataTable = DeviceDataSet.Tables(tableName)
                ' Virtual channels are matched by their ID (the list's name), so only the selected
                ' virtual channel moves.
                Dim rows() As DataRow = cdtTable.Select("ID = '" & FactoryName.Replace("'", "''") & "' AND VirtualChannel_ScalingID = '" & oldScalingID.Replace("'", "''") & "'")
                For Each row As DataRow In rows
                    If StringaNonNull(row, "VirtualChannel_ScalingID") = oldScalingID Then
                        row.BeginEdit()
                        row("VirtualChannel_ScalingID") = scalatura
                        row.EndEdit()
                        UpdateVirtualChannelCheckSum(True, row, DeviceDataSet, False)
                        SetChangedflag(True)
                    End If
                Next
            End If
        Next
        ' This runs once after all selected rows are processed, even when no row matched.
        AggiornaListaScalingCollegati()
        frmDeviceEditor.DisplaySimpleCalTables()
    End Sub
    ''' <summary>
    ''' Empty handler: clicking cell content changes nothing; this grid's actions come from the
    ''' MouseDown handler and its menu.
    ''' </summary>
    Private Sub ScalingRelatedObjectsList_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ScalingRelatedObjectsList.CellContentClick

    End Sub
    ''' <summary>
    ''' Empty handler, so the panel keeps its default painting.
    ''' </summary>
    Private Sub Panel34_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Panel34.Paint

    End Sub

    ''' <summary>
    ''' Empty handler, so the layout's default painting is unchanged.
    ''' </summary>
    Private Sub ScalingParametersLayout_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles ScalingParametersLayout.Paint

    End Sub
End Class
End Namespace
