' Fills the property grids of the properties window from the control currently held by
' FormController.ActiveControl, with one public routine for memory-dump controls and one for LED
' controls. Each routine writes values into fixed row indices of _mainGrid, _appearanceGrid,
' _scalingGrid and _ledGrid, makes those rows visible or hidden, then auto-sizes the grids so the
' new text fits. The grids must already hold enough rows, and the combo cells their items, before
' either routine runs, because every access is by index. In the LED routine a database value and a
' custom value sit in adjacent rows, and ValueDifference or ComboDifference is called with the
' custom row first and the database row second.
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Layout
Imports System.Windows.Forms.DataGridView
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.Controls
Imports System.IO

Imports GallaNor.CommobjsModule
Imports CalneZa.FormAndControlModule
Imports BRISATIXAnagLowLibraryAC
Imports GallaNor.UtilityModule
Imports CalneZa.ECTConst
Imports CalneZa.StringModule
Imports GallaNor.SalvataggioFile
Imports CalneZa.FontModule
Imports GallaNor.REGModule
Imports GallaNor.RegImpostazioni
Imports RemDevManInterface
Imports CalneZa
Imports GallaNor.GeneralUtilityModule

Imports GallaNor.LetturaScritturaXMLReg
Imports GallaNor.ModuleXMLStr
Imports System.Runtime.CompilerServices
Imports DorroLio.Classiprodotto
Imports DorroLio.ClassDB

Imports BRISATIXColorPicker


Namespace MelriZa
''' <summary>
''' CLASSE PER GESTIONE DELLA FINESTRA DI CONFIGURAZIONE DELLE PROPERTIES
''' </summary>
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm


#Region " Connection To Form "
#End Region ' Connection To Form


#Region " CREAZIONE DATA GRID VIEW  - TIPO = 4  - MEMDUMP"

    ''' <summary>
    ''' Channel decides whether the address row (row 3) is filled and tagged; when False that row
    ''' keeps whatever value and visibility it already had.
    ''' </summary>
    Public Sub Proprieta_CTRL_TIPO_MEMDUMP(ByVal Channel As Boolean)

        With _mainGrid

            ' Shows only the file name of the control's base, without folder or extension, so
            ' "dir\abc.xml" is shown as "abc".
            .Rows(0).Cells(_valueColumn).Value = System.IO.Path.GetFileNameWithoutExtension(FormController.ActiveControl.DbMisBase_get())

            .Rows(0).Visible = True

            If Channel Then
                Dim CodiceVarAddress As String
                CodiceVarAddress = ""


                ' Only three address kinds produce text; any other type leaves CodiceVarAddress
                ' empty. Example: static table index 12 gives "*12", because Str returns " 12"
                ' with a leading sign space that Trim removes.
                Select Case FormController.ActiveControl.VarAddressAndSize.VarSource.Type

                    Case ECTConst.AddressType.At_Static_Table : CodiceVarAddress = "*" & Trim(Str(FormController.ActiveControl.VarAddressAndSize.VarSource.StaticTableIndex))

                    Case ECTConst.AddressType.At_Fisic_Address

                        ' The physical address is read with IsGridVisible as the argument and
                        ' shown in hexadecimal, so 4096 is shown as "0x1000".
                        CodiceVarAddress = "0x" & Hex(FormController.ActiveControl.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue())


                    Case ECTConst.AddressType.At_Factory_Name : CodiceVarAddress = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName

                End Select


                .Rows(3).Cells(_valueColumn).Value = CodiceVarAddress
                .Rows(3).Visible = True

                ' The Tag marks the address row as belonging to a memory-dump control, apart from
                ' the text it shows.
                .Rows(3).Tag = "MEMDUMP"

            End If

            ' Same Trim(Str(...)) pattern as the static index, so a size of 256 is shown as "256"
            ' with no leading space.
            .Rows(5).Cells(_valueColumn).Value = Trim(Str(FormController.ActiveControl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)))

            .Rows(5).Visible = True

            ' Selezione CODIFICA DA UTILIZZARE PER VISUALIZZARE IL VALORE DEL MEMDUMP IN ESADECIMALE 
            ' =============================================================================================
            Dim alfa As Integer
            ' The stored exponent n selects a line width of 2^n bytes. Any value outside 0 to 4,
            ' for example -1 or 7, falls back to 4, the last of the five combo items.
            alfa = FormController.ActiveControl.EsponenteBase2NByteMemDumpRiga
            If alfa < 0 OrElse alfa > 4 Then alfa = 4
            .Rows(6).Cells(_valueColumn).Value = DirectCast(.Rows(6).Cells(_valueColumn), DataGridViewComboBoxCell).Items(alfa).ToString
            '( 1 BYTE)| ( 2 BYTE)| ( 4 BYTE)| ( 8 BYTE)| ( 16 BYTE)  -   ALFA = 0 - - - 4
            ' 1  2  4  8  16

            .Rows(6).Visible = True

        End With

        ' CAMPI RELATIVI AL GAUGE E LED CUSTOM
        ' ======================================

        With _appearanceGrid

            ' In this grid the even rows 0 to 8 show the common module defaults and the odd rows 1
            ' to 9 show the control's own font and colours. Row 0 is filled but kept hidden.
            .Rows(0).Cells(_valueColumn).Value = StringaFonte(MelriZaCommonModule.DefaultFontValue)
            .Rows(0).Visible = False

            .Rows(2).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(MelriZaCommonModule.ValueTextColor)
            .Rows(2).Visible = True

            .Rows(4).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(MelriZaCommonModule.ValueBackColor)

            .Rows(4).Visible = True

            .Rows(6).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(MelriZaCommonModule.MeasureTextColor)

            .Rows(6).Visible = True

            .Rows(8).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(MelriZaCommonModule.MeasureBackColor)

            .Rows(8).Visible = True


            ' Rows 10 and 12, and their partners 11 and 13 below, are hidden for memory-dump
            ' controls.
            .Rows(10).Visible = False
            .Rows(12).Visible = False

            ' CAMPI VISUALIZZATI DI DEFAULT AL RECORD  
            ' ==============================================================================
            .Rows(1).Cells(_valueColumn).Value = StringaFonte(FormController.ActiveControl.Fonte)

            ' The Tag keeps the font value itself, while Value shows only its text form from
            ' StringaFonte.
            .Rows(1).Cells(_valueColumn).Tag = FormController.ActiveControl.Fonte
            .Rows(1).Visible = True

            .Rows(3).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomValueForecolor)

            .Rows(3).Visible = True

            .Rows(5).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomValueBackcolor)


            .Rows(5).Visible = True


            .Rows(7).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomTitleForeColor)

            .Rows(7).Visible = True

            .Rows(9).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomTitleBackColor)

            .Rows(9).Visible = True


            .Rows(11).Visible = False
            .Rows(13).Visible = False

        End With

        ' Auto-sizing runs after all rows are filled, so the widths are measured on the new texts.
        _mainGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        _mainGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)


        _appearanceGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        _appearanceGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

    End Sub

#End Region


#Region " CREAZIONE DATA GRID VIEW  - TIPO = 0 / 1  - VALORE DIGITALE CON LED "

    ''' <summary>
    ''' Fills the main, scaling and LED grids, and the appearance grid when it exists, for a digital
    ''' value shown with a LED.
    ''' </summary>
    Public Sub Proprieta_CTRL_TIPO_LED()

        With _mainGrid
            ' CAMPI VISUALIZZATI DI DEFAULT AL RECORD - configBrowser
            ' ==============================================================================
            Dim pt As Font

            pt = New Font(DefaultFont.Name, GetCustomFontSize(MelriZaCommonModule.ZoomFactor), FontStyle.Bold)

            .Rows(0).Cells(_valueColumn).Value = System.IO.Path.GetFileNameWithoutExtension(FormController.ActiveControl.DbMisBase_get())

            .Rows(0).Visible = True

            Dim NumElfo As String

            NumElfo = ""
            ' The static table index is appended only when the variable of device 0 is not
            ' ElfOriented. Example: name "PRESS" with index 5 becomes "PRESS [5]".
            If AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get()).ElfOriented = False Then NumElfo = " [" & Trim(Str(FormController.ActiveControl.VarAddressAndSize.VarSource.StaticTableIndex)) & "]"

            .Rows(1).Cells(_valueColumn).Value = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName & NumElfo

            ' The Tag keeps the bare factory name without the appended index.
            .Rows(1).Cells(_valueColumn).Tag = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName
            .Rows(1).Visible = True

            .Rows(2).Cells(_valueColumn).Value = FormController.ActiveControl.AlignToDB
            .Rows(2).Visible = True

            ' CAMPI SALVATO SU RECORD DI DATABASE 
            ' ==============================================================================
            .Rows(9).Cells(_valueColumn).Value = FormController.ActiveControl.DtbDescription(MelriZaCommonModule.ThresholdLevel)

            ' Database values use ThresholdLevel as the argument; each is followed by its custom
            ' counterpart, description in rows 9 and 10 and title in rows 7 and 8.
            .Rows(9).Visible = True

            .Rows(10).Cells(_valueColumn).Value = FormController.ActiveControl.CustomDescription

            .Rows(10).Visible = True


            .Rows(7).Cells(_valueColumn).Value = FormController.ActiveControl.DtbTitle(MelriZaCommonModule.ThresholdLevel)

            .Rows(7).Visible = True

            .Rows(8).Cells(_valueColumn).Value = FormController.ActiveControl.CustomTitle

            Me.ValueDifference(_mainGrid, 8, 7)
            ' The custom title row is hidden when CustomFormat is "T". In that case the same title
            ' is shown in the LED grid instead.
            .Rows(8).Visible = IIf(FormController.ActiveControl.CustomFormat = "T", False, True)


        End With


        ' CAMPI RELATIVI AL GAUGE E LED CUSTOM
        ' ======================================
        With _scalingGrid

            .Rows(0).Cells(_valueColumn).Value = FormController.ActiveControl.BitSequence

            .Rows(0).Visible = True

            ' Scaling rows pair each database value with the custom value in the next row: G1 in
            ' rows 1 and 2, O1 in rows 3 and 4, G2 in rows 5 and 6, O2 in rows 7 and 8. Each value
            ' is turned into text with the arguments 10 and ".".
            .Rows(1).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.G1, 10S, ".")

            .Rows(1).Visible = True

            .Rows(2).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.G1, 10S, ".")

            ' Called only after the custom row has its value, so the comparison sees the new text.
            Me.ValueDifference(_scalingGrid, 2, 1)
            .Rows(2).Visible = True


            .Rows(5).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.G2, 10S, ".")

            .Rows(5).Visible = True

            .Rows(6).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.G2, 10S, ".")

            Me.ValueDifference(_scalingGrid, 6, 5)
            .Rows(6).Visible = True


            .Rows(3).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.O1, 10S, ".")

            .Rows(3).Visible = True

            .Rows(4).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.O1, 10S, ".")

            Me.ValueDifference(_scalingGrid, 4, 3)
            .Rows(4).Visible = True

            .Rows(7).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.O2, 10S, ".")

            .Rows(7).Visible = True


            .Rows(8).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.O2, 10S, ".")

            Me.ValueDifference(_scalingGrid, 8, 7)
            .Rows(8).Visible = True


            ' The high byte of the conversion value picks the combo item, e.g. &H0203 \ &H100 =
            ' 2, which selects item 2. The same rule applies to the custom value on row
            ' 10.
            .Rows(9).Cells(_valueColumn).Value = DirectCast(.Rows(9).Cells(_valueColumn), DataGridViewComboBoxCell).Items(CInt(FormController.ActiveControl.DtbConversionANDType \ &H100)).ToString
            .Rows(9).Visible = True

            ' The custom conversion type uses the same high-byte rule as row 9.
            .Rows(10).Cells(_valueColumn).Value = DirectCast(.Rows(10).Cells(_valueColumn), DataGridViewComboBoxCell).Items(CInt(FormController.ActiveControl.CustomConversionANDType \ &H100)).ToString
            ' ComboDifference is called for this pair because both cells are combo cells.
            Me.ComboDifference(_scalingGrid, 10, 9)
            .Rows(10).Visible = True

            ' Rows 11 and 12 are hidden for LED controls.
            .Rows(11).Visible = False
            .Rows(12).Visible = False

            ' The auxiliary text pair follows the same database-then-custom pattern in rows 13 and
            ' 14.
            .Rows(13).Cells(_valueColumn).Value = FormController.ActiveControl.DtbAuxiliaryText
            .Rows(13).Visible = True

            .Rows(14).Cells(_valueColumn).Value = FormController.ActiveControl.CustomAuxiliaryText

            Me.ValueDifference(_scalingGrid, 14, 13)
            .Rows(14).Visible = True

        End With

        With Me._ledGrid
            ' size 
            .Rows(8).Cells(_valueColumn).Value = FormController.ActiveControl.LedOrGaugeOrCustomControlSize.ToString
            .Rows(8).Visible = True
            Dim indice As Integer
            ' LedColorID is remapped to the combo order: 0 gives item 3, 1 to 3 give items 0 to 2,
            ' and 4 and 5 keep their positions. Any other ID leaves indice at its default 0.
            Select Case FormController.ActiveControl.LedColorID
                Case 0 : indice = 3
                Case 1 : indice = 0
                Case 2 : indice = 1
                Case 3 : indice = 2
                Case 4 : indice = 4
                Case 5 : indice = 5
            End Select
            .Rows(0).Cells(_valueColumn).Value = DirectCast(.Rows(0).Cells(_valueColumn), DataGridViewComboBoxCell).Items(indice).ToString

            .Rows(0).Visible = True

            Dim ValoreBassoVerdeLed As Double
            Dim ValoreAltoVerdeLed As Double
            Dim CustomTitleVerdeLed As String
            Dim indiceCustomFormatVerdeLed As Byte


            CustomTitleVerdeLed = ""
            CustomTitleVerdeLed = FormController.ActiveControl.CustomTitle

            ' The format picks the comparison item. "T" gives item 2 with the two limits ordered
            ' low then high. "B1" gives item 3 and "B0" gives item 4, and both leave the limits at
            ' 0. For any other format, item 0 is used when the minimum is not below the maximum,
            ' with the limits swapped, and item 1 otherwise. Example: min 10 and max 5 give item
            ' 0, low 5 and high 10.
            If FormController.ActiveControl.CustomFormat = "T" Then
                indiceCustomFormatVerdeLed = 2
                If FormController.ActiveControl.LedLimMinIng < FormController.ActiveControl.LedLimMaxIng Then
                    ValoreBassoVerdeLed = FormController.ActiveControl.LedLimMinIng
                    ValoreAltoVerdeLed = FormController.ActiveControl.LedLimMaxIng
                Else
                    ValoreBassoVerdeLed = FormController.ActiveControl.LedLimMaxIng
                    ValoreAltoVerdeLed = FormController.ActiveControl.LedLimMinIng
                End If

            ElseIf FormController.ActiveControl.CustomFormat = "B1" Then
                indiceCustomFormatVerdeLed = 3

            ElseIf FormController.ActiveControl.CustomFormat = "B0" Then
                indiceCustomFormatVerdeLed = 4

            Else
                If FormController.ActiveControl.LedLimMinIng >= FormController.ActiveControl.LedLimMaxIng Then
                    indiceCustomFormatVerdeLed = 0
                    ValoreBassoVerdeLed = FormController.ActiveControl.LedLimMaxIng
                    ValoreAltoVerdeLed = FormController.ActiveControl.LedLimMinIng
                Else
                    indiceCustomFormatVerdeLed = 1
                    ValoreBassoVerdeLed = FormController.ActiveControl.LedLimMinIng
                    ValoreAltoVerdeLed = FormController.ActiveControl.LedLimMaxIng

                End If

            End If

            ' CAMPI SALVATI NEL DATABASE

            .Rows(1).Cells(_valueColumn).Value = DirectCast(.Rows(1).Cells(_valueColumn), DataGridViewComboBoxCell).Items(indiceCustomFormatVerdeLed).ToString
            .Rows(1).Visible = True

            .Rows(2).Cells(_valueColumn).Value = CustomTitleVerdeLed

            ' The low limit goes to row 3 and the high limit to row 5, so each sits just above its
            ' bound in rows 4 and 6.
            .Rows(3).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(ValoreBassoVerdeLed, 10S, ".")

            .Rows(5).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(ValoreAltoVerdeLed, 10S, ".")


            .Rows(4).Cells(_valueColumn).Value = FormController.ActiveControl.LowerBound

            .Rows(6).Cells(_valueColumn).Value = FormController.ActiveControl.UpperBound


            ' Row 7 holds the bit index that is used together with the bit sequence shown in the
            ' scaling grid.
            .Rows(7).Cells(_valueColumn).Value = FormController.ActiveControl.BitIndex

            .Rows(2).Visible = True
            .Rows(3).Visible = True
            .Rows(4).Visible = True
            .Rows(5).Visible = True
            .Rows(6).Visible = True
            .Rows(7).Visible = True


            ' Runs once the LED rows are filled, and runs again at the end of the routine after
            ' the appearance grid has been set.
            Me.VerificaAttivazioneCampiLedInBaseAtipoDiconfronto(FormController.ActiveControl)


        End With

        Me._mainGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        Me._mainGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)


        Me._scalingGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        Me._scalingGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        Me._ledGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        Me._ledGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ' The appearance grid is optional here; when it is Nothing, the font and colour rows are
        ' skipped and only the two final checks run.
        If Not Me._appearanceGrid Is Nothing Then

            With Me._appearanceGrid

                .Rows(0).Cells(_valueColumn).Value = StringaFonte(MelriZaCommonModule.DefaultFontValue)
                .Rows(0).Visible = False

                ' The measure text and back colours are fixed to black and white instead of the
                ' module defaults, and rows 2 to 5 for value colours are not touched by this
                ' routine.
                .Rows(6).Cells(_valueColumn).Style.BackColor = Color.Black

                .Rows(6).Visible = True
                .Rows(8).Cells(_valueColumn).Style.BackColor = Color.White
                .Rows(8).Visible = True

                ' As in the memory-dump routine, the Tag keeps the font value itself while Value
                ' shows its text.
                .Rows(1).Cells(_valueColumn).Value = StringaFonte(FormController.ActiveControl.Fonte)
                .Rows(1).Cells(_valueColumn).Tag = FormController.ActiveControl.Fonte
                .Rows(1).Visible = True

                .Rows(7).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomTitleForeColor)

                .Rows(7).Visible = True
                .Rows(9).Cells(_valueColumn).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomTitleBackColor)

                .Rows(9).Visible = True


                ' Entries 11 and 13 of FormController.ColumnVisibility are set to True while the
                ' appearance grid is filled.
                FormController.ColumnVisibility(11) = True
                FormController.ColumnVisibility(13) = True


            End With

            Me._appearanceGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
            Me._appearanceGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)


        End If

        Me.VerificaAttivazioneCampiLedInBaseAtipoDiconfronto(FormController.ActiveControl)

        ' Runs last, after every grid is filled, so the custom fields are shown or hidden
        ' according to AlignToDB on top of the visibility set above.
        Me.RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()

    End Sub

#End Region

End Class
End Namespace
