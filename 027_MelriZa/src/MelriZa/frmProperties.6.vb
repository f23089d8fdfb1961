' Pushes edits made in the properties editor back onto the selected display controls of one
' window, then refreshes that window. Each property of FormController.ActiveControl is compared
' with the same property on _clonedControl, and only values that differ are written to each
' selected CtrlWinClass. As a result, a control in a multi-selection keeps its own value for
' anything the editor left unchanged. Appearance and device settings go to every selected control
' unless a FormController flag blocks them, while address, limit, command and slider settings are
' copied only when exactly one control is selected. Each edited control gets an undo state before
' its writes and a redo state after them, and the window, calibration and knob states are
' refreshed at the end whether or not anything was written.
Imports Nevron.Chart
Imports Nevron.UI
Imports TalvaLor
Imports ECTSCLibrary
Imports GallaNor
Imports CalneZa
Imports ECTBaseControls
Imports DevComponents.DotNetBar
Imports ECTBaseWinFormsLibrary
Imports ECTBaseDisplayClass
Imports MelriZaCommon
Imports App.DeviceStatus
Imports PotentiometerCalibration
Imports DisplayEditor
Imports App.KnobControl
Imports PropertiesEditing

Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

#Region "Inizializzazione controlli specifici al cambio selezione"


    ''' <summary>
    ''' The finestra argument selects the entry in ControlCache and ItemControllers that is read,
    ''' edited and refreshed. The refresh steps after the loop run even when _hasChanges is False,
    ''' so calling this with no pending edits still updates communication, layout, devices and knob
    ''' links.
    ''' </summary>
    Public Sub Verifica_Se_Controdamodificare_is_cambiato_e_Aggiorna_finestra(ByVal finestra As Integer)

        ' Becomes True once any selected control has been written, so RefreshSelection runs only
        ' when something actually changed.
        Dim update As Boolean = False
        If _hasChanges Then

            ' Every cached control of the window is visited, but only those with Selected set are
            ' edited. With an empty selection no undo or redo states are pushed and update stays
            ' False.
            For Each MyCwc As CtrlWinClass In MelriZaCommonModule.ControlCache(finestra).Values
                If MyCwc.Selected Then

                    ' The undo state is captured before any property is written, and PushRedoState
                    ' further down captures the result, so one undo step covers all the writes
                    ' made to this control.
                    MelriZaCommonModule.ItemControllers(finestra).PushUndoState(MyCwc)

                    ' This block holds the settings that may be shared across a multi-selection.
                    ' The block that follows, guarded by a count of exactly one, holds settings
                    ' that only make sense for a single control.
                    If MelriZaCommonModule.ItemControllers(finestra).CountSelected() >= 1 Then

                        ' A True value in the FormController flag blocks the copy, and the
                        ' comparison is made against _clonedControl. If the editor's value still
                        ' equals the cloned one, each selected control keeps its own device
                        ' reference.
                        If Not FormController.ClickableSlots(0) AndAlso FormController.ActiveControl.DbMisCompleto_get() <> _clonedControl.DbMisCompleto_get() Then
                            Dim mainDevice As String = ""
                            Dim baseForm As String = ""
                            Dim completeForm As String = ""
                            ' The three strings start empty and are passed to the catalog lookup
                            ' together with the editor's complete value. They are then handed
                            ' unchanged to DbMis_set on the selected control.
                            AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(FormController.ActiveControl.DbMisCompleto_get(), mainDevice, baseForm, completeForm)
                            MyCwc.DbMis_set(mainDevice, baseForm, completeForm)
                            ' This comparison is made against MyCwc's own value, not against
                            ' _clonedControl, so the write is skipped when the control already
                            ' holds the editor's value.
                            If MyCwc.DbMisBasePuro_get() <> FormController.ActiveControl.DbMisBasePuro_get() Then MyCwc.DbMisBasePuro_set(FormController.ActiveControl.DbMisBasePuro_get())
                        End If
                        ' The same rule applies to each of these lines: the indexed FormController
                        ' flag must be False, and the editor's value must differ from
                        ' _clonedControl.
                        If Not FormController.ClickableSlots(2) AndAlso FormController.ActiveControl.AlignToDB <> _clonedControl.AlignToDB Then MyCwc.AlignToDB = FormController.ActiveControl.AlignToDB
                        If Not FormController.RowVisibility(14) AndAlso FormController.ActiveControl.CustomAuxiliaryText <> _clonedControl.CustomAuxiliaryText Then MyCwc.CustomAuxiliaryText = FormController.ActiveControl.CustomAuxiliaryText
                        If Not FormController.RowVisibility(12) AndAlso FormController.ActiveControl.CustomFormat <> _clonedControl.CustomFormat Then MyCwc.CustomFormat = FormController.ActiveControl.CustomFormat
                        If Not FormController.RowVisibility(15) AndAlso FormController.ActiveControl.UMisEn <> _clonedControl.UMisEn Then MyCwc.UMisEn = FormController.ActiveControl.UMisEn
                        If Not FormController.ColumnVisibility(13) AndAlso FormController.ActiveControl.CustomAuxiliaryTextPosition <> _clonedControl.CustomAuxiliaryTextPosition Then MyCwc.CustomAuxiliaryTextPosition = FormController.ActiveControl.CustomAuxiliaryTextPosition
                        If Not FormController.ColumnVisibility(11) AndAlso FormController.ActiveControl.CustomTitlePosition <> _clonedControl.CustomTitlePosition Then MyCwc.CustomTitlePosition = FormController.ActiveControl.CustomTitlePosition
                        If Not FormController.ColumnVisibility(5) AndAlso FormController.ActiveControl.CustomValueBackcolor <> _clonedControl.CustomValueBackcolor Then MyCwc.CustomValueBackcolor = FormController.ActiveControl.CustomValueBackcolor
                        If Not FormController.ColumnVisibility(3) AndAlso FormController.ActiveControl.CustomValueForecolor <> _clonedControl.CustomValueForecolor Then MyCwc.CustomValueForecolor = FormController.ActiveControl.CustomValueForecolor
                        If Not FormController.ColumnVisibility(9) AndAlso FormController.ActiveControl.CustomTitleBackColor <> _clonedControl.CustomTitleBackColor Then MyCwc.CustomTitleBackColor = FormController.ActiveControl.CustomTitleBackColor
                        If Not FormController.ColumnVisibility(7) AndAlso FormController.ActiveControl.CustomTitleForeColor <> _clonedControl.CustomTitleForeColor Then MyCwc.CustomTitleForeColor = FormController.ActiveControl.CustomTitleForeColor
                        ' Fonts are compared with Equals rather than <>. The control then gets a
                        ' new Font built from the editor's name, size and style.
                        If Not FormController.ColumnVisibility(1) AndAlso Not FormController.ActiveControl.Fonte.Equals(_clonedControl.Fonte) Then
                            MyCwc.Fonte = New Font(FormController.ActiveControl.Fonte.Name, FormController.ActiveControl.Fonte.Size, FormController.ActiveControl.Fonte.Style)
                            ' The three widths are cleared on both MyCwc and the editor. In a
                            ' single selection, the unconditional width copy further down also
                            ' carries the editor's zeros to MyCwc.
                            MyCwc.LarghezzaTesto1 = 0
                            MyCwc.LarghezzaTesto2 = 0
                            MyCwc.LarghezzaTestoV = 0
                            FormController.ActiveControl.LarghezzaTesto1 = 0
                            FormController.ActiveControl.LarghezzaTesto2 = 0
                            FormController.ActiveControl.LarghezzaTestoV = 0
                        End If

                    End If

                    ' Address, limits, alert ranges, command and slider settings are written only
                    ' when exactly one control is selected. With two or more selected, these
                    ' values on the editor are ignored.
                    If MelriZaCommonModule.ItemControllers(finestra).CountSelected() = 1 Then

                        ' This is the only check in this block made against MyCwc instead of
                        ' _clonedControl. The channel index moves together with the address and
                        ' size, so the two stay paired.
                        If Not FormController.ActiveControl.VarAddressAndSize.Equals(MyCwc.VarAddressAndSize) Then
                            MyCwc.VarAddressAndSize = FormController.ActiveControl.VarAddressAndSize
                            MyCwc.DtbChannelIndex = FormController.ActiveControl.DtbChannelIndex
                        End If
                        If FormController.ActiveControl.CustomTitle <> _clonedControl.CustomTitle Then MyCwc.CustomTitle = FormController.ActiveControl.CustomTitle
                        If FormController.ActiveControl.CustomDescription <> _clonedControl.CustomDescription Then MyCwc.CustomDescription = FormController.ActiveControl.CustomDescription
                        If FormController.ActiveControl.BitSequence <> _clonedControl.BitSequence Then MyCwc.BitSequence = FormController.ActiveControl.BitSequence
                        If FormController.ActiveControl.BitIndex <> _clonedControl.BitIndex Then MyCwc.BitIndex = FormController.ActiveControl.BitIndex
                        ' Scaling is compared with IsEqual, and the control receives a Clone() of
                        ' the editor's ScaleConverter rather than the editor's own object.
                        If Not FormController.ActiveControl.CustomScaling.IsEqual(_clonedControl.CustomScaling) Then MyCwc.CustomScaling = CType(FormController.ActiveControl.CustomScaling.Clone(), ScaleConverter)
                        If FormController.ActiveControl.CustomConversionANDType <> _clonedControl.CustomConversionANDType Then MyCwc.CustomConversionANDType = FormController.ActiveControl.CustomConversionANDType
                        If FormController.ActiveControl.PotSliderOrientation <> _clonedControl.PotSliderOrientation Then MyCwc.PotSliderOrientation = FormController.ActiveControl.PotSliderOrientation
                        If FormController.ActiveControl.CustomPotSpedDefaultSeDisab <> _clonedControl.CustomPotSpedDefaultSeDisab Then MyCwc.CustomPotSpedDefaultSeDisab = FormController.ActiveControl.CustomPotSpedDefaultSeDisab
                        If FormController.ActiveControl.PotLimMinCustom_NOT_scaled <> _clonedControl.PotLimMinCustom_NOT_scaled Then MyCwc.PotLimMinCustom_NOT_scaled = FormController.ActiveControl.PotLimMinCustom_NOT_scaled
                        If FormController.ActiveControl.PotLimMaxCustom_NOT_scaled <> _clonedControl.PotLimMaxCustom_NOT_scaled Then MyCwc.PotLimMaxCustom_NOT_scaled = FormController.ActiveControl.PotLimMaxCustom_NOT_scaled
                        If FormController.ActiveControl.PotSliderID <> _clonedControl.PotSliderID Then MyCwc.PotSliderID = FormController.ActiveControl.PotSliderID
                        If FormController.ActiveControl.LedLimMinIng <> _clonedControl.LedLimMinIng Then MyCwc.LedLimMinIng = FormController.ActiveControl.LedLimMinIng
                        If FormController.ActiveControl.LedLimMaxIng <> _clonedControl.LedLimMaxIng Then MyCwc.LedLimMaxIng = FormController.ActiveControl.LedLimMaxIng
                        If FormController.ActiveControl.LowerBound <> _clonedControl.LowerBound Then MyCwc.LowerBound = FormController.ActiveControl.LowerBound
                        If FormController.ActiveControl.UpperBound <> _clonedControl.UpperBound Then MyCwc.UpperBound = FormController.ActiveControl.UpperBound
                        If FormController.ActiveControl.LedColorID <> _clonedControl.LedColorID Then MyCwc.LedColorID = FormController.ActiveControl.LedColorID
                        If FormController.ActiveControl.LedOrGaugeOrCustomControlSize <> _clonedControl.LedOrGaugeOrCustomControlSize Then MyCwc.LedOrGaugeOrCustomControlSize = FormController.ActiveControl.LedOrGaugeOrCustomControlSize
                        ' Alert and OK ranges are compared and transferred in their string form,
                        ' through the Get...String and Set...FromString pairs.
                        If FormController.ActiveControl.GetRedAlertRangeValuesString() <> _clonedControl.GetRedAlertRangeValuesString() Then MyCwc.SetRedAlertRangeValuesFromString(FormController.ActiveControl.GetRedAlertRangeValuesString())
                        If FormController.ActiveControl.GetYellowAlertRangeValuesString() <> _clonedControl.GetYellowAlertRangeValuesString() Then MyCwc.SetYellowAlertRangeValuesFromString(FormController.ActiveControl.GetYellowAlertRangeValuesString())
                        If FormController.ActiveControl.GetOkRangeValuesString() <> _clonedControl.GetOkRangeValuesString() Then MyCwc.SetOkRangeValuesFromString(FormController.ActiveControl.GetOkRangeValuesString())
                        If FormController.ActiveControl.GaugeRequestedDivider <> _clonedControl.GaugeRequestedDivider Then MyCwc.GaugeRequestedDivider = FormController.ActiveControl.GaugeRequestedDivider
                        If FormController.ActiveControl.GaugeDelay <> _clonedControl.GaugeDelay Then MyCwc.GaugeDelay = FormController.ActiveControl.GaugeDelay
                        If FormController.ActiveControl.GaugeMajor <> _clonedControl.GaugeMajor Then MyCwc.GaugeMajor = FormController.ActiveControl.GaugeMajor
                        If FormController.ActiveControl.Custom_TEXTCONTROL_LimMinimum_ING_scaled <> _clonedControl.Custom_TEXTCONTROL_LimMinimum_ING_scaled Then MyCwc.Custom_TEXTCONTROL_LimMinimum_ING_scaled = FormController.ActiveControl.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                        If FormController.ActiveControl.Custom_TEXTCONTROL_LimMaximum_ING_scaled <> _clonedControl.Custom_TEXTCONTROL_LimMaximum_ING_scaled Then MyCwc.Custom_TEXTCONTROL_LimMaximum_ING_scaled = FormController.ActiveControl.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                        If FormController.ActiveControl.StoreToCalibration1Enable <> _clonedControl.StoreToCalibration1Enable Then MyCwc.StoreToCalibration1Enable = FormController.ActiveControl.StoreToCalibration1Enable
                        If FormController.ActiveControl.CustomDatoDefaultInBinario_positivo <> _clonedControl.CustomDatoDefaultInBinario_positivo Then MyCwc.CustomDatoDefaultInBinario_positivo = FormController.ActiveControl.CustomDatoDefaultInBinario_positivo
                        If FormController.ActiveControl.StoreMapVisibility <> _clonedControl.StoreMapVisibility Then MyCwc.StoreMapVisibility = FormController.ActiveControl.StoreMapVisibility
                        If FormController.ActiveControl.StoreDescriptorName <> _clonedControl.StoreDescriptorName Then MyCwc.StoreDescriptorName = FormController.ActiveControl.StoreDescriptorName
                        If FormController.ActiveControl.CorrectionTypeDaDDBReadOnly <> _clonedControl.CorrectionTypeDaDDBReadOnly Then MyCwc.CorrectionTypeDaDDBReadOnly = FormController.ActiveControl.CorrectionTypeDaDDBReadOnly
                        ' The address, designed size and custom size are indexed by
                        ' MelriZaCommonModule.IsGridVisible. Only the variant for the current grid state is
                        ' compared and copied.
                        If FormController.ActiveControl.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue() <> _clonedControl.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue() Then MyCwc.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible) = FormController.ActiveControl.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible)
                        If FormController.ActiveControl.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) <> _clonedControl.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) Then MyCwc.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) = FormController.ActiveControl.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible)
                        If FormController.ActiveControl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) <> _clonedControl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) Then MyCwc.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = FormController.ActiveControl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)
                        ' From here to the slider settings, each command and slider property
                        ' follows the same compare-with-_clonedControl-then-copy rule.
                        If FormController.ActiveControl.CommandEnabled <> _clonedControl.CommandEnabled Then MyCwc.CommandEnabled = FormController.ActiveControl.CommandEnabled
                        If FormController.ActiveControl.CommandValue_ON <> _clonedControl.CommandValue_ON Then MyCwc.CommandValue_ON = FormController.ActiveControl.CommandValue_ON
                        If FormController.ActiveControl.CommandValue_OFF <> _clonedControl.CommandValue_OFF Then MyCwc.CommandValue_OFF = FormController.ActiveControl.CommandValue_OFF
                        If FormController.ActiveControl.CommandImage_Type <> _clonedControl.CommandImage_Type Then MyCwc.CommandImage_Type = FormController.ActiveControl.CommandImage_Type
                        If FormController.ActiveControl.CommandShortCutIndex <> _clonedControl.CommandShortCutIndex Then MyCwc.CommandShortCutIndex = FormController.ActiveControl.CommandShortCutIndex
                        ' A new command size clears the editor's three widths and sets
                        ' CommandSizeIsDefined to False on MyCwc. The copy that follows the slider
                        ' settings then writes the zero widths onto MyCwc.
                        If FormController.ActiveControl.CommandSize <> _clonedControl.CommandSize Then
                            MyCwc.CommandSize = FormController.ActiveControl.CommandSize
                            FormController.ActiveControl.LarghezzaTesto1 = 0
                            FormController.ActiveControl.LarghezzaTesto2 = 0
                            FormController.ActiveControl.LarghezzaTestoV = 0
                            MyCwc.CommandSizeIsDefined = False
                        End If
                        If FormController.ActiveControl.CommandHue <> _clonedControl.CommandHue Then MyCwc.CommandHue = FormController.ActiveControl.CommandHue
                        If FormController.ActiveControl.CustomSliderManagement <> _clonedControl.CustomSliderManagement Then MyCwc.CustomSliderManagement = FormController.ActiveControl.CustomSliderManagement
                        If FormController.ActiveControl.SliderEnabled <> _clonedControl.SliderEnabled Then MyCwc.SliderEnabled = FormController.ActiveControl.SliderEnabled
                        If FormController.ActiveControl.SliderNonAutomaticDisabling <> _clonedControl.SliderNonAutomaticDisabling Then MyCwc.SliderNonAutomaticDisabling = FormController.ActiveControl.SliderNonAutomaticDisabling
                        If FormController.ActiveControl.SliderMaximumPercentageChange <> _clonedControl.SliderMaximumPercentageChange Then MyCwc.SliderMaximumPercentageChange = FormController.ActiveControl.SliderMaximumPercentageChange
                        If FormController.ActiveControl.SliderChangeInstantlyApplied <> _clonedControl.SliderChangeInstantlyApplied Then MyCwc.SliderChangeInstantlyApplied = FormController.ActiveControl.SliderChangeInstantlyApplied
                        If FormController.ActiveControl.EsponenteBase2NByteMemDumpRiga <> _clonedControl.EsponenteBase2NByteMemDumpRiga Then MyCwc.EsponenteBase2NByteMemDumpRiga = FormController.ActiveControl.EsponenteBase2NByteMemDumpRiga
                        ' These widths are copied with no comparison, after the font and
                        ' command-size blocks. When the command size changed, the zeros set on the
                        ' editor reach MyCwc here. When the font changed, the zeros set on the
                        ' editor reach MyCwc the same way.
                        MyCwc.LarghezzaTesto1 = FormController.ActiveControl.LarghezzaTesto1
                        ' As with LarghezzaTesto1 just above, this copy is unconditional. Whatever
                        ' width the editor holds at this point replaces MyCwc's, even when nothing
                        ' was edited.
                        MyCwc.LarghezzaTesto2 = FormController.ActiveControl.LarghezzaTesto2
                        MyCwc.LarghezzaTestoV = FormController.ActiveControl.LarghezzaTestoV

                    End If

                    ' Controls whose tipo equals 6 need extra work after the copy. They are looked
                    ' up through FindPotentiometer, and their linked table is rebuilt through
                    ' CalibrationTableTools.
                    If MyCwc.tipo = 6 Then
                        ' The view refresh uses the control's own windowindex, while the lookup on
                        ' the next line uses finestra.
                        MelriZaCommonModule.ItemControllers(MyCwc.windowindex).RefreshView()
                        Dim potenziometro As Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(finestra).FindPotentiometer(MyCwc.MyKeyInCollection, False)
                        ' The loaded flag is cleared before UpdatePotentiometerTable is called on
                        ' MyCwc.
                        potenziometro.tabellaCollegatacaricataCorrettamente = False
                        CalibrationTableTools.UpdatePotentiometerTable(False, MyCwc, 1100, False, False)
                        ' Here the value is copied from MyCwc back to the editor, the reverse of
                        ' every other line. Because this comes after the table update, the editor
                        ' shows whatever value MyCwc holds once that update has run.
                        FormController.ActiveControl.CorrectionTypeDaDDBReadOnly = MyCwc.CorrectionTypeDaDDBReadOnly
                    End If

                    ' The control is laid out again with its new properties before its redo state
                    ' is pushed, and the window's controller is then flagged as modified.
                    MelriZaCommonModule.ItemControllers(finestra).LayoutDisplayControl(True, MyCwc, -1, False, True, False)
                    MelriZaCommonModule.ItemControllers(finestra).PushRedoState(MyCwc)
                    MelriZaCommonModule.ItemControllers(finestra).Modified = True

                    update = True

                End If


            Next
        End If


        ' Selection visuals are refreshed once after the loop, not once per control, and only when
        ' at least one control was edited.
        If update Then MelriZaCommonModule.ItemControllers(finestra).RefreshSelection(1, False)

        ' The calls from here to the end run unconditionally and in this order: communication
        ' state, window controls, layout, and then a device reset keyed on the editor's
        ' DbMisBasePuro value.
        CalibrationTools.UpdateCommunicationEnabled(finestra)
        CalibrationTools.RefreshWindowControls(finestra)

        MelriZaCommonModule.ItemControllers(finestra).RefreshLayout(False, False)
        MelriZaCommonModule.ItemControllers(finestra).ResetDevices(FormController.ActiveControl.DbMisBasePuro_get(), False)

        ' Knob links and the updatable state are refreshed last, after the device reset for the
        ' window.
        KnobController.HandleKnobLinkState()
        CalibrationTools.RefreshUpdatableState()

    End Sub

#End Region


End Class
End Namespace
