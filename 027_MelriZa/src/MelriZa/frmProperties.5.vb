' Copies the values edited in the form's property grids onto the element in
' FormController.ActiveControl, choosing which settings to read from the element's tipo. Each
' branch calls shared Verifica_ helpers, often followed by ValueDifference or ComboDifference on a
' fixed pair of rows. Some grid rows are read inline, with numbers clamped and any corrected text
' written back into the cell. Inline writes are mostly guarded by a comparison with the element's
' current value and then set the form-level _hasChanges flag, which this method sets but never
' clears. Row visibility is adjusted inside the branches, and RisistemaColonne runs after the
' Select.
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports CalneZa
Imports DorroLio
Imports TalvaLor
Imports System.ComponentModel
Imports Nevron.Chart
Imports Nevron.Chart.WinForm

Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    ''' <summary>
    ''' This reads the property grids and applies their values to FormController.ActiveControl
    ''' according to its tipo. The finestra argument selects the entry in MelriZaCommonModule.ItemControllers
    ''' whose edit mode gates the channel and title fields. It does nothing when no element is
    ''' active.
    ''' </summary>
    Public Sub Aggiorna_ControdaModificare_Da_Interfaccia_Properties(ByVal finestra As Integer)
        ' ActiveControl is tested before the _isSaved guard, so a call with no element returns
        ' without touching the flag.
        If FormController.ActiveControl Is Nothing Then
            Exit Sub
        End If


        ' _isSaved acts as a re-entrancy guard here, not as a saved flag: it is set on entry and
        ' cleared only at the end of this method, so a nested call made while the grids are being
        ' written back returns at once. It is cleared in the Finally block below, so an early exit
        ' or an exception after this point still releases it.
        If _isSaved Then
            Exit Sub
        End If
        _isSaved = True
        Try

        Dim fonttemp As Font = New Font(Control.DefaultFont.Name, CalneZa.GetCustomFontSize(MelriZaCommonModule.ZoomFactor), System.Drawing.FontStyle.Bold)

        Dim valchangesignaling As Short = 0 'SERVE PER DETERMINARE SE C'è UN CAMBIAMENTO NELLA FINESTRA PRIMA DI SALVARE
        'a seconda della tipologia di elemento
        Select Case FormController.ActiveControl.tipo
            ' Text elements run only four Verifica_ helpers: no Dtb, channel, scaling,
            ' ValueDifference or visibility work happens for them.
            Case enumDisplayObjectType.TIPO_TESTO
                Verifica_CustomTitle()
                Verifica_CustomFont()
                Verifica_ValueForeColor()
                Verifica_ValueBackColor()

            ' Measurement elements get the fullest set of checks. The visibility helpers at the
            ' end of this branch run only after all values for this pass have been copied.
            Case enumDisplayObjectType.TIPO_MISURE
                Verifica_Dtb()
                ' Channel, DB alignment, title and description are read only when exactly one item
                ' is selected in the controller picked by finestra. With zero or several selected,
                ' the element keeps its current values for these fields.
                If MelriZaCommonModule.ItemControllers(finestra).CountSelected() = 1 Then
                    Verifica_Channel()
                    Verifica_AlignDb()

                    Verifica_CustomTitle()
                    ' Each text or scaling Verifica_ call is followed by ValueDifference, or
                    ' ComboDifference for the conversion type, on a fixed pair of rows. The same
                    ' pairs recur unchanged in the measurement, LED, gauge and control branches,
                    ' such as 8 and 7 on _mainGrid after Verifica_CustomTitle and 2 and 1 on
                    ' _scalingGrid after Verifica_CustomGain1.
                    ValueDifference(_mainGrid, 8, 7)

                    Verifica_CustomDescription()
                    ValueDifference(_mainGrid, 10, 9)

                End If
                ' Font, position and colour checks run whatever the selection count, so they still
                ' apply when several items are selected, unlike the block above.
                Verifica_CustomFont()
                Verifica_CustomTitlePosition()
                Verifica_CustomAuxiliaryTextPosition()

                Verifica_ValueForeColor()
                Verifica_ValueBackColor()
                Verifica_TitleForeColor()
                Verifica_TitleBackColor()

                Verifica_CustomBitSequence()

                Verifica_CustomGain1()
                ValueDifference(_scalingGrid, 2, 1)

                Verifica_CustomGain2()
                ValueDifference(_scalingGrid, 6, 5)

                Verifica_CustomOffset1()
                ValueDifference(_scalingGrid, 4, 3)

                Verifica_CustomOffset2()
                ValueDifference(_scalingGrid, 8, 7)

                ' Verifica_CustomConversionType takes the element's tipo and returns a value,
                ' which is discarded here; only the memory address branch keeps it.
                Verifica_CustomConversionType(FormController.ActiveControl.tipo)
                ComboDifference(_scalingGrid, 10, 9)

                Verifica_CustomFormat()
                ValueDifference(_scalingGrid, 12, 11)

                Verifica_CustomUnit()
                ValueDifference(_scalingGrid, 14, 13)

                Verifica_UnitEnable()

                ' Command and slider helpers are called in the measurement and memory address
                ' branches only; the LED, gauge and control branches do not call them.
                Verifica_CommandEnable()
                Verifica_CommandValue_ON()
                Verifica_CommandValue_OFF()
                Verifica_CommandImage_type()

                Verifica_CommandShortCut()
                Verifica_CommandSize()
                Verifica_CommandHue()

                Verifica_SliderCustomManagement()
                Verifica_CustomSliderEnabled()
                Verifica_CustomSliderManualDisabling()
                Verifica_CustomSliderMaxChangePerc()
                Verifica_CustomSliderChangeImmediatelyApplied()

                ' These visibility calls come after every value in this branch has been written,
                ' so they act on the element's state for this pass.
                UpdateRowVisibility()

                VisibilityParametriScalaturaInFunzioneDellaBitSequence()

                RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()
                RegolaVisibilityCampiCustomSliderInBaseAAbilitazioneGestionePersonalizzata()


            ' Memory address elements have no single-selection block, so channel, title and
            ' description are never read here. Their scaling checks also run without any
            ' ValueDifference or ComboDifference calls.
            Case enumDisplayObjectType.TIPO_INDIRIZZO_MEMORIA

                Verifica_Dtb()
                Dim calcolatoconversiondisplaycustom As Integer
                ' The conversion type is kept because it decides, just below, whether CustomFormat
                ' is recalculated.
                calcolatoconversiondisplaycustom = Verifica_CustomConversionType(FormController.ActiveControl.tipo)

                'campo puzzle address 
                VerificaAddressMem()
                ' CustomFormat is derived from the variable type instead of the grid only when
                ' FormController.RowVisibility(12) is False and the conversion is hexadecimal,
                ' decimal, binary or bitmapped. Other conversion types leave the format to
                ' Verifica_CustomFormat further down.
                If FormController.RowVisibility(12) = False Then
                    Select Case calcolatoconversiondisplaycustom
                        Case temptipo.valHexadecimal, temptipo.valDecimal, temptipo.valBinary, temptipo.valBitmapped
                            ' The byte count is built by applying MaxOfInt to the source's
                            ' CustomSize indexed by IsGridVisible and to DtbNByte, then passing
                            ' that result through MinOfInt against 8. It is used together with
                            ' DtbELFVarType and CustomConversionANDType.
                            FormController.ActiveControl.CustomFormat = DeterminaFormatDefaultCanale(FormController.ActiveControl.DtbELFVarType, (FormController.ActiveControl.CustomConversionANDType), _
                                                                 MinOfInt(MaxOfInt(FormController.ActiveControl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), FormController.ActiveControl.DtbNByte), 8))

                            ' The derived format is also written to row 12 of _scalingGrid, so the
                            ' cell and the element agree before Verifica_CustomFormat is called
                            ' below.
                            _scalingGrid.Rows(12).Cells(_valueColumn).Value = FormController.ActiveControl.CustomFormat
                    End Select
                End If

                Verifica_CustomFont()

                Verifica_CustomTitlePosition()
                Verifica_CustomAuxiliaryTextPosition()

                Verifica_ValueForeColor()
                Verifica_ValueBackColor()
                Verifica_TitleForeColor()
                Verifica_TitleBackColor()

                Verifica_CustomBitSequence()

                Verifica_CustomGain1()
                Verifica_CustomGain2()
                Verifica_CustomOffset1()
                Verifica_CustomOffset2()

                Verifica_CustomFormat()

                Verifica_CustomUnit()
                Verifica_UnitEnable()


                ' Address validation takes finestra, as the single-selection checks in the other
                ' branches do, and runs after the format and unit checks.
                VerificaIndirizzoMemAddressinFaseDiModifca(finestra)

                Verifica_CommandEnable()
                Verifica_CommandValue_ON()
                Verifica_CommandValue_OFF()
                Verifica_CommandImage_type()

                Verifica_CommandShortCut()
                Verifica_CommandSize()
                Verifica_CommandHue()

                Verifica_SliderCustomManagement()
                Verifica_CustomSliderEnabled()
                Verifica_CustomSliderManualDisabling()
                Verifica_CustomSliderMaxChangePerc()
                Verifica_CustomSliderChangeImmediatelyApplied()

                UpdateRowVisibility()

                VisibilityParametriScalaturaInFunzioneDellaBitSequence()

                RegolaVisibilityCampiCustomSliderInBaseAAbilitazioneGestionePersonalizzata()

                ' These four fields are zeroed every time this branch runs, even when no grid
                ' value changed. The control branch zeroes the same three LarghezzaTesto fields
                ' only when the slider orientation changes.
                FormController.ActiveControl.Valore_ULONG_DaDevice = 0
                FormController.ActiveControl.LarghezzaTesto1 = 0
                FormController.ActiveControl.LarghezzaTesto2 = 0
                FormController.ActiveControl.LarghezzaTestoV = 0

                ' _hasChanges is forced True here instead of being set after a comparison, so
                ' applying a memory address element always counts as a change.
                _hasChanges = True

            ' The memory dump branch reads Dtb, address, font, positions and colours; it has no
            ' scaling, command or slider checks.
            Case enumDisplayObjectType.TIPO_MEMORY_DUMP

                Verifica_Dtb()

                'campo puzzle address 
                VerificaAddressMemDump()

                Verifica_CustomFont()

                Verifica_CustomTitlePosition()
                Verifica_CustomAuxiliaryTextPosition()

                Verifica_ValueForeColor()
                Verifica_ValueBackColor()
                Verifica_TitleForeColor()
                Verifica_TitleBackColor()

                VerificaIndirizzoMemAddressinFaseDiModifca(finestra)

                ' As in the memory address branch, the two hex strings and the three widths are
                ' cleared and _hasChanges is set on every pass, whatever the grids contain.
                FormController.ActiveControl.DatoHex_Originale = ""
                FormController.ActiveControl.DatoHex_Interpretato = ""

                FormController.ActiveControl.LarghezzaTesto1 = 0
                FormController.ActiveControl.LarghezzaTesto2 = 0
                FormController.ActiveControl.LarghezzaTestoV = 0

                _hasChanges = True


            ' LED elements skip the value colours, and their own settings come from rows 0 to 8 of
            ' _ledGrid, with each block gated by an OptionFlags entry.
            Case enumDisplayObjectType.TIPO_LED_DI_STATO

                Verifica_Dtb()

                Verifica_CustomFont()

                Verifica_TitleForeColor()
                Verifica_TitleBackColor()

                If MelriZaCommonModule.ItemControllers(finestra).CountSelected() = 1 Then
                    Verifica_Channel()
                    Verifica_AlignDb()
                    Verifica_CustomTitle()
                    ValueDifference(_mainGrid, 8, 7)

                    Verifica_CustomDescription()
                    ValueDifference(_mainGrid, 10, 9)
                End If

                ' CustomFormat is not taken from _scalingGrid in this branch (there is no
                ' Verifica_CustomFormat and no 12/11 pair). The comparison type in _ledGrid row 1
                ' sets it further down.
                Verifica_CustomBitSequence()

                Verifica_CustomGain1()
                ValueDifference(_scalingGrid, 2, 1)

                Verifica_CustomGain2()
                ValueDifference(_scalingGrid, 6, 5)

                Verifica_CustomOffset1()
                ValueDifference(_scalingGrid, 4, 3)

                Verifica_CustomOffset2()
                ValueDifference(_scalingGrid, 8, 7)

                Verifica_CustomConversionType(FormController.ActiveControl.tipo)
                ComboDifference(_scalingGrid, 10, 9)

                Verifica_CustomUnit()
                ValueDifference(_scalingGrid, 14, 13)

                Verifica_UnitEnable()


                Dim leddiameter As Integer
                ' The diameter in row 8 is read only while OptionFlags(8) is False. CInt throws on
                ' text that is not a number, and the fallback of 27 is then written back to the
                ' cell. A decimal string such as "20.5" is rounded by CInt to the even value 20.
                If FormController.OptionFlags(8) = False Then
                    Try
                        leddiameter = CInt(_ledGrid.Rows(8).Cells(_valueColumn).Value)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        leddiameter = 27
                        _ledGrid.Rows(8).Cells(_valueColumn).Value = leddiameter.ToString
                    End Try

                    'SE VA OLTRE LE SOGLIE MIN e MAX VERRO' AUTOMATICAMENTE RIPORTATO AD UN VALORE COMPRESO NELL'INTERVALLO CONSENTITO
                    If leddiameter < 15 Then
                        leddiameter = 15
                        _ledGrid.Rows(8).Cells(_valueColumn).Value = leddiameter.ToString
                    End If

                    If leddiameter > 300 Then
                        leddiameter = 300
                        _ledGrid.Rows(8).Cells(_valueColumn).Value = leddiameter.ToString
                    End If

                    ' After clamping to 15..300, for example 400 becomes 300 and 10 becomes 15,
                    ' with the corrected text placed in row 8, the size is stored only if it
                    ' differs from LedOrGaugeOrCustomControlSize. The gauge branch uses the same
                    ' field with bounds 130..500.
                    If FormController.ActiveControl.LedOrGaugeOrCustomControlSize <> leddiameter Then
                        FormController.ActiveControl.LedOrGaugeOrCustomControlSize = leddiameter
                        _hasChanges = True
                    End If

                End If

                ' The colour is found by comparing the cell text with each item of the row 0
                ' combo, and the matching index is remapped. Index 0 gives 1, 1 gives 2, 2 gives
                ' 3, 3 gives 0, and 4 and 5 keep their value.
                If FormController.OptionFlags(0) = False Then
                    Dim LedColor As Byte
                    Dim tempint As Integer = DirectCast(_ledGrid.Rows(0).Cells(_valueColumn), DataGridViewComboBoxCell).Items.Count - 1
                    ' The loop does not stop at the first match, so if two items had the same text
                    ' the later index would win. When nothing matches, or the match is above index
                    ' 5, LedColor stays 0.
                    For i As Integer = 0 To tempint
                        If CStr(_ledGrid.Rows(0).Cells(_valueColumn).Value) = DirectCast(_ledGrid.Rows(0).Cells(_valueColumn), DataGridViewComboBoxCell).Items(i).ToString Then

                            Select Case i
                                Case 0
                                    LedColor = 1
                                Case 1
                                    LedColor = 2
                                Case 2
                                    LedColor = 3
                                Case 3
                                    LedColor = 0
                                Case 4
                                    LedColor = 4
                                Case 5
                                    LedColor = 5
                            End Select
                        End If
                    Next

                    If FormController.ActiveControl.LedColorID <> LedColor Then
                        FormController.ActiveControl.LedColorID = LedColor
                        _hasChanges = True
                    End If

                End If

                ' Rows 1 to 7 of _ledGrid are handled as one block, read only while OptionFlags(1)
                ' is False. The two helpers at its end are also skipped when the flag is set.
                If FormController.OptionFlags(1) = False Then
                    Dim cifra1 As Double, cifra2 As Double

                    ' Val returns the leading number of the cell and gives 0 instead of throwing
                    ' when there is none, so a non-numeric limit becomes 0. Val always treats "."
                    ' as the decimal separator, so "12,5" reads as 12.
                    cifra1 = Val((_ledGrid.Rows(3).Cells(_valueColumn).Value))
                    cifra2 = Val((_ledGrid.Rows(5).Cells(_valueColumn).Value))
                    Dim lowerBoundTemp As Boolean = CBool(_ledGrid.Rows(4).Cells(_valueColumn).Value)
                    Dim upperBoundTemp As Boolean = CBool(_ledGrid.Rows(6).Cells(_valueColumn).Value)

                    Dim bitIndex As Integer
                    Try
                        ' The bit index goes through Val and then CInt, so "3.7" becomes 4. The
                        ' Catch keeps the element's current BitIndex when CInt cannot convert the
                        ' Val result, for example on overflow.
                        bitIndex = CInt(Val(_ledGrid.Rows(7).Cells(_valueColumn).Value))
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        bitIndex = FormController.ActiveControl.BitIndex
                    End Try

                    ' When the integer text differs from the trimmed cell, the cell is rewritten,
                    ' so "3.7" is shown as "4" and "02" as "2".
                    If CStr(bitIndex).Trim <> CStr(_ledGrid.Rows(7).Cells(_valueColumn).Value).Trim Then
                        _ledGrid.Rows(7).Cells(_valueColumn).Value = CStr(bitIndex).Trim
                    End If

                    Dim descrizionetempstring As String = CStr(_ledGrid.Rows(2).Cells(_valueColumn).Value)

                    Dim bitstatus As Integer
                    ' The comparison type is the index of the matching item among the first five
                    ' of the row 1 combo. Text that matches none of them leaves bitstatus at 0.
                    Dim tipoConfrontoTesto As String = CStr(_ledGrid.Rows(1).Cells(_valueColumn).Value)
                    If tipoConfrontoTesto = DirectCast(_ledGrid.Rows(1).Cells(_valueColumn), DataGridViewComboBoxCell).Items(0).ToString Then
                        bitstatus = 0
                    ElseIf tipoConfrontoTesto = DirectCast(_ledGrid.Rows(1).Cells(_valueColumn), DataGridViewComboBoxCell).Items(1).ToString Then
                        bitstatus = 1
                    ElseIf tipoConfrontoTesto = DirectCast(_ledGrid.Rows(1).Cells(_valueColumn), DataGridViewComboBoxCell).Items(2).ToString Then
                        bitstatus = 2
                    ElseIf tipoConfrontoTesto = DirectCast(_ledGrid.Rows(1).Cells(_valueColumn), DataGridViewComboBoxCell).Items(3).ToString Then
                        bitstatus = 3
                    ElseIf tipoConfrontoTesto = DirectCast(_ledGrid.Rows(1).Cells(_valueColumn), DataGridViewComboBoxCell).Items(4).ToString Then
                        bitstatus = 4
                    Else
                    End If
                    ' Each comparison type writes a fixed CustomFormat string and only the fields
                    ' it uses, then shows just the rows that feed them: rows 3 to 6 for the two
                    ' limit types, row 2 for the text type and row 7 for the two bit types. Row 1
                    ' is never hidden here.
                    Select Case bitstatus
                        Case 0
                            If Not (FormController.ActiveControl.CustomFormat = "0") Then
                                FormController.ActiveControl.CustomFormat = "0"
                                _hasChanges = True
                            End If

                            ' Cases 0 and 1 swap which cell feeds which limit. With row 3 = 10 and
                            ' row 5 = 20, case 0 stores LedLimMinIng 20 and LedLimMaxIng 10, while
                            ' case 1 stores 10 and 20.
                            If Not (FormController.ActiveControl.LedLimMinIng = cifra2) Then
                                FormController.ActiveControl.LedLimMinIng = cifra2
                                _hasChanges = True
                            End If
                            If Not (FormController.ActiveControl.LedLimMaxIng = cifra1) Then
                                FormController.ActiveControl.LedLimMaxIng = cifra1
                                _hasChanges = True
                            End If
                            If Not (FormController.ActiveControl.LowerBound = lowerBoundTemp) Then
                                FormController.ActiveControl.LowerBound = lowerBoundTemp
                                _hasChanges = True
                            End If

                            If Not (FormController.ActiveControl.UpperBound = upperBoundTemp) Then
                                FormController.ActiveControl.UpperBound = upperBoundTemp
                                _hasChanges = True
                            End If


                            _ledGrid.Rows(2).Visible = False
                            _ledGrid.Rows(3).Visible = True
                            _ledGrid.Rows(5).Visible = True
                            _ledGrid.Rows(4).Visible = True
                            _ledGrid.Rows(6).Visible = True
                            _ledGrid.Rows(7).Visible = False

                        Case 1
                            If Not (FormController.ActiveControl.CustomFormat = "0") Then
                                FormController.ActiveControl.CustomFormat = "0"
                                _hasChanges = True
                            End If
                            If Not (FormController.ActiveControl.LedLimMinIng = cifra1) Then
                                FormController.ActiveControl.LedLimMinIng = cifra1
                                _hasChanges = True
                            End If
                            If Not (FormController.ActiveControl.LedLimMaxIng = cifra2) Then
                                FormController.ActiveControl.LedLimMaxIng = cifra2
                                _hasChanges = True
                            End If
                            If Not (FormController.ActiveControl.LowerBound = lowerBoundTemp) Then
                                FormController.ActiveControl.LowerBound = lowerBoundTemp
                                _hasChanges = True
                            End If

                            If Not (FormController.ActiveControl.UpperBound = upperBoundTemp) Then
                                FormController.ActiveControl.UpperBound = upperBoundTemp
                                _hasChanges = True
                            End If

                            _ledGrid.Rows(2).Visible = False
                            _ledGrid.Rows(3).Visible = True
                            _ledGrid.Rows(5).Visible = True
                            _ledGrid.Rows(4).Visible = True
                            _ledGrid.Rows(6).Visible = True
                            _ledGrid.Rows(7).Visible = False
                        Case 2

                            If Not (FormController.ActiveControl.CustomFormat = "T") Then
                                FormController.ActiveControl.CustomFormat = "T"
                                _hasChanges = True
                            End If


                            ' The text type copies row 2 into CustomTitle after
                            ' Verifica_CustomTitle has already run in this branch, so when both
                            ' apply this value is the one the element keeps.
                            If Not (FormController.ActiveControl.CustomTitle = descrizionetempstring) Then
                                FormController.ActiveControl.CustomTitle = descrizionetempstring
                                _hasChanges = True
                            End If

                            _ledGrid.Rows(2).Visible = True
                            _ledGrid.Rows(3).Visible = False
                            _ledGrid.Rows(5).Visible = False
                            _ledGrid.Rows(4).Visible = False
                            _ledGrid.Rows(6).Visible = False
                            _ledGrid.Rows(7).Visible = False
                        Case 3

                            If Not (FormController.ActiveControl.CustomFormat = "B1") Then
                                FormController.ActiveControl.CustomFormat = "B1"
                                _hasChanges = True
                            End If


                            ' Cases 3 and 4 differ only in the format string, "B1" or "B0"; both
                            ' store the bit index from row 7 as corrected above.
                            If Not (FormController.ActiveControl.BitIndex = bitIndex) Then
                                FormController.ActiveControl.BitIndex = bitIndex
                                _hasChanges = True
                            End If

                            _ledGrid.Rows(2).Visible = False
                            _ledGrid.Rows(3).Visible = False
                            _ledGrid.Rows(5).Visible = False
                            _ledGrid.Rows(4).Visible = False
                            _ledGrid.Rows(6).Visible = False
                            _ledGrid.Rows(7).Visible = True
                        Case 4
                            If Not (FormController.ActiveControl.CustomFormat = "B0") Then
                                FormController.ActiveControl.CustomFormat = "B0"
                                _hasChanges = True
                            End If

                            If Not (FormController.ActiveControl.BitIndex = bitIndex) Then
                                FormController.ActiveControl.BitIndex = bitIndex
                                _hasChanges = True
                            End If

                            _ledGrid.Rows(2).Visible = False
                            _ledGrid.Rows(3).Visible = False
                            _ledGrid.Rows(5).Visible = False
                            _ledGrid.Rows(4).Visible = False
                            _ledGrid.Rows(6).Visible = False
                            _ledGrid.Rows(7).Visible = True
                    End Select
                    ' Both helpers run after this branch has set the row visibility and the
                    ' element's format, limits and bit index.
                    VerificaAttivazioneCampiLedInBaseAtipoDiconfronto(FormController.ActiveControl)

                    RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()

                End If
            ' Gauge elements read size, divider, delay and major step from _limitsGrid rows 0, 4,
            ' 10 and 9. Each row is read only while the CellFlags entry with the same index is
            ' False, and the range checks follow.
            Case enumDisplayObjectType.TIPO_GAUGE

                Verifica_Dtb()

                If MelriZaCommonModule.ItemControllers(finestra).CountSelected() = 1 Then
                    Verifica_Channel()
                    Verifica_AlignDb()
                    Verifica_CustomTitle()
                    ValueDifference(_mainGrid, 8, 7)

                    Verifica_CustomDescription()
                    ValueDifference(_mainGrid, 10, 9)
                End If

                Verifica_CustomBitSequence()

                Verifica_CustomGain1()
                ValueDifference(_scalingGrid, 2, 1)

                Verifica_CustomGain2()
                ValueDifference(_scalingGrid, 6, 5)

                Verifica_CustomOffset1()
                ValueDifference(_scalingGrid, 4, 3)

                Verifica_CustomOffset2()
                ValueDifference(_scalingGrid, 8, 7)

                Verifica_CustomConversionType(FormController.ActiveControl.tipo)
                ComboDifference(_scalingGrid, 10, 9)

                Verifica_CustomFormat()
                ValueDifference(_scalingGrid, 12, 11)

                Verifica_CustomUnit()
                ValueDifference(_scalingGrid, 14, 13)

                Verifica_UnitEnable()

                Dim CustomSizetemp As Integer

                If FormController.CellFlags(0) = False Then
                    Try
                        ' A size that CInt cannot convert falls back to 300, written back to row
                        ' 0. The value is then clamped to 130..500, so 100 becomes 130 and 800
                        ' becomes 500.
                        CustomSizetemp = CInt(_limitsGrid.Rows(0).Cells(_valueColumn).Value)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        CustomSizetemp = 300
                        _limitsGrid.Rows(0).Cells(_valueColumn).Value = CustomSizetemp.ToString
                    End Try

                    'SE VA OLTRE LE SOGLIE MIN e MAX VERRO' AUTOMATICAMENTE RIPORTATO AD UN VALORE COMPRESO NELL'INTERVALLO CONSENTITO
                    If CustomSizetemp < 130 Then
                        CustomSizetemp = 130
                        _limitsGrid.Rows(0).Cells(_valueColumn).Value = CustomSizetemp.ToString
                    End If

                    If CustomSizetemp > 500 Then
                        CustomSizetemp = 500
                        _limitsGrid.Rows(0).Cells(_valueColumn).Value = CustomSizetemp.ToString
                    End If

                    If FormController.ActiveControl.LedOrGaugeOrCustomControlSize <> CustomSizetemp Then
                        FormController.ActiveControl.LedOrGaugeOrCustomControlSize = CustomSizetemp
                        _hasChanges = True
                    End If

                End If

                If FormController.CellFlags(4) = False Then
                    Dim GaugeRequestedDivider As Integer

                    Try
                        ' The divider falls back to 0 when CInt fails and is clamped to
                        ' 0..10000000, so -5 becomes 0.
                        GaugeRequestedDivider = CInt(_limitsGrid.Rows(4).Cells(_valueColumn).Value)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        GaugeRequestedDivider = 0
                        _limitsGrid.Rows(4).Cells(_valueColumn).Value = GaugeRequestedDivider.ToString
                    End Try

                    'SE VA OLTRE LE SOGLIE MIN e MAX VERRO' AUTOMATICAMENTE RIPORTATO AD UN VALORE COMPRESO NELL'INTERVALLO CONSENTITO
                    If GaugeRequestedDivider < 0 Then
                        GaugeRequestedDivider = 0
                        _limitsGrid.Rows(4).Cells(_valueColumn).Value = GaugeRequestedDivider.ToString
                    End If

                    If GaugeRequestedDivider > 10000000 Then
                        GaugeRequestedDivider = 10000000
                        _limitsGrid.Rows(4).Cells(_valueColumn).Value = GaugeRequestedDivider.ToString
                    End If

                    If FormController.ActiveControl.GaugeRequestedDivider <> GaugeRequestedDivider Then
                        FormController.ActiveControl.GaugeRequestedDivider = GaugeRequestedDivider
                        _hasChanges = True
                    End If

                End If


                If FormController.CellFlags(10) = False Then

                    Dim GaugeDelay As Double
                    Try
                        ' The delay is parsed with ValVirgole rather than Val and limited to 0..1,
                        ' so 1.5 becomes 1. Each rewrite of this cell goes through
                        ' NUM_to_STRINGA_decimali_significativi with 2 and ".", while the major
                        ' step below uses 10.
                        GaugeDelay = ValVirgole(CStr(_limitsGrid.Rows(10).Cells(_valueColumn).Value), False)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        GaugeDelay = 0
                        _limitsGrid.Rows(10).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(GaugeDelay, 2, ".")
                    End Try

                    'SE VA OLTRE LE SOGLIE MIN e MAX VERRO' AUTOMATICAMENTE RIPORTATO AD UN VALORE COMPRESO NELL'INTERVALLO CONSENTITO
                    If GaugeDelay < 0 Then
                        GaugeDelay = 0
                        _limitsGrid.Rows(10).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(GaugeDelay, 2, ".")
                    End If

                    If GaugeDelay > 1 Then
                        GaugeDelay = 1
                        _limitsGrid.Rows(10).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(GaugeDelay, 2, ".")
                    End If

                    ' The comparison is an exact Double inequality, so any difference at all in
                    ' the parsed value is stored and counts as a change.
                    If FormController.ActiveControl.GaugeDelay <> GaugeDelay Then
                        FormController.ActiveControl.GaugeDelay = GaugeDelay
                        _hasChanges = True
                    End If
                End If


                If FormController.CellFlags(9) = False Then
                    Dim GaugeMajor As Double
                    Try
                        ' The major step falls back to 0 when parsing throws and is limited to
                        ' 0..10000000.0, with the corrected text written back to row 9.
                        GaugeMajor = ValVirgole(CStr(_limitsGrid.Rows(9).Cells(_valueColumn).Value), False)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        GaugeMajor = 0
                        _limitsGrid.Rows(9).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(GaugeMajor, 10, ".")
                    End Try

                    'SE VA OLTRE LE SOGLIE MIN e MAX VERRO' AUTOMATICAMENTE RIPORTATO AD UN VALORE COMPRESO NELL'INTERVALLO CONSENTITO
                    If GaugeMajor < 0 Then
                        GaugeMajor = 0
                        _limitsGrid.Rows(9).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(GaugeMajor, 10, ".")
                    End If

                    If GaugeMajor > 10000000.0 Then
                        GaugeMajor = 10000000.0
                        _limitsGrid.Rows(9).Cells(_valueColumn).Value = NUM_to_STRINGA_decimali_significativi(GaugeMajor, 10, ".")
                    End If

                    If FormController.ActiveControl.GaugeMajor <> GaugeMajor Then
                        FormController.ActiveControl.GaugeMajor = GaugeMajor
                        _hasChanges = True
                    End If

                End If


                ' The alert, OK and min/max range helpers run on every pass, unlike the four
                ' CellFlags-gated blocks above.
                Verifica_RedAlertRanges()

                Verifica_YellowAlertRanges()

                Verifica_OkRanges()

                Verifica_CustomMinimumMaximum()


                RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()


            ' Control elements combine the measurement scaling checks with slider settings from
            ' _potGrid. Each row there is read only when EnabledRow reports it enabled.
            Case enumDisplayObjectType.TIPO_CONTROLLO


                Verifica_Dtb()

                If MelriZaCommonModule.ItemControllers(finestra).CountSelected() = 1 Then
                    Verifica_Channel()
                    Verifica_AlignDb()

                    Verifica_CustomTitle()
                    ValueDifference(_mainGrid, 8, 7)

                    Verifica_CustomDescription()
                    ValueDifference(_mainGrid, 10, 9)

                End If

                Verifica_CustomFont()

                Verifica_ValueForeColor()
                Verifica_ValueBackColor()
                Verifica_TitleForeColor()
                Verifica_TitleBackColor()


                Verifica_CustomBitSequence()

                Verifica_CustomGain1()
                ValueDifference(_scalingGrid, 2, 1)

                Verifica_CustomGain2()
                ValueDifference(_scalingGrid, 6, 5)

                Verifica_CustomOffset1()
                ValueDifference(_scalingGrid, 4, 3)

                Verifica_CustomOffset2()
                ValueDifference(_scalingGrid, 8, 7)

                Verifica_CustomConversionType(FormController.ActiveControl.tipo)
                ComboDifference(_scalingGrid, 10, 9)

                Verifica_CustomFormat()
                ValueDifference(_scalingGrid, 12, 11)


                Verifica_CustomUnit()
                ValueDifference(_scalingGrid, 14, 13)

                Verifica_UnitEnable()

                ' These locals are shared by the _potGrid blocks below. A combo whose text matches
                ' no item leaves its local at 0.
                Dim testoSelezionato As String
                Dim sliderID As Byte
                Dim orientamento As Byte
                Dim valoreIng As Double
                Dim valoreBin As ULong

                If EnabledRow(_potGrid, 0) Then
                    testoSelezionato = CStr(_potGrid.Rows(0).Cells(_valueColumn).Value)
                    ' Item indexes 0 to 6 map to slider IDs 1 to 7. Text matching none of them
                    ' gives 0, which is then stored if PotSliderID differs.
                    If testoSelezionato = DirectCast(_potGrid.Rows(0).Cells(_valueColumn), DataGridViewComboBoxCell).Items(0).ToString Then
                        sliderID = 1
                    ElseIf testoSelezionato = DirectCast(_potGrid.Rows(0).Cells(_valueColumn), DataGridViewComboBoxCell).Items(1).ToString Then
                        sliderID = 2
                    ElseIf testoSelezionato = DirectCast(_potGrid.Rows(0).Cells(_valueColumn), DataGridViewComboBoxCell).Items(2).ToString Then
                        sliderID = 3
                    ElseIf testoSelezionato = DirectCast(_potGrid.Rows(0).Cells(_valueColumn), DataGridViewComboBoxCell).Items(3).ToString Then
                        sliderID = 4
                    ElseIf testoSelezionato = DirectCast(_potGrid.Rows(0).Cells(_valueColumn), DataGridViewComboBoxCell).Items(4).ToString Then
                        sliderID = 5
                    ElseIf testoSelezionato = DirectCast(_potGrid.Rows(0).Cells(_valueColumn), DataGridViewComboBoxCell).Items(5).ToString Then
                        sliderID = 6
                    ElseIf testoSelezionato = DirectCast(_potGrid.Rows(0).Cells(_valueColumn), DataGridViewComboBoxCell).Items(6).ToString Then
                        sliderID = 7
                    End If
                    If FormController.ActiveControl.PotSliderID <> sliderID Then
                        FormController.ActiveControl.PotSliderID = sliderID
                        _hasChanges = True
                    End If
                End If


                If EnabledRow(_potGrid, 9) Then
                    ' The checkbox maps to 1 or 0 in CustomPotSpedDefaultSeDisab. A write happens
                    ' only when the stored value is the opposite of 0 or 1, so any other stored
                    ' number is left as it is.
                    If CBool(_potGrid.Rows((9)).Cells(_valueColumn).Value) = True Then
                        If FormController.ActiveControl.CustomPotSpedDefaultSeDisab = 0 Then
                            FormController.ActiveControl.CustomPotSpedDefaultSeDisab = 1
                            _hasChanges = True
                        End If
                    Else
                        If FormController.ActiveControl.CustomPotSpedDefaultSeDisab = 1 Then
                            FormController.ActiveControl.CustomPotSpedDefaultSeDisab = 0
                            _hasChanges = True
                        End If
                    End If
                End If

                If EnabledRow(_potGrid, 1) Then
                    testoSelezionato = CStr(_potGrid.Rows(1).Cells(_valueColumn).Value)
                    If testoSelezionato = DirectCast(_potGrid.Rows(1).Cells(_valueColumn), DataGridViewComboBoxCell).Items(0).ToString Then
                        orientamento = 0
                    ElseIf testoSelezionato = DirectCast(_potGrid.Rows(1).Cells(_valueColumn), DataGridViewComboBoxCell).Items(1).ToString Then
                        orientamento = 1

                    Else

                    End If
                    ' A change of orientation also zeroes the three LarghezzaTesto fields; changes
                    ' in the other _potGrid rows leave them untouched.
                    If FormController.ActiveControl.PotSliderOrientation <> orientamento Then
                        FormController.ActiveControl.PotSliderOrientation = orientamento
                        FormController.ActiveControl.LarghezzaTesto1 = 0
                        FormController.ActiveControl.LarghezzaTesto2 = 0
                        FormController.ActiveControl.LarghezzaTestoV = 0
                        _hasChanges = True
                    End If
                End If


                ' When device 0's DevIDVAR entry at DbMisBasePuro_get is ElfOriented, the designed
                ' and custom sizes in the IsGridVisible slot are both set to DtbNByte. This
                ' happens before the three Ingtobin_X calls below, which receive the element and
                ' the same ElfOriented flag.
                If AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get).ElfOriented Then
                    FormController.ActiveControl.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) = FormController.ActiveControl.DtbNByte
                    FormController.ActiveControl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = FormController.ActiveControl.DtbNByte
                End If

                If EnabledRow(_potGrid, 3) Then

                    ' Minimum, maximum and default are typed as engineering values, then converted
                    ' by Ingtobin_X on device 0 into unsigned raw values that are compared and
                    ' stored. Val's rules apply, so "1,5" reads as 1.
                    valoreIng = Val((_potGrid.Rows(3).Cells(_valueColumn).Value))
                    valoreBin = AppContext.Devices(0).ECTCommObj.Ingtobin_X(valoreIng, FormController.ActiveControl, AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get).ElfOriented)


                    If FormController.ActiveControl.PotLimMinCustom_NOT_scaled <> valoreBin Then
                        FormController.ActiveControl.PotLimMinCustom_NOT_scaled = valoreBin
                        _hasChanges = True
                    End If

                End If

                If EnabledRow(_potGrid, 5) Then


                    valoreIng = Val((_potGrid.Rows(5).Cells(_valueColumn).Value))
                    valoreBin = AppContext.Devices(0).ECTCommObj.Ingtobin_X(valoreIng, FormController.ActiveControl, AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get).ElfOriented)
                    If FormController.ActiveControl.PotLimMaxCustom_NOT_scaled <> valoreBin Then

                        FormController.ActiveControl.PotLimMaxCustom_NOT_scaled = valoreBin
                        _hasChanges = True
                    End If

                End If

                If EnabledRow(_potGrid, 7) Then
                    valoreIng = Val((_potGrid.Rows(7).Cells(_valueColumn).Value))
                    valoreBin = AppContext.Devices(0).ECTCommObj.Ingtobin_X(valoreIng, FormController.ActiveControl, AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get).ElfOriented)
                    If FormController.ActiveControl.CustomDatoDefaultInBinario_positivo <> valoreBin Then
                        FormController.ActiveControl.CustomDatoDefaultInBinario_positivo = valoreBin

                        _hasChanges = True
                    End If

                End If

                ' The min/max/default display refresh needs all three rows enabled and depends on
                ' _hasChanges. That flag may already be True from an earlier step or an earlier
                ' call, since this method never resets it.
                If EnabledRow(_potGrid, 3) And EnabledRow(_potGrid, 5) And EnabledRow(_potGrid, 7) Then
                    If _hasChanges Then
                        Visualizza_min_max_default_potenziometro(FormController.ActiveControl)
                    End If
                End If

                If EnabledRow(_potGrid, 11) Then


                    ' Row 11 is applied before row 10. So when the same pass switches row 10 off,
                    ' the calibration flag set here from a checked row 11 is cleared again below,
                    ' and row 11's cell is unchecked.
                    If CBool(_potGrid.Rows((11)).Cells(_valueColumn).Value) = True Then
                        If Not FormController.ActiveControl.StoreToCalibration1Enable Then
                            FormController.ActiveControl.StoreToCalibration1Enable = True
                            _hasChanges = True
                        End If
                    Else
                        If FormController.ActiveControl.StoreToCalibration1Enable Then
                            FormController.ActiveControl.StoreToCalibration1Enable = False
                            _hasChanges = True
                        End If
                    End If

                End If

                If EnabledRow(_potGrid, 10) Then
                    ' This runs only when StoreMapVisibility changes. Turning it off also forces
                    ' StoreToCalibration1Enable off and writes False into row 11. In both
                    ' directions, row 11 becomes read-only exactly when StoreMapVisibility is
                    ' False.
                    If FormController.ActiveControl.StoreMapVisibility <> CBool(_potGrid.Rows((10)).Cells(_valueColumn).Value) Then
                        FormController.ActiveControl.StoreMapVisibility = CBool(_potGrid.Rows((10)).Cells(_valueColumn).Value)
                        If FormController.ActiveControl.StoreMapVisibility = False Then 'quindi se è a falso potrei averla modificata
                            If FormController.ActiveControl.StoreToCalibration1Enable Then 'DEVO SOLO VERIFICARE CHE SIA CORRETTAMENTE DISABILITATA
                                FormController.ActiveControl.StoreToCalibration1Enable = False
                                _potGrid.Rows((11)).Cells(_valueColumn).Value = FormController.ActiveControl.StoreToCalibration1Enable
                            End If
                        End If
                        _potGrid.Rows((11)).Cells(_valueColumn).ReadOnly = Not FormController.ActiveControl.StoreMapVisibility
                        _hasChanges = True
                    End If
                End If

                If EnabledRow(_potGrid, 12) Then
                    ' VB string comparison treats Nothing and "" as equal, so an empty cell
                    ' against an empty descriptor name is not a change.
                    If FormController.ActiveControl.StoreDescriptorName <> CStr(_potGrid.Rows((12)).Cells(_valueColumn).Value) Then
                        FormController.ActiveControl.StoreDescriptorName = CStr(_potGrid.Rows((12)).Cells(_valueColumn).Value)
                        _hasChanges = True
                    End If
                End If

                If EnabledRow(_potGrid, 13) Then
                    Dim CorrectionTypeATempindex As Integer
                    ' The stored correction type is the index of the first combo item whose text
                    ' matches the cell; with no match it stays 0.
                    For indiceVoce As Integer = 0 To DirectCast(_potGrid.Rows((13)).Cells(_valueColumn), DataGridViewComboBoxCell).Items.Count - 1
                        If CStr(_potGrid.Rows((13)).Cells(_valueColumn).Value) = DirectCast(_potGrid.Rows((13)).Cells(_valueColumn), DataGridViewComboBoxCell).Items(indiceVoce).ToString Then
                            CorrectionTypeATempindex = indiceVoce
                            Exit For
                        End If
                    Next
                    If FormController.ActiveControl.CorrectionTypeDaDDBReadOnly <> CorrectionTypeATempindex Then
                        FormController.ActiveControl.CorrectionTypeDaDDBReadOnly = CorrectionTypeATempindex
                        _hasChanges = True
                    End If
                End If


                RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()

            ' The chart case reads only Dtb and, for a single selection, the channel. Its tipo is
            ' matched against TalvaLor.MiscEnum.TipoControllo.Grafico rather than an
            ' enumDisplayObjectType member.
            Case TalvaLor.MiscEnum.TipoControllo.Grafico

                Verifica_Dtb()
                If MelriZaCommonModule.ItemControllers(finestra).CountSelected() = 1 Then
                    Verifica_Channel()
                End If

        End Select
        ' Runs after whichever branch matched, and also when tipo matches no Case at all. An
        ' exception thrown inside a branch skips it.
        RisistemaColonne()

        Finally
        _isSaved = False
        End Try
    End Sub


End Class
End Namespace
