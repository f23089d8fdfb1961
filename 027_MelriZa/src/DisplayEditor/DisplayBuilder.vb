' Binds one display control to a calibration variable. It first resolves the calibration type for
' the current form, then requires exactly one matching row in the values table. From that row and
' its linked scaling, formula, increment and shared-axis rows it copies titles, limits, sizes and
' scaling. Single-value controls receive these directly, while BP and CUt array controls keep
' detached row copies and ScaleConverter objects in MelriZaCommonModule.FormStates(FormIndex). The
' device's ElfOriented flag decides whether rows are matched by factory name and absolute address
' or by byte offset inside the selected table. A False return leaves earlier steps in place, such
' as the device name, loaded parameters, the adopted descriptor and Modified.
Imports TalvaLor
Imports TalvaLor.GeneralFunctions
Imports GallaNor
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.EvneZa

Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid

Imports TalvaLor.CtrlWinClass
Imports CalneZa.StringModule
Imports GallaNor.ExceptionModule
Imports GallaNor.WinClassAC.ListAC_ECT
Imports TalvaLor.ECTDeviceClass
Imports MelriZaCommon

Namespace DisplayEditor
Partial Friend Class DisplayController

#Region "   TryLoadCalibration()"
	''' <summary>
	''' Returns True only after the control and form state have been filled. valuesTable holds the
	''' candidate variable rows, while calibrationData supplies the CalibrationTypes,
	''' CalibrationScalings, CalibrationFormulas, Increments and CalibrationSharedAxes tables used
	''' for every lookup below.
	''' </summary>
	Public Function TryLoadCalibration(ByVal ownerForm As Form, ByRef ctrl As TalvaLor.CtrlWinClass, ByVal valuesTable As DataTable, ByVal calibrationData As DataSet, ByVal deviceKey As String) As Boolean
		Dim windowTitle As String
		Dim baseAddress As Long
		Dim typeRows As DataRow()
		Dim tableStartAddress As ULong
		Dim valueRows As DataRow()
		Dim categoryRows As DataRow()
		Dim categoryCount As Integer
		Dim extension As String
		Dim selectedType As String
		Dim factoryName As String
		Dim filter As String
		Dim offsetByte As Integer
		Dim offsetFilter As String
		Dim mainDevice, baseForm, completeForm As String
		Dim scalingRows As DataRow()
		Dim gain1 As Double
		Dim offset1 As Double
		Dim gain2 As Double
		Dim offset2 As Double
		Dim gain3 As Double
		Dim offset3 As Double
		Dim formulaRows As DataRow()
		Dim formulaParam1 As Double
		Dim formulaParam2 As Double
		Dim breakpointType As Integer
		Dim bpValueScalingRows As DataRow()
		Dim prefix As String
		Dim bpValueFormulaRows As DataRow()
		Dim bpValueParam1 As Double
		Dim bpValueParam2 As Double
		Dim bpValueScaling As ScaleConverter
		Dim bpIncrementRows As DataRow()
		Dim bpSharedAxisRows As DataRow()
		Dim bpAxisScalingRows As DataRow()
		Dim bpAxisFormulaRows As DataRow()
		Dim bpAxisParam1 As Double
		Dim bpAxisParam2 As Double
		Dim bpAxisScaling As ScaleConverter
		Dim mapType As Integer
		Dim mapValueScalingRows As DataRow()
		Dim mapValueFormulaRows As DataRow()
		Dim mapValueParam1 As Double
		Dim mapValueParam2 As Double
		Dim mapValueScaling As ScaleConverter
		Dim mapIncrementRows As DataRow()
		Dim mapAxis1SharedRows As DataRow()
		Dim mapAxis1ScalingRows As DataRow()
		Dim mapAxis1FormulaRows As DataRow()
		Dim mapAxis1Param1 As Double
		Dim mapAxis1Param2 As Double
		Dim mapAxis1Scaling As ScaleConverter
		Dim mapAxis2SharedRows As DataRow()
		Dim mapAxis2ScalingRows As DataRow()
		Dim mapAxis2FormulaRows As DataRow()
		Dim mapAxis2Param1 As Double
		Dim mapAxis2Param2 As Double
		' An empty key returns before any form state or control is touched.
		If deviceKey = "" Then
			Return False
		End If
		' Devicename is written before any lookup is validated, so it stays changed even if a
		' later check returns False.
		MelriZaCommonModule.FormStates(FormIndex).Base.Devicename = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(deviceKey).GetDeviceKeyWithOrWithoutMultiDeviceId
		windowTitle = App.DeviceStatus.CalibrationTools.GetWindowTitle(ctrl)
		ApplicationRuntime.PollingModule.LoadDeviceParameters(FormIndex, windowTitle)
		' baseAddress stays 0 for non-ELF devices. For ELF devices it becomes the type row's
		' Address and is later subtracted from the variable's address to get its offset.
		baseAddress = 0
		' The descriptor is first matched by exact ID. Only when nothing matches is the type
		' resolved through the descriptor's category.
		typeRows = calibrationData.Tables("CalibrationTypes").Select("ID = '" & MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor & "'")
		If typeRows.Length = 0 Then
			categoryRows = calibrationData.Tables("CalibrationTypes").Select("Category = " & MelriZaCommonModule.FormStates(FormIndex).Base.DescriptorCategory.ToString)
			categoryCount = categoryRows.Length
			' With no type in the category, no descriptor can be chosen and binding fails.
			If categoryCount = 0 Then
				Return False
			ElseIf categoryCount = 1 Then
				' A single candidate is adopted without asking the user. Modified marks the
				' descriptor change.
				MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor = CStr(categoryRows(0).Item("ID"))
				typeRows = calibrationData.Tables("CalibrationTypes").Select("ID = '" & MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor & "'")
				Modified = True
			ElseIf categoryCount > 1 Then
				' Several candidates go to a selection dialog whose extension depends on the
				' category: LookUp1D gives .LDS, LookUp2D gives .CDS, and any other category gives
				' .DES.
				Select Case MelriZaCommonModule.FormStates(FormIndex).Base.DescriptorCategory
					Case CategorieCalibrazione.LookUp1D
						extension = ".LDS"
					Case CategorieCalibrazione.LookUp2D
						extension = ".CDS"
					Case Else
						extension = ".DES"
				End Select
				selectedType = ""
				' If the dialog does not return OK, Descriptor and typeRows stay unchanged.
				' typeRows is then still empty, and the check below returns False.
				If SelectCalibrationType(MelriZaCommonModule.FormStates(FormIndex).Base.DescriptorCategory, MelriZaCommonModule.FormStates(FormIndex).Base.Calibration1BasedIndex, extension, "", selectedType, calibrationData, FormIndex, ctrl.VarAddressAndSize.VarSource.FactoryName, "") = Windows.Forms.DialogResult.OK Then
					MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor = selectedType
					typeRows = calibrationData.Tables("CalibrationTypes").Select("ID = '" & MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor & "'")
					Modified = True
				End If
			End If
		End If
		If typeRows.Length = 0 Then
			Return False
		End If
		' This ElfOriented test, like the one before the value filter, reads the control's current
		' base device. The control is switched to deviceKey only after the value row has been
		' validated.
		If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get).ElfOriented Then
			' Only the first type row's Address is used. It is read as text through
			' ValTollerante_EsaDecSeparatori.
			baseAddress = CLng(ValTollerante_EsaDecSeparatori(CStr(typeRows(0).Item("Address")), False))
		End If
		' Captured here for the non-ELF branch, where the final address is this table start plus
		' the control's CalibrationOffset.
		tableStartAddress = MelriZaCommonModule.FormStates(FormIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue
		' Formula variables are loaded once per form state and reused by every GetFormulaScaling
		' call below. If LoadFormulas reports failure, FormuleCaricate stays False, and the next
		' call retries with a fresh dictionary.
		If MelriZaCommonModule.FormStates(FormIndex).FormuleCaricate = False Then
			MelriZaCommonModule.FormStates(FormIndex).ListaVariabiliFormule = New Dictionary(Of String, CalibrationValueStructureAndContent)
			MelriZaCommonModule.FormStates(FormIndex).FormuleCaricate = LoadFormulas(ownerForm, MelriZaCommonModule.FormStates(FormIndex).ListaVariabiliFormule, MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor)
		End If
		' Starts empty so that both branches end in the same single-row check.
		valueRows = New DataRow() {}
		If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get).ElfOriented Then
			' ELF devices match variables by FactoryName and descriptor. Validated=true is added
			' only when that column exists. Open=True is added only when the column exists and the
			' device state reports encryption.
			factoryName = ctrl.VarAddressAndSize.VarSource.FactoryName
			filter = "(FactoryName='" & factoryName & "')" & " AND (" & "CalibrationTypeID='" & MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor & "'" & ")"
			If valuesTable.Columns.Contains("Validated") Then
				filter += " AND " & "(" & "Validated" & "=true" & ")"
			End If
			If valuesTable.Columns.Contains("Open") Then
				If MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
					filter += " AND " & "(" & "Open" & " = True" & ")"
				End If
			End If
			valueRows = valuesTable.Select(filter)
			' The selected rows and factory name go through RiduciRigheInBaseACase2 before the
			' single-row check runs.
			RiduciRigheInBaseACase2(valueRows, "FactoryName", factoryName, True)
		Else
			' Non-ELF devices match by the control's byte offset inside the table instead of by
			' name. Validated is not filtered here.
			offsetByte = CInt(ctrl.VarAddressAndSize.VarSource.CalibrationOffset)
			offsetFilter = "(OffsetByte=" & offsetByte & ")" & " AND (" & "CalibrationTypeID='" & MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor & "'" & ")"
			If valuesTable.Columns.Contains("Open") Then
				If MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
					offsetFilter += " AND " & "(" & "Open" & " = True" & ")"
				End If
			End If
			valueRows = valuesTable.Select(offsetFilter)
		End If
		' Exactly one row is required, so no match and ambiguous matches both fail.
		If valueRows.Length <> 1 Then
			Return False
		End If
		' From here on the control is modified. Later ElfOriented checks read the device set here.
		ctrl.DbMisBasePuro_set(deviceKey)
		ctrl.CtrlAggiornabile = True
		mainDevice = ""
		baseForm = ""
		completeForm = ""
		' The three names are filled by the catalog call through ByRef arguments and then passed
		' to the control together.
		AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(MelriZaCommonModule.FormStates(FormIndex).Base.DeviceCompleFileName_full, mainDevice, baseForm, completeForm)
		ctrl.DbMis_set(mainDevice, baseForm, completeForm)
		' Single values (Vatt, TuC) are configured on the control itself. BP and CUt keep their
		' row data and converters in the form state.
		Select Case ctrl.tipo
			Case TTipo.Vatt, TTipo.TuC
				With valueRows(0)
					' The conversion code starts at 0 and becomes 256 for signed rows. The direct
					' 1D types then overwrite it with 1024. For example, Signed=True with
					' Type=BreakPoint1Direct gives 256, then 1024, so the signed value is not
					' combined in.
					ctrl.DtbConversionANDType = 0
					If CBool(.Item("Signed")) = True Then
						ctrl.DtbConversionANDType = 256
					End If
					Select Case CInt(.Item("Type"))
						Case VariableType.BreakPoint1Direct, VariableType.LookUp1DDirect
							ctrl.DtbConversionANDType = 1024
					End Select
					' ELFVarType is optional in the values table and defaults to 0 when the column
					' is absent.
					If valueRows(0).Table.Columns.Contains("ELFVarType") Then
						ctrl.DtbELFVarType = CByte(valueRows(0).Item("ELFVarType"))
					Else
						ctrl.DtbELFVarType = 0
					End If
					' Each Custom* property starts as a copy of its Dtb* counterpart.
					ctrl.CustomConversionANDType = ctrl.DtbConversionANDType
					' Only entries 0 and 1 of DtbTitle and DtbDescription are filled, from
					' VarNameL0/DescL0 and VarNameL1/DescL1. ThresholdLevel must therefore be 0 or
					' 1 to pick a filled entry.
					ctrl.DtbTitle(0) = CStr(.Item("VarNameL" & Trim(Str(0))))
					ctrl.DtbDescription(0) = CStr(.Item("DescL" & Trim(Str(0))))
					ctrl.DtbTitle(1) = CStr(.Item("VarNameL" & Trim(Str(1))))
					ctrl.DtbDescription(1) = CStr(.Item("DescL" & Trim(Str(1))))
					ctrl.CustomTitle = ctrl.DtbTitle(MelriZaCommonModule.ThresholdLevel)
					ctrl.CustomDescription = ctrl.DtbDescription(MelriZaCommonModule.ThresholdLevel)
					ctrl.DtbFormat = CStr(.Item("Var_Format"))
					ctrl.CustomFormat = ctrl.DtbFormat
					'stringa calibration scaling
					scalingRows = calibrationData.Tables("CalibrationScalings").Select("(" & "ID" & "='" & CStr(.Item("Var_ScalingID")) & "')")
					If scalingRows.Length > 0 Then
						gain1 = CDbl(scalingRows(0).Item("G1"))
						offset1 = CDbl(scalingRows(0).Item("O1"))
						gain2 = CDbl(scalingRows(0).Item("G2"))
						offset2 = CDbl(scalingRows(0).Item("O2"))
						' G3 and O3 are optional columns that default to gain 1 and offset 0, so
						' scaling tables without them still load.
						gain3 = 1
						offset3 = 0
						If scalingRows(0).Table.Columns.Contains("G3") Then
							gain3 = CDbl(scalingRows(0).Item("G3"))
						Else
							gain3 = 1
						End If
						If scalingRows(0).Table.Columns.Contains("O3") Then
							offset3 = CDbl(scalingRows(0).Item("O3"))
						Else
							offset3 = 0
						End If
						ctrl.DtbScaling = New ScaleConverter(gain1, offset1, gain2, offset2, gain3, offset3, 1, 0, 0, 0, 0)
						' The clone lets CustomScaling be edited without changing DtbScaling.
						ctrl.CustomScaling = ctrl.DtbScaling.Clone
					End If
					' A formula applies only when exactly one row matches both Var_FormulaID and
					' the current descriptor. GetFormulaScaling then writes into ctrl.DtbScaling
					' using the loaded formula variables and NByteSingleValue. CustomScaling is
					' re-cloned so the two still agree.
					If valuesTable.DataSet.Tables.Contains("CalibrationFormulas") Then
						formulaRows = calibrationData.Tables("CalibrationFormulas").Select("(" & "ID" & "='" & CStr(.Item("Var_FormulaID")) & "') AND (" & "CalibrationTypeID" & "='" & MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor & "')")
						If formulaRows.Length = 1 Then
							GetFormulaScaling(CStr(formulaRows(0).Item("Formula")), MelriZaCommonModule.FormStates(FormIndex).ListaVariabiliFormule, CInt(.Item("NByteSingleValue")), formulaParam1, formulaParam2, ctrl.DtbScaling)
							ctrl.CustomScaling = ctrl.DtbScaling.Clone
						End If
					End If
					' The edit limits are copied into both the Dtb and the Custom TEXTCONTROL
					' limits.
					ctrl.DtbLimMinimum_ING_scaled = CDbl(.Item("Var_MinEdit"))
					ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled = ctrl.DtbLimMinimum_ING_scaled
					ctrl.DtbLimMaximum_ING_scaled = CDbl(.Item("Var_MaxEdit"))
					ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled = ctrl.DtbLimMaximum_ING_scaled
					ctrl.DtbNByte = CInt(.Item("NByte"))
					' For ELF devices the variable source's designed and custom sizes follow the
					' row's NByte, in the slot chosen by IsGridVisible.
					If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get).ElfOriented Then
						ctrl.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) = ctrl.DtbNByte
						ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = ctrl.DtbNByte
					End If
					ctrl.DtbAuxiliaryText = CStr(.Item("Var_Unit"))
					ctrl.CustomAuxiliaryText = ctrl.DtbAuxiliaryText
					' Colours, positions and font come from module defaults, not from the row.
					ctrl.CustomTitleForeColor = MelriZaCommonModule.MeasureTextColor
					ctrl.CustomTitleBackColor = MelriZaCommonModule.MeasureBackColor
					ctrl.CustomValueForecolor = MelriZaCommonModule.ValueTextColor
					ctrl.CustomValueBackcolor = MelriZaCommonModule.ValueBackColor
					ctrl.CustomTitlePosition = 1
					ctrl.CustomAuxiliaryTextPosition = 1
					ctrl.Fonte = MelriZaCommonModule.FontDefaultNew
				End With
			Case TTipo.BP
				ctrl.DtbTitle(0) = CStr(valueRows(0).Item("VarNameL" & Trim(Str(0))))
				ctrl.DtbDescription(0) = CStr(valueRows(0).Item("DescL" & Trim(Str(0))))
				ctrl.DtbTitle(1) = CStr(valueRows(0).Item("VarNameL" & Trim(Str(1))))
				ctrl.DtbDescription(1) = CStr(valueRows(0).Item("DescL" & Trim(Str(1))))
				ctrl.CustomTitle = ctrl.DtbTitle(MelriZaCommonModule.ThresholdLevel)
				ctrl.CustomDescription = ctrl.DtbDescription(MelriZaCommonModule.ThresholdLevel)
				' NewRow gives a row with valuesTable's schema that is not added to the table.
				' Copying a clone of ItemArray gives the form state its own values, so changing
				' the copy does not change the source row.
				MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementValuesDataRow = valuesTable.NewRow()
				MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementValuesDataRow.ItemArray = CType(valueRows(0).ItemArray.Clone, Object())
				' The row type sets two flags. Point-associated types read their axis from
				' CalibrationSharedAxes, and BreakPoint2/BreakPoint2Direct mark a virtual
				' breakpoint that gets no axis scaling here.
				breakpointType = CInt(valueRows(0).Item("Type"))
				Select Case breakpointType
					Case VariableType.PuntiAssociatiLurk, VariableType.PuntiAssociatiBP, VariableType.PuntiAssociatiBPDirect
						MelriZaCommonModule.FormStates(FormIndex).CalibrationSharedAxesBased = True
					Case Else
						MelriZaCommonModule.FormStates(FormIndex).CalibrationSharedAxesBased = False
				End Select
				Select Case breakpointType
					Case VariableType.BreakPoint2, VariableType.BreakPoint2Direct
						MelriZaCommonModule.FormStates(FormIndex).VirtualBP = True
					Case Else
						MelriZaCommonModule.FormStates(FormIndex).VirtualBP = False
				End Select
				' The first scaling match is indexed directly, so Var_ScalingID must resolve to at
				' least one CalibrationScalings row.
				bpValueScalingRows = calibrationData.Tables("CalibrationScalings").Select("(" & "ID" & "='" & CStr(valueRows(0).Item("Var_ScalingID")) & "')")
				MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScalingVObject = New ScaleConverter(bpValueScalingRows(0))
				' When exactly one formula matches, a detached copy of it is kept and the
				' formula-derived converter replaces the table scaling for the values.
				If valuesTable.DataSet.Tables.Contains("CalibrationFormulas") Then
					bpValueFormulaRows = calibrationData.Tables("CalibrationFormulas").Select("(" & "ID" & "='" & CStr(valueRows(0).Item("Var_FormulaID")) & "') AND (" & "CalibrationTypeID" & "='" & MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor & "')")
					If bpValueFormulaRows.Length = 1 Then
						MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementFormulaVDataRow = calibrationData.Tables("CalibrationFormulas").NewRow
						MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementFormulaVDataRow.ItemArray = CType(bpValueFormulaRows(0).ItemArray.Clone, Object())
						bpValueScaling = New ScaleConverter
						GetFormulaScaling(CStr(bpValueFormulaRows(0).Item("Formula")), MelriZaCommonModule.FormStates(FormIndex).ListaVariabiliFormule, CInt(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementValuesDataRow.Item("NByteSingleValue")), bpValueParam1, bpValueParam2, bpValueScaling)
						If MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScalingVObject IsNot Nothing Then
							MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScalingVObject = bpValueScaling.Clone
						End If
					End If
				End If
				' An increment row is copied only when exactly one row matches Var_IncrementID.
				If valuesTable.DataSet.Tables.Contains("Increments") Then
					bpIncrementRows = calibrationData.Tables("Increments").Select("(" & "ID" & "='" & CStr(valueRows(0).Item("Var_IncrementID")) & "')")
					If bpIncrementRows.Length = 1 Then
						MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementIncrementVDataRow = calibrationData.Tables("Increments").NewRow
						MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementIncrementVDataRow.ItemArray = CType(bpIncrementRows(0).ItemArray.Clone, Object())
					End If
				End If
				prefix = "BreakPoint1_"
				' Shared-axis types take their axis from the CalibrationSharedAxes row named by
				' BreakPoint1_FactoryName. No match fails, with the values row already stored.
				' Otherwise the axis row is a copy of the values row. In both cases the axis is
				' read through BreakPoint1_ columns.
				If MelriZaCommonModule.FormStates(FormIndex).CalibrationSharedAxesBased = True Then
					bpSharedAxisRows = New DataRow() {}
					bpSharedAxisRows = calibrationData.Tables("CalibrationSharedAxes").Select("FactoryName='" & CStr(valueRows(0).Item(prefix & "FactoryName")) & "'")
					If bpSharedAxisRows.Length = 0 Then
						Return False
					End If
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1DataRow = valuesTable.NewRow
					CopyMatchingColumns(bpSharedAxisRows(0), MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1DataRow)
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1Prefix = "BreakPoint1_"
				Else
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1DataRow = valuesTable.NewRow
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1DataRow.ItemArray = CType(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementValuesDataRow.ItemArray.Clone, Object())
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1Prefix = "BreakPoint1_"
				End If
				' A virtual breakpoint skips this block, so Scaling1Object keeps whatever it held
				' before.
				If MelriZaCommonModule.FormStates(FormIndex).VirtualBP = False Then
					' The axis scaling and formula are found through the prefixed ScalingID and
					' FormulaID columns. NByteSingleValue is read unprefixed from the axis row.
					bpAxisScalingRows = calibrationData.Tables("CalibrationScalings").Select("(" & "ID" & "='" & CStr(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1DataRow.Item(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1Prefix & "ScalingID")) & "')")
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScaling1Object = New ScaleConverter(bpAxisScalingRows(0))
					If valuesTable.DataSet.Tables.Contains("CalibrationFormulas") Then
						bpAxisFormulaRows = calibrationData.Tables("CalibrationFormulas").Select("(" & "ID" & "='" & CStr(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1DataRow.Item(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1Prefix & "FormulaID")) & "') AND (" & "CalibrationTypeID" & "='" & MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor & "')")
						If bpAxisFormulaRows.Length = 1 Then
							MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementFormula1DataRow = calibrationData.Tables("CalibrationFormulas").NewRow
							MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementFormula1DataRow.ItemArray = CType(bpAxisFormulaRows(0).ItemArray.Clone, Object())
							bpAxisScaling = New ScaleConverter
							GetFormulaScaling(CStr(bpAxisFormulaRows(0).Item("Formula")), MelriZaCommonModule.FormStates(FormIndex).ListaVariabiliFormule, CInt(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1DataRow.Item("NByteSingleValue")), bpAxisParam1, bpAxisParam2, bpAxisScaling)
							If MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScaling1Object IsNot Nothing Then
								MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScaling1Object = bpAxisScaling.Clone
							End If
						End If
					End If
				End If
			' CUt follows the BP pattern for the values and the first axis, then adds a second
			' axis.
			Case TTipo.CUt
				ctrl.DtbTitle(0) = CStr(valueRows(0).Item("VarNameL" & Trim(Str(0))))
				ctrl.DtbDescription(0) = CStr(valueRows(0).Item("DescL" & Trim(Str(0))))
				ctrl.DtbTitle(1) = CStr(valueRows(0).Item("VarNameL" & Trim(Str(1))))
				ctrl.DtbDescription(1) = CStr(valueRows(0).Item("DescL" & Trim(Str(1))))
				ctrl.CustomTitle = ctrl.DtbTitle(MelriZaCommonModule.ThresholdLevel)
				ctrl.CustomDescription = ctrl.DtbDescription(MelriZaCommonModule.ThresholdLevel)
				MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementValuesDataRow = valuesTable.NewRow()
				MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementValuesDataRow.ItemArray = CType(valueRows(0).ItemArray.Clone, Object())
				mapType = CInt(valueRows(0).Item("Type"))
				' Point-associated map types read both axes from CalibrationSharedAxes.
				' BreakPoint3CDS types are treated as virtual breakpoints.
				Select Case mapType
					Case VariableType.MappaPuntiAssociatiCDS, VariableType.MappaPuntiAssociatiDirectCDS, VariableType.MappaPuntiAssociatiDirectCDSLurk
						MelriZaCommonModule.FormStates(FormIndex).CalibrationSharedAxesBased = True
					Case Else
						MelriZaCommonModule.FormStates(FormIndex).CalibrationSharedAxesBased = False
				End Select
				Select Case mapType
					Case VariableType.BreakPoint3CDS, VariableType.BreakPoint3CDSLurk
						MelriZaCommonModule.FormStates(FormIndex).VirtualBP = True
					Case Else
						MelriZaCommonModule.FormStates(FormIndex).VirtualBP = False
				End Select
				' As for BP, Var_ScalingID must resolve to a scaling row, because the first match
				' is indexed directly.
				mapValueScalingRows = calibrationData.Tables("CalibrationScalings").Select("(" & "ID" & "='" & CStr(valueRows(0).Item("Var_ScalingID")) & "')")
				MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScalingVObject = New ScaleConverter(mapValueScalingRows(0))
				If valuesTable.DataSet.Tables.Contains("CalibrationFormulas") Then
					mapValueFormulaRows = calibrationData.Tables("CalibrationFormulas").Select("(" & "ID" & "='" & CStr(valueRows(0).Item("Var_FormulaID")) & "') AND (" & "CalibrationTypeID" & "='" & MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor & "')")
					If mapValueFormulaRows.Length = 1 Then
						MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementFormulaVDataRow = calibrationData.Tables("CalibrationFormulas").NewRow
						MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementFormulaVDataRow.ItemArray = CType(mapValueFormulaRows(0).ItemArray.Clone, Object())
						mapValueScaling = New ScaleConverter
						GetFormulaScaling(CStr(mapValueFormulaRows(0).Item("Formula")), MelriZaCommonModule.FormStates(FormIndex).ListaVariabiliFormule, CInt(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementValuesDataRow.Item("NByteSingleValue")), mapValueParam1, mapValueParam2, mapValueScaling)
						If MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScalingVObject IsNot Nothing Then
							MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScalingVObject = mapValueScaling.Clone
						End If
					End If
				End If
				If valuesTable.DataSet.Tables.Contains("Increments") Then
					' The increment lookup runs only when Var_IncrementID, read through
					' StringaNonNull, is not empty, and only when exactly one row matches.
					If StringaNonNull(valueRows(0).Item("Var_IncrementID")) <> "" Then
						mapIncrementRows = calibrationData.Tables("Increments").Select("(" & "ID" & "='" & CStr(valueRows(0).Item("Var_IncrementID")) & "')")
						If mapIncrementRows.Length = 1 Then
							MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementIncrementVDataRow = calibrationData.Tables("Increments").NewRow
							MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementIncrementVDataRow.ItemArray = CType(mapIncrementRows(0).ItemArray.Clone, Object())
						End If
					End If
				End If
				' The first axis row is chosen by BreakPoint1_FactoryName, as in the BP branch.
				If MelriZaCommonModule.FormStates(FormIndex).CalibrationSharedAxesBased = True Then
					mapAxis1SharedRows = New DataRow() {}
					mapAxis1SharedRows = calibrationData.Tables("CalibrationSharedAxes").Select("FactoryName='" & CStr(valueRows(0).Item("BreakPoint1_FactoryName")) & "'")
					If mapAxis1SharedRows.Length = 0 Then
						Return False
					End If
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1DataRow = valuesTable.NewRow
					CopyMatchingColumns(mapAxis1SharedRows(0), MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1DataRow)
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1Prefix = "BreakPoint1_"
				Else
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1DataRow = valuesTable.NewRow
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1DataRow.ItemArray = CType(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementValuesDataRow.ItemArray.Clone, Object())
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1Prefix = "BreakPoint1_"
				End If
				' The first axis scaling comes from its prefixed ScalingID, and a formula replaces
				' it when exactly one formula matches that axis and the current descriptor.
				If MelriZaCommonModule.FormStates(FormIndex).VirtualBP = False Then
					mapAxis1ScalingRows = calibrationData.Tables("CalibrationScalings").Select("(" & "ID" & "='" & CStr(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1DataRow.Item(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1Prefix & "ScalingID")) & "')")
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScaling1Object = New ScaleConverter(mapAxis1ScalingRows(0))
					If valuesTable.DataSet.Tables.Contains("CalibrationFormulas") Then
						mapAxis1FormulaRows = calibrationData.Tables("CalibrationFormulas").Select("(" & "ID" & "='" & CStr(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1DataRow.Item(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1Prefix & "FormulaID")) & "') AND (" & "CalibrationTypeID" & "='" & MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor & "')")
						If mapAxis1FormulaRows.Length = 1 Then
							MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementFormula1DataRow = calibrationData.Tables("CalibrationFormulas").NewRow
							MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementFormula1DataRow.ItemArray = CType(mapAxis1FormulaRows(0).ItemArray.Clone, Object())
							mapAxis1Scaling = New ScaleConverter
							GetFormulaScaling(CStr(mapAxis1FormulaRows(0).Item("Formula")), MelriZaCommonModule.FormStates(FormIndex).ListaVariabiliFormule, CInt(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp1DataRow.Item("NByteSingleValue")), mapAxis1Param1, mapAxis1Param2, mapAxis1Scaling)
							If MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScaling1Object IsNot Nothing Then
								MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScaling1Object = mapAxis1Scaling.Clone
							End If
						End If
					End If
				Else
					' A virtual breakpoint gets a converter with fixed constructor arguments
					' instead of a table lookup, so Scaling1Object is always reset in this branch.
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScaling1Object = New ScaleConverter(1, 0, 0, 1, 1, 0, 1, 0, 0, 0, 0)
				End If
				' The second axis's shared row is chosen by BreakPoint2_FactoryName but is still
				' read through BreakPoint1_ columns. The non-shared copy of the values row is read
				' through BreakPoint2_ columns.
				If MelriZaCommonModule.FormStates(FormIndex).CalibrationSharedAxesBased = True Then
					mapAxis2SharedRows = New DataRow() {}
					mapAxis2SharedRows = calibrationData.Tables("CalibrationSharedAxes").Select("FactoryName='" & CStr(valueRows(0).Item("BreakPoint2_FactoryName")) & "'")
					If mapAxis2SharedRows.Length = 0 Then
						Return False
					End If
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp2DataRow = valuesTable.NewRow
					CopyMatchingColumns(mapAxis2SharedRows(0), MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp2DataRow)
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp2Prefix = "BreakPoint1_"
				Else
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp2DataRow = valuesTable.NewRow
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp2DataRow.ItemArray = CType(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementValuesDataRow.ItemArray.Clone, Object())
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp2Prefix = "BreakPoint2_"
				End If
				' The second axis mirrors the first: scaling comes from its prefixed ScalingID,
				' and a formula replaces it when exactly one formula matches that axis and the
				' current descriptor.
				If MelriZaCommonModule.FormStates(FormIndex).VirtualBP = False Then
					mapAxis2ScalingRows = calibrationData.Tables("CalibrationScalings").Select("(" & "ID" & "='" & CStr(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp2DataRow.Item(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp2Prefix & "ScalingID")) & "')")
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScaling2Object = New ScaleConverter(mapAxis2ScalingRows(0))
					If valuesTable.DataSet.Tables.Contains("CalibrationFormulas") Then
						mapAxis2FormulaRows = calibrationData.Tables("CalibrationFormulas").Select("(" & "ID" & "='" & CStr(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp2DataRow.Item(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp2Prefix & "FormulaID")) & "') AND (" & "CalibrationTypeID" & "='" & MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor & "')")
						If mapAxis2FormulaRows.Length = 1 Then
							MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementFormula2DataRow = calibrationData.Tables("CalibrationFormulas").NewRow
							MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementFormula2DataRow.ItemArray = CType(mapAxis2FormulaRows(0).ItemArray.Clone, Object())
							Dim mapAxis2Scaling As New ScaleConverter
							GetFormulaScaling(CStr(mapAxis2FormulaRows(0).Item("Formula")), MelriZaCommonModule.FormStates(FormIndex).ListaVariabiliFormule, CInt(MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementBp2DataRow.Item("NByteSingleValue")), mapAxis2Param1, mapAxis2Param2, mapAxis2Scaling)
							If MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScaling2Object IsNot Nothing Then
								MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScaling2Object = mapAxis2Scaling.Clone
							End If
						End If
					End If
				Else
					' The same fixed converter as the first axis, so Scaling2Object is always
					' reset for virtual breakpoints.
					MelriZaCommonModule.FormStates(FormIndex).CalibrationArrayElementScaling2Object = New ScaleConverter(1, 0, 0, 1, 1, 0, 1, 0, 0, 0, 0)
				End If
		End Select
		' ELF devices derive the offset from absolute addresses. For example, a row Address of
		' 4160 and a type Address of 4096 give CalibrationOffset 64, and the full address is 4160
		' itself.
		If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get).ElfOriented Then
			' ULong minus Long is evaluated as Decimal in Visual Basic, so a row address below
			' baseAddress produces a negative offset rather than wrapping around.
			ctrl.VarAddressAndSize.VarSource.CalibrationOffset = CLng(CULng(ValTollerante_EsaDecSeparatori(CStr(valueRows(0).Item("Address")), False)) - baseAddress)
			ctrl.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).SetAddress(CULng(ValTollerante_EsaDecSeparatori(CStr(valueRows(0).Item("Address")), False)))
		Else
			' Non-ELF devices keep their existing offset and add it to the selected table's start.
			' For example, a start of 8192 plus an offset of 64 gives 8256. The sum is evaluated
			' as Decimal, so a negative total raises OverflowException in CULng.
			ctrl.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).SetAddress(CULng(tableStartAddress + ctrl.VarAddressAndSize.VarSource.CalibrationOffset))
		End If
		' UMisEn is set only on the success path, just before True is returned.
		ctrl.UMisEn = 1
		Return True
	End Function
#End Region


End Class
End Namespace
