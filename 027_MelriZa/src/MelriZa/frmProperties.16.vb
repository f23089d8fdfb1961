' Loads the settings of the active control into four property grids, writing every value into
' column VarsColumn and making each filled row visible. Most settings come as a pair of rows, a
' database value followed by a custom value. After each pair, the custom cell is tinted Moccasin
' when it differs from the database cell and White when it matches. ValueDifference,
' ComboDifference and ColorDifference do that tinting for plain values, combo cells and colour
' swatches, and all three do nothing while more than one item is selected. The grids are
' auto-sized and the AlignToDB visibility routine is called only after every row is filled.
Imports TalvaLor.ECTBaseClass
Imports GallaNor.GallaNor
Imports DorroLio.DorroLio
Imports CalneZa
Imports TalvaLor

Imports System.ComponentModel
Imports System.IO



Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    ''' <summary>
    ''' Column index that every fill and comparison in this file reads and writes, on all four grids
    ''' alike; as a Byte it can only be 0 to 255.
    ''' </summary>
    Private VarsColumn As Byte
    Private _simulatorGrid As DBDataGridView

    Public Sub Proprieta_CTRL_TIPO_POT()

        ' Every value below is read from the control that is active at call time; the With block
        ' is split in two around the call to Visualizza_min_max_default_potenziometro.
        With FormController.ActiveControl


            ' PAGINA GENERAL
            ' ---------------------------------------
            _mainGrid.Rows(0).Cells(VarsColumn).Value = Path.GetFileNameWithoutExtension(.DbMisBase_get())
            _mainGrid.Rows(0).Visible = True

            Dim staticIndexText As String = ""
            ' The static table index is appended only when the device variable is not ElfOriented.
            ' Str puts a leading space before positive numbers and Trim removes it, so FactoryName
            ' X with index 5 shows as "X [5]".
            If Not AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(.DbMisBasePuro_get()).ElfOriented Then staticIndexText = " [" & Trim(Str(.VarAddressAndSize.VarSource.StaticTableIndex)) & "]"
            _mainGrid.Rows(1).Cells(VarsColumn).Value = .VarAddressAndSize.VarSource.FactoryName & staticIndexText
            ' The Tag keeps the bare factory name without the bracketed index, so code reading the
            ' Tag gets the name alone.
            _mainGrid.Rows(1).Cells(VarsColumn).Tag = .VarAddressAndSize.VarSource.FactoryName
            _mainGrid.Rows(1).Visible = True

            _mainGrid.Rows(2).Cells(VarsColumn).Value = .AlignToDB
            _mainGrid.Rows(2).Visible = True
            ' Database and custom title and description fill rows 7 to 10 out of order; the
            ' database texts use ThresholdLevel, and these rows get no difference tint.
            _mainGrid.Rows(9).Cells(VarsColumn).Value = .DtbDescription(MelriZaCommonModule.ThresholdLevel)
            _mainGrid.Rows(9).Visible = True
            _mainGrid.Rows(10).Cells(VarsColumn).Value = .CustomDescription
            _mainGrid.Rows(10).Visible = True
            _mainGrid.Rows(7).Cells(VarsColumn).Value = .DtbTitle(MelriZaCommonModule.ThresholdLevel)
            _mainGrid.Rows(7).Visible = True
            _mainGrid.Rows(8).Cells(VarsColumn).Value = .CustomTitle
            _mainGrid.Rows(8).Visible = True


            _scalingGrid.Rows(0).Cells(VarsColumn).Value = .BitSequence
            _scalingGrid.Rows(0).Visible = True

            ' Database and custom scaling values go through the same formatting call with
            ' identical arguments, so equal numbers yield equal cell values for ValueDifference to
            ' compare.
            _scalingGrid.Rows(1).Cells(VarsColumn).Value = NUM_to_STRINGA_decimali_significativi(.DtbScaling.G1, 10, ".")
            _scalingGrid.Rows(1).Visible = True
            _scalingGrid.Rows(2).Cells(VarsColumn).Value = NUM_to_STRINGA_decimali_significativi(.CustomScaling.G1, 10, ".")
            ' Arguments are custom row first, database row second; the same order holds for every
            ' pair on this grid.
            ValueDifference(_scalingGrid, 2, 1)
            _scalingGrid.Rows(2).Visible = True

            _scalingGrid.Rows(5).Cells(VarsColumn).Value = NUM_to_STRINGA_decimali_significativi(.DtbScaling.G2, 10, ".")
            _scalingGrid.Rows(5).Visible = True
            _scalingGrid.Rows(6).Cells(VarsColumn).Value = NUM_to_STRINGA_decimali_significativi(.CustomScaling.G2, 10, ".")
            ValueDifference(_scalingGrid, 6, 5)
            _scalingGrid.Rows(6).Visible = True

            _scalingGrid.Rows(3).Cells(VarsColumn).Value = NUM_to_STRINGA_decimali_significativi(.DtbScaling.O1, 10, ".")
            _scalingGrid.Rows(3).Visible = True
            _scalingGrid.Rows(4).Cells(VarsColumn).Value = NUM_to_STRINGA_decimali_significativi(.CustomScaling.O1, 10, ".")
            ValueDifference(_scalingGrid, 4, 3)
            _scalingGrid.Rows(4).Visible = True

            _scalingGrid.Rows(7).Cells(VarsColumn).Value = NUM_to_STRINGA_decimali_significativi(.DtbScaling.O2, 10, ".")
            _scalingGrid.Rows(7).Visible = True
            _scalingGrid.Rows(8).Cells(VarsColumn).Value = NUM_to_STRINGA_decimali_significativi(.CustomScaling.O2, 10, ".")
            ValueDifference(_scalingGrid, 8, 7)
            _scalingGrid.Rows(8).Visible = True

            _scalingGrid.Rows(11).Cells(VarsColumn).Value = .DtbFormat
            _scalingGrid.Rows(11).Visible = True
            _scalingGrid.Rows(12).Cells(VarsColumn).Value = .CustomFormat
            ValueDifference(_scalingGrid, 12, 11)
            _scalingGrid.Rows(12).Visible = True


            ' The combo index is the high byte of the stored value, taken by integer division by
            ' 256. For example, 768 selects item 3. The index must lie within Items, or the lookup throws.
            _scalingGrid.Rows(9).Cells(VarsColumn).Value = CType(_scalingGrid.Rows(9).Cells(VarsColumn), DataGridViewComboBoxCell).Items(CInt(.DtbConversionANDType \ 256)).ToString
            _scalingGrid.Rows(9).Visible = True
            ' Custom conversion uses the same high-byte rule as the database row above, and the
            ' two combo texts are then compared.
            _scalingGrid.Rows(10).Cells(VarsColumn).Value = CType(_scalingGrid.Rows(10).Cells(VarsColumn), DataGridViewComboBoxCell).Items(CInt(.CustomConversionANDType \ 256)).ToString
            ComboDifference(_scalingGrid, 10, 9)
            _scalingGrid.Rows(10).Visible = True

            _scalingGrid.Rows(13).Cells(VarsColumn).Value = .DtbAuxiliaryText
            _scalingGrid.Rows(13).Visible = True
            _scalingGrid.Rows(14).Cells(VarsColumn).Value = .CustomAuxiliaryText
            ValueDifference(_scalingGrid, 14, 13)
            _scalingGrid.Rows(14).Visible = True


            ' The check box is ticked only when UMisEn is exactly 1; any other value shows
            ' unticked.
            _scalingGrid.Rows(15).Cells(VarsColumn).Value = (.UMisEn = 1)
            _scalingGrid.Rows(15).Visible = True

            ' PAGINA CUSTOMIZZAZIONE
            ' ------------------------------------------------------------------

            _appearanceGrid.Rows(0).Cells(VarsColumn).Value = StringaFonte(MelriZaCommonModule.DefaultFont)
            ' Row 0 is filled with the default font text but kept hidden, while the custom font in
            ' row 1 is shown.
            _appearanceGrid.Rows(0).Visible = False
            ' Colours are shown as cell background rather than as cell values, so ColorDifference,
            ' not ValueDifference, is the comparison that fits these rows.
            _appearanceGrid.Rows(2).Cells(VarsColumn).Style.BackColor = GetNETColorFromInt(MelriZaCommonModule.ValueTextColor)
            _appearanceGrid.Rows(2).Visible = True

            _appearanceGrid.Rows(4).Cells(VarsColumn).Style.BackColor = GetNETColorFromInt(MelriZaCommonModule.ValueBackColor)
            _appearanceGrid.Rows(4).Visible = True
            _appearanceGrid.Rows(6).Cells(VarsColumn).Style.BackColor = GetNETColorFromInt(MelriZaCommonModule.MeasureTextColor)
            _appearanceGrid.Rows(6).Visible = True
            _appearanceGrid.Rows(8).Cells(VarsColumn).Style.BackColor = GetNETColorFromInt(MelriZaCommonModule.MeasureBackColor)
            _appearanceGrid.Rows(8).Visible = True

            _appearanceGrid.Rows(10).Visible = False
            _appearanceGrid.Rows(12).Visible = False

            _appearanceGrid.Rows(1).Cells(VarsColumn).Value = StringaFonte(.Fonte)
            ' Value holds the text produced by StringaFonte, while Tag keeps the font object
            ' itself.
            _appearanceGrid.Rows(1).Cells(VarsColumn).Tag = .Fonte
            _appearanceGrid.Rows(1).Visible = True
            _appearanceGrid.Rows(3).Cells(VarsColumn).Style.BackColor = GetNETColorFromInt(.CustomValueForecolor)
            _appearanceGrid.Rows(3).Visible = True
            _appearanceGrid.Rows(5).Cells(VarsColumn).Style.BackColor = GetNETColorFromInt(.CustomValueBackcolor)
            _appearanceGrid.Rows(5).Visible = True
            _appearanceGrid.Rows(7).Cells(VarsColumn).Style.BackColor = GetNETColorFromInt(.CustomTitleForeColor)
            _appearanceGrid.Rows(7).Visible = True
            _appearanceGrid.Rows(9).Cells(VarsColumn).Style.BackColor = GetNETColorFromInt(.CustomTitleBackColor)
            _appearanceGrid.Rows(9).Visible = True

            _appearanceGrid.Rows(11).Visible = False
            _appearanceGrid.Rows(13).Visible = False
            FormController.ColumnVisibility(11) = True
            FormController.ColumnVisibility(13) = True



            ' PAGINA SIMULATORE
            ' ------------------------------------------------------------------

            _potGrid.Rows(0).Cells(VarsColumn).Value = CType(_potGrid.Rows(0).Cells(VarsColumn), DataGridViewComboBoxCell).Items(.PotSliderID - 1).ToString
            _potGrid.Rows(0).Visible = True
            ' Both check boxes are ticked only when the stored value is exactly 1.
            _potGrid.Rows(8).Cells(VarsColumn).Value = (.DtbPotSpedDefaultSeDisab = 1)
            _potGrid.Rows(8).Visible = True
            _potGrid.Rows(9).Cells(VarsColumn).Value = (.CustomPotSpedDefaultSeDisab = 1)
            _potGrid.Rows(9).Visible = True

            ' Orientation is used directly as a zero-based item index.
            _potGrid.Rows(1).Cells(VarsColumn).Value = CType(_potGrid.Rows(1).Cells(VarsColumn), DataGridViewComboBoxCell).Items(.PotSliderOrientation).ToString
            _potGrid.Rows(1).Visible = True

        End With

        ' This call comes between the two With blocks, before rows 2 to 7 of the simulator grid
        ' are made visible.
        Visualizza_min_max_default_potenziometro(FormController.ActiveControl)
        _potGrid.Rows(2).Visible = True
        _potGrid.Rows(4).Visible = True
        _potGrid.Rows(3).Visible = True
        _potGrid.Rows(5).Visible = True
        _potGrid.Rows(6).Visible = True
        _potGrid.Rows(7).Visible = True

        With FormController.ActiveControl

            _potGrid.Rows(11).Cells(VarsColumn).Value = .StoreToCalibration1Enable


            _potGrid.Rows(11).Cells(VarsColumn).ToolTipText = AppContext.AppContext.LoadPhrase("frmProp", "TOOLTIP_STOREENABLE", Nothing)
            ' The store-enable cell can be edited only while StoreMapVisibility is True, the same
            ' flag shown in row 10.
            _potGrid.Rows(11).Cells(VarsColumn).ReadOnly = Not (.StoreMapVisibility)
            _potGrid.Rows(11).Visible = True

            _potGrid.Rows(10).Cells(VarsColumn).Value = .StoreMapVisibility
            _potGrid.Rows(10).Visible = True
            _potGrid.Rows(12).Cells(VarsColumn).Value = .StoreDescriptorName
            _potGrid.Rows(12).Visible = True


            ' A negative correction type falls back to item 0, so -1 shows item 0, while 2 shows
            ' item 2.
            If .CorrectionTypeDaDDBReadOnly < 0 Then
                _potGrid.Rows(13).Cells(VarsColumn).Value = CType(_potGrid.Rows(13).Cells(VarsColumn), DataGridViewComboBoxCell).Items(0).ToString
            Else
                _potGrid.Rows(13).Cells(VarsColumn).Value = CType(_potGrid.Rows(13).Cells(VarsColumn), DataGridViewComboBoxCell).Items(.CorrectionTypeDaDDBReadOnly).ToString
            End If
            _potGrid.Rows(13).Visible = True


        End With

        ' PAGINA GENERAL
        _mainGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        ' Resizing runs after all rows are filled and shown, so column widths fit the final texts.
        _mainGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        _scalingGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        _scalingGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ' PAGINA CUSTOMIZZAZIONE
        _appearanceGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        _appearanceGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ' PAGINA SIMULATORE
        _potGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        _potGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ' Called last, after every row is filled and every grid is sized.
        RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()

    End Sub

    ''' <summary>
    ''' Tints the custom cell at rowc by comparing it with the database cell at rowd in column
    ''' VarsColumn.
    ''' </summary>
    Public Sub ValueDifference(ByVal Grid As DBDataGridView, ByVal rowc As Short, ByVal rowd As Short)
        ' With more than one item selected in the active window, the tint is left as it was.
        If MelriZaCommonModule.ItemControllers(FormController.ActiveControl.windowindex).CountSelected() > 1 Then Exit Sub

        Try
            ' An empty custom cell counts as matching only when the database cell holds an empty
            ' String. Custom Nothing with database "" gives White, while database "abc" or Nothing
            ' gives Moccasin.
            If Grid.Rows(rowc).Cells(VarsColumn).Value Is Nothing Then
                Dim emptyText As String = ""
                If emptyText.Equals(Grid.Rows(rowd).Cells(VarsColumn).Value) Then
                    Grid.Rows(rowc).Cells(VarsColumn).Style.BackColor = Color.White
                Else
                    Grid.Rows(rowc).Cells(VarsColumn).Style.BackColor = Color.Moccasin
                End If
            Else
                ' Object.Equals also compares types, so a boxed Integer 1 and a boxed Short 1
                ' count as different and tint Moccasin.
                If Grid.Rows(rowc).Cells(VarsColumn).Value.Equals(Grid.Rows(rowd).Cells(VarsColumn).Value) Then
                    Grid.Rows(rowc).Cells(VarsColumn).Style.BackColor = Color.White
                Else
                    Grid.Rows(rowc).Cells(VarsColumn).Style.BackColor = Color.Moccasin
                End If
            End If
        Catch ex As Exception
            ' Any failure during the comparison is only logged by its message, and the tint stays
            ' unchanged.
            SuperDebugPrint(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same tinting as ValueDifference for combo cells, but the custom cell must hold a value,
    ''' since Equals is called on it directly with no Try around it.
    ''' </summary>
    Public Sub ComboDifference(ByVal Grid As DBDataGridView, ByVal rowc As Short, ByVal rowd As Short)
        If MelriZaCommonModule.ItemControllers(FormController.ActiveControl.windowindex).CountSelected() > 1 Then Exit Sub

        If Grid.Rows(rowc).Cells(VarsColumn).Value.Equals(Grid.Rows(rowd).Cells(VarsColumn).Value) Then
            CType(Grid.Rows(rowc).Cells(VarsColumn), DataGridViewComboBoxCell).Style.BackColor = Color.White
        Else
            CType(Grid.Rows(rowc).Cells(VarsColumn), DataGridViewComboBoxCell).Style.BackColor = Color.Moccasin
        End If

    End Sub

    'COLOR DIFFERENCE
    Public Sub ColorDifference(ByVal Grid As DBDataGridView, ByVal rowc As Short, ByVal rowd As Short)
        ' Compares the background colours of the two cells rather than their values. The custom
        ' cell's own background is then overwritten with White or Moccasin, so the swatch colour
        ' it showed is replaced.
        If MelriZaCommonModule.ItemControllers(FormController.ActiveControl.windowindex).CountSelected() > 1 Then Exit Sub

        ' Color.Equals compares more than the ARGB value, so a named colour and an unnamed colour
        ' with identical components count as different.
        If Grid.Rows(rowc).Cells(VarsColumn).Style.BackColor.Equals(Grid.Rows(rowd).Cells(VarsColumn).Style.BackColor) Then
            Grid.Rows(rowc).Cells(VarsColumn).Style.BackColor = Color.White
        Else
            Grid.Rows(rowc).Cells(VarsColumn).Style.BackColor = Color.Moccasin
        End If

    End Sub

End Class
End Namespace
