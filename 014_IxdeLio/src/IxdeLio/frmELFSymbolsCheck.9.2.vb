' Recomputes the expected byte size of a calibration table from its break-point counts and the
' session's per-element type size, then shows the element count, the element size and the total.
' It colours the total red when it differs from the integer in SizeLab, and white when they match.
' The handlers for the type list, both break-point counts and the equi-spaced checkbox all funnel
' into CommitTableSize. Each handler returns early when the current table is "Channels" or when
' its own control is disabled. Exceptions from the recompute are caught and dropped.
Imports DevComponents.DotNetBar
Imports DorroLio.MainDataSetTableAdapters
Namespace IxdeLio
Partial Public Class frmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The formula depends on the table name. For example, with "CalibrationMaps",
    ''' BreakPoint1_Count 4, BreakPoint2_Count 5, equi-spaced unchecked and a type code outside
    ''' 63/65/68/73/75, the plus fields become "4" and "5". That gives 4*5+4+5 = 29 elements, and
    ''' with TypeSize 4 the total is 116.
    ''' </summary>
    Private Sub CommitTableSize()
        Me.UpdateDimensionsLayout()
        Dim iTypeSize As Integer = SessionHelpers.ArraySettings.TypeSize
        Dim vTypeCode As Integer = TYPES_LIST.SelectedValue
        ' Only type codes 2 and 3 leave the checkbox usable. For any other code, Checked is
        ' cleared while the box is still enabled, so a previously checked box raises
        ' CheckedChanged and runs a nested CommitTableSize before Enabled goes False.
        Select Case vTypeCode
            Case 2,3
                EquiSpacedCheckBox.Enabled=True
            Case Else
                EquiSpacedCheckBox.Checked = False
                EquiSpacedCheckBox.Enabled = False
        End Select
        ' Table names other than the three cases below leave every result field untouched.
        Dim paramName As String = EditorSession.ProjectContext.CurrentControllo.TableName
        Select Case paramName
            Case "CalibrationSharedAxes"
                ' retrieves break-point componing table
                Dim nElementsInBPtable As Integer = Me.BreakPoint1_Count.Value + CInt(Me.BreakPoint1_CountPlusValue.Text)
                ' BreakPoint1_CountPlusValue is read here but not rewritten, so its current text
                ' is added as is. A count of 8 with text "8" gives 16 elements.
                Dim tableSizeAdded As Integer = nElementsInBPtable
                Dim currentSize As Integer = tableSizeAdded * iTypeSize
                ValueCountResult.Text = tableSizeAdded.ToString
                NByteSingleValueMultiplier.Text = iTypeSize.ToString
                SizeResult.Text = currentSize.ToString
                ' SizeLab.Text must parse as an integer. Otherwise CType throws before either
                ' colour is set, and the calling handler swallows the exception.
                If CType(Me.SizeLab.Text, Integer) <> currentSize Then
                    Me.SizeResult.BackColor = System.Drawing.Color.Red
                Else
                    Me.SizeResult.BackColor = System.Drawing.Color.White
                End If
            Case "CalibrationCurves"
                Select Case vTypeCode
                    ' For these codes the plus term is zero, so the element count equals the
                    ' break-point count. For other codes with equi-spaced unchecked, the count is
                    ' doubled, so 10 break points give 20 elements.
                    Case 62, 64, 67, 72, 74
                        Me.BreakPoint1_CountPlusValue.Text = "0"
                    Case Else
                        If EquiSpacedCheckBox.Checked Then
                            Me.BreakPoint1_CountPlusValue.Text = "0"
                        Else
                            Me.BreakPoint1_CountPlusValue.Text = Me.BreakPoint1_Count.Value.ToString
                        End If
                End Select

                ' retrieves break-point componing table
                Dim nElementsInBPtable As Integer = Me.BreakPoint1_Count.Value + CInt(BreakPoint1_CountPlusValue.Text)
                Dim tableSizeAdded As Integer = nElementsInBPtable
                Dim currentSize As Integer = tableSizeAdded * iTypeSize
                ValueCountResult.Text = tableSizeAdded.ToString
                NByteSingleValueMultiplier.Text = iTypeSize.ToString
                SizeResult.Text = currentSize.ToString
                If CType(Me.SizeLab.Text, Integer) <> currentSize Then
                    Me.SizeResult.BackColor = System.Drawing.Color.Red
                Else
                    Me.SizeResult.BackColor = System.Drawing.Color.White
                End If
            Case "CalibrationMaps", "CalibrationCuboids"
                Select Case vTypeCode
                    ' These codes zero both plus terms, so only the product of the two counts
                    ' remains. For example, 4 and 5 give 20 elements.
                    Case 63, 65, 68, 73, 75
                        Me.BreakPoint1_CountPlusValue.Text = "0"
                        Me.BreakPoint2_CountPlusValue.Text = "0"
                    Case Else
                        If EquiSpacedCheckBox.Checked Then
                            Me.BreakPoint1_CountPlusValue.Text = "0"
                            Me.BreakPoint2_CountPlusValue.Text = "0"
                        Else
                            Me.BreakPoint1_CountPlusValue.Text = Me.BreakPoint1_Count.Value.ToString
                            Me.BreakPoint2_CountPlusValue.Text = Me.BreakPoint2_Count.Value.ToString
                        End If
                End Select

                ' retrieves break-point componing table
                Dim nElementsInBPtable As Integer = Me.BreakPoint1_Count.Value * Me.BreakPoint2_Count.Value + CInt(BreakPoint1_CountPlusValue.Text) + CInt(BreakPoint2_CountPlusValue.Text)
                ' The element count is the grid product plus one extra entry per break point on
                ' each axis, unless the switch above zeroed those terms.
                Dim tableSizeAdded As Integer = nElementsInBPtable
                Dim currentSize As Integer = tableSizeAdded * iTypeSize
                ValueCountResult.Text = tableSizeAdded.ToString
                NByteSingleValueMultiplier.Text = iTypeSize.ToString
                SizeResult.Text = currentSize.ToString
                If CType(Me.SizeLab.Text, Integer) <> currentSize Then
                    Me.SizeResult.BackColor = System.Drawing.Color.Red
                Else
                    Me.SizeResult.BackColor = System.Drawing.Color.White
                End If
            Case Else : Exit Sub
        End Select
    End Sub
    ''' <summary>
    ''' The list disables itself so that any SelectedIndexChanged raised during the recompute stops
    ''' at the Enabled check. Because the Catch absorbs failures, the list is always re-enabled at
    ''' the end. A SelectedValue of zero or less skips the recompute.
    ''' </summary>
    Private Sub TYPES_LIST_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TYPES_LIST.SelectedIndexChanged
        If EditorSession.ProjectContext.CurrentControllo.TableName = "Channels" Then Exit Sub
        If Me.TYPES_LIST.Enabled = False Then Exit Sub
        Me.TYPES_LIST.Enabled = False
        If CType(Me.TYPES_LIST.SelectedValue,Integer) > 0 Then
            Try
                Me.CommitTableSize()
            Catch ex As Exception
            End Try
        End If
        Me.TYPES_LIST.Enabled = True
    End Sub
    ''' <summary>
    ''' There is no re-entrancy guard here. The handler relies only on the control's own Enabled
    ''' state, and the row fetched below is not used by the recompute.
    ''' </summary>
    Private Sub BreakPoint1_Count_ValueChanged(sender As Object, e As EventArgs) Handles BreakPoint1_Count.ValueChanged
        If EditorSession.ProjectContext.CurrentControllo.TableName = "Channels" Then Exit Sub
        If BreakPoint1_Count.Enabled = False Then Exit Sub
        If CType(Me.TYPES_LIST.SelectedValue,Integer) > 0 Then
            Dim row As DataRow = CType(Me.MyObjectsNavigator.BindingSource.Current, DataRowView).Row
            Try
                Me.CommitTableSize()
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>THIS SUB MUST WORK IN SYMMETRY WITH UP</summary>
    Private Sub WinForm_BreakPoint2_Count_ValueChanged(sender As Object, e As EventArgs) Handles BreakPoint2_Count.ValueChanged
        ' Mirrors the first-axis handler so that either count change yields the same recompute.
        If EditorSession.ProjectContext.CurrentControllo.TableName = "Channels" Then Exit Sub
        If BreakPoint2_Count.Enabled = False Then Exit Sub
        If CType(Me.TYPES_LIST.SelectedValue,Integer) > 0 Then
            Dim row As DataRow = CType(Me.MyObjectsNavigator.BindingSource.Current, DataRowView).Row
            Try
                Me.CommitTableSize()
            Catch ex As Exception
            End Try
        End If
    End Sub
    Private Sub SizeLab_Click(sender As Object, e As EventArgs) Handles SizeLab.Click

    End Sub
    ''' <summary>
    ''' The checkbox is disabled before the recompute. CommitTableSize re-enables it only for type
    ''' codes 2 and 3, so for other codes it stays disabled. This handler does not check
    ''' SelectedValue first.
    ''' </summary>
    Private Sub EquiSpacedCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles EquiSpacedCheckBox.CheckedChanged
        If EditorSession.ProjectContext.CurrentControllo.TableName = "Channels" Then Exit Sub
        If EquiSpacedCheckBox.Enabled = False Then Exit Sub
        Me.EquiSpacedCheckBox.Enabled = False
        Try
            Me.CommitTableSize()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' This handler and the remaining click handlers are wired to events but have empty bodies.
    ''' </summary>
    Private Sub CurrentTableGrid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles CurrentTableGrid.CellContentClick
    End Sub
    Private Sub TabPage1_Click(sender As Object, e As EventArgs) Handles TabPage1.Click
    End Sub
    Private Sub NByteSingleValueMultiplier_Click(sender As Object, e As EventArgs) Handles NByteSingleValueMultiplier.Click
    End Sub
End Class
End Namespace
