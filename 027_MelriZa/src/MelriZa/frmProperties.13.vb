' Loads the active control's properties, read through FormController.ActiveControl, into the
' form's property grids: the main grid, the scaling grid, the appearance grid, the command grid
' and, when present, the slider grid. Most values are written inside their own Try, so a failed
' read is only logged through SuperDebugPrint and that row keeps its previous content, but the row
' is still made visible. UpdateRowVisibility and
' VisibilityParametriScalaturaInFunzioneDellaBitSequence run only after the values are in place.
' Every grid except the slider grid then resizes its headers and columns to fit the new text.
Imports System.IO
Imports CalneZa.ECTConst
Imports CalneZa
Imports MelriZaCommon

Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    ''' <summary>
    ''' Channel set to True also fills and shows row 3 of the main grid with the memory address and
    ''' tags it "MEMADDR"; with False, row 3 is left as it was.
    ''' </summary>
    Public Sub Proprieta_CTRL_TIPO_MEM(ByVal Channel As Boolean)

        Try
            ' The path loses its folder and extension, so "data\plant.mdb" is shown as "plant".
            _mainGrid.Rows(0).Cells(_valueColumn).Value = Path.GetFileNameWithoutExtension(FormController.ActiveControl.DbMisBase_get())
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        ' The row is shown even when the read above failed, and then keeps whatever it held
        ' before.
        _mainGrid.Rows(0).Visible = True

        If Channel Then '   Is also MEMADDR
            Dim memoria As String = ""

            ' Only these three address types produce text; any other type leaves memoria empty, so
            ' row 3 shows a blank value.
            Select Case FormController.ActiveControl.VarAddressAndSize.VarSource.Type
                Case ECTConst.AddressType.Static_Table
                    ' Str puts a leading space before a non-negative number and Trim removes it,
                    ' so index 5 becomes "*5".
                    memoria = "*" & Trim(Str(FormController.ActiveControl.VarAddressAndSize.VarSource.StaticTableIndex))
                Case ECTConst.AddressType.Numeric
                    ' Hex returns uppercase digits with no prefix, so an address of 255 is shown
                    ' as "0xFF".
                    memoria = "0x" & Hex(FormController.ActiveControl.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue)
                Case ECTConst.AddressType.Factory
                    memoria = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName
            End Select

            _mainGrid.Rows(3).Cells(_valueColumn).Value = memoria
            _mainGrid.Rows(3).Visible = True
            _mainGrid.Rows(3).Tag = "MEMADDR"
        End If

        Try
            ' The size is one-based and the combo is zero-based, so one is subtracted and the
            ' index is clamped to 0..7. A size of 1 selects item 0, and a size of 12 or more
            ' selects item 7. The clamp expects the combo to list at least eight items.
            Dim Tipo As Integer = FormController.ActiveControl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) - 1
            If Tipo < 0 Then Tipo = 0
            If Tipo > 7 Then Tipo = 7
            ' A combo cell's value must match one of its Items, so the item text is assigned
            ' instead of the index.
            _mainGrid.Rows(4).Cells(_valueColumn).Value = CType(_mainGrid.Rows(4).Cells(_valueColumn), DataGridViewComboBoxCell).Items(Tipo).ToString
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _mainGrid.Rows(4).Visible = True

        '--------------------- rima Bitsequence (non in automatiche) / G1

        _scalingGrid.Rows(0).Cells(_valueColumn).Value = FormController.ActiveControl.BitSequence
        _scalingGrid.Rows(0).Visible = True

        Try
            ' All four scaling factors are formatted with the same arguments, 10 and ".", so G1,
            ' G2, O1 and O2 use one notation.
            _scalingGrid.Rows(2).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.G1, 10, ".")
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _scalingGrid.Rows(2).Visible = True

        Try
            _scalingGrid.Rows(6).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.G2, 10, ".")
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _scalingGrid.Rows(6).Visible = True

        Try
            _scalingGrid.Rows(4).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.O1, 10, ".")
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _scalingGrid.Rows(4).Visible = True

        Try
            _scalingGrid.Rows(8).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.O2, 10, ".")
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _scalingGrid.Rows(8).Visible = True

        Try
            ' Integer division by 256 keeps only the high byte as the combo index: 515 (0x0203) \
            ' 256 = 2 selects item 2. The low byte plays no part here.
            _scalingGrid.Rows(10).Cells(_valueColumn).Value = CType(_scalingGrid.Rows(10).Cells(_valueColumn), DataGridViewComboBoxCell).Items(CInt(FormController.ActiveControl.CustomConversionANDType \ 256)).ToString
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _scalingGrid.Rows(10).Visible = True

        Try
            _scalingGrid.Rows(12).Cells(_valueColumn).Value = FormController.ActiveControl.CustomFormat
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _scalingGrid.Rows(12).Visible = True

        ' Runs only after the conversion row (10) and the format row (12) hold the control's
        ' current values.
        GetConversionTypeAndSetFormatProperties(11)

        Try
            _scalingGrid.Rows(14).Cells(_valueColumn).Value = FormController.ActiveControl.CustomAuxiliaryText
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _scalingGrid.Rows(14).Visible = True

        Try
            ' The cell receives True only when UMisEn is exactly 1; any other value shows False.
            _scalingGrid.Rows(15).Cells(_valueColumn).Value = FormController.ActiveControl.UMisEn = 1
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _scalingGrid.Rows(15).Visible = True

        '------------------------------- Tab Personalizza --------------------------------------------

        'altrimenti nella anteprima legge i colori presi da lavoro che potrebbero essere delle istanze di proprieta_CTRL diverse (dei custom proprio)

        Try
            ' Row 0 gets the shared base font text but is hidden just below, so it is not shown to
            ' the user.
            _appearanceGrid.Rows(0).Cells(_valueColumn).Value = StringaFonte(MelriZaCommonModule.BaseFont)
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _appearanceGrid.Rows(0).Visible = False

        Try
            ' Rows 2, 4, 6 and 8 show the shared colours from MelriZaCommonModule, and the odd
            ' rows 3 to 9 show the control's own colours. Each colour is set as the cell
            ' background style, not as its value, so the cell itself acts as the colour swatch.
            _appearanceGrid.Rows(2).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(MelriZaCommonModule.ValueTextColor)
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _appearanceGrid.Rows(2).Visible = True

        Try
            _appearanceGrid.Rows(4).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(MelriZaCommonModule.ValueBackColor)
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _appearanceGrid.Rows(4).Visible = True

        Try
            _appearanceGrid.Rows(6).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(MelriZaCommonModule.MeasureTextColor)
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _appearanceGrid.Rows(6).Visible = True

        Try
            _appearanceGrid.Rows(8).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(MelriZaCommonModule.MeasureBackColor)
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _appearanceGrid.Rows(8).Visible = True
        ' Rows 10 and 12 are made visible without a value being set here.
        _appearanceGrid.Rows(10).Visible = True
        _appearanceGrid.Rows(12).Visible = True

        Try
            _appearanceGrid.Rows(1).Cells(_valueColumn).Value = StringaFonte(FormController.ActiveControl.Fonte)
            ' Value holds the readable font text and Tag keeps the font object itself, so the real
            ' font is still available after it is displayed.
            _appearanceGrid.Rows(1).Cells(_valueColumn).Tag = FormController.ActiveControl.Fonte
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _appearanceGrid.Rows(1).Visible = True

        Try
            _appearanceGrid.Rows(3).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomValueForecolor)
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _appearanceGrid.Rows(3).Visible = True

        Try
            _appearanceGrid.Rows(5).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomValueBackcolor)
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _appearanceGrid.Rows(5).Visible = True

        Try
            _appearanceGrid.Rows(7).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomTitleForeColor)
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _appearanceGrid.Rows(7).Visible = True

        Try
            _appearanceGrid.Rows(9).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomTitleBackColor)
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _appearanceGrid.Rows(9).Visible = True

        ' The cell is made editable before it is filled; the stored title position is used
        ' directly as the combo item index.
        _appearanceGrid.Rows(11).Cells(_valueColumn).ReadOnly = False

        Try
            _appearanceGrid.Rows(11).Cells(_valueColumn).Value = CType(_appearanceGrid.Rows(11).Cells(_valueColumn), DataGridViewComboBoxCell).Items(FormController.ActiveControl.CustomTitlePosition).ToString
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _appearanceGrid.Rows(11).Visible = True

        _appearanceGrid.Rows(13).Cells(_valueColumn).ReadOnly = False

        Try
            _appearanceGrid.Rows(13).Cells(_valueColumn).Value = CType(_appearanceGrid.Rows(13).Cells(_valueColumn), DataGridViewComboBoxCell).Items(FormController.ActiveControl.CustomAuxiliaryTextPosition).ToString
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _appearanceGrid.Rows(13).Visible = True

        '------------------- Interazione - Comando - tutte le modalita
        _commandGrid.Rows(0).Cells(_valueColumn).ReadOnly = False

        Try
            ' Rows 0 to 2 are set to editable before they are filled, so the user can change the
            ' command settings.
            _commandGrid.Rows(0).Cells(_valueColumn).Value = FormController.ActiveControl.CommandEnabled
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _commandGrid.Rows(0).Visible = True

        _commandGrid.Rows(1).Cells(_valueColumn).ReadOnly = False

        Try
            _commandGrid.Rows(1).Cells(_valueColumn).Value = FormController.ActiveControl.CommandValue_ON
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        _commandGrid.Rows(2).Cells(_valueColumn).ReadOnly = False

        Try
            _commandGrid.Rows(2).Cells(_valueColumn).Value = FormController.ActiveControl.CommandValue_OFF
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

        ' The ON and OFF rows are always filled but are shown only when BitSequence is an empty
        ' string.
        _commandGrid.Rows(1).Visible = FormController.ActiveControl.BitSequence = ""
        _commandGrid.Rows(2).Visible = FormController.ActiveControl.BitSequence = ""

        ' This assignment and the next have no Try, so an index outside the combo's items throws
        ' out of the method, and the later grids and the resizing are skipped.
        _commandGrid.Rows(3).Cells(_valueColumn).Value = CType(_commandGrid.Rows(3).Cells(_valueColumn), DataGridViewComboBoxCell).Items(FormController.ActiveControl.CommandImage_Type).ToString

        _commandGrid.Rows(3).Visible = True

        _commandGrid.Rows(4).Cells(_valueColumn).Value = CType(_commandGrid.Rows(4).Cells(_valueColumn), DataGridViewComboBoxCell).Items(FormController.ActiveControl.CommandShortCutIndex).ToString

        _commandGrid.Rows(4).Visible = True

        ' The hue is kept twice: as an object in the Tag of row 5 and as text in row 6.
        _commandGrid.Rows(5).Cells(_valueColumn).Tag = FormController.ActiveControl.CommandHue
        _commandGrid.Rows(5).Visible = True

        _commandGrid.Rows(6).Cells(_valueColumn).Value = FormController.ActiveControl.CommandHue.ToString
        _commandGrid.Rows(6).Visible = True

        '------------------------------ parte scalatura (variabile e parametri scalatua a secondo della bit sequence)

        UpdateRowVisibility()

        ' Runs after UpdateRowVisibility, so where both change the same row, this call's choice is
        ' the one that stands.
        VisibilityParametriScalaturaInFunzioneDellaBitSequence()

        '----------------------------------------------------------------------------------------------------------------
        ' Gestione Personalizzata Slider 4.12.745
        '----------------------------------------------------------------------------------------------------------------

        If _sliderGrid IsNot Nothing Then

            ' This block runs only when the slider grid exists. Row 0 is always shown, and rows 1
            ' to 4 are shown only while CustomSliderManagement is True.
            _sliderGrid.Rows(0).Cells(_valueColumn).ReadOnly = False
            Try
                _sliderGrid.Rows(0).Cells(_valueColumn).Value = FormController.ActiveControl.CustomSliderManagement
            Catch ex As System.Exception
                SuperDebugPrint(ex.Message)
            End Try
            _sliderGrid.Rows(0).Visible = True

            _sliderGrid.Rows(1).Cells(_valueColumn).ReadOnly = False
            Try
                _sliderGrid.Rows(1).Cells(_valueColumn).Value = FormController.ActiveControl.SliderEnabled
            Catch ex As System.Exception
                SuperDebugPrint(ex.Message)
            End Try
            _sliderGrid.Rows(1).Visible = FormController.ActiveControl.CustomSliderManagement

            _sliderGrid.Rows(2).Cells(_valueColumn).ReadOnly = False
            Try
                _sliderGrid.Rows(2).Cells(_valueColumn).Value = FormController.ActiveControl.SliderNonAutomaticDisabling
            Catch ex As System.Exception
                SuperDebugPrint(ex.Message)
            End Try
            _sliderGrid.Rows(2).Visible = FormController.ActiveControl.CustomSliderManagement

            ' The percentage is written as text with no Try, so a failure here leaves the method.
            _sliderGrid.Rows(3).Cells(_valueColumn).Value = FormController.ActiveControl.SliderMaximumPercentageChange.ToString
            _sliderGrid.Rows(3).Visible = FormController.ActiveControl.CustomSliderManagement

            _sliderGrid.Rows(4).Cells(_valueColumn).ReadOnly = False
            Try
                _sliderGrid.Rows(4).Cells(_valueColumn).Value = FormController.ActiveControl.SliderChangeInstantlyApplied
            Catch ex As System.Exception
                SuperDebugPrint(ex.Message)
            End Try
            _sliderGrid.Rows(4).Visible = FormController.ActiveControl.CustomSliderManagement

            ' Called only after every slider row holds its value and its first visibility setting.
            RegolaVisibilityCampiCustomSliderInBaseAAbilitazioneGestionePersonalizzata()

        End If

        '----------------------------------------------------------------------------------------------------------------

        _mainGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        ' The resizing happens last so the widths fit the text written above and not the grid's
        ' earlier content.
        _mainGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        _scalingGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        _scalingGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        _appearanceGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        _appearanceGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        _commandGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        _commandGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

    End Sub

End Class
End Namespace
