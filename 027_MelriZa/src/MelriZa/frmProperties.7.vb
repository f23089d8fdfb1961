' Copies the values edited in the dialog's four grids (_mainGrid, _limitsGrid, _appearanceGrid,
' _scalingGrid) back onto FormController.ActiveControl. Each Verifica_ routine first asks
' EnabledRow whether its row is active. It then reads the cell in column IndiceColonnaProperty and
' compares it with the control's current value, writing it and setting _hasChanges only when the
' two differ, so _hasChanges builds up across calls. Changes that affect displayed text also reset
' LarghezzaTesto1, LarghezzaTesto2 and LarghezzaTestoV to 0. The gain and offset routines also
' rewrite their cell text to a formatted number.
Imports CalneZa.StringModule

Namespace MelriZa
Partial Public Class frmProperties
	Inherits DevComponents.DotNetBar.Metro.MetroForm

	''' <summary>
	''' Column index that every routine here reads its cell from, so it must point at the value
	''' column before any Verifica_ call runs; being a Byte it spans 0 to 255.
	''' </summary>
	Private IndiceColonnaProperty As Byte




	''' <summary>
	''' Row 0 of _mainGrid holds the device text, which DeviceCatalog resolves to a full path and
	''' compares with DbMisCompleto_get, ignoring case because both sides pass through UCase. An
	''' empty cell skips the whole check, so clearing the cell never clears the stored setting.
	''' </summary>
	Sub Verifica_Dtb()

		If EnabledRow(_mainGrid, 0) Then

			If CType(_mainGrid.Rows(0).Cells(IndiceColonnaProperty).Value, String) <> "" Then

				If Not (UCase(FormController.ActiveControl.DbMisCompleto_get).Equals(UCase(AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(CType(_mainGrid.Rows(0).Cells(IndiceColonnaProperty).Value, String))))) Then
					Dim forma As String
					Dim form2 As String
					Dim id As String

					forma = ""
					form2 = ""
					id = ""
					' The three strings start out empty, so DbMis_set receives empty text for any
					' of them the catalog call does not fill.
					AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(CType(_mainGrid.Rows(0).Cells(IndiceColonnaProperty).Value, String)), forma, form2, id)


					FormController.ActiveControl.DbMis_set(forma, form2, id)
					Me._hasChanges = True

				End If

			End If

		End If

	End Sub
	''' <summary>
	''' Compares against the cell's Tag rather than its displayed Value, so the factory name that
	''' gets stored is the one attached to the cell; a non-zero StrComp result means the two names
	''' differ.
	''' </summary>
	Sub Verifica_Channel()

		If EnabledRow(_mainGrid, 1) Then
			If StrComp(FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName, CType(_mainGrid.Rows(1).Cells(IndiceColonnaProperty).Tag, String)) <> 0 Then
				FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName = CType(_mainGrid.Rows(1).Cells(IndiceColonnaProperty).Tag, String)
				Me._hasChanges = True
			End If
		End If
	End Sub
	''' <summary>
	''' Row 1 of _limitsGrid; a cell holding Nothing is treated as an empty string.
	''' </summary>
	Sub Verifica_RedAlertRanges()

		If EnabledRow(_limitsGrid, 1) Then

			Dim S As String
			If _limitsGrid.Rows(1).Cells(IndiceColonnaProperty).Value Is Nothing Then
				S = ""
			Else
				S = CStr(_limitsGrid.Rows(1).Cells(IndiceColonnaProperty).Value)
			End If


			' If the ranges are Nothing they are first set from an empty string, so the Equals
			' call below has an instance to run on.
			If FormController.ActiveControl.RedAlertRangesValuesArray Is Nothing Then
				FormController.ActiveControl.SetRedAlertRangeValuesFromString("")
			End If

			If Not (FormController.ActiveControl.RedAlertRangesValuesArray.Equals(S)) Then

				FormController.ActiveControl.SetRedAlertRangeValuesFromString(S)
				_hasChanges = True

			End If

		End If

	End Sub
	''' <summary>
	''' Same steps as the red ranges, applied to row 2 of _limitsGrid and the yellow ranges.
	''' </summary>
	Sub Verifica_YellowAlertRanges()
		If EnabledRow(_limitsGrid, 2) Then

			Dim S As String
			If _limitsGrid.Rows(2).Cells(IndiceColonnaProperty).Value Is Nothing Then
				S = ""
			Else
				S = CStr(_limitsGrid.Rows(2).Cells(IndiceColonnaProperty).Value)
			End If


			If FormController.ActiveControl.YellowAlertRangesValuesArray Is Nothing Then
				FormController.ActiveControl.SetYellowAlertRangeValuesFromString("")
			End If

			If Not (FormController.ActiveControl.YellowAlertRangesValuesArray.Equals(S)) Then

				FormController.ActiveControl.SetYellowAlertRangeValuesFromString(S)
				_hasChanges = True

			End If

		End If
	End Sub
	''' <summary>
	''' Same steps as the red ranges, applied to row 3 of _limitsGrid and the OK ranges.
	''' </summary>
	Sub Verifica_OkRanges()
		If EnabledRow(_limitsGrid, 3) Then

			Dim S As String
			If _limitsGrid.Rows(3).Cells(IndiceColonnaProperty).Value Is Nothing Then
				S = ""
			Else
				S = CStr(_limitsGrid.Rows(3).Cells(IndiceColonnaProperty).Value)
			End If

			If FormController.ActiveControl.OkRangesValuesArray Is Nothing Then
				FormController.ActiveControl.SetOkRangeValuesFromString("")
			End If

			If Not (FormController.ActiveControl.OkRangesValuesArray.Equals(S)) Then

				FormController.ActiveControl.SetOkRangeValuesFromString(S)
				_hasChanges = True

			End If

		End If

	End Sub
	''' <summary>
	''' Row 8 of _mainGrid. Both sides are normalised to empty text first, so an empty cell combined
	''' with a CustomTitle of Nothing compares equal and flags no change.
	''' </summary>
	Sub Verifica_CustomTitle()
		If EnabledRow(_mainGrid, 8) Then

			Dim S As String

			If _mainGrid.Rows(8).Cells(IndiceColonnaProperty).Value Is Nothing Then
				S = ""
			Else
				S = CStr(_mainGrid.Rows(8).Cells(IndiceColonnaProperty).Value)
			End If

			If (FormController.ActiveControl.CustomTitle Is Nothing) Then
				FormController.ActiveControl.CustomTitle = ""
			End If

			If Not (FormController.ActiveControl.CustomTitle.Equals(S)) Then

				FormController.ActiveControl.CustomTitle = S

				' A new title resets the three LarghezzaTesto values to 0.
				FormController.ActiveControl.LarghezzaTesto1 = 0
				FormController.ActiveControl.LarghezzaTesto2 = 0
				FormController.ActiveControl.LarghezzaTestoV = 0

				_hasChanges = True

			End If

		End If
	End Sub

	''' <summary>
	''' Same steps as Verifica_CustomTitle, applied to row 10 and CustomDescription.
	''' </summary>
	Sub Verifica_CustomDescription()

		If EnabledRow(_mainGrid, 10) Then

			Dim S As String

			If _mainGrid.Rows(10).Cells(IndiceColonnaProperty).Value Is Nothing Then
				S = ""
			Else
				S = CStr(_mainGrid.Rows(10).Cells(IndiceColonnaProperty).Value)
			End If

			If (FormController.ActiveControl.CustomDescription Is Nothing) Then
				FormController.ActiveControl.CustomDescription = ""
			End If

			If Not (FormController.ActiveControl.CustomDescription.Equals(S)) Then

				FormController.ActiveControl.CustomDescription = S

				FormController.ActiveControl.LarghezzaTesto1 = 0
				FormController.ActiveControl.LarghezzaTesto2 = 0
				FormController.ActiveControl.LarghezzaTestoV = 0

				_hasChanges = True

			End If

		End If

	End Sub
	''' <summary>
	''' The colour is read from the cell's style BackColor and not from its Value, then packed with
	''' RGB as R + G*256 + B*65536; for example R=255, G=128, B=0 gives 255 + 32768 = 33023. The
	''' alpha channel is dropped. Row 3 of _appearanceGrid.
	''' </summary>
	Sub Verifica_ValueForeColor()

		If EnabledRow(_appearanceGrid, 3) Then

			Dim ColoreerroreRicostruito As Integer

			ColoreerroreRicostruito = 0
			ColoreerroreRicostruito = RGB(_appearanceGrid.Rows(3).Cells(IndiceColonnaProperty).Style.BackColor.R, _appearanceGrid.Rows(3).Cells(IndiceColonnaProperty).Style.BackColor.G, _appearanceGrid.Rows(3).Cells(IndiceColonnaProperty).Style.BackColor.B)

			If Not (FormController.ActiveControl.CustomValueForecolor.Equals(ColoreerroreRicostruito)) Then

				FormController.ActiveControl.CustomValueForecolor = ColoreerroreRicostruito

				_hasChanges = True

			End If

		End If

	End Sub
	''' <summary>
	''' Same packing as Verifica_ValueForeColor, applied to row 5 and CustomValueBackcolor.
	''' </summary>
	Sub Verifica_ValueBackColor()

		If EnabledRow(_appearanceGrid, 5) Then

			Dim ColoreerroreRicostruito As Integer

			ColoreerroreRicostruito = 0
			ColoreerroreRicostruito = RGB(_appearanceGrid.Rows(5).Cells(IndiceColonnaProperty).Style.BackColor.R, _appearanceGrid.Rows(5).Cells(IndiceColonnaProperty).Style.BackColor.G, _appearanceGrid.Rows(5).Cells(IndiceColonnaProperty).Style.BackColor.B)

			If Not (FormController.ActiveControl.CustomValueBackcolor.Equals(ColoreerroreRicostruito)) Then

				FormController.ActiveControl.CustomValueBackcolor = ColoreerroreRicostruito

				_hasChanges = True

			End If

		End If

	End Sub
	''' <summary>
	''' Same packing as Verifica_ValueForeColor, applied to row 7 and CustomTitleForeColor.
	''' </summary>
	Sub Verifica_TitleForeColor()

		If EnabledRow(_appearanceGrid, 7) Then

			Dim ColoreerroreRicostruito As Integer

			ColoreerroreRicostruito = 0
			ColoreerroreRicostruito = RGB(_appearanceGrid.Rows(7).Cells(IndiceColonnaProperty).Style.BackColor.R, _appearanceGrid.Rows(7).Cells(IndiceColonnaProperty).Style.BackColor.G, _appearanceGrid.Rows(7).Cells(IndiceColonnaProperty).Style.BackColor.B)

			If Not (FormController.ActiveControl.CustomTitleForeColor.Equals(ColoreerroreRicostruito)) Then

				FormController.ActiveControl.CustomTitleForeColor = ColoreerroreRicostruito

				_hasChanges = True

			End If

		End If

	End Sub
	''' <summary>
	''' Same packing as Verifica_ValueForeColor, applied to row 9 and CustomTitleBackColor.
	''' </summary>
	Sub Verifica_TitleBackColor()

		If EnabledRow(_appearanceGrid, 9) Then

			Dim ColoreerroreRicostruito As Integer

			ColoreerroreRicostruito = 0
			ColoreerroreRicostruito = RGB(_appearanceGrid.Rows(9).Cells(IndiceColonnaProperty).Style.BackColor.R, _appearanceGrid.Rows(9).Cells(IndiceColonnaProperty).Style.BackColor.G, _appearanceGrid.Rows(9).Cells(IndiceColonnaProperty).Style.BackColor.B)

			If Not (FormController.ActiveControl.CustomTitleBackColor.Equals(ColoreerroreRicostruito)) Then

				FormController.ActiveControl.CustomTitleBackColor = ColoreerroreRicostruito

				_hasChanges = True

			End If

		End If

	End Sub


	'Se Restituisce False significa che spretata e non variatapropertyapplicata
	Function Verifica_CustomFont() As Boolean

		' Returns True only when a different font was actually applied to the control; every path
		' that skips the update leaves it False.
		Verifica_CustomFont = False

		If EnabledRow(_appearanceGrid, 1) Then

			' When FormController.ColumnVisibility(1) is True, the font is never applied.
			If Not FormController.ColumnVisibility(1) Then

				Dim NuovoFont As Font

				' The font object is carried in the cell's Tag, so a Tag of Nothing means there is
				' no font to apply.
				NuovoFont = CType(_appearanceGrid.Rows(1).Cells(IndiceColonnaProperty).Tag, Font)

				If Not (IsNothing(NuovoFont)) Then

					Dim flagDiversi As Boolean
					flagDiversi = False

					' A control with no font yet counts as different, so any font from the cell
					' gets applied.
					If FormController.ActiveControl.Fonte Is Nothing Then

						flagDiversi = True

					Else

						If Not FormController.ActiveControl.Fonte.Equals(NuovoFont) Then

							flagDiversi = True

						End If

					End If

					If flagDiversi Then

						FormController.ActiveControl.Fonte = NuovoFont

						FormController.ActiveControl.LarghezzaTesto1 = 0
						FormController.ActiveControl.LarghezzaTesto2 = 0
						FormController.ActiveControl.LarghezzaTestoV = 0


						_hasChanges = True

						Verifica_CustomFont = True

					End If

				End If

			End If

		End If

	End Function
	''' <summary>
	''' Maps the combo text of row 11 to a position: matching Items(0) gives 0 and matching Items(1)
	''' gives 1. Any other text leaves PosizioneText at its Short default of 0, so that text is
	''' applied as position 0.
	''' </summary>
	Sub Verifica_CustomTitlePosition()

		If EnabledRow(_appearanceGrid, 11) Then

			Dim nuovovalore As String
			Dim PosizioneText As Short

			nuovovalore = CStr(_appearanceGrid.Rows(11).Cells(IndiceColonnaProperty).Value)

			If (nuovovalore = CStr(CType(_appearanceGrid.Rows(11).Cells(IndiceColonnaProperty), DataGridViewComboBoxCell).Items(0))) Then
				PosizioneText = 0
			ElseIf (nuovovalore = CStr(CType(_appearanceGrid.Rows(11).Cells(IndiceColonnaProperty), DataGridViewComboBoxCell).Items(1))) Then
				PosizioneText = 1
			End If


			' The combo text is read first, but nothing is applied when
			' FormController.ColumnVisibility(11) is True.
			If Not (FormController.ColumnVisibility(11)) Then

				If Not (FormController.ActiveControl.CustomTitlePosition.Equals(PosizioneText)) Then

					FormController.ActiveControl.CustomTitlePosition = PosizioneText

					FormController.ActiveControl.LarghezzaTesto1 = 0
					FormController.ActiveControl.LarghezzaTesto2 = 0
					FormController.ActiveControl.LarghezzaTestoV = 0

					_hasChanges = True

				End If

			End If

		End If

	End Sub
	''' <summary>
	''' When row 10 of _scalingGrid is enabled, returns what GetConversionTypeAndSetFormatProperties
	''' gives for tipocontrollo, calling it even when the control's value is unchanged; when the row
	''' is disabled, returns the fixed value 512, so callers always get a number.
	''' </summary>
	Function Verifica_CustomConversionType(ByVal tipocontrollo As Integer) As Integer
		If EnabledRow(_scalingGrid, 10) Then

			Dim NuovovaloreROTTO As Integer

			NuovovaloreROTTO = GetConversionTypeAndSetFormatProperties(tipocontrollo)

			If Not (FormController.ActiveControl.CustomConversionANDType.Equals(NuovovaloreROTTO)) Then

				FormController.ActiveControl.CustomConversionANDType = NuovovaloreROTTO

				FormController.ActiveControl.LarghezzaTesto1 = 0
				FormController.ActiveControl.LarghezzaTesto2 = 0
				FormController.ActiveControl.LarghezzaTestoV = 0

				_hasChanges = True

			End If

			Verifica_CustomConversionType = NuovovaloreROTTO
		Else
			Verifica_CustomConversionType = 512
		End If
	End Function


	''' <summary>
	''' Same mapping as Verifica_CustomTitlePosition, applied to row 13, ColumnVisibility(13) and
	''' CustomAuxiliaryTextPosition.
	''' </summary>
	Sub Verifica_CustomAuxiliaryTextPosition()

		If EnabledRow(_appearanceGrid, 13) Then

			Dim nuovovalore As String
			Dim PosizioneText As Short

			nuovovalore = CStr(_appearanceGrid.Rows(13).Cells(IndiceColonnaProperty).Value)

			If (nuovovalore = CStr(CType(_appearanceGrid.Rows(13).Cells(IndiceColonnaProperty), DataGridViewComboBoxCell).Items(0))) Then
				PosizioneText = 0
			ElseIf (nuovovalore = CStr(CType(_appearanceGrid.Rows(13).Cells(IndiceColonnaProperty), DataGridViewComboBoxCell).Items(1))) Then
				PosizioneText = 1
			End If

			If Not (FormController.ColumnVisibility(13)) Then

				If Not (FormController.ActiveControl.CustomAuxiliaryTextPosition.Equals(PosizioneText)) Then

					FormController.ActiveControl.CustomAuxiliaryTextPosition = PosizioneText

					FormController.ActiveControl.LarghezzaTesto1 = 0
					FormController.ActiveControl.LarghezzaTesto2 = 0
					FormController.ActiveControl.LarghezzaTestoV = 0

					_hasChanges = True

				End If

			End If

		End If

	End Sub

	''' <summary>
	''' Row 0 of _scalingGrid; StringaNonNull converts the cell value to text before the comparison.
	''' </summary>
	Sub Verifica_CustomBitSequence()
		If EnabledRow(_scalingGrid, 0) Then

			Dim S As String
			S = StringaNonNull(_scalingGrid.Rows(0).Cells(IndiceColonnaProperty).Value)


			If Not (FormController.ActiveControl.BitSequence.Equals(S)) Then


				' A cell holding Nothing stores empty text.
				If _scalingGrid.Rows(0).Cells(IndiceColonnaProperty).Value Is Nothing Then
					FormController.ActiveControl.BitSequence = ""
				Else
					FormController.ActiveControl.BitSequence = StringaNonNull(_scalingGrid.Rows(0).Cells(IndiceColonnaProperty).Value)


				End If

				' Only LarghezzaTesto1 is reset here, unlike the other text changes, which reset
				' all three.
				FormController.ActiveControl.LarghezzaTesto1 = 0
				_hasChanges = True

			End If

		End If

	End Sub
	''' <summary>
	''' Row 2 of _scalingGrid. Val parses the leading numeric part using '.' as the decimal
	''' separator, so "1.5x" gives 1.5, "1,5" gives 1 and "abc" gives 0.
	''' </summary>
	Sub Verifica_CustomGain1()


		If EnabledRow(_scalingGrid, 2) Then
			Dim nuovovalore As Double
			nuovovalore = Val(_scalingGrid.Rows(2).Cells(IndiceColonnaProperty).Value)

			If Not (FormController.ActiveControl.CustomScaling.G1.Equals(nuovovalore)) Then

				FormController.ActiveControl.CustomScaling.SetG1(nuovovalore)

				_hasChanges = True

			End If

			' Whether or not G1 changed, the cell text is replaced with the result of
			' NUM_to_STRINGA_decimali_significativi for the parsed number (arguments 10 and "."),
			' so the grid shows the value the control received.
			If (NUM_to_STRINGA_decimali_significativi(Val(_scalingGrid.Rows(2).Cells(IndiceColonnaProperty).Value), 10, ".") <> CStr(_scalingGrid.Rows(2).Cells(IndiceColonnaProperty).Value)) Then
				_scalingGrid.Rows(2).Cells(IndiceColonnaProperty).Value = NUM_to_STRINGA_decimali_significativi(Val(_scalingGrid.Rows(2).Cells(IndiceColonnaProperty).Value), 10, ".")
			End If
		End If

	End Sub
	''' <summary>
	''' Same steps as Verifica_CustomGain1, applied to row 6 and G2.
	''' </summary>
	Sub Verifica_CustomGain2()
		If EnabledRow(_scalingGrid, 6) Then

			Dim nuovovalore As Double

			nuovovalore = Val(_scalingGrid.Rows(6).Cells(IndiceColonnaProperty).Value)


			If Not (FormController.ActiveControl.CustomScaling.G2.Equals(nuovovalore)) Then

				FormController.ActiveControl.CustomScaling.SetG2(nuovovalore)

				_hasChanges = True

			End If

			If (NUM_to_STRINGA_decimali_significativi(Val(_scalingGrid.Rows(6).Cells(IndiceColonnaProperty).Value), 10, ".") <> CStr(_scalingGrid.Rows(6).Cells(IndiceColonnaProperty).Value)) Then
				_scalingGrid.Rows(6).Cells(IndiceColonnaProperty).Value = NUM_to_STRINGA_decimali_significativi(Val(_scalingGrid.Rows(6).Cells(IndiceColonnaProperty).Value), 10, ".")
			End If

		End If

	End Sub
	''' <summary>
	''' Same steps as Verifica_CustomGain1, applied to row 4 and O1.
	''' </summary>
	Sub Verifica_CustomOffset1()


		If EnabledRow(_scalingGrid, 4) Then

			Dim nuovovalore As Double
			nuovovalore = Val(_scalingGrid.Rows(4).Cells(IndiceColonnaProperty).Value)


			If Not (FormController.ActiveControl.CustomScaling.O1.Equals(nuovovalore)) Then

				FormController.ActiveControl.CustomScaling.SetO1(nuovovalore)

				_hasChanges = True

			End If

			If (NUM_to_STRINGA_decimali_significativi(Val(_scalingGrid.Rows(4).Cells(IndiceColonnaProperty).Value), 10, ".") <> CStr(_scalingGrid.Rows(4).Cells(IndiceColonnaProperty).Value)) Then
				_scalingGrid.Rows(4).Cells(IndiceColonnaProperty).Value = NUM_to_STRINGA_decimali_significativi(Val(_scalingGrid.Rows(4).Cells(IndiceColonnaProperty).Value), 10, ".")
			End If

		End If

	End Sub
	''' <summary>
	''' Same steps as Verifica_CustomGain1, applied to row 8 and O2.
	''' </summary>
	Sub Verifica_CustomOffset2()

		If EnabledRow(_scalingGrid, 8) Then

			Dim nuovovalore As Double
			nuovovalore = Val(_scalingGrid.Rows(8).Cells(IndiceColonnaProperty).Value)


			If Not (FormController.ActiveControl.CustomScaling.O2.Equals(nuovovalore)) Then

				FormController.ActiveControl.CustomScaling.SetO2(nuovovalore)

				_hasChanges = True

			End If

			If (NUM_to_STRINGA_decimali_significativi(Val(_scalingGrid.Rows(8).Cells(IndiceColonnaProperty).Value), 10, ".") <> CStr(_scalingGrid.Rows(8).Cells(IndiceColonnaProperty).Value)) Then
				_scalingGrid.Rows(8).Cells(IndiceColonnaProperty).Value = NUM_to_STRINGA_decimali_significativi(Val(_scalingGrid.Rows(8).Cells(IndiceColonnaProperty).Value), 10, ".")
			End If

		End If

	End Sub


End Class
End Namespace
