' Copies values edited in the form's property grids back onto FormController.ActiveControl. Each
' Verifica_ method reads one row of _limitsGrid, _scalingGrid, _sliderGrid or _commandGrid at
' column _valueColumn, and returns early when EnabledRow rejects the row or a FormController flag
' for it is True. It then coerces the text, writes the control property only when the value
' differs, and sets _hasChanges. Numbers that fail to convert or fall out of range are replaced,
' and the replacement is written back to the cell so the grid shows what was stored. The two
' command-value methods also colour their cell white or red according to CustomConversionANDType.
Imports CalneZa

Namespace MelriZa
Partial Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    ''' <summary>
    ''' Column index of the value cell, used for every grid read here; being a Byte it ranges from 0
    ''' to 255.
    ''' </summary>
    Private _valueColumn As Byte


    ''' <summary>
    ''' Handles two rows of _limitsGrid: row 6 feeds the custom minimum and row 8 the custom
    ''' maximum. Each row is processed only when its CellFlags entry is False.
    ''' </summary>
    Public Sub Verifica_CustomMinimumMaximum()
        Dim x As Double
        Dim strr As String
        Dim bb As Boolean
        'MINIMUM
        If FormController.CellFlags(6) = False Then
            ' If parsing throws, the control's DtbLimMinimum_ING_scaled is used instead, and the
            ' cell is refilled with it formatted to 10 significant decimals with "." as separator.
            Try
                strr = _limitsGrid.Rows(6).Cells(_valueColumn).Value
                bb = False
                x = ValVirgole(strr, bb)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                x = FormController.ActiveControl.DtbLimMinimum_ING_scaled
                _limitsGrid.Rows(6).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(x, 10, ".")
            End Try
            ' Clamps into the DtbLim range. For example, with bounds 0 and 100, an entry of -5
            ' becomes 0 and the cell is rewritten.
            If x < FormController.ActiveControl.DtbLimMinimum_ING_scaled Then
                x = FormController.ActiveControl.DtbLimMinimum_ING_scaled
                _limitsGrid.Rows(6).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(x, 10, ".")
            End If
            If x > FormController.ActiveControl.DtbLimMaximum_ING_scaled Then
                x = FormController.ActiveControl.DtbLimMaximum_ING_scaled
                _limitsGrid.Rows(6).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(x, 10, ".")
            End If
            ' _hasChanges is raised only on a real difference, so re-validating an unchanged grid
            ' leaves it untouched.
            If FormController.ActiveControl.Custom_TEXTCONTROL_LimMinimum_ING_scaled <> x Then
                FormController.ActiveControl.Custom_TEXTCONTROL_LimMinimum_ING_scaled = x
                Me._hasChanges = True
            End If
        End If


        'MAXIMUM
        If FormController.CellFlags(8) = False Then
            ' Same parse as the minimum, but a failed parse falls back to
            ' DtbLimMaximum_ING_scaled.
            Try
                strr = _limitsGrid.Rows(8).Cells(_valueColumn).Value
                bb = False
                x = ValVirgole(strr, bb)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                x = FormController.ActiveControl.DtbLimMaximum_ING_scaled
                _limitsGrid.Rows(8).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(x, 10, ".")
            End Try
            ' The lower bound is checked first and the upper bound second. If
            ' DtbLimMinimum_ING_scaled were above DtbLimMaximum_ING_scaled, the value would end at
            ' the maximum. For example, with bounds 0 and 100, an entry of 150 becomes 100.
            If x < FormController.ActiveControl.DtbLimMinimum_ING_scaled Then
                x = FormController.ActiveControl.DtbLimMinimum_ING_scaled
                _limitsGrid.Rows(8).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(x, 10, ".")
            End If
            If x > FormController.ActiveControl.DtbLimMaximum_ING_scaled Then
                x = FormController.ActiveControl.DtbLimMaximum_ING_scaled
                _limitsGrid.Rows(8).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(x, 10, ".")
            End If
            If FormController.ActiveControl.Custom_TEXTCONTROL_LimMaximum_ING_scaled <> x Then
                FormController.ActiveControl.Custom_TEXTCONTROL_LimMaximum_ING_scaled = x
                Me._hasChanges = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Syncs row 12 of _scalingGrid into CustomFormat, but only when
    ''' FormController.RowVisibility(12) is False.
    ''' </summary>
    Public Sub Verifica_CustomFormat()
        If EnabledRow(Me._scalingGrid, 12) = False Then Exit Sub
        Dim tempS As String
        If FormController.RowVisibility(12) = False Then
            ' Guards the index, so a grid with 12 or fewer rows is skipped silently.
            If Me._scalingGrid.Rows.Count > 12 Then
                If Me._scalingGrid.Rows(12).Cells(_valueColumn).Value Is Nothing Then
                    tempS = ""
                Else
                    tempS = CType(Me._scalingGrid.Rows(12).Cells(_valueColumn).Value, String)
                End If
                ' A Nothing property is turned into "" and an empty cell is read as "", so Equals
                ' never runs on Nothing and a blank cell matches a blank format.
                If FormController.ActiveControl.CustomFormat Is Nothing Then FormController.ActiveControl.CustomFormat = ""
                If FormController.ActiveControl.CustomFormat.Equals(tempS) = False Then
                    FormController.ActiveControl.CustomFormat = tempS
                    ' The three LarghezzaTesto values are zeroed only when the text really
                    ' changed, so an unchanged format keeps them.
                    FormController.ActiveControl.LarghezzaTesto1 = 0
                    FormController.ActiveControl.LarghezzaTesto2 = 0
                    FormController.ActiveControl.LarghezzaTestoV = 0
                    Me._hasChanges = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as Verifica_CustomFormat, using row 14 and CustomAuxiliaryText.
    ''' </summary>
    Public Sub Verifica_CustomUnit()
        If EnabledRow(Me._scalingGrid, 14) = False Then Exit Sub
        Dim tempS As String
        If FormController.RowVisibility(14) = False Then
            If Me._scalingGrid.Rows.Count > 14 Then
                If Me._scalingGrid.Rows(14).Cells(_valueColumn).Value Is Nothing Then
                    tempS = ""
                Else
                    tempS = CType(Me._scalingGrid.Rows(14).Cells(_valueColumn).Value, String)
                End If
                ' In VB, comparing a String with = Nothing is also True for "", so both null and
                ' empty end up as "" before Equals.
                If FormController.ActiveControl.CustomAuxiliaryText = Nothing Then FormController.ActiveControl.CustomAuxiliaryText = ""
                If FormController.ActiveControl.CustomAuxiliaryText.Equals(tempS) = False Then
                    FormController.ActiveControl.CustomAuxiliaryText = tempS
                    FormController.ActiveControl.LarghezzaTesto1 = 0
                    FormController.ActiveControl.LarghezzaTesto2 = 0
                    FormController.ActiveControl.LarghezzaTestoV = 0
                    Me._hasChanges = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The slider methods map sliderGrid rows 0 to 4 onto TabFlags(0) to TabFlags(4) in the same
    ''' order. Each skips its row when that flag is True.
    ''' </summary>
    Public Sub Verifica_SliderCustomManagement()
        If EnabledRow(Me._sliderGrid, 0) = False Then Exit Sub
        If FormController.TabFlags(0) = False Then
            Dim bb As Boolean
            ' The cell value is converted straight to Boolean, with no Try around it.
            bb = CType(Me._sliderGrid.Rows(0).Cells(_valueColumn).Value, Boolean)
            If FormController.ActiveControl.CustomSliderManagement.Equals(bb) = False Then
                FormController.ActiveControl.CustomSliderManagement = bb
                Me._hasChanges = True
            End If
        End If
    End Sub

    Public Sub Verifica_CustomSliderEnabled()
        If EnabledRow(Me._sliderGrid, 1) = False Then Exit Sub
        If FormController.TabFlags(1) = False Then
            Dim bb As Boolean
            bb = CType(Me._sliderGrid.Rows(1).Cells(_valueColumn).Value, Boolean)
            If FormController.ActiveControl.SliderEnabled.Equals(bb) = False Then
                FormController.ActiveControl.SliderEnabled = bb
                Me._hasChanges = True
            End If
        End If
    End Sub

    Public Sub Verifica_CustomSliderManualDisabling()
        If EnabledRow(Me._sliderGrid, 2) = False Then Exit Sub
        If FormController.TabFlags(2) = False Then
            Dim bb As Boolean
            bb = CType(Me._sliderGrid.Rows(2).Cells(_valueColumn).Value, Boolean)
            If FormController.ActiveControl.SliderNonAutomaticDisabling.Equals(bb) = False Then
                FormController.ActiveControl.SliderNonAutomaticDisabling = bb
                Me._hasChanges = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the maximum change percentage from row 3 and keeps it between 1 and 100.
    ''' </summary>
    Public Sub Verifica_CustomSliderMaxChangePerc()
        If EnabledRow(Me._sliderGrid, 3) = False Then Exit Sub
        If Me._sliderGrid IsNot Nothing Then
            If Me._sliderGrid.Rows(3) IsNot Nothing Then

                If FormController.TabFlags(3) = False Then
                    Dim bb As Integer
                    ' A value that cannot become an Integer is replaced by
                    ' ECTConst.CONST_DEFAULT_maxchangesteppercentage, which is also written back
                    ' to the cell as text.
                    Try
                        bb = CType(Me._sliderGrid.Rows(3).Cells(_valueColumn).Value, Integer)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        bb = ECTConst.CONST_DEFAULT_maxchangesteppercentage
                        Me._sliderGrid.Rows(3).Cells(_valueColumn).Value = bb.ToString
                    End Try

                    ' Clamping happens after the fallback, so even the default must lie in 1..100.
                    ' For example, 0 becomes 1 and 250 becomes 100, each rewritten into the cell.
                    If bb < 1 Then
                        bb = 1
                        Me._sliderGrid.Rows(3).Cells(_valueColumn).Value = bb.ToString
                    End If
                    If bb > 100 Then
                        bb = 100
                        Me._sliderGrid.Rows(3).Cells(_valueColumn).Value = bb.ToString
                    End If
                    If FormController.ActiveControl.SliderMaximumPercentageChange <> bb Then
                        FormController.ActiveControl.SliderMaximumPercentageChange = bb
                        Me._hasChanges = True
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub Verifica_CustomSliderChangeImmediatelyApplied()
        If EnabledRow(Me._sliderGrid, 4) = False Then Exit Sub
        If FormController.TabFlags(4) = False Then
            Dim bb As Boolean
            bb = CType(Me._sliderGrid.Rows(4).Cells(_valueColumn).Value, Boolean)
            If FormController.ActiveControl.SliderChangeInstantlyApplied.Equals(bb) = False Then
                FormController.ActiveControl.SliderChangeInstantlyApplied = bb
                Me._hasChanges = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Of the three command rows, only row 0 is gated by a flag (GroupFlags(0)). Rows 1 and 2 are
    ''' checked whenever EnabledRow allows them.
    ''' </summary>
    Public Sub Verifica_CommandEnable()
        If EnabledRow(Me._commandGrid, 0) = False Then Exit Sub
        If FormController.GroupFlags(0) = False Then
            Dim bb As Boolean = CType(Me._commandGrid.Rows(0).Cells(_valueColumn).Value, Boolean)
            If FormController.ActiveControl.CommandEnabled.Equals(bb) = False Then
                FormController.ActiveControl.CommandEnabled = bb
                Me._hasChanges = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The text is stored on the control before it is validated. Validation only colours the cell
    ''' white or red and never blocks or reverts the change.
    ''' </summary>
    Public Sub Verifica_CommandValue_ON()
        If EnabledRow(Me._commandGrid, 1) = False Then Exit Sub
        Dim tempS As String
        If Me._commandGrid.Rows(1).Cells(_valueColumn).Value Is Nothing Then
            tempS = ""
        Else
            tempS = CType(Me._commandGrid.Rows(1).Cells(_valueColumn).Value, String)
        End If
        If FormController.ActiveControl.CommandValue_ON Is Nothing Then FormController.ActiveControl.CommandValue_ON = ""
        If FormController.ActiveControl.CommandValue_ON.Equals(tempS) = False Then
            FormController.ActiveControl.CommandValue_ON = tempS
            Me._hasChanges = True
        End If
        Select Case FormController.ActiveControl.CustomConversionANDType
            Case 768 'binario
                ' The "b" suffix is added only to the local copy used for ValidBinary. For
                ' example, "101" is checked as "101b", while CommandValue_ON keeps "101".
                If Len(tempS) > 0 Then
                    If tempS.EndsWith("b") = False Then tempS = tempS & "b"
                End If
                If ValidBinary(tempS) = True Then
                    Me._commandGrid.Rows(1).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.White
                Else
                    Me._commandGrid.Rows(1).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.Red
                End If
            ' Types 512 and 1280 share ValidEsa0x, and types 0 and 256 share ValidDecimal.
            Case 512, 1280
                If ValidEsa0x(tempS) = True Then
                    Me._commandGrid.Rows(1).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.White
                Else
                    Me._commandGrid.Rows(1).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.Red
                End If
            Case 0, 256
                If ValidDecimal(tempS) = True Then
                    Me._commandGrid.Rows(1).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.White
                Else
                    Me._commandGrid.Rows(1).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.Red
                End If
            Case 1024
                'no 20-apr-2010
                Me._commandGrid.Rows(1).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.White
            ' Any CustomConversionANDType not listed marks the cell red, whatever the text.
            Case Else
                Me._commandGrid.Rows(1).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.Red
        End Select

    End Sub

    Public Sub Verifica_CommandValue_OFF()
        If EnabledRow(Me._commandGrid, 2) = False Then Exit Sub
        Dim tempS As String
        ' Unlike the ON value, the cell is read through StringaNonNull instead of an explicit
        ' Nothing check.
        tempS = StringaNonNull(Me._commandGrid.Rows(2).Cells(_valueColumn).Value)
        If FormController.ActiveControl.CommandValue_OFF Is Nothing Then FormController.ActiveControl.CommandValue_OFF = ""
        If FormController.ActiveControl.CommandValue_OFF.Equals(tempS) = False Then
            FormController.ActiveControl.CommandValue_OFF = tempS
            Me._hasChanges = True
        End If

        Select Case FormController.ActiveControl.CustomConversionANDType
            Case 768 'binario
                If Len(tempS) > 0 Then
                    If tempS.EndsWith("b") = False Then tempS = tempS & "b"
                End If
                ' An OFF value that is blank after Trim is accepted as white in each validated
                ' case, whereas a blank ON value must pass the validator.
                If ValidBinary(tempS) = True Or tempS.Trim = "" Then
                    Me._commandGrid.Rows(2).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.White
                Else
                    Me._commandGrid.Rows(2).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.Red
                End If
            Case 512, 1280
                If ValidEsa0x(tempS) = True Or tempS.Trim = "" Then
                    Me._commandGrid.Rows(2).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.White
                Else
                    Me._commandGrid.Rows(2).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.Red
                End If
            Case 0, 256
                If ValidDecimal(tempS) = True Or tempS.Trim = "" Then
                    Me._commandGrid.Rows(2).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.White
                Else
                    Me._commandGrid.Rows(2).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.Red
                End If

            ' Type 1024 performs no validation and always shows white.
            Case 1024
                'no 20-apr-2010
                Me._commandGrid.Rows(2).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.White

            Case Else
                Me._commandGrid.Rows(2).Cells(_valueColumn).Style.BackColor = System.Drawing.Color.Red
        End Select


    End Sub
End Class
End Namespace
