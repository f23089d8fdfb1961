' Validates the property grids of the properties form for the currently active control and repairs
' invalid entries in place. The single routine reads and writes cells in the main, scaling, LED,
' potentiometer and appearance grids, always at the column held in ErrIndex, and branches on the
' active control's tipo. When a check fails it writes the last accepted value back into that cell
' and jumps to the hail label. That jump skips all later checks, the reset to database defaults
' and the visibility refresh. A flag set on entry and cleared at hail makes any call that arrives
' while a validation is running return at once.
Imports System.Windows.Forms
Imports DevComponents.DotNetBar.SuperGrid
Imports Nevron
Imports NetComm
Imports TalvaLor
Imports GallaNor
Imports CalneZa
Imports DevComponents.DotNetBar
Imports DorroLio.DevicesPrg

Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

#Region "Variabili Interne"

    ''' <summary>
    ''' Column index used for every cell this validation reads or writes, in all grids alike.
    ''' </summary>
    Dim ErrIndex As Byte

    Dim dgwLimits As DBDataGridView

#End Region

#Region "Funzioni di validazione TextBox"

    Public Sub validazione(ByVal finestra As Integer, ByRef cancel As Boolean)
        Dim integer_ok As Boolean = False
        Dim int As Integer = 0
        ' More than one selected item means a multi-edit, so the grids are left alone; because
        ' this return comes before the flag is set, nothing needs clearing.
        If MelriZaCommonModule.ItemControllers(FormController.ActiveControl.windowindex).CountSelected() > 1 Then
            Exit Sub
        End If
        ' Reentry guard: each GoTo below and the normal fall-through end at hail, which clears the
        ' flag again.
        If _isValidating Then Exit Sub
        _isValidating = True

        'Controllo struttura del bitsequence
        If EnabledRow(Me._scalingGrid, 0) Then
            ' The bit sequence in scaling row 0 is checked only when that row is enabled; a
            ' malformed string is replaced by the control's stored BitSequence and no further
            ' check runs.
            If BitSequenceOk(StringaNonNull(Me._scalingGrid.Rows(0).Cells(Me.ErrIndex).Value)) = False Then
                Me._scalingGrid.Rows(0).Cells(Me.ErrIndex).Value = FormController.ActiveControl.BitSequence
                GoTo hail
            End If

        End If

        ' Types 1, 2, 3 and 5 have no type-specific check; the other types stop at hail as soon as
        ' one cell has been corrected.
        Select Case FormController.ActiveControl.tipo
            Case 1

            Case 2

            ' Type 11: the address in main row 3 must be acceptable first, then the data size in
            ' main row 4 is cross-checked against the conversion chosen in scaling row 10.
            Case 11
                If Not contenuto_memadr_ok() Then
                    Dim action As String = ""
                    ' The address text is rebuilt from the variable source kind: 2 gives a star
                    ' and the static table index, so index 12 becomes "*12" (Trim drops the
                    ' leading space Str adds to positive numbers); 1 gives the read-only address
                    ' in hex, so 255 becomes "0xFF"; 3 gives the factory name; any other kind
                    ' writes an empty string.
                    Select Case FormController.ActiveControl.VarAddressAndSize.VarSource.Type
                        Case 2
                            action = "*" & Trim(Str(FormController.ActiveControl.VarAddressAndSize.VarSource.StaticTableIndex))
                        Case 1
                            action = "0x" & Hex(FormController.ActiveControl.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue)
                        Case 3
                            action = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName
                    End Select
                    Me._mainGrid.Rows(3).Cells(Me.ErrIndex).Value = action
                    GoTo hail
                End If

                Dim VarDimen As Integer = Me._mainGrid.Rows(4).Cells(Me.ErrIndex).Value
                Dim control As String = Me._scalingGrid.Rows(10).Cells(Me.ErrIndex).Value
                ' For the first two conversion choices, sizes 3, 5, 6 and 7 turn both the combo
                ' cell and the size cell red and every other size turns them white; any other
                ' choice turns them white here.
                Select Case control
                    Case CType(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex), DataGridViewComboBoxCell).Items(0)
                        If VarDimen = 3 OrElse
                                 VarDimen = 5 OrElse
                                 VarDimen = 6 OrElse
                                 VarDimen = 7 Then
                            CType(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex), DataGridViewComboBoxCell).Style.BackColor = Color.Red
                            Me._mainGrid.Rows(4).Cells(Me.ErrIndex).Style.BackColor = Color.Red
                        Else
                            CType(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex), DataGridViewComboBoxCell).Style.BackColor = Color.White
                            Me._mainGrid.Rows(4).Cells(Me.ErrIndex).Style.BackColor = Color.White
                        End If
                    Case CType(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex), DataGridViewComboBoxCell).Items(1)
                        If VarDimen = 3 OrElse
                                 VarDimen = 5 OrElse
                                 VarDimen = 6 OrElse
                                 VarDimen = 7 Then
                            CType(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex), DataGridViewComboBoxCell).Style.BackColor = Color.Red
                            Me._mainGrid.Rows(4).Cells(Me.ErrIndex).Style.BackColor = Color.Red
                        Else
                            CType(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex), DataGridViewComboBoxCell).Style.BackColor = Color.White
                            Me._mainGrid.Rows(4).Cells(Me.ErrIndex).Style.BackColor = Color.White
                        End If

                    Case Else
                        CType(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex), DataGridViewComboBoxCell).Style.BackColor = Color.White
                        Me._mainGrid.Rows(4).Cells(Me.ErrIndex).Style.BackColor = Color.White
                End Select

                ' When the combo offers a seventh choice and it is selected, this block decides
                ' the colour last: only sizes 4 and 8 are accepted, so size 4 gives white and size
                ' 2 gives red.
                If CType(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex), DataGridViewComboBoxCell).Items.Count >= 7 Then
                    If CStr(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex).Value) = CStr(CType(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex), DataGridViewComboBoxCell).Items(6)) Then
                        Select Case VarDimen
                            Case 4,
                             8
                                CType(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex), DataGridViewComboBoxCell).Style.BackColor = Color.White
                                Me._mainGrid.Rows(4).Cells(Me.ErrIndex).Style.BackColor = Color.White
                            Case Else
                                CType(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex), DataGridViewComboBoxCell).Style.BackColor = Color.Red
                                Me._mainGrid.Rows(4).Cells(Me.ErrIndex).Style.BackColor = Color.Red
                        End Select
                    End If
                End If


            ' Type 13 restores the address exactly as type 11 does, then checks the length in main
            ' row 5.
            Case 13
                If Not contenuto_memadr_ok() Then
                    Dim action As String = ""
                    Select Case FormController.ActiveControl.VarAddressAndSize.VarSource.Type
                        Case 2
                            action = "*" & Trim(Str(FormController.ActiveControl.VarAddressAndSize.VarSource.StaticTableIndex))
                        Case 1
                            action = "0x" & Hex(FormController.ActiveControl.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue)
                        Case 3
                            action = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName
                    End Select
                    Me._mainGrid.Rows(3).Cells(Me.ErrIndex).Value = action
                    GoTo hail
                End If

                Dim aiuto As String = Me._mainGrid.Rows(5).Cells(Me.ErrIndex).Value
                Dim campo_ok As Boolean = False
                ' The length text is parsed tolerantly and must lie in 1..1024; for example "0" or
                ' "2000" brings back the stored CustomSize as text.
                Dim MaxCharNumber As Integer = ValTollerante_EsaDecSeparatori(aiuto, campo_ok)
                If MaxCharNumber < 1 Or MaxCharNumber > 1024 Then
                    Me._mainGrid.Rows(5).Cells(Me.ErrIndex).Value = Trim(Str(FormController.ActiveControl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)))
                    GoTo hail
                End If

            ' Type 4: LED grid row 7 holds a bit index that must be a whole number from 0 to 31.
            Case 4

                Dim NumBit As Integer
                Try

                    ' Val reads the text and assigning the Double to an Integer rounds it; if the
                    ' conversion throws, the stored BitIndex is used instead.
                    NumBit = Val(_ledGrid.Rows(7).Cells(Me.ErrIndex).Value)

                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    NumBit = FormController.ActiveControl.BitIndex

                End Try

                ' check if it is an integer
                If CStr(NumBit).Trim <> CStr(_ledGrid.Rows(7).Cells(Me.ErrIndex).Value).Trim Then
                    ' The text did not read back as the integer it parsed to: "3.5" becomes 4 and
                    ' "abc" becomes 0, neither matches the cell, so the stored BitIndex is
                    ' restored.
                    _ledGrid.Rows(7).Cells(Me.ErrIndex).Value = FormController.ActiveControl.BitIndex
                    GoTo hail
                End If

                ' is the value conformable with the string range 0 ... 31
                If Not NumBit = Val(_ledGrid.Rows(7).Cells(Me.ErrIndex).Value) Or
                    NumBit < 0 Or
                    NumBit > 31 Then
                    ' Range check: "40" parses and reads back unchanged but exceeds 31, so it is
                    ' restored as well.
                    _ledGrid.Rows(7).Cells(Me.ErrIndex).Value = FormController.ActiveControl.BitIndex
                    GoTo hail
                End If

                ' Only a valid bit index reaches this refresh of the LED fields that depend on the
                ' comparison kind.
                VerificaAttivazioneCampiLedInBaseAtipoDiconfronto(FormController.ActiveControl)

            ' Type 6: potentiometer minimum (row 3), maximum (row 5) and default (row 7), all in
            ' engineering units.
            Case 6

                ' v1 and v2 are the structural minimum and maximum, forced positive and converted
                ' from binary to engineering units through device 0's communication object.
                Dim v1 As Double = AppContext.Devices(0).ECTCommObj.Bintoing_X(AppContext.Devices(0).ECTCommObj.ForcePositive(FormController.ActiveControl.PotMinStrutturale_ING_scaled, FormController.ActiveControl), FormController.ActiveControl)
                Dim v2 As Double = AppContext.Devices(0).ECTCommObj.Bintoing_X(AppContext.Devices(0).ECTCommObj.ForcePositive(FormController.ActiveControl.PotMaxStrutturale_ING_scaled, FormController.ActiveControl), FormController.ActiveControl)


                ' Val always treats a period as the decimal separator, which matches the "." used
                ' when corrected values are written back; each comparison allows tolleranzadouble
                ' of slack.
                Dim valore As Double = Val(Me._potGrid.Rows(3).Cells(Me.ErrIndex).Value)
                ' Order matters: min and max are clamped to the structural limits first, then the
                ' default to min and max, and each correction stops at hail. With limits 0..100, a
                ' min of -5 becomes 0; on a later call, a default of 120 with max 100 becomes 100.
                If (valore + tolleranzadouble) < v1 Then
                    Me._potGrid.Rows(3).Cells(Me.ErrIndex).Value = NUM_to_STRINGA_decimali_significativi(v1, 10, ".")
                    GoTo hail
                End If
                Dim valoreMax As Double = Val(Me._potGrid.Rows(5).Cells(Me.ErrIndex).Value)
                If (valoreMax - tolleranzadouble) > v2 Then
                    Me._potGrid.Rows(5).Cells(Me.ErrIndex).Value = NUM_to_STRINGA_decimali_significativi(v2, 10, ".")
                    GoTo hail
                End If
                Dim valoreDefault As Double = Val(Me._potGrid.Rows(7).Cells(Me.ErrIndex).Value)
                If (valoreDefault + tolleranzadouble) < valore Then
                    Me._potGrid.Rows(7).Cells(Me.ErrIndex).Value = NUM_to_STRINGA_decimali_significativi(valore, 10, ".")
                    GoTo hail
                End If
                If (valoreDefault - tolleranzadouble) > valoreMax Then
                    Me._potGrid.Rows(7).Cells(Me.ErrIndex).Value = NUM_to_STRINGA_decimali_significativi(valoreMax, 10, ".")
                    GoTo hail
                End If

                ' Once the range is valid, the first two conversion choices go to ComboDifference
                ' with rows 10 and 9; any other choice is marked red.
                Select Case CStr(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex).Value)
                    Case CType(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex), DataGridViewComboBoxCell).Items(0)
                        ComboDifference(Me._scalingGrid, 10, 9)
                    Case CType(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex), DataGridViewComboBoxCell).Items(1)
                        ComboDifference(Me._scalingGrid, 10, 9)
                    Case Else
                        'Non previsto
                        CType(Me._scalingGrid.Rows(10).Cells(Me.ErrIndex), DataGridViewComboBoxCell).Style.BackColor = Color.Red
                End Select

            Case 3

            Case 5

        End Select
        ' When the cell in main row 2 is set, each custom setting is reset from its database
        ' counterpart and the grid cells are refreshed to show it; this runs only when no check
        ' above corrected a cell.
        If Me._mainGrid.Rows(2).Cells(Me.ErrIndex).Value Then
            FormController.ActiveControl.CustomTitle = FormController.ActiveControl.DtbTitle(MelriZaCommonModule.ThresholdLevel)
            Me._mainGrid.Rows(8).Cells(Me.ErrIndex).Value = FormController.ActiveControl.CustomTitle
            FormController.ActiveControl.CustomDescription = FormController.ActiveControl.DtbDescription(MelriZaCommonModule.ThresholdLevel)
            Me._mainGrid.Rows(10).Cells(Me.ErrIndex).Value = FormController.ActiveControl.CustomDescription
            ' Scaling rows 2, 6, 4 and 8 show G1, G2, O1 and O2, in that order, with ten
            ' significant decimals.
            Me._scalingGrid.Rows(2).Cells(Me.ErrIndex).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.G1, 10, ".")
            Me._scalingGrid.Rows(6).Cells(Me.ErrIndex).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.G2, 10, ".")
            Me._scalingGrid.Rows(4).Cells(Me.ErrIndex).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.O1, 10, ".")
            Me._scalingGrid.Rows(8).Cells(Me.ErrIndex).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.DtbScaling.O2, 10, ".")

            FormController.ActiveControl.CustomScaling = CType(FormController.ActiveControl.DtbScaling.Clone, ScaleConverter)
            FormController.ActiveControl.CustomConversionANDType = FormController.ActiveControl.DtbConversionANDType
            ' The conversion choice in row 10 is reset to the value shown in row 9.
            Me._scalingGrid.Rows(10).Cells(Me.ErrIndex).Value = Me._scalingGrid.Rows(9).Cells(Me.ErrIndex).Value
            FormController.ActiveControl.CustomFormat = FormController.ActiveControl.DtbFormat
            Me._scalingGrid.Rows(12).Cells(Me.ErrIndex).Value = FormController.ActiveControl.DtbFormat
            FormController.ActiveControl.CustomAuxiliaryText = FormController.ActiveControl.DtbAuxiliaryText
            Me._scalingGrid.Rows(14).Cells(Me.ErrIndex).Value = FormController.ActiveControl.DtbAuxiliaryText


            ' The appearance and potentiometer grids may be absent, so each is refreshed only when
            ' it exists; colours come from the module-wide defaults and are shown as cell back
            ' colours.
            If Not Me._appearanceGrid Is Nothing Then
                FormController.ActiveControl.CustomTitleForeColor = MelriZaCommonModule.MeasureTextColor
                Me._appearanceGrid.Rows(7).Cells(Me.ErrIndex).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomTitleForeColor)
                FormController.ActiveControl.CustomTitleBackColor = MelriZaCommonModule.MeasureBackColor
                Me._appearanceGrid.Rows(9).Cells(Me.ErrIndex).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomTitleBackColor)
                FormController.ActiveControl.CustomValueForecolor = MelriZaCommonModule.ValueTextColor
                Me._appearanceGrid.Rows(3).Cells(Me.ErrIndex).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomValueForecolor)
                FormController.ActiveControl.CustomValueBackcolor = MelriZaCommonModule.ValueBackColor
                Me._appearanceGrid.Rows(5).Cells(Me.ErrIndex).Style.BackColor = GetNETColorFromInt(FormController.ActiveControl.CustomValueBackcolor)
            End If

            If Not Me._potGrid Is Nothing Then
                ' cifre is the byte count the device gives for this potentiometer variable;
                ' together with the signedness of the conversion type, it drives the
                ' binary-to-engineering conversion of the default.
                Dim cifre As Integer = AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(FormController.ActiveControl, AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get).ElfOriented)
                FormController.ActiveControl.CustomDatoDefaultInBinario_positivo = FormController.ActiveControl.DtbDatoDefaultInBinario_positivo
                Me._potGrid.Rows(7).Cells(Me.ErrIndex).Value = NUM_to_STRINGA_decimali_significativi(FormController.ActiveControl.CustomScaling.Bintoing_X(FormController.ActiveControl.CustomDatoDefaultInBinario_positivo, cifre, IsSigned(FormController.ActiveControl.CustomConversionANDType)), 10, ".")
                FormController.ActiveControl.CustomPotSpedDefaultSeDisab = FormController.ActiveControl.DtbPotSpedDefaultSeDisab
                ' Row 9 receives a Boolean, True when the send-default-if-disabled setting equals
                ' 1.
                Me._potGrid.Rows(9).Cells(Me.ErrIndex).Value = FormController.ActiveControl.CustomPotSpedDefaultSeDisab = 1
            End If


        End If

        ' Reached only when no correction jumped to hail.
        RegolaVisibilityCampiCustomSliderInBaseAAbilitazioneGestionePersonalizzata()
hail:
        ' Cleared on every path through hail, so the next validation can run.
        _isValidating = False
    End Sub

#End Region

End Class
End Namespace
