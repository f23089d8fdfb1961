' Checks the dimensions of the calibration record selected in the navigator against the byte size
' shown in SizeLab. DisplayDimensions loads the record's breakpoint counts and equispacing flag
' into the dimension controls. DimensionsValueChanged then recomputes the value count and byte
' size from those controls, the selected type and globale.ELFVarSize, and colours SizeResult white
' on a match or red otherwise. The type list, both count controls and the equispacing box all
' route to DimensionsValueChanged, skipping the Channels table and using the control's Enabled
' state to ignore events raised while controls are being filled or updated.
Imports ECTCheckSumProvider
Imports ECTSCLibrary2
Imports CalneZa
Imports DorroLio
Imports Arction.WinForms.Charting
Imports Arction.WinForms.Charting.Annotations
Imports Arction.WinForms.Charting.Axes
Imports Arction.WinForms.Charting.LineStyles
Imports Arction.WinForms.Charting.Markers
Imports Arction.WinForms.Charting.Views.XYView


Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits Form


    ''' <summary>
    ''' Names tested by checknamesolving; it must be assigned before that function is called.
    ''' </summary>
    Private alldevstochange As List(Of String)

    ''' <summary>
    ''' Copies the current navigator row into the dimension controls, chosen by which calibration
    ''' table is shown; any other table leaves the controls as they are. The extra-value boxes hold
    ''' the amount DimensionsValueChanged adds to the breakpoint grid count.
    ''' </summary>
    Private Sub DisplayDimensions()

        Dim row As DataRow = CType(MyObjectsNavigator.BindingSource.Current, System.Data.DataRowView).Row

        Dim NByteSingleValue As Integer = CType(row("NByteSingleValue"), Integer)

        Dim type As Integer = CType(row("Type"), Integer)

        Select Case CurrentTable.TableName

            Case "CalibrationSharedAxes"

                ' Shared axes keep only the first count, so the second count and both extra values
                ' are zeroed.
                BreakPoint1_Count.Value = CType(row("BreakPoint1_Count"), Integer)

                BreakPoint1_CountPlusValue.Text = "0"

                BreakPoint2_Count.Value = 0

                BreakPoint2_CountPlusValue.Text = "0"


            Case "CalibrationCurves"


                BreakPoint1_Count.Value = CType(row("BreakPoint1_Count"), Integer)

                ' This uses the row's stored type, not the list selection. These type codes get no
                ' extra values; any other type gets as many as the count, so a count of 10 shows
                ' 10.
                Select Case CType(row("Type"), Integer)

                    Case 62, 64, 67, 72, 74

                        BreakPoint1_CountPlusValue.Text = "0"

                    Case Else


                        BreakPoint1_CountPlusValue.Text = CType(row("BreakPoint1_Count"), Integer).ToString


                End Select

                BreakPoint2_Count.Value = 0

                BreakPoint2_CountPlusValue.Text = "0"

                EquiSpacedCheckBox.Checked = CType(row("EquiSpaced"), Boolean)

            Case "CalibrationMaps", "CalibrationCuboids"

                BreakPoint1_Count.Value = CType(row("BreakPoint1_Count"), Integer)

                BreakPoint2_Count.Value = CType(row("BreakPoint2_Count"), Integer)

                Select Case CType(row("Type"), Integer)

                    ' Same rule for both dimensions: listed codes zero both extras, other types
                    ' copy each count into its own extra box.
                    Case 63, 65, 68, 73, 75

                        BreakPoint1_CountPlusValue.Text = "0"

                        BreakPoint2_CountPlusValue.Text = "0"

                    Case Else


                        BreakPoint1_CountPlusValue.Text = CType(row("BreakPoint1_Count"), Integer).ToString
                        BreakPoint2_CountPlusValue.Text = CType(row("BreakPoint2_Count"), Integer).ToString


                End Select


                EquiSpacedCheckBox.Checked = CType(row("EquiSpaced"), Boolean)


            Case Else


        End Select

    End Sub

    ''' <summary>
    ''' Works from the current control values rather than the row, so it reflects edits not yet
    ''' saved. Size is the value count times globale.ELFVarSize.
    ''' </summary>
    Private Sub DimensionsValueChanged()

        CalcResultCount()

        Dim NByteSingleValue As Integer = globale.ELFVarSize

        Dim Type As Integer = CType(TYPES_LIST.SelectedValue, Integer)

        ' Equispacing can be chosen only for types 2 and 3. For any other type it is cleared and
        ' locked, and this is the only place that enables the box again after its handler disables
        ' it.
        Select Case Type

            Case 2, 3

                EquiSpacedCheckBox.Enabled = True

            Case Else

                EquiSpacedCheckBox.Checked = False
                EquiSpacedCheckBox.Enabled = False

        End Select

        Select Case CurrentTable.TableName

            Case "CalibrationSharedAxes"

                ' Example: 8 breakpoints, extra 0 and ELFVarSize 4 give 8 values and 32 bytes.
                Dim Count As Integer = BreakPoint1_Count.Value + CType(BreakPoint1_CountPlusValue.Text, Integer)

                Dim Size As Integer = Count * NByteSingleValue

                ValueCountResult.Text = Count.ToString

                NByteSingleValueMultiplier.Text = NByteSingleValue.ToString

                SizeResult.Text = Size.ToString

                ' If SizeLab does not hold a number, this conversion throws. The list, count and
                ' equispacing handlers' Catch then marks the size in red.
                If CType(SizeLab.Text, Integer) = Size Then

                    SizeResult.BackColor = Color.White

                Else

                    SizeResult.BackColor = Color.Red

                End If


            Case "CalibrationCurves"

                ' Extras are zero for these type codes or when equispaced, otherwise equal to the
                ' count. A curve of 10 breakpoints, not equispaced, counts 10 + 10 = 20 values, or
                ' 80 bytes at ELFVarSize 4.
                Select Case Type

                    Case 62, 64, 67, 72, 74

                        BreakPoint1_CountPlusValue.Text = "0"


                    Case Else

                        If EquiSpacedCheckBox.Checked Then


                            BreakPoint1_CountPlusValue.Text = "0"
                        Else
                            BreakPoint1_CountPlusValue.Text = BreakPoint1_Count.Value.ToString

                        End If


                End Select

                Dim Count As Integer = BreakPoint1_Count.Value + CType(BreakPoint1_CountPlusValue.Text, Integer)

                Dim Size As Integer = Count * NByteSingleValue

                ValueCountResult.Text = Count.ToString

                NByteSingleValueMultiplier.Text = NByteSingleValue.ToString

                SizeResult.Text = Size.ToString

                If CType(SizeLab.Text, Integer) = Size Then

                    SizeResult.BackColor = Color.White

                Else

                    SizeResult.BackColor = Color.Red

                End If


            Case "CalibrationMaps", "CalibrationCuboids"

                Select Case Type

                    Case 63, 65, 68, 73, 75

                        BreakPoint1_CountPlusValue.Text = "0"

                        BreakPoint2_CountPlusValue.Text = "0"

                    Case Else

                        If EquiSpacedCheckBox.Checked Then


                            BreakPoint1_CountPlusValue.Text = "0"
                            BreakPoint2_CountPlusValue.Text = "0"

                        Else
                            BreakPoint1_CountPlusValue.Text = BreakPoint1_Count.Value.ToString
                            BreakPoint2_CountPlusValue.Text = BreakPoint2_Count.Value.ToString

                        End If

                End Select


                ' Grid values plus both extras. For 4 by 5 breakpoints, not equispaced, this gives
                ' 20 + 4 + 5 = 29 values, or 116 bytes at ELFVarSize 4.
                Dim Count As Integer = BreakPoint1_Count.Value * BreakPoint2_Count.Value + CType(BreakPoint1_CountPlusValue.Text, Integer) + CType(BreakPoint2_CountPlusValue.Text, Integer)

                Dim Size As Integer = Count * NByteSingleValue

                ValueCountResult.Text = Count.ToString

                NByteSingleValueMultiplier.Text = NByteSingleValue.ToString

                SizeResult.Text = Size.ToString

                If CType(SizeLab.Text, Integer) = Size Then

                    SizeResult.BackColor = Color.White

                Else

                    SizeResult.BackColor = Color.Red

                End If


            Case Else


        End Select

    End Sub

    Private Sub TYPES_LIST_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TYPES_LIST.SelectedIndexChanged

        ' The Channels table has no dimension check, so nothing is recomputed for it.
        If CurrentTable.TableName = "Channels" Then

            Return

        End If


        ' Disabling the list during the recalculation blocks re-entry. FillCombo also disables it
        ' while binding, so events raised then are skipped here.
        If TYPES_LIST.Enabled Then

            TYPES_LIST.Enabled = False

            ' A SelectedValue of Nothing converts to 0, so having no type selected computes
            ' nothing.
            If CType(TYPES_LIST.SelectedValue, Integer) > 0 Then

                ' Any failure, such as non-numeric text in SizeLab or an extra-value box, is shown
                ' as a red size instead of being raised.
                Try


                    DimensionsValueChanged()


                Catch ex As Exception
                    SizeResult.BackColor = Color.Red
                End Try
            End If


            TYPES_LIST.Enabled = True

        End If

    End Sub

    Private Sub BreakPoint1_Count_ValueChanged(sender As Object, e As EventArgs) Handles BreakPoint1_Count.ValueChanged

        If CurrentTable.TableName = "Channels" Then

            Return

        End If


        ' Events are skipped while the control is disabled. Unlike the type list handler, this one
        ' does not disable the control itself.
        If BreakPoint1_Count.Enabled Then

            If CType(TYPES_LIST.SelectedValue, Integer) > 0 Then

                Dim row As DataRow = CType(MyObjectsNavigator.BindingSource.Current, System.Data.DataRowView).Row
                Try

                    DimensionsValueChanged()

                Catch ex As Exception
                    SizeResult.BackColor = Color.Red
                End Try

            End If

        End If
    End Sub

    Private Sub BreakPoint2_Count_ValueChanged(sender As Object, e As EventArgs) Handles BreakPoint2_Count.ValueChanged

        If CurrentTable.TableName = "Channels" Then

            Return

        End If


        If BreakPoint2_Count.Enabled Then

            If CType(TYPES_LIST.SelectedValue, Integer) > 0 Then

                Dim row As DataRow = CType(MyObjectsNavigator.BindingSource.Current, System.Data.DataRowView).Row

                Try

                    DimensionsValueChanged()

                Catch ex As Exception
                    SizeResult.BackColor = Color.Red
                End Try

            End If

        End If

    End Sub

    Private Sub _SizeLab_Click(sender As Object, e As EventArgs) Handles SizeLab.Click

    End Sub

    Private Sub EquiSpacedCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles EquiSpacedCheckBox.CheckedChanged

        If CurrentTable.TableName = "Channels" Then

            Return

        End If


        ' Returning while disabled prevents re-entry. The box is disabled next, and
        ' DimensionsValueChanged re-enables it only for types 2 and 3, so for other types it stays
        ' locked.
        If EquiSpacedCheckBox.Enabled = False Then

            Return

        End If


        EquiSpacedCheckBox.Enabled = False

        Try


            DimensionsValueChanged()


        Catch ex As Exception
            SizeResult.BackColor = Color.Red
        End Try

    End Sub

    ''' <summary>
    ''' Binds the table's DefaultView to the combo box; the BindingSource only passes that view on.
    ''' The column named by SharedVars.Extern_LinguaSel is displayed and "ID" becomes SelectedValue,
    ''' which the handlers convert to Integer. Disabling the box during binding makes handlers that
    ''' test Enabled ignore the selection events fired by the DataSource change.
    ''' </summary>
    Private Sub FillCombo(dtb As DataTable, cbo As ComboBox)

        Dim bs As New BindingSource

        Dim dv As DataView = dtb.DefaultView

        bs.DataSource = dv

        cbo.Enabled = False
        cbo.DataSource = bs.DataSource
        cbo.DisplayMember = SharedVars.Extern_LinguaSel
        cbo.ValueMember = "ID"
        cbo.Enabled = True

        cbo.Refresh()

    End Sub


    Private Sub SizeResult_Click(sender As Object, e As EventArgs) Handles SizeResult.Click

    End Sub


    ''' <summary>
    ''' Returns True when x is absent from alldevstochange, using List.Contains with ordinal,
    ''' case-sensitive String equality.
    ''' </summary>
    Private Function checknamesolving(x As String) As Boolean

        Return Not alldevstochange.Contains(x)


    End Function

End Class
End Namespace
