' Copies the active control's measurement properties into this form's property grids, writing into
' column iCol of each grid. The main and scaling grids are filled unconditionally; the appearance,
' command and slider grids are filled only when they are not Nothing. Most properties come as a
' pair of rows, with the database value in one row and the custom value in the next, and each pair
' is handed to ValueDifference or ComboDifference once both rows are written. Combo cells are
' filled by indexing their own Items list, so those lists must be loaded first. After filling, the
' grids are resized and the custom-field and slider visibility rules run last.
Imports System.IO
Imports System.Drawing.Text
Imports DevComponents.DotNetBar
Imports CalneZa.StringModule
Imports GallaNor.RFIDCardFunctions
Imports CalneZa.FontModule
Imports CalneZa.FormAndControlModule
Imports CalneZa
Imports TalvaLor
Imports DorroLio
Imports Nevron.Chart
Imports CalneZa.CommonModuleAC
Imports DevComponents.DotNetBar.SuperGrid
Imports GallaNor.ObjectCopier
Imports NetComm.Driver.AxCommDrv
Imports NetComm.Driver
Imports MelriZaCommon

Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    ''' <summary>
    ''' Column written in every grid by Proprieta_CTRL_TIPO_MIS. Being a Byte, it can hold only 0 to
    ''' 255, and it must already point at an existing column when the method runs.
    ''' </summary>
    Private iCol As Byte

    Public Sub Proprieta_CTRL_TIPO_MIS()
        ' Only the bare file name is shown, so a base path such as "dir\meas.mdb" displays as
        ' "meas".
        _mainGrid.Rows(0).Cells(iCol).Value = Path.GetFileNameWithoutExtension(FormController.ActiveControl.DbMisBase_get())
        _mainGrid.Rows(0).Visible = True
        Dim lista As String = ""
        ' For variables that are not ElfOriented, the static table index is appended in brackets.
        ' Str gives a positive number a leading space, which Trim removes, so FactoryName "X" with
        ' index 5 becomes "X [5]".
        If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get()).ElfOriented = False Then lista = " [" & Trim(Str(FormController.ActiveControl.VarAddressAndSize.VarSource.StaticTableIndex)) & "]"
        _mainGrid.Rows(1).Cells(iCol).Value = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName & lista
        ' The Tag keeps the plain factory name without the bracketed index, so code reading the
        ' Tag never has to strip the suffix.
        _mainGrid.Rows(1).Cells(iCol).Tag = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName
        _mainGrid.Rows(1).Visible = True

        _mainGrid.Rows(2).Cells(iCol).Value = FormController.ActiveControl.AlignToDB
        _mainGrid.Rows(2).Visible = True

        ' Row 9 holds the database description at ThresholdLevel. It is written before row 10 so
        ' that both rows are filled when ValueDifference compares them.
        _mainGrid.Rows(9).Cells(iCol).Value = FormController.ActiveControl.DtbDescription(ThresholdLevel)
        _mainGrid.Rows(9).Visible = True

        _mainGrid.Rows(10).Cells(iCol).Value = FormController.ActiveControl.CustomDescription
        ' Arguments are the custom row first and its database row second; the same order is used
        ' for every pair below.
        ValueDifference(_mainGrid, 10, 9)
        _mainGrid.Rows(10).Visible = True


        ' Title pair: row 7 is the database title and row 8 the custom title. They are filled
        ' after the description rows, but each pair is independent, so the order between pairs
        ' does not matter.
        _mainGrid.Rows(7).Cells(iCol).Value = FormController.ActiveControl.DtbTitle(ThresholdLevel)
        _mainGrid.Rows(7).Visible = True

        _mainGrid.Rows(8).Cells(iCol).Value = FormController.ActiveControl.CustomTitle
        ValueDifference(_mainGrid, 8, 7)
        _mainGrid.Rows(8).Visible = True


        _scalingGrid.Rows(0).Cells(iCol).Value = FormController.ActiveControl.BitSequence
        _scalingGrid.Rows(0).Visible = True

        ' Each scaling factor is written as a database and custom pair: G1 in rows 1 and 2, O1 in
        ' rows 3 and 4, G2 in rows 5 and 6, O2 in rows 7 and 8. Every number is formatted with the
        ' same arguments, 10 and ".", so all eight values are rendered alike.
        _scalingGrid.Rows(1).Cells(iCol).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.G1, 10, ".")
        _scalingGrid.Rows(1).Visible = True
        _scalingGrid.Rows(2).Cells(iCol).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.G1, 10, ".")
        ValueDifference(_scalingGrid, 2, 1)
        _scalingGrid.Rows(2).Visible = True

        _scalingGrid.Rows(5).Cells(iCol).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.G2, 10, ".")
        _scalingGrid.Rows(5).Visible = True
        _scalingGrid.Rows(6).Cells(iCol).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.G2, 10, ".")
        ValueDifference(_scalingGrid, 6, 5)
        _scalingGrid.Rows(6).Visible = True

        _scalingGrid.Rows(3).Cells(iCol).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.O1, 10, ".")
        _scalingGrid.Rows(3).Visible = True
        _scalingGrid.Rows(4).Cells(iCol).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.O1, 10, ".")
        ValueDifference(_scalingGrid, 4, 3)
        _scalingGrid.Rows(4).Visible = True

        _scalingGrid.Rows(7).Cells(iCol).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.O2, 10, ".")
        _scalingGrid.Rows(7).Visible = True
        _scalingGrid.Rows(8).Cells(iCol).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.O2, 10, ".")
        ValueDifference(_scalingGrid, 8, 7)
        _scalingGrid.Rows(8).Visible = True

        ' Integer division drops the low byte, so 515 \ 256 selects item 2. The combo items must
        ' already be loaded in this cell, and the result must be a valid item index or Items throws.
        _scalingGrid.Rows(9).Cells(iCol).Value = CType(_scalingGrid.Rows(9).Cells(iCol), DataGridViewComboBoxCell).Items(CInt(FormController.ActiveControl.DtbConversionANDType \ 256)).ToString
        _scalingGrid.Rows(9).Visible = True
        _scalingGrid.Rows(10).Cells(iCol).Value = CType(_scalingGrid.Rows(10).Cells(iCol), DataGridViewComboBoxCell).Items(CInt(FormController.ActiveControl.CustomConversionANDType \ 256)).ToString
        ' The conversion rows are combo cells, so the pair goes to ComboDifference rather than
        ' ValueDifference.
        ComboDifference(_scalingGrid, 10, 9)
        _scalingGrid.Rows(10).Visible = True

        _scalingGrid.Rows(11).Cells(iCol).Value = FormController.ActiveControl.DtbFormat
        _scalingGrid.Rows(11).Visible = True

        _scalingGrid.Rows(12).Cells(iCol).Value = FormController.ActiveControl.CustomFormat
        ValueDifference(_scalingGrid, 12, 11)
        _scalingGrid.Rows(12).Visible = True

        _scalingGrid.Rows(13).Cells(iCol).Value = FormController.ActiveControl.DtbAuxiliaryText
        _scalingGrid.Rows(13).Visible = True

        _scalingGrid.Rows(14).Cells(iCol).Value = FormController.ActiveControl.CustomAuxiliaryText
        ValueDifference(_scalingGrid, 14, 13)
        _scalingGrid.Rows(14).Visible = True

        ' The comparison turns the numeric UMisEn into a Boolean for the cell: 1 gives True, and
        ' any other value gives False.
        _scalingGrid.Rows(15).Cells(iCol).Value = (FormController.ActiveControl.UMisEn = 1)
        _scalingGrid.Rows(15).Visible = True


        If Not _appearanceGrid Is Nothing Then
            ' Row 0 receives the default font text but is then hidden, so only the control's own
            ' font in row 1 is shown.
            _appearanceGrid.Rows(0).Cells(iCol).Value = StringaFonte(MelriZaCommonModule.FontDefaultNew)
            _appearanceGrid.Rows(0).Visible = False

            ' Even rows 2 to 8 show default colours taken from ValueTextColor, ValueBackColor,
            ' MeasureTextColor and MeasureBackColor. The odd rows 3 to 9 below show the control's
            ' custom colours. The colours are shown through the cell background rather than the
            ' cell value.
            _appearanceGrid.Rows(2).Cells(iCol).Style.BackColor = GetNETColorFromInt(ValueTextColor)
            _appearanceGrid.Rows(2).Visible = True

            _appearanceGrid.Rows(4).Cells(iCol).Style.BackColor = GetNETColorFromInt(ValueBackColor)
            _appearanceGrid.Rows(4).Visible = True

            _appearanceGrid.Rows(6).Cells(iCol).Style.BackColor = GetNETColorFromInt(MeasureTextColor)
            _appearanceGrid.Rows(6).Visible = True

            _appearanceGrid.Rows(8).Cells(iCol).Style.BackColor = GetNETColorFromInt(MeasureBackColor)
            _appearanceGrid.Rows(8).Visible = True

            '10 e 12 vanno visualizzati nel caso Frame_variable
            '===================================================
            _appearanceGrid.Rows(10).Visible = True

            _appearanceGrid.Rows(12).Visible = True

            _appearanceGrid.Rows(1).Cells(iCol).Value = StringaFonte(FormController.ActiveControl.Fonte)
            ' The Value shows the font as text from StringaFonte, while the Tag keeps the
            ' control's Fonte itself.
            _appearanceGrid.Rows(1).Cells(iCol).Tag = FormController.ActiveControl.Fonte
            _appearanceGrid.Rows(1).Visible = True

            _appearanceGrid.Rows(3).Cells(iCol).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomValueForecolor)
            _appearanceGrid.Rows(3).Visible = True

            _appearanceGrid.Rows(5).Cells(iCol).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomValueBackcolor)
            _appearanceGrid.Rows(5).Visible = True

            _appearanceGrid.Rows(7).Cells(iCol).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomTitleForeColor)
            _appearanceGrid.Rows(7).Visible = True

            _appearanceGrid.Rows(9).Cells(iCol).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomTitleBackColor)
            _appearanceGrid.Rows(9).Visible = True

            ' The cell is made editable before it is filled. Its value is the combo item at index
            ' CustomTitlePosition, so that number must be a valid index into the cell's Items
            ' list.
            _appearanceGrid.Rows(11).Cells(iCol).ReadOnly = False
            _appearanceGrid.Rows(11).Cells(iCol).Value = CType(_appearanceGrid.Rows(11).Cells(iCol), DataGridViewComboBoxCell).Items(FormController.ActiveControl.CustomTitlePosition).ToString
            _appearanceGrid.Rows(11).Visible = True

            _appearanceGrid.Rows(13).Cells(iCol).ReadOnly = False
            _appearanceGrid.Rows(13).Cells(iCol).Value = CType(_appearanceGrid.Rows(13).Cells(iCol), DataGridViewComboBoxCell).Items(FormController.ActiveControl.CustomAuxiliaryTextPosition).ToString
            _appearanceGrid.Rows(13).Visible = True
        End If

        If Not _commandGrid Is Nothing Then
            _commandGrid.Rows(0).Cells(iCol).ReadOnly = False
            ' Each command property is read inside its own Try. A failing getter is only reported
            ' through SuperDebugPrint, which leaves that cell unchanged and lets the rest of the
            ' grid still be filled.
            Try
                _commandGrid.Rows(0).Cells(iCol).Value = FormController.ActiveControl.CommandEnabled
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            _commandGrid.Rows(0).Visible = True

            _commandGrid.Rows(1).Cells(iCol).ReadOnly = False
            Try
                ' Unlike rows 0 and 3 to 6, rows 1 and 2 have no Visible setting in this method.
                _commandGrid.Rows(1).Cells(iCol).Value = FormController.ActiveControl.CommandValue_ON
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try

            _commandGrid.Rows(2).Cells(iCol).ReadOnly = False
            Try
                _commandGrid.Rows(2).Cells(iCol).Value = FormController.ActiveControl.CommandValue_OFF
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try


            ' Both rows index their combo Items directly, with CommandImage_Type and
            ' CommandShortCutIndex, so each of these numbers must lie within its list.
            _commandGrid.Rows(3).Cells(iCol).Value = CType(_commandGrid.Rows(3).Cells(iCol), DataGridViewComboBoxCell).Items(FormController.ActiveControl.CommandImage_Type).ToString
            _commandGrid.Rows(3).Visible = True

            _commandGrid.Rows(4).Cells(iCol).Value = CType(_commandGrid.Rows(4).Cells(iCol), DataGridViewComboBoxCell).Items(FormController.ActiveControl.CommandShortCutIndex).ToString
            _commandGrid.Rows(4).Visible = True

            _commandGrid.Rows(5).Cells(iCol).Value = FormController.ActiveControl.CommandSize.ToString
            _commandGrid.Rows(5).Visible = True

            ' Row 6 receives only a Tag holding CommandHue; this method gives it no Value.
            _commandGrid.Rows(6).Cells(iCol).Tag = FormController.ActiveControl.CommandHue
            _commandGrid.Rows(6).Visible = True

            ' These two visibility routines run only when the command grid exists, and only after
            ' every command row has been filled.
            UpdateRowVisibility()

            VisibilityParametriScalaturaInFunzioneDellaBitSequence()
        End If

        If Not _sliderGrid Is Nothing Then


            _sliderGrid.Rows(0).Cells(iCol).ReadOnly = False
            Try
                _sliderGrid.Rows(0).Cells(iCol).Value = FormController.ActiveControl.CustomSliderManagement
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            _sliderGrid.Rows(0).Visible = True

            _sliderGrid.Rows(1).Cells(iCol).ReadOnly = False
            Try
                _sliderGrid.Rows(1).Cells(iCol).Value = FormController.ActiveControl.SliderEnabled
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            ' Rows 1 to 4 are visible only when CustomSliderManagement is True, while row 0, which
            ' holds that setting, is always shown.
            _sliderGrid.Rows(1).Visible = FormController.ActiveControl.CustomSliderManagement

            _sliderGrid.Rows(2).Cells(iCol).ReadOnly = False
            Try
                _sliderGrid.Rows(2).Cells(iCol).Value = FormController.ActiveControl.SliderNonAutomaticDisabling
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            _sliderGrid.Rows(2).Visible = FormController.ActiveControl.CustomSliderManagement

            _sliderGrid.Rows(3).Cells(iCol).Value = FormController.ActiveControl.SliderMaximumPercentageChange.ToString
            _sliderGrid.Rows(3).Visible = FormController.ActiveControl.CustomSliderManagement

            _sliderGrid.Rows(4).Cells(iCol).ReadOnly = False
            Try
                _sliderGrid.Rows(4).Cells(iCol).Value = FormController.ActiveControl.SliderChangeInstantlyApplied
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            _sliderGrid.Rows(4).Visible = FormController.ActiveControl.CustomSliderManagement
        End If

        ' Column widths are recalculated after all cells are written so they fit the new contents.
        ' The command and slider grids are not resized here.
        _mainGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        _mainGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        _scalingGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        _scalingGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        If Not _appearanceGrid Is Nothing Then
            _appearanceGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
            _appearanceGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End If

        ' These visibility rules run last, after every Visible flag above has been set, so nothing
        ' later in this method undoes what they apply.
        RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()
        RegolaVisibilityCampiCustomSliderInBaseAAbilitazioneGestionePersonalizzata()

    End Sub

End Class
End Namespace
