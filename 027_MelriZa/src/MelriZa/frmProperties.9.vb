' Reads edited values from the DB column of this form's property grids, pushes them into the
' control held by FormController.ActiveControl, and writes derived values back into the grids.
' Verifica_AlignDb copies the stored Dtb values into their Custom counterparts when DB alignment
' is switched on. Verifica_UnitEnable turns a checkbox into a 0/1 level. VerificaAddressMem
' recomputes address and size on a clone before committing them.
' Visualizza_min_max_default_potenziometro derives the raw range from the byte count that device 0
' reports, then clamps the custom limits and default into it. Each accepted change sets
' _hasChanges, and every grid cell access uses ColumnDB.
Option Strict Off
Option Explicit On

Imports TalvaLor
Imports DorroLio
Imports CalneZa.EvneZa
Imports CalneZa
Imports CalneZa.StringModule
Imports CalneZa.FormAndControlModule
Imports TalvaLor.CtrlWinClass
Imports System.Array
Imports ECTSCLibrary
Imports MelriZaCommon
Imports TalvaLor.ECTGrids
Imports TalvaLor.ECTGrids.DBDataGridView
Imports RemDevManager_SS
Imports TalvaLor.ElfClassLibrary
Imports PropertiesPanel
Imports App.KnobControl


Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

#Region "definizione variabili"
    ''' <summary>
    ''' Column index used for every cell read and write in these methods; being a Byte field, it is
    ''' 0 until assigned.
    ''' </summary>
    Private ColumnDB As Byte

#End Region

#Region "ambiente Talker"
    ''' <summary>
    ''' Syncs the AlignToDB flag from row 2 of the main grid. When the flag turns on, it refreshes
    ''' every Custom value and its grid row from the DB-side values.
    ''' </summary>
    Public Sub Verifica_AlignDb()
        ' Nothing happens unless EnabledRow reports row 2 of the main grid as enabled.
        If Not EnabledRow(_mainGrid, 2) Then Exit Sub

        ' Only acts when slot 2 is not clickable according to FormController.ClickableSlots.
        If Not FormController.ClickableSlots(2) Then
            Dim BVAR_DBAlignEna As Boolean
            ' CBool turns an empty cell (Nothing) into False.
            BVAR_DBAlignEna = CBool(_mainGrid.Rows(2).Cells(ColumnDB).Value)
            ' Only a real change of the flag does anything. Switching it off just stores False and
            ' flags a change, leaving the Custom values as they are.
            If CBool(FormController.ActiveControl.AlignToDB) <> BVAR_DBAlignEna Then
                FormController.ActiveControl.AlignToDB = BVAR_DBAlignEna
                If BVAR_DBAlignEna Then
                    ' Title and description both take the variant chosen by
                    ' MelriZaCommonModule.ThresholdLevel.
                    FormController.ActiveControl.CustomTitle = FormController.ActiveControl.DtbTitle(MelriZaCommonModule.ThresholdLevel)
                    _mainGrid.Rows(8).Cells(ColumnDB).Value = FormController.ActiveControl.CustomTitle
                    FormController.ActiveControl.CustomDescription = FormController.ActiveControl.DtbDescription(MelriZaCommonModule.ThresholdLevel)
                    _mainGrid.Rows(10).Cells(ColumnDB).Value = FormController.ActiveControl.CustomDescription
                    ' Gains and offsets go to rows 2, 6, 4 and 8, formatted by the same
                    ' NUM_to_STRINGA_decimali_significativi call (10, ".") used throughout this
                    ' code.
                    _scalingGrid.Rows(2).Cells(ColumnDB).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.G1, 10, ".")
                    _scalingGrid.Rows(6).Cells(ColumnDB).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.G2, 10, ".")
                    _scalingGrid.Rows(4).Cells(ColumnDB).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.O1, 10, ".")
                    _scalingGrid.Rows(8).Cells(ColumnDB).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.O2, 10, ".")
                    ' The scaling is assigned through Clone, while every other Dtb value here is
                    ' assigned directly.
                    FormController.ActiveControl.CustomScaling = FormController.ActiveControl.DtbScaling.Clone
                    FormController.ActiveControl.CustomConversionANDType = FormController.ActiveControl.DtbConversionANDType
                    ' Row 10 takes whatever text row 9 already shows, not a value read from the
                    ' control.
                    _scalingGrid.Rows(10).Cells(ColumnDB).Value = _scalingGrid.Rows(9).Cells(ColumnDB).Value
                    FormController.ActiveControl.CustomFormat = FormController.ActiveControl.DtbFormat
                    _scalingGrid.Rows(12).Cells(ColumnDB).Value = FormController.ActiveControl.DtbFormat
                    FormController.ActiveControl.CustomAuxiliaryText = FormController.ActiveControl.DtbAuxiliaryText
                    _scalingGrid.Rows(14).Cells(ColumnDB).Value = FormController.ActiveControl.DtbAuxiliaryText
                    ' Colours come from module-wide defaults rather than from Dtb values. They are
                    ' shown as cell background colours through GetNETColorFromInt. The block is
                    ' skipped when the appearance grid is absent.
                    If Not _appearanceGrid Is Nothing Then
                        ' titolo font color
                        FormController.ActiveControl.CustomTitleForeColor = MelriZaCommonModule.MeasureTextColor
                        _appearanceGrid.Rows(7).Cells(ColumnDB).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomTitleForeColor)
                        ' titolo background color
                        FormController.ActiveControl.CustomTitleBackColor = MelriZaCommonModule.MeasureBackColor
                        _appearanceGrid.Rows(9).Cells(ColumnDB).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomTitleBackColor)
                        ' valori field color
                        FormController.ActiveControl.CustomValueForecolor = MelriZaCommonModule.ValueTextColor
                        _appearanceGrid.Rows(3).Cells(ColumnDB).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomValueForecolor)
                        FormController.ActiveControl.CustomValueBackcolor = MelriZaCommonModule.ValueBackColor
                        _appearanceGrid.Rows(5).Cells(ColumnDB).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomValueBackcolor)
                    End If
                    If Not _potGrid Is Nothing Then
                        Dim MinBit_number As Integer
                        ' Byte count of the pot variable, asked from device 0's comm object using
                        ' the control's ElfOriented flag. The same count feeds the
                        ' binary-to-engineering conversion below.
                        MinBit_number = AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(FormController.ActiveControl, AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get()).ElfOriented)
                        FormController.ActiveControl.CustomDatoDefaultInBinario_positivo = FormController.ActiveControl.DtbDatoDefaultInBinario_positivo
                        ' The binary default is shown in engineering units via Bintoing_X, signed
                        ' or unsigned according to CustomConversionANDType.
                        _potGrid.Rows(7).Cells(ColumnDB).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.Bintoing_X(FormController.ActiveControl.CustomDatoDefaultInBinario_positivo, MinBit_number, IsSigned(FormController.ActiveControl.CustomConversionANDType)), 10, ".")
                        ' rende le cose con il disabilita come sono salvate su db
                        FormController.ActiveControl.CustomPotSpedDefaultSeDisab = FormController.ActiveControl.DtbPotSpedDefaultSeDisab
                        ' The cell receives the Boolean result of comparing the value with 1, not
                        ' the number itself.
                        _potGrid.Rows(9).Cells(ColumnDB).Value = FormController.ActiveControl.CustomPotSpedDefaultSeDisab = 1
                        FormController.ActiveControl.Custom_TEXTCONTROL_LimMinimum_ING_scaled = FormController.ActiveControl.DtbLimMinimum_ING_scaled
                        _potGrid.Rows(3).Cells(ColumnDB).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.Custom_TEXTCONTROL_LimMinimum_ING_scaled, 10, ".")
                        FormController.ActiveControl.Custom_TEXTCONTROL_LimMaximum_ING_scaled = FormController.ActiveControl.DtbLimMaximum_ING_scaled
                        _potGrid.Rows(5).Cells(ColumnDB).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.Custom_TEXTCONTROL_LimMaximum_ING_scaled, 10, ".")
                    End If
                    If Not _limitsGrid Is Nothing Then
                        ' The same limits are written again here, at rows 6 and 8 of the limits
                        ' grid instead of rows 3 and 5 of the pot grid.
                        FormController.ActiveControl.Custom_TEXTCONTROL_LimMinimum_ING_scaled = FormController.ActiveControl.DtbLimMinimum_ING_scaled
                        _limitsGrid.Rows(6).Cells(ColumnDB).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.Custom_TEXTCONTROL_LimMinimum_ING_scaled, 10, ".")
                        FormController.ActiveControl.Custom_TEXTCONTROL_LimMaximum_ING_scaled = FormController.ActiveControl.DtbLimMaximum_ING_scaled
                        _limitsGrid.Rows(8).Cells(ColumnDB).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.Custom_TEXTCONTROL_LimMaximum_ING_scaled, 10, ".")
                    End If
                End If
                ' Set on any change of the flag, in either direction.
                _hasChanges = True

            End If
        End If

    End Sub

    ''' <summary>
    ''' Maps the checkbox in scaling row 15 to UMisEn (checked 1, unchecked 0) and flags a change
    ''' only when the level differs.
    ''' </summary>
    Public Sub Verifica_UnitEnable()
        If Not EnabledRow(_scalingGrid, 15) Then Exit Sub

        ' Skipped when FormController.RowVisibility(15) is true.
        If Not FormController.RowVisibility(15) Then
            Dim New_DisableLevel As Byte
            If CBool(_scalingGrid.Rows(15).Cells(ColumnDB).Value) Then
                New_DisableLevel = 1
            Else
                New_DisableLevel = 0
            End If

            ' Equals compares against a Byte, so the stored level must match both value and type
            ' to count as unchanged.
            If Not FormController.ActiveControl.UMisEn.Equals(New_DisableLevel) Then
                FormController.ActiveControl.UMisEn = New_DisableLevel
                ' All three text widths are reset to 0 whenever the level changes, as
                ' VerificaAddressMem also does on an address change.
                FormController.ActiveControl.LarghezzaTesto1 = 0
                FormController.ActiveControl.LarghezzaTesto2 = 0
                FormController.ActiveControl.LarghezzaTestoV = 0
                _hasChanges = True
            End If

        End If

    End Sub
    ''' <summary>
    ''' Fills the pot grid and keeps the custom limits and default inside the raw range the variable
    ''' can hold. With P = KnobController.IntPower(256, MinBit_number), the range is 0..P-1 when
    ''' unsigned and -P/2..P/2-1 when signed. For P = 65536 that gives 0..65535 or -32768..32767.
    ''' </summary>
    Public Sub Visualizza_min_max_default_potenziometro(ByRef Locale As TalvaLor.CtrlWinClass)

        ' Rows 2 and 4 show the DB limits unchanged; only rows 3, 5, 6 and 7 are derived below.
        _potGrid.Rows(2).Cells(ColumnDB).Value = NUM_to_STRINGA_decimali_significativi(Locale.DtbLimMinimum_ING_scaled, 10, ".")
        _potGrid.Rows(4).Cells(ColumnDB).Value = NUM_to_STRINGA_decimali_significativi(Locale.DtbLimMaximum_ING_scaled, 10, ".")

        Dim MinBit_number As Integer
        MinBit_number = AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(Locale, AppContext.Devices(0).ECTCommObj.DevIDVAR(Locale.DbMisBasePuro_get()).ElfOriented)

        ' Starts from 0 so the unsigned case needs no branch; only the signed case lowers it.
        Locale.PotMinStrutturale_ING_scaled = 0

        If IsSigned(Locale.CustomConversionANDType) Then
            Locale.PotMinStrutturale_ING_scaled = -KnobController.IntPower(256, MinBit_number) / 2
        End If

        Locale.PotMaxStrutturale_ING_scaled = KnobController.IntPower(256, MinBit_number) - 1
        If IsSigned(Locale.CustomConversionANDType) Then
            Locale.PotMaxStrutturale_ING_scaled = (KnobController.IntPower(256, MinBit_number) / 2 - 1)
        End If

        Dim dmin As Double
        Dim dmax As Double
        ' Both raw bounds pass through ForcePositive before Bintoing_X, giving the
        ' engineering-unit span dmin..dmax.
        dmin = (Locale.CustomScaling.Bintoing_X(ForcePositive(Locale.PotMinStrutturale_ING_scaled, MinBit_number, IsSigned(Locale.CustomConversionANDType)), MinBit_number, IsSigned(Locale.CustomConversionANDType)))
        dmax = (Locale.CustomScaling.Bintoing_X(ForcePositive(Locale.PotMaxStrutturale_ING_scaled, MinBit_number, IsSigned(Locale.CustomConversionANDType)), MinBit_number, IsSigned(Locale.CustomConversionANDType)))


        Dim qmino As String
        Dim qmaxo As String
        qmino = NUM_to_STRINGA_decimali_significativi(dmin, 10, ".")
        qmaxo = NUM_to_STRINGA_decimali_significativi(dmax, 10, ".")


        ' Row headers show the localized label followed by the allowed engineering bound, e.g.
        ' label plus " (0)" and " (65535)" for an unsigned 2-byte variable scaled by 1 with no
        ' offset.
        _potGrid.Rows(3).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TEXT36", Nothing)) & " (" & qmino & ")"
        _potGrid.Rows(5).HeaderCell.Value = Trim(AppContext.LoadPhrase("frmProp", "TEXT37", Nothing)) & " (" & qmaxo & ")"
        Dim lmin, lmax As Double
        lmin = (Locale.CustomScaling.Bintoing_X(Locale.PotLimMinCustom_NOT_scaled, MinBit_number, IsSigned(Locale.CustomConversionANDType)))
        lmax = Locale.CustomScaling.Bintoing_X(Locale.PotLimMaxCustom_NOT_scaled, MinBit_number, IsSigned(Locale.CustomConversionANDType))

        ' If either custom limit falls outside the span, both are reset together to the raw
        ' bounds, not just the offending one.
        If lmin < dmin Or lmax > dmax Then
            lmin = dmin
            Locale.PotLimMinCustom_NOT_scaled = ForcePositive(Locale.PotMinStrutturale_ING_scaled, MinBit_number, IsSigned(Locale.CustomConversionANDType))
            lmax = dmax
            Locale.PotLimMaxCustom_NOT_scaled = ForcePositive(Locale.PotMaxStrutturale_ING_scaled, MinBit_number, IsSigned(Locale.CustomConversionANDType))
        End If

        ' Recomputed after the possible reset, so rows 3 and 5 always show limits inside the span.
        Dim dmin2, dmax2 As Double
        dmin2 = (Locale.CustomScaling.Bintoing_X(Locale.PotLimMinCustom_NOT_scaled, MinBit_number, IsSigned(Locale.CustomConversionANDType)))
        dmax2 = Locale.CustomScaling.Bintoing_X(Locale.PotLimMaxCustom_NOT_scaled, MinBit_number, IsSigned(Locale.CustomConversionANDType))
        Dim [Default] As Double
        [Default] = Locale.CustomScaling.Bintoing_X(Locale.CustomDatoDefaultInBinario_positivo, MinBit_number, IsSigned(Locale.CustomConversionANDType))
        ' The default is clamped to lmin..lmax and written back in binary through Ingtobin_X. For
        ' example, with lmin 0 a default of -5 becomes 0.
        If [Default] < lmin Then
            [Default] = lmin
            Locale.CustomDatoDefaultInBinario_positivo = Locale.CustomScaling.Ingtobin_X(ForcePositive([Default], MinBit_number, IsSigned(Locale.CustomConversionANDType)), MinBit_number, IsSigned(Locale.CustomConversionANDType), False)
        End If
        If [Default] > lmax Then
            [Default] = lmax
            Locale.CustomDatoDefaultInBinario_positivo = Locale.CustomScaling.Ingtobin_X(ForcePositive([Default], MinBit_number, IsSigned(Locale.CustomConversionANDType)), MinBit_number, IsSigned(Locale.CustomConversionANDType), False)
        End If
        ' Row 3 shows the custom minimum and row 5 the custom maximum; row 7 shows the default
        ' after clamping.
        _potGrid.Rows(3).Cells(ColumnDB).Value = NUM_to_STRINGA_decimali_significativi(dmin2, 10, ".")                    ' riga Min. String
        _potGrid.Rows(5).Cells(ColumnDB).Value = NUM_to_STRINGA_decimali_significativi(dmax2, 10, ".")                    ' riga Max. String

        ' The DB default uses the Dtb signedness but CustomScaling for its conversion.
        _potGrid.Rows(6).Cells(ColumnDB).Value = NUM_to_STRINGA_decimali_significativi(Locale.CustomScaling.Bintoing_X(Locale.DtbDatoDefaultInBinario_positivo, MinBit_number, IsSigned(Locale.DtbConversionANDType)), 10, ".")
        _potGrid.Rows(7).Cells(ColumnDB).Value = NUM_to_STRINGA_decimali_significativi(Locale.CustomScaling.Bintoing_X(Locale.CustomDatoDefaultInBinario_positivo, MinBit_number, IsSigned(Locale.CustomConversionANDType)), 10, ".")

    End Sub

    ''' <summary>
    ''' Applies the type from main row 3 and the byte count from row 4 to a clone of the active
    ''' control. The clone's address replaces the live one only at the end.
    ''' </summary>
    Public Sub VerificaAddressMem()
        If Not EnabledRow(_mainGrid, 3) Then Exit Sub
        Dim MyTipo As String
        Dim Nbyte As Integer
        ' Under Option Strict Off, these cell values convert implicitly; a non-numeric row 4 value
        ' fails at run time.
        MyTipo = _mainGrid.Rows(3).Cells(ColumnDB).Value
        Nbyte = FormController.ActiveControl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)
        Dim Nbytecustom As Integer
        Nbytecustom = _mainGrid.Rows(4).Cells(ColumnDB).Value
        Dim VarAddresscustom As MyVarAddressAndSize
        VarAddresscustom = New TalvaLor.MyVarAddressAndSize
        VarAddresscustom = FormController.ActiveControl.VarAddressAndSize
        Dim CtrlAppoggio As CtrlWinClass
        ' Every recalculation happens on this clone, so the live control keeps its old address
        ' until the commit below.
        CtrlAppoggio = FormController.ActiveControl.Clone
        ' Recomputes address and size from the type text MyTipo.
        CtrlAppoggio.VarAddressAndSize.CalcolaIndirizzoASize(AppContext.Devices(0).ECTCommObj, CtrlAppoggio.DbMisBasePuro_get(), MelriZaCommonModule.IsGridVisible, MyTipo, 0)
        ' When the type maps to a new address, the byte count typed in the grid gives way to the
        ' variable's designed size, except for constant addresses.
        If CtrlAppoggio.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue <> FormController.ActiveControl.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue Then
            If CtrlAppoggio.VarAddressAndSize.VarSource.Type <> ECTConst.AddressType.CONSTADD Then
                Nbytecustom = CtrlAppoggio.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible)
            End If 'variabile di tipo costante
        End If ' primo giro con indirizzo nuovo
        ' Byte count is clamped to 1..8, e.g. 0 becomes 1 and 12 becomes 8.
        If Nbytecustom <= 0 Then
            Nbytecustom = 1
        ElseIf Nbytecustom > 8 Then
            Nbytecustom = 8
        End If
        CtrlAppoggio.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = Nbytecustom
        ' For constant addresses the designed size follows the chosen size as well.
        If CtrlAppoggio.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.CONSTADD Then
            CtrlAppoggio.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) = Nbytecustom
        End If
        ' Equals on the address objects decides whether anything changed. Only then are DtbNByte,
        ' the text widths and _hasChanges touched.
        If Not FormController.ActiveControl.VarAddressAndSize.Equals(CtrlAppoggio.VarAddressAndSize) Then
            FormController.ActiveControl.DtbNByte = Nbytecustom
            FormController.ActiveControl.LarghezzaTesto1 = 0
            FormController.ActiveControl.LarghezzaTesto2 = 0
            FormController.ActiveControl.LarghezzaTestoV = 0
            _hasChanges = True
        End If
        ' scrive sempre il valore che vede qualunque siano le variazioni
        If Not AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get()).ElfOriented Or CtrlAppoggio.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.STATICADD Then
            ' The title becomes the hex address, for example 4096 gives "0x1000". A static address
            ' appends the table index, giving "0x1000(*3)" for index 3. Otherwise the title is the
            ' type text.
            FormController.ActiveControl.CustomTitle = "0x" & Hex(CtrlAppoggio.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue)
            If CtrlAppoggio.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.STATICADD Then
                FormController.ActiveControl.CustomTitle = FormController.ActiveControl.CustomTitle & "(*" & Trim(Str(CtrlAppoggio.VarAddressAndSize.VarSource.StaticTableIndex)) & ")"
            End If
        Else
            FormController.ActiveControl.CustomTitle = MyTipo
        End If
        ' Commits the clone's address object to the active control.
        FormController.ActiveControl.VarAddressAndSize = CtrlAppoggio.VarAddressAndSize
        ' Row 4 is rewritten from the combo item at index Nbytecustom - 1, so clamped sizes 1..8
        ' map to items 0..7.
        _mainGrid.Rows(4).Cells(ColumnDB).Value = (CType(_mainGrid.Rows(4).Cells(ColumnDB), System.Windows.Forms.DataGridViewComboBoxCell)).Items(Nbytecustom - 1).ToString
    End Sub


#End Region

End Class
End Namespace
