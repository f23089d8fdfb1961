' Two public routines copy the settings of FormController.ActiveControl into the form's property
' grids, writing every value into the cell column chosen by m_iMachinaResources and making each
' filled row visible. Most settings come in pairs: a database row followed by a custom row, after
' which ValueDifference or ComboDifference is called with the custom row index first and the
' database row index second. The gauge routine fills _mainGrid, _scalingGrid and _limitsGrid,
' while the three-state routine fills only the first two. Both resize the grids they filled and
' call RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB last, after every row has been written
' and shown.
Imports System.IO
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.SuperGrid.Style
Imports DorroLio.DatabaseHelper
Imports DorroLio.DatabaseModule
Imports TalvaLor.Types
Imports TalvaLor.Types.Variables
Imports TalvaLor.Types.DeviceTypes
Imports CalneZa.StringModule
Imports CalneZa.FontModule
Imports ECTSCLibrary.SecurableControl
Imports ECTSCLibrary2.SecurableControl2
Imports BRISATIXColorPicker

Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    ''' <summary>
    ''' Used as the cell index in every row written below, so all values land in one column; as a
    ''' Byte field it is 0 until something assigns it.
    ''' </summary>
    Private m_iMachinaResources As Byte

    ''' <summary>
    ''' Fills the main, scaling and limits grids for a gauge control. Rows are addressed by fixed
    ''' index, so the grids must already hold at least 11, 16 and 11 rows, or the Rows lookups
    ''' throw.
    ''' </summary>
    Public Sub Proprieta_CTRL_TIPO_GAUGE()
        Dim UpFont As New Font(Control.DefaultFont.Name, GetCustomFontSize(MelriZaCommonModule.ZoomFactor), FontStyle.Bold)

        ' GetFileNameWithoutExtension drops both the folder and the extension, so a base of
        ' "folder\plant.mdb" is shown as "plant".
        Me._mainGrid.Rows(0).Cells(m_iMachinaResources).Value = System.IO.Path.GetFileNameWithoutExtension(FormController.ActiveControl.DbMisBase_get()) 'DBENAME

        Me._mainGrid.Rows(0).Visible = True

        Dim ElfOrientedString As String = ""
        ' Only device 0 is consulted, with the DevIDVAR entry picked by DbMisBasePuro_get(). When
        ' that entry is not ElfOriented, the static table index is added in brackets. Str gives a
        ' positive number a leading space, which Trim removes: name "Speed" with index 12 becomes
        ' "Speed [12]".
        If Not AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get()).ElfOriented Then
            ElfOrientedString = " [" & Trim(Str(FormController.ActiveControl.VarAddressAndSize.VarSource.StaticTableIndex)) & "]"
        End If
        Me._mainGrid.Rows(1).Cells(m_iMachinaResources).Value = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName & ElfOrientedString
        ' The Tag keeps the bare FactoryName without the bracketed index, so code reading the Tag
        ' gets the name alone whichever branch was taken above.
        Me._mainGrid.Rows(1).Cells(m_iMachinaResources).Tag = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName
        Me._mainGrid.Rows(1).Visible = True

        Me._mainGrid.Rows(2).Cells(m_iMachinaResources).Value = FormController.ActiveControl.AlignToDB
        Me._mainGrid.Rows(2).Visible = True

        ' The description and title rows take ThresholdLevel as their argument, so the text shown
        ' depends on that shared setting at the moment this runs.
        Me._mainGrid.Rows(9).Cells(m_iMachinaResources).Value = FormController.ActiveControl.DtbDescription(MelriZaCommonModule.ThresholdLevel)
        Me._mainGrid.Rows(9).Visible = True

        Me._mainGrid.Rows(10).Cells(m_iMachinaResources).Value = FormController.ActiveControl.CustomDescription
        Me._mainGrid.Rows(10).Visible = True

        Me._mainGrid.Rows(7).Cells(m_iMachinaResources).Value = FormController.ActiveControl.DtbTitle(MelriZaCommonModule.ThresholdLevel)
        Me._mainGrid.Rows(7).Visible = True

        Me._mainGrid.Rows(8).Cells(m_iMachinaResources).Value = FormController.ActiveControl.CustomTitle
        ValueDifference(Me._mainGrid, 8, 7)
        ' Unlike the other rows, the custom title row is hidden when CustomFormat is exactly "T".
        ' Any other format, including an empty one, leaves it shown.
        Me._mainGrid.Rows(8).Visible = (FormController.ActiveControl.CustomFormat <> "T")

        Me._scalingGrid.Rows(0).Cells(m_iMachinaResources).Value = FormController.ActiveControl.BitSequence
        Me._scalingGrid.Rows(0).Visible = True

        ' Each database/custom pair below goes through the same helper with identical arguments
        ' (10 and "."), so two equal numbers give equal cell text in both rows of a pair.
        Me._scalingGrid.Rows(1).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.G1, 10, ".")
        Me._scalingGrid.Rows(1).Visible = True

        Me._scalingGrid.Rows(2).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.G1, 10, ".")
        ' Runs only after both cells of the pair hold their new values, so the comparison sees
        ' current data rather than what an earlier control left behind.
        ValueDifference(Me._scalingGrid, 2, 1)
        Me._scalingGrid.Rows(2).Visible = True

        Me._scalingGrid.Rows(5).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.G2, 10, ".")
        Me._scalingGrid.Rows(5).Visible = True

        Me._scalingGrid.Rows(6).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.G2, 10, ".")
        ValueDifference(Me._scalingGrid, 6, 5)
        Me._scalingGrid.Rows(6).Visible = True

        ' Scaling rows are filled out of index order (1, 2, 5, 6, then 3, 4, 7, 8). Each pair is
        ' still completed before its difference call, which is the ordering that matters.
        Me._scalingGrid.Rows(3).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.O1, 10, ".")
        Me._scalingGrid.Rows(3).Visible = True

        Me._scalingGrid.Rows(4).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.O1, 10, ".")
        ValueDifference(Me._scalingGrid, 4, 3)
        Me._scalingGrid.Rows(4).Visible = True

        Me._scalingGrid.Rows(7).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.O2, 10, ".")
        Me._scalingGrid.Rows(7).Visible = True

        Me._scalingGrid.Rows(8).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.O2, 10, ".")
        ValueDifference(Me._scalingGrid, 8, 7)
        Me._scalingGrid.Rows(8).Visible = True

        ' The cast assumes the cell is a DataGridViewComboBoxCell. Any other cell type throws
        ' InvalidCastException here.
        Dim myDataGridViewComboBoxCell_Conversion As DataGridViewComboBoxCell = CType(Me._scalingGrid.Rows(9).Cells(m_iMachinaResources), DataGridViewComboBoxCell)
        ' Integer division by 256 keeps only the upper byte of the combined value as the item
        ' index. For example, 773 (0x0305) \ 256 = 3, so Items(3) is chosen and the low byte 5 is
        ' ignored. An index at or past Items.Count throws. The item's own text is stored, so the
        ' Value always matches a list entry.
        Me._scalingGrid.Rows(9).Cells(m_iMachinaResources).Value = myDataGridViewComboBoxCell_Conversion.Items(CInt(FormController.ActiveControl.DtbConversionANDType \ 256)).ToString
        Me._scalingGrid.Rows(9).Visible = True

        Dim myDataGridViewComboBoxCell_CustomConversion As DataGridViewComboBoxCell = CType(Me._scalingGrid.Rows(10).Cells(m_iMachinaResources), DataGridViewComboBoxCell)
        Me._scalingGrid.Rows(10).Cells(m_iMachinaResources).Value = myDataGridViewComboBoxCell_CustomConversion.Items(CInt(FormController.ActiveControl.CustomConversionANDType \ 256)).ToString
        ' Combo rows use ComboDifference rather than ValueDifference, again with the custom row
        ' first and the database row second.
        ComboDifference(Me._scalingGrid, 10, 9)
        Me._scalingGrid.Rows(10).Visible = True

        Me._scalingGrid.Rows(11).Cells(m_iMachinaResources).Value = FormController.ActiveControl.DtbFormat
        Me._scalingGrid.Rows(11).Visible = True

        Me._scalingGrid.Rows(12).Cells(m_iMachinaResources).Value = FormController.ActiveControl.CustomFormat
        ValueDifference(Me._scalingGrid, 12, 11)
        Me._scalingGrid.Rows(12).Visible = True

        Me._scalingGrid.Rows(13).Cells(m_iMachinaResources).Value = FormController.ActiveControl.DtbAuxiliaryText
        Me._scalingGrid.Rows(13).Visible = True

        Me._scalingGrid.Rows(14).Cells(m_iMachinaResources).Value = FormController.ActiveControl.CustomAuxiliaryText
        ValueDifference(Me._scalingGrid, 14, 13)
        Me._scalingGrid.Rows(14).Visible = True

        ' A Boolean is stored here rather than text. It is True only when UMisEn equals
        ' BooleanTRUE, and any other enum value gives False.
        Me._scalingGrid.Rows(15).Cells(m_iMachinaResources).Value = (FormController.ActiveControl.UMisEn = BooleanEnum.BooleanTRUE)
        Me._scalingGrid.Rows(15).Visible = True

        ' The limits grid has no difference calls, so its database and custom rows are shown side
        ' by side without being compared here.
        Me._limitsGrid.Rows(0).Cells(m_iMachinaResources).Value = FormController.ActiveControl.LedOrGaugeOrCustomControlSize.ToString
        Me._limitsGrid.Rows(0).Visible = True

        ' The red, yellow and OK range rows hold whatever strings the control's getters build. No
        ' formatting is applied on this side.
        Me._limitsGrid.Rows(1).Cells(m_iMachinaResources).Value = FormController.ActiveControl.GetRedAlertRangeValuesString
        Me._limitsGrid.Rows(1).Visible = True

        Me._limitsGrid.Rows(2).Cells(m_iMachinaResources).Value = FormController.ActiveControl.GetYellowAlertRangeValuesString
        Me._limitsGrid.Rows(2).Visible = True

        Me._limitsGrid.Rows(3).Cells(m_iMachinaResources).Value = FormController.ActiveControl.GetOkRangeValuesString
        Me._limitsGrid.Rows(3).Visible = True

        ' Database minimum and maximum go to rows 5 and 7, and the custom text-control limits go
        ' to rows 6 and 8, which keeps each database row directly above its custom counterpart.
        Me._limitsGrid.Rows(5).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbLimMinimum_ING_scaled, 10, ".")
        Me._limitsGrid.Rows(5).Visible = True

        Me._limitsGrid.Rows(7).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbLimMaximum_ING_scaled, 10, ".")
        Me._limitsGrid.Rows(7).Visible = True

        Me._limitsGrid.Rows(6).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.Custom_TEXTCONTROL_LimMinimum_ING_scaled, 10, ".")
        Me._limitsGrid.Rows(6).Visible = True

        Me._limitsGrid.Rows(8).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.Custom_TEXTCONTROL_LimMaximum_ING_scaled, 10, ".")
        Me._limitsGrid.Rows(8).Visible = True

        Me._limitsGrid.Rows(4).Cells(m_iMachinaResources).Value = FormController.ActiveControl.GaugeRequestedDivider.ToString
        Me._limitsGrid.Rows(4).Visible = True

        Me._limitsGrid.Rows(9).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.GaugeMajor, 10, ".")
        Me._limitsGrid.Rows(9).Visible = True

        ' The delay is formatted with 2 where every other number in this file uses 10, so its cell
        ' shows a different precision from its neighbours.
        Me._limitsGrid.Rows(10).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.GaugeDelay, 2, ".")
        Me._limitsGrid.Rows(10).Visible = True

        ' Resizing comes after all values are written, so header widths and column widths fit the
        ' new content rather than the previous control's text.
        Me._mainGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        Me._mainGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        Me._scalingGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        Me._scalingGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        Me._limitsGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        Me._limitsGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ' Called last, so any visibility it applies to the custom rows is applied after, and takes
        ' precedence over, the Visible = True settings made above.
        RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()

    End Sub

    ''' <summary>
    ''' Fills the same _mainGrid and _scalingGrid rows as the gauge routine, with identical sources
    ''' and difference calls. It never touches _limitsGrid, so that grid keeps whatever rows and
    ''' visibility it already had.
    ''' </summary>
    Public Sub Proprieta_CTRL_TIPO_THREESTATE()

        Dim UpFont As New Font(Control.DefaultFont.Name, GetCustomFontSize(MelriZaCommonModule.ZoomFactor), FontStyle.Bold)

        Me._mainGrid.Rows(0).Cells(m_iMachinaResources).Value = System.IO.Path.GetFileNameWithoutExtension(FormController.ActiveControl.DbMisBase_get()) 'DBENAME
        Me._mainGrid.Rows(0).Visible = True

        Dim ElfOrientedString As String = ""
        ' Same rule as for the gauge: the bracketed static table index is appended only when the
        ' device 0 entry for this base is not ElfOriented.
        If Not AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get()).ElfOriented Then
            ElfOrientedString = " [" & Trim(Str(FormController.ActiveControl.VarAddressAndSize.VarSource.StaticTableIndex)) & "]"
        End If
        Me._mainGrid.Rows(1).Cells(m_iMachinaResources).Value = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName & ElfOrientedString
        Me._mainGrid.Rows(1).Cells(m_iMachinaResources).Tag = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName
        Me._mainGrid.Rows(1).Visible = True

        Me._mainGrid.Rows(2).Cells(m_iMachinaResources).Value = FormController.ActiveControl.AlignToDB
        Me._mainGrid.Rows(2).Visible = True

        Me._mainGrid.Rows(9).Cells(m_iMachinaResources).Value = FormController.ActiveControl.DtbDescription(MelriZaCommonModule.ThresholdLevel)
        Me._mainGrid.Rows(9).Visible = True

        Me._mainGrid.Rows(10).Cells(m_iMachinaResources).Value = FormController.ActiveControl.CustomDescription
        Me._mainGrid.Rows(10).Visible = True

        Me._mainGrid.Rows(7).Cells(m_iMachinaResources).Value = FormController.ActiveControl.DtbTitle(MelriZaCommonModule.ThresholdLevel)
        Me._mainGrid.Rows(7).Visible = True

        Me._mainGrid.Rows(8).Cells(m_iMachinaResources).Value = FormController.ActiveControl.CustomTitle
        ValueDifference(Me._mainGrid, 8, 7)
        ' As in the gauge routine, the custom title row is hidden only when CustomFormat equals
        ' "T".
        Me._mainGrid.Rows(8).Visible = (FormController.ActiveControl.CustomFormat <> "T")

        Me._scalingGrid.Rows(0).Cells(m_iMachinaResources).Value = FormController.ActiveControl.BitSequence
        Me._scalingGrid.Rows(0).Visible = True

        Me._scalingGrid.Rows(1).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.G1, 10, ".")
        Me._scalingGrid.Rows(1).Visible = True

        Me._scalingGrid.Rows(2).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.G1, 10, ".")
        ValueDifference(Me._scalingGrid, 2, 1)
        Me._scalingGrid.Rows(2).Visible = True

        Me._scalingGrid.Rows(5).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.G2, 10, ".")
        Me._scalingGrid.Rows(5).Visible = True

        Me._scalingGrid.Rows(6).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.G2, 10, ".")
        ValueDifference(Me._scalingGrid, 6, 5)
        Me._scalingGrid.Rows(6).Visible = True

        Me._scalingGrid.Rows(3).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.O1, 10, ".")
        Me._scalingGrid.Rows(3).Visible = True

        Me._scalingGrid.Rows(4).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.O1, 10, ".")
        ValueDifference(Me._scalingGrid, 4, 3)
        Me._scalingGrid.Rows(4).Visible = True

        Me._scalingGrid.Rows(7).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.O2, 10, ".")
        Me._scalingGrid.Rows(7).Visible = True

        Me._scalingGrid.Rows(8).Cells(m_iMachinaResources).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.O2, 10, ".")
        ValueDifference(Me._scalingGrid, 8, 7)
        Me._scalingGrid.Rows(8).Visible = True

        ' The same cast and upper-byte lookup as the gauge routine apply here. A non-combo cell or
        ' an out-of-range index throws in exactly the same way.
        Dim myDataGridViewComboBoxCell_Conversion As DataGridViewComboBoxCell = CType(Me._scalingGrid.Rows(9).Cells(m_iMachinaResources), DataGridViewComboBoxCell)
        Me._scalingGrid.Rows(9).Cells(m_iMachinaResources).Value = myDataGridViewComboBoxCell_Conversion.Items(CInt(FormController.ActiveControl.DtbConversionANDType \ 256)).ToString
        Me._scalingGrid.Rows(9).Visible = True

        Dim myDataGridViewComboBoxCell_CustomConversion As DataGridViewComboBoxCell = CType(Me._scalingGrid.Rows(10).Cells(m_iMachinaResources), DataGridViewComboBoxCell)
        Me._scalingGrid.Rows(10).Cells(m_iMachinaResources).Value = myDataGridViewComboBoxCell_CustomConversion.Items(CInt(FormController.ActiveControl.CustomConversionANDType \ 256)).ToString
        ComboDifference(Me._scalingGrid, 10, 9)
        Me._scalingGrid.Rows(10).Visible = True

        Me._scalingGrid.Rows(11).Cells(m_iMachinaResources).Value = FormController.ActiveControl.DtbFormat
        Me._scalingGrid.Rows(11).Visible = True

        Me._scalingGrid.Rows(12).Cells(m_iMachinaResources).Value = FormController.ActiveControl.CustomFormat
        ValueDifference(Me._scalingGrid, 12, 11)
        Me._scalingGrid.Rows(12).Visible = True

        Me._scalingGrid.Rows(13).Cells(m_iMachinaResources).Value = FormController.ActiveControl.DtbAuxiliaryText
        Me._scalingGrid.Rows(13).Visible = True

        Me._scalingGrid.Rows(14).Cells(m_iMachinaResources).Value = FormController.ActiveControl.CustomAuxiliaryText
        ValueDifference(Me._scalingGrid, 14, 13)
        Me._scalingGrid.Rows(14).Visible = True

        Me._scalingGrid.Rows(15).Cells(m_iMachinaResources).Value = (FormController.ActiveControl.UMisEn = BooleanEnum.BooleanTRUE)
        Me._scalingGrid.Rows(15).Visible = True

        ' Only the two grids filled by this routine are resized. The limits grid is left at its
        ' current size.
        Me._mainGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        Me._mainGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        Me._scalingGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        Me._scalingGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ' As in the gauge routine, this call runs after every row has been filled, so it sees the
        ' completed main and scaling grids.
        RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()

    End Sub

End Class
End Namespace
