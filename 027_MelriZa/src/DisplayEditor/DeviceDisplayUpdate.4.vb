' Refreshes every cached control of one display form from device 0 and pushes the results to the
' matching on-screen widgets, all inside RefreshControls. Each control passes through three steps
' in order: work out its authorization and, for potentiometers, a raw value; read and format a
' display string when it can communicate; then, in display or calibration mode, update its widget
' and, for a potentiometer, possibly write the value to the device and poll for the echo. Working
' variables such as dblVAlore, dbl_valore_stringa and pot_decimalvalue_raw are declared once for
' the whole loop, so later steps rely on earlier steps of the same control having set them. After
' every control, editor text boxes are coloured by whether they match the shown value, and in
' strip-chart mode chart points are appended once.
Imports TalvaLor.MiscEnum
Imports CalneZa
Imports MelriZaCommon
Imports App.KnobControl
Imports App.DeviceStatus
Imports AccessControl
Imports ApplicationRuntime

Namespace DisplayEditor
Partial Friend Class DisplayController

    ''' <summary>
    ''' Runs one refresh pass for the form at FormIndex. The passes are gated by PollingModule: with
    ''' async reads on, only scan stage 2 does any work, and the same stage triggers the chart
    ''' append at the end.
    ''' </summary>
    Public Sub RefreshControls()
        ' Raw bit pattern of a potentiometer value, built in the read step and compared against
        ' the device value and written in the display step.
        Dim pot_decimalvalue_raw As ULong
        ' Value used by the LED tests of bit push buttons: a device word for the bit formats, or
        ' the scaled value for limit checks.
        Dim dbl_valore_letto As Double = 0
        ' Potentiometer value chosen in the value step, in raw binary units, possibly negative for
        ' signed variables; the read and display steps both start from it.
        Dim dblVAlore As Double
        Dim LeggiPot As Boolean
        ' Display text shared between the read step and the widget step; set to "#" when the
        ' control cannot communicate or is not authorized.
        Dim dbl_valore_stringa As String = ""
        Dim CtrlMsg As TalvaLor.CtrlWinClass
        ' First holds the largest raw value for the byte count, e.g. 2 bytes gives 256^2 - 1 =
        ' 65535; the read step then reuses it as the value to scale.
        Dim dblValoreConv As Double
        Dim dblValoreMax As Double

        ' With async reads, only scan stage 2 refreshes; any other stage leaves the controls
        ' untouched.
        If (PollingModule.UseAsyncReads And PollingModule.ScanStage <> 2) Then Return

        ' Walks the dictionary of controls cached for this form; the values are the control
        ' descriptors, not UI widgets.
        For Each CtrlMsg In MelriZaCommonModule.ControlCache(CInt(FormIndex)).Values

            ' Starts as true while the knob controller is communicating; the focus search below
            ' can clear it for this control only.
            Dim SpedisciPotAbilitato As Boolean = KnobController.IsCommunicating
            ' A value of 1 makes a potentiometer use its custom default binary value when sending
            ' is off, and also allows the write-back; the focus search forces it to 0.
            Dim ForzaZeroAutoGenerato As Short = CtrlMsg.CustomPotSpedDefaultSeDisab
            Dim pot_decimalvalue As Double
            Dim dblValore_Scaled As Double
            Dim valore_pot As Double
            ' Set in the read step; true means no fresh data was read, and the command and LED
            ' logic use it to show an inactive state.
            Dim Pollingfalso As Boolean

            ' Graphic controls skip all value handling; only the editor check at the end of the
            ' loop applies to them.
            If CtrlMsg.tipo <> TalvaLor.MiscEnum.TipoControllo.Grafico Then
                ' A frozen form authorizes every control, whatever the edit permissions are.
                If (MelriZaCommonModule.FormStates(CInt(FormIndex)).Frozen = True) Then
                    CtrlMsg.Autorizzato = True
                Else
                    ' Switches follow the command permission and updatable text controls follow
                    ' the text-update permission; every other type is authorized.
                    Select Case CtrlMsg.tipo
                        Case TalvaLor.MiscEnum.TipoControllo.Switch
                            CtrlMsg.Autorizzato = EditPermissions.CommandsAllowed
                        Case TalvaLor.MiscEnum.TipoControllo.CtrlTestoAggiornabileApparizioneDaDatoVar
                            CtrlMsg.Autorizzato = EditPermissions.TextUpdatesAllowed
                        Case Else
                            CtrlMsg.Autorizzato = True
                    End Select
                End If

                ' Controls that are not updatable keep their current display.
                If (CtrlMsg.CtrlAggiornabile) Then

                    Dim tmpELFOriented As Boolean = False
                    Dim numbytefiltrato As Integer

                    ' The ELF-oriented flag is only looked up when the full variable name is
                    ' non-blank; otherwise it stays false. It feeds the byte-count calculation.
                    If Trim(CtrlMsg.DbMisCompleto_get) <> "" Then
                        tmpELFOriented = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(CtrlMsg.DbMisBasePuro_get).ElfOriented
                    End If

                    '************************************** sezione valore letto da device tranne che per grafico **********************************************
                    Select Case CtrlMsg.tipo

                        ' Value step for potentiometers: choose dblVAlore from the pointer, the
                        ' hardware knob or the device.
                        Case TalvaLor.MiscEnum.TipoControllo.Potenziometro

                            ' Byte width of the potentiometer variable; it sets the raw range and
                            ' the signed wrap used in every later step.
                            numbytefiltrato = AppContext.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(CtrlMsg, tmpELFOriented)

                            ' calcolo valore max variabile 
                            dblValoreConv = KnobController.IntPower(256, CShort(numbytefiltrato)) - 1

                            ' Ownership check for the blind-log jog slider. If this form is not
                            ' the active window, or this control does not have focus, the loop
                            ' searches all forms for another potentiometer on the same address and
                            ' CAN id that does have focus in the active window.
                            If SpedisciPotAbilitato Then

                                If CtrlMsg.PotSliderID = TalvaLor.MiscEnum.PotSliderEnum.slider_JOG_to_SET_blind_log Then

                                    If FormIndex <> CalibrationTools.GetActiveWindowIndex() Or MelriZaCommonModule.FormStates(CInt(FormIndex)).Oggetto_focusato <> CtrlMsg.ID Then
                                        For Each ObjGroup As Dictionary(Of Integer, TalvaLor.CtrlWinClass) In MelriZaCommonModule.ControlCache.Values
                                            For Each CtrlMsgPot As TalvaLor.CtrlWinClass In ObjGroup.Values
                                                If (CtrlMsgPot.MyKeyInCollection <> CtrlMsg.MyKeyInCollection) Then
                                                    If (CtrlMsgPot.tipo = TalvaLor.MiscEnum.TipoControllo.Potenziometro) Then
                                                        ' Addresses are compared through FullAddressProperty
                                                        ' with the same grid-visibility flag on both sides,
                                                        ' so the two are resolved the same way.
                                                        If (CtrlMsgPot.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue = CtrlMsg.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue) Then
                                                            ' VERIFICA SE POT HA FOCUS, se lo ha non togliele enable JOG
                                                            If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(CtrlMsgPot.DbMisBasePuro_get).AskBaseCANId_Application_IDEFI = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(CtrlMsg.DbMisBasePuro_get).AskBaseCANId_Application_IDEFI Then
                                                                ' When the matching potentiometer has focus, it owns
                                                                ' the value and this one stops sending and drops its
                                                                ' forced default. Exit For leaves only the inner
                                                                ' loop, but the flag is already cleared.
                                                                If CtrlMsgPot.windowindex = CalibrationTools.GetActiveWindowIndex() And MelriZaCommonModule.FormStates(CInt(CtrlMsgPot.windowindex)).Oggetto_focusato = CtrlMsgPot.ID Then
                                                                    SpedisciPotAbilitato = False
                                                                    ForzaZeroAutoGenerato = 0
                                                                    Exit For
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        Next
                                    End If
                                End If
                            End If

                            ' Three outcomes: a slider the user drags, a potentiometer fed from
                            ' the knob or pointer, or, when sending is off, the device or default
                            ' value.
                            If SpedisciPotAbilitato Then
                                ' se e' uno slider modalita potation
                                If CtrlMsg.PotSliderID = TalvaLor.MiscEnum.PotSliderEnum.slider_JOG_to_SET_blind_log Then
                                    ' The blind-log slider lets the user move the pointer
                                    ' directly, and the clamped pointer position becomes the
                                    ' value.
                                    SetPointerAllowUserChange(CtrlMsg, True)
                                    dblVAlore = GetClampedPointerValue(CtrlMsg) ' valore pot
                                    LeggiPot = True
                                Else ' potenziometri regolari e slider1
                                    ' Regular potentiometers lock the pointer.
                                    SetPointerAllowUserChange(CtrlMsg, False)
                                    ' And binds tighter than Or, so the knob is read when it is
                                    ' connected with valid data, or whenever the knob controller
                                    ' is not enabled.
                                    LeggiPot = KnobController.IsConnected And KnobController.IsDataValid Or Not KnobController.IsEnabled
                                    If (LeggiPot = False) Then
                                        ' When the knob cannot be read, the initial-read flag is
                                        ' reset and the value falls back to the clamped pointer
                                        ' position.
                                        KnobController.FlagPotenziometriLetturaIniziale_GetFalse(CtrlMsg)
                                        dblVAlore = GetClampedPointerValue(CtrlMsg)
                                    Else
                                        dblValoreMax = dblValoreConv
                                        ' Maps the knob position to a raw value inside the
                                        ' control's min and max limits, with the raw maximum
                                        ' computed above as the full scale.
                                        dblVAlore = KnobController.ConvertKnobToRaw(CtrlMsg.PotSliderID, dblValoreMax, CInt(GetMinLimit(CtrlMsg)), CInt(GetMaxLimit(CtrlMsg)), numbytefiltrato)
                                    End If
                                End If
                            Else
                                ' With sending off, the pointer is locked and the value comes from
                                ' the last device reading, or from the custom default when forcing
                                ' is 1.
                                SetPointerAllowUserChange(CtrlMsg, False)
                                Dim defaultcustompoten As ULong = CtrlMsg.Valore_ULONG_DaDevice
                                If (ForzaZeroAutoGenerato = 1) Then
                                    defaultcustompoten = CtrlMsg.CustomDatoDefaultInBinario_positivo
                                End If
                                If (defaultcustompoten >= 0) Then

                                    Dim ingressomax As Double
                                    Dim ValorePotenziometroIng_Scal1_BINARIO As Double

                                    ' The unsigned raw value is copied into a Double so it can go
                                    ' negative when the signed wrap is applied.
                                    ValorePotenziometroIng_Scal1_BINARIO = defaultcustompoten
                                    ingressomax = 0

                                    ' conteggio segno come operazione diversa 
                                    If IsSigned(CtrlMsg.CustomConversionANDType) Then
                                        ' Reinterprets the unsigned value as two's complement
                                        ' using the variable's custom byte size. Example: a 2-byte
                                        ' size gives 65536, and a raw 65535 is at least 32768, so
                                        ' it becomes -1.
                                        ingressomax = KnobController.IntPower(256, CShort(CtrlMsg.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)))
                                        If (ValorePotenziometroIng_Scal1_BINARIO >= ingressomax / 2) Then
                                            ValorePotenziometroIng_Scal1_BINARIO = ValorePotenziometroIng_Scal1_BINARIO - ingressomax
                                        End If
                                    End If

                                    ' dblVAlore now holds the device or default value, in the same
                                    ' raw units the knob path produces.
                                    dblVAlore = ValorePotenziometroIng_Scal1_BINARIO
                                End If
                            End If
                    End Select


                    ' Read step; it runs only when the control can communicate with device 0 and
                    ' is authorized. Otherwise the text becomes "#".
                    If (CtrlMsg.CanCommunicate(AppContext.AppContext.Devices(0)) And (CtrlMsg.Autorizzato = True)) Then
                        '************************** SEZIONE LETTURA PACCHETTO  *************************
                        Pollingfalso = False

                        Select Case CtrlMsg.tipo

                            ' Types 11 (memory value) and 103 are formatted here exactly like
                            ' Misura; 103 gets its own display branch below.
                            Case TalvaLor.MiscEnum.TipoControllo.Misura, CType(11, TalvaLor.MiscEnum.TipoControllo), CType(103, TalvaLor.MiscEnum.TipoControllo)

                                ' Measure-style types get their text from FormatValue; the widget
                                ' update for them happens in the display step.
                                dbl_valore_stringa = FormatValue(CtrlMsg)

                            Case TalvaLor.MiscEnum.TipoControllo.Switch

                                ' Switches use the formatter variant with a fallback.
                                dbl_valore_stringa = FormatValueWithFallback(CtrlMsg)

                            Case TalvaLor.MiscEnum.TipoControllo.Potenziometro

                                ' Recomputed here because the value step only runs for
                                ' potentiometers and the width must match this variable.
                                numbytefiltrato = AppContext.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(CtrlMsg, tmpELFOriented)

                                Dim PotLimMin As Double
                                Dim PotLimMax As Double

                                ' Float variables are bounded only by the Double range (8 bytes)
                                ' or the Single range (any other width), not by the custom limits.
                                If CtrlMsg.DtbELFVarType = ELFVariableType.TypeFloat Then
                                    If numbytefiltrato = 8 Then
                                        PotLimMin = Double.MinValue
                                        PotLimMax = Double.MaxValue
                                    Else
                                        PotLimMin = Single.MinValue
                                        PotLimMax = Single.MaxValue
                                    End If
                                Else
                                    ' Integer potentiometers convert their raw custom limits to
                                    ' engineering units. ForcePositive first maps them to an
                                    ' unsigned pattern, so signed limits go through the same
                                    ' conversion as the value.
                                    PotLimMin = CtrlMsg.CustomScaling.Bintoing_X(ForcePositive(CDbl(CtrlMsg.PotLimMinCustom_NOT_scaled), numbytefiltrato, IsSigned(CtrlMsg.CustomConversionANDType)), numbytefiltrato, IsSigned(CtrlMsg.CustomConversionANDType))
                                    PotLimMax = CtrlMsg.CustomScaling.Bintoing_X(ForcePositive(CDbl(CtrlMsg.PotLimMaxCustom_NOT_scaled), numbytefiltrato, IsSigned(CtrlMsg.CustomConversionANDType)), numbytefiltrato, IsSigned(CtrlMsg.CustomConversionANDType))
                                End If

                                ' Scaling starts from the value chosen in the value step.
                                dblValoreConv = dblVAlore

                                If CtrlMsg.DtbELFVarType <> ELFVariableType.TypeFloat Then

                                    If IsSigned(CtrlMsg.CustomConversionANDType) Then
                                        If dblValoreConv < 0 Then
                                            ' A negative signed value is turned back into its
                                            ' unsigned pattern before conversion. Example: -1 with
                                            ' 2 bytes becomes -1 + 65536 = 65535.
                                            dblValoreConv = dblValoreConv + 2 ^ (8 * numbytefiltrato)
                                        End If
                                    End If

                                    dblValore_Scaled = CtrlMsg.CustomScaling.Bintoing_X(CULng(dblValoreConv), numbytefiltrato, IsSigned(CtrlMsg.CustomConversionANDType))
                                Else
                                    If (numbytefiltrato = 8) Then
                                        ' Float values are scaled directly from engineering units,
                                        ' at double or single precision to match the width.
                                        dblValore_Scaled = CtrlMsg.CustomScaling.IngOrigToScaledIng_X_Double(dblValoreConv)
                                    Else
                                        dblValore_Scaled = CtrlMsg.CustomScaling.IngOrigToScaledIng_X_Single(CSng(dblValoreConv))
                                    End If
                                End If

                                ' Clamps the scaled value into the limits, so a knob past a limit
                                ' shows and writes the limit.
                                If dblValore_Scaled < PotLimMin Then dblValore_Scaled = PotLimMin
                                If dblValore_Scaled > PotLimMax Then dblValore_Scaled = PotLimMax

                                If CtrlMsg.DtbELFVarType <> ELFVariableType.TypeFloat Then
                                    ' Integer round trip: engineering to raw and back, so the
                                    ' displayed value is exactly what the raw pattern written
                                    ' later represents.
                                    pot_decimalvalue_raw = CtrlMsg.CustomScaling.Ingtobin_X(dblValore_Scaled, numbytefiltrato, IsSigned(CtrlMsg.CustomConversionANDType), False)
                                    CtrlMsg.Dato_ING_Scaled = CtrlMsg.CustomScaling.Bintoing_X(pot_decimalvalue_raw, numbytefiltrato, IsSigned(CtrlMsg.CustomConversionANDType))
                                    dbl_valore_stringa = NUM_to_STRINGA_formato(CtrlMsg.Dato_ING_Scaled, CtrlMsg.CustomFormat)
                                    ' Only the sending blind-log slider records the raw value as a
                                    ' decimal string.
                                    If (SpedisciPotAbilitato And CtrlMsg.PotSliderID = TalvaLor.MiscEnum.PotSliderEnum.slider_JOG_to_SET_blind_log) Then
                                        CtrlMsg.LastF4ValorePotComeStringa_ING = Trim(Str(pot_decimalvalue_raw))
                                    End If
                                Else
                                    If (numbytefiltrato = 8) Then
                                        ' Float raw value: the value is converted back to unscaled
                                        ' units and its IEEE bits are reinterpreted as an unsigned
                                        ' integer, 64-bit for 8 bytes and 32-bit otherwise, ready
                                        ' to be written.
                                        pot_decimalvalue = CtrlMsg.CustomScaling.IngToIng_Scaled_to_Orig_X_Double(dblValore_Scaled, False)
                                        pot_decimalvalue_raw = BitConverter.ToUInt64(BitConverter.GetBytes(pot_decimalvalue), 0)
                                    Else
                                        pot_decimalvalue = CtrlMsg.CustomScaling.IngToIng_Scaled_to_Orig_X_Single(CSng(dblValore_Scaled), False)
                                        pot_decimalvalue_raw = BitConverter.ToUInt32(BitConverter.GetBytes(CSng(pot_decimalvalue)), 0)
                                    End If
                                    ' For floats the clamped scaled value is stored as it is; no
                                    ' raw round trip is applied to the display value.
                                    CtrlMsg.Dato_ING_Scaled = dblValore_Scaled
                                    dbl_valore_stringa = NUM_to_STRINGA_formato(CtrlMsg.Dato_ING_Scaled, CtrlMsg.CustomFormat)
                                    If (SpedisciPotAbilitato And CtrlMsg.PotSliderID = TalvaLor.MiscEnum.PotSliderEnum.slider_JOG_to_SET_blind_log) Then
                                        CtrlMsg.LastF4ValorePotComeStringa_ING = NUM_to_STRINGA_formato(pot_decimalvalue, "R")
                                    End If
                                End If

                            ' Gauges read the device value: floats are scaled at single precision,
                            ' integers are made positive and converted using the variable's custom
                            ' size.
                            Case TalvaLor.MiscEnum.TipoControllo.Gauge

                                If (CtrlMsg.DtbELFVarType = ELFVariableType.TypeFloat) Then
                                    dblValore_Scaled = CtrlMsg.Valore_FLOAT_DaDevice
                                    dblValore_Scaled = CtrlMsg.CustomScaling.IngOrigToScaledIng_X_Single(CSng(dblValore_Scaled))
                                Else
                                    dblValore_Scaled = CtrlMsg.Valore_ULONG_DaDevice ' valore col quale verrà aggiornato grafico..
                                    dblValore_Scaled = CtrlMsg.CustomScaling.Bintoing_X(ForcePositive(dblValore_Scaled, CtrlMsg.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), IsSigned(CtrlMsg.CustomConversionANDType)), CtrlMsg.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), IsSigned(CtrlMsg.CustomConversionANDType))
                                End If
                                ' The scaled value is stored on the descriptor so the display step
                                ' can move the gauge pointer.
                                CtrlMsg.Dato_ING_Scaled = dblValore_Scaled
                                dbl_valore_stringa = NUM_to_STRINGA_formato(CtrlMsg.Dato_ING_Scaled, CtrlMsg.CustomFormat)

                            Case TalvaLor.MiscEnum.TipoControllo.CBitPushButton

                                If (CtrlMsg.DtbELFVarType = ELFVariableType.TypeFloat) Then
                                    dblValore_Scaled = CtrlMsg.Valore_FLOAT_DaDevice
                                    dblValore_Scaled = CtrlMsg.CustomScaling.IngOrigToScaledIng_X_Single(CSng(dblValore_Scaled))
                                Else
                                    dblValore_Scaled = CtrlMsg.Valore_ULONG_DaDevice
                                    dblValore_Scaled = CtrlMsg.CustomScaling.Bintoing_X(ForcePositive(dblValore_Scaled, CtrlMsg.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), IsSigned(CtrlMsg.CustomConversionANDType)), CtrlMsg.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), IsSigned(CtrlMsg.CustomConversionANDType))
                                End If
                                ' The scaled value is kept for the limit-based LED test.
                                CtrlMsg.Dato_ING_Scaled = dblValore_Scaled
                                ' The text, B1 and B0 formats format no string here; the LED step
                                ' derives their state itself.
                                Select Case CtrlMsg.CustomFormat
                                    Case "T", "B1", "B0"
                                    Case Else
                                        dbl_valore_stringa = NUM_to_STRINGA_formato(CtrlMsg.Dato_ING_Scaled, CtrlMsg.CustomFormat)
                                End Select

                            ' Push buttons read nothing.
                            Case TalvaLor.MiscEnum.TipoControllo.PushButton

                        End Select

                        ' An error reason is reported on both the read path and the "#" path, so
                        ' its status follows each refresh.
                        ReportErrorReason(CtrlMsg)

                    Else

                        ' Marks the control as not polled, which makes switches, measures and bit
                        ' buttons show an inactive state.
                        Pollingfalso = True
                        dbl_valore_stringa = "#"
                        ReportErrorReason(CtrlMsg)
                    End If


                    ' Display step; it runs only in the display and calibration communication
                    ' sub-modes, so other modes compute values without touching widgets.
                    If MelriZaCommonModule.FormStates(CInt(FormIndex)).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY Or MelriZaCommonModule.FormStates(CInt(FormIndex)).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then

                        Select Case CtrlMsg.tipo
                            Case TalvaLor.MiscEnum.TipoControllo.Potenziometro

                                ' The full path, including the possible device write, runs only
                                ' when sending is enabled or the default is forced.
                                If (SpedisciPotAbilitato Or ForzaZeroAutoGenerato = 1) Then

                                    ' The pointer gets the raw value chosen in the value step, not
                                    ' the clamped one.
                                    valore_pot = dblVAlore 'valore selezionato

                                    numbytefiltrato = AppContext.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(CtrlMsg, tmpELFOriented)

                                    If CtrlMsg.DtbELFVarType <> ELFVariableType.TypeFloat Then
                                        If IsSigned(CtrlMsg.CustomConversionANDType) Then
                                            ' Integer signed variables wrap for the pointer.
                                            ' Example with 1 byte: 200 is at least 128, so it
                                            ' becomes 200 - 256 = -56.
                                            If valore_pot >= (2 ^ (8 * numbytefiltrato)) / 2 Then
                                                valore_pot = valore_pot - (2 ^ (8 * numbytefiltrato))
                                            End If
                                        End If
                                    End If

                                    Dim MyTb As MelriZa.Controllo_tipo_potenziometro
                                    Dim ProprietàScrittura As Boolean

                                    ' FindPotentiometer returns the on-screen widget and may
                                    ' return Nothing, so the text is set only when one was found.
                                    MyTb = FindPotentiometer(CtrlMsg.MyKeyInCollection, ProprietàScrittura)

                                    If (MyTb IsNot Nothing) Then
                                        ' A positive unit-of-measure flag appends the auxiliary
                                        ' text after a space.
                                        If (CtrlMsg.UMisEn > 0) Then
                                            SetPotentiometerValueText(MyTb, PassThroughText(dbl_valore_stringa & " " & CtrlMsg.CustomAuxiliaryText))
                                        Else
                                            SetPotentiometerValueText(MyTb, PassThroughText(dbl_valore_stringa))
                                        End If
                                    End If
                                    ' The pointer and the side-grid layout are updated even when
                                    ' no widget was found.
                                    SetPotValue(CtrlMsg, valore_pot)
                                    UpdateSideGridLayout(CtrlMsg, MyTb)

                                    ' And binds tighter than Or: a write needs communication
                                    ' together with either a readable knob or a forced default.
                                    If (CtrlMsg.CanCommunicate(AppContext.AppContext.Devices(0)) And LeggiPot Or CtrlMsg.CanCommunicate(AppContext.AppContext.Devices(0)) And ForzaZeroAutoGenerato = 1) Then
                                        ' The value is written only when it differs from the last
                                        ' device value, so an unchanged potentiometer sends
                                        ' nothing.
                                        If (CtrlMsg.Valore_ULONG_DaDevice <> pot_decimalvalue_raw) Then
                                            ' Writes the raw pattern to the variable's address and
                                            ' custom size, using the byte order of the device
                                            ' variable.
                                            AppContext.AppContext.Devices(0).ECTCommObj.WriteCAN_numero_versioni(CtrlMsg.DbMisBasePuro_get, CtrlMsg.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue, pot_decimalvalue_raw, CtrlMsg.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(CtrlMsg.DbMisBasePuro_get).LSBMSB)

                                            Dim byte_array(-1) As Byte

                                            ' The start time for the echo timeout, in
                                            ' milliseconds.
                                            Dim count As Long = My.Computer.Clock.TickCount
                                            Dim dato_can As UInt64
                                            Dim OldCounter As Integer

                                            ' Re-reads the variable until it returns the value
                                            ' just written or more than 500 ms have passed, so a
                                            ' single control can hold this method for about half a
                                            ' second.
                                            Do
                                                ' questo e' un tentativo forzato di leggere indipendentemente dal secondo che passa se i dati sono o meno arrivati.....
                                                AppContext.AppContext.Devices(0).ECTCommObj.SCO_ReadDataCAN(True, CtrlMsg.DbMisBasePuro_get, CtrlMsg.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue, CtrlMsg.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), OldCounter, dato_can, byte_array)

                                                If ((My.Computer.Clock.TickCount - count) > 500) Then Exit Do
                                            Loop Until dato_can = pot_decimalvalue_raw

                                            ' If the echo still differs after the timeout, the
                                            ' display shows what the device holds rather than the
                                            ' requested value.
                                            If (dato_can <> pot_decimalvalue_raw) Then

                                                Dim valore_grafico As Double = dato_can
                                                Dim massimoigraph As Double = 0

                                                If IsSigned(CtrlMsg.CustomConversionANDType) Then
                                                    ' The same signed wrap as before, using the custom
                                                    ' size. Example with 2 bytes: an echo of 65534
                                                    ' becomes -2.
                                                    massimoigraph = KnobController.IntPower(256, CShort(CtrlMsg.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)))
                                                    If (valore_grafico >= massimoigraph / 2) Then
                                                        valore_grafico = valore_grafico - massimoigraph
                                                    End If
                                                End If

                                                SetPotValue(CtrlMsg, valore_grafico)
                                                ' The echoed value is stored as the last device
                                                ' value and last string, so the next pass compares
                                                ' the write against it.
                                                CtrlMsg.Valore_ULONG_DaDevice = dato_can
                                                CtrlMsg.LastF4ValorePotComeStringa_ING = Trim(Str(dato_can))

                                            End If
                                        End If
                                    End If
                                Else
                                    ' No sending and no forced default: the pointer and text are
                                    ' only displayed, and nothing is written.
                                    valore_pot = dblVAlore
                                    numbytefiltrato = AppContext.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(CtrlMsg, tmpELFOriented)

                                    If IsSigned(CtrlMsg.CustomConversionANDType) Then
                                        If valore_pot >= (2 ^ (8 * numbytefiltrato)) / 2 Then
                                            valore_pot = valore_pot - (2 ^ (8 * numbytefiltrato))
                                        End If
                                    End If

                                    Dim MyTb As MelriZa.Controllo_tipo_potenziometro
                                    Dim ProprietàScrittura As Boolean

                                    MyTb = FindPotentiometer(CtrlMsg.MyKeyInCollection, ProprietàScrittura)
                                    If CtrlMsg.UMisEn > 0 Then
                                        SetPotentiometerValueText(MyTb, PassThroughText(dbl_valore_stringa & " " & CtrlMsg.CustomAuxiliaryText))
                                    Else
                                        SetPotentiometerValueText(MyTb, PassThroughText(dbl_valore_stringa))
                                    End If
                                    SetPotValue(CtrlMsg, valore_pot)
                                    UpdateSideGridLayout(CtrlMsg, MyTb)
                                End If

                            ' Switch: the text is shown first, then the command state is evaluated
                            ' from that text and the polling flag.
                            Case TalvaLor.MiscEnum.TipoControllo.Switch
                                Dim uiCtrlMsg As MelriZa.Controllo_tipo_misura
                                Dim PropScrit As Boolean

                                uiCtrlMsg = GetMeasureControl(CtrlMsg.MyKeyInCollection, PropScrit)
                                SetMeasureValueText(uiCtrlMsg, PassThroughText(dbl_valore_stringa))

                                If EditPermissions.CommandsAllowed Then
                                    CtrlMsg.LastAssignedSwitchStatus = EvaluateCommandState(CtrlMsg, dbl_valore_stringa, Pollingfalso)
                                Else
                                    ' Without command permission the image is cleared and the
                                    ' stored status is set to 2.
                                    UpdateCommandImage(CtrlMsg, BitOperation.Clear)
                                    CtrlMsg.LastAssignedSwitchStatus = 2
                                End If
                                UpdateCommandVisibility(CtrlMsg)

                            ' Gauge: the pointer and text are updated from the read step, or reset
                            ' when the control cannot communicate.
                            Case TalvaLor.MiscEnum.TipoControllo.Gauge
                                Dim uiCtrlMsg As MelriZa.Controllo_tipo_Gauge
                                Dim PropScrit As Boolean

                                uiCtrlMsg = GetGaugeControl(CtrlMsg.MyKeyInCollection, PropScrit)

                                ' Gestione visiva defaul attributo polling falso
                                If (CtrlMsg.CanCommunicate(AppContext.AppContext.Devices(0)) = False) Then
                                    ' With no communication the pointer drops to the minimum
                                    ' scaled limit and the text shows "#"; the text is assigned
                                    ' only when it changes.
                                    SetGaugePointerValue(CtrlMsg, CtrlMsg.Custom_TEXTCONTROL_LimMinimum_ING_scaled)
                                    If (uiCtrlMsg.MyGauge_ValueText <> "#") Then
                                        uiCtrlMsg.MyGauge_ValueText = "#"
                                    End If
                                    ReportErrorReason(CtrlMsg)
                                Else
                                    ' Uses the scaled value stored in the read step.
                                    SetGaugePointerValue(CtrlMsg, CtrlMsg.Dato_ING_Scaled)
                                    If (uiCtrlMsg.MyGauge_ValueText <> dbl_valore_stringa) Then
                                        uiCtrlMsg.MyGauge_ValueText = dbl_valore_stringa
                                    End If
                                    ReportErrorReason(CtrlMsg)
                                End If

                            ' Measure and type 11 show the formatted text, then evaluate the
                            ' command state and visibility from it.
                            Case TalvaLor.MiscEnum.TipoControllo.Misura, CType(11, TalvaLor.MiscEnum.TipoControllo)
                                Dim uiCtrlMsg As MelriZa.Controllo_tipo_misura
                                Dim PropScrit As Boolean

                                uiCtrlMsg = GetMeasureControl(CtrlMsg.MyKeyInCollection, PropScrit)
                                SetMeasureValueText(uiCtrlMsg, PassThroughText(dbl_valore_stringa))
                                CtrlMsg.LastAssignedSwitchStatus = EvaluateCommandState(CtrlMsg, dbl_valore_stringa, Pollingfalso)
                                UpdateCommandVisibility(CtrlMsg)

                            ' Type 103 follows the same steps as measures, in its own branch.
                            Case CType(103, TalvaLor.MiscEnum.TipoControllo)
                                Dim uiCtrlMsg As MelriZa.Controllo_tipo_misura
                                Dim PropScrit As Boolean

                                uiCtrlMsg = GetMeasureControl(CtrlMsg.MyKeyInCollection, PropScrit)
                                SetMeasureValueText(uiCtrlMsg, PassThroughText(dbl_valore_stringa))
                                CtrlMsg.LastAssignedSwitchStatus = EvaluateCommandState(CtrlMsg, dbl_valore_stringa, Pollingfalso)
                                UpdateCommandVisibility(CtrlMsg)

                            ' Bit push button: with no polled data the LED is turned off
                            ' regardless of its format.
                            Case TalvaLor.MiscEnum.TipoControllo.CBitPushButton
                                If Pollingfalso Then
                                    UpdateLedImage(CtrlMsg, False, False)
                                Else
                                    If CtrlMsg.CustomFormat = "T" Then
                                        ' Decodes the interpreted hex into text, one character per
                                        ' two hex digits, and lights the LED only when it equals
                                        ' the custom title, both sides trimmed.
                                        dbl_valore_stringa = STRING_FROM_HEX(CtrlMsg.DatoHex_Interpretato, CInt(Len(CtrlMsg.DatoHex_Interpretato) / 2))
                                        If Trim(dbl_valore_stringa) = Trim(CtrlMsg.CustomTitle) Then
                                            UpdateLedImage(CtrlMsg, True, False)
                                        Else
                                            UpdateLedImage(CtrlMsg, False, False)
                                        End If
                                    ElseIf CtrlMsg.CustomFormat = "B1" Then
                                        ' Conversion type 0 uses the unsigned device value. Any
                                        ' other type parses the interpreted hex string, and a
                                        ' parse failure gives 0. An empty string also gives
                                        ' 0.
                                        Select Case CtrlMsg.CustomConversionANDType
                                            Case 0
                                                dbl_valore_letto = CtrlMsg.Valore_ULONG_DaDevice
                                            Case Else
                                                dbl_valore_letto = 0
                                                If CtrlMsg.DatoHex_Interpretato <> "" Then
                                                    Try
                                                        dbl_valore_letto = CDbl("&h" & CtrlMsg.DatoHex_Interpretato)
                                                    Catch ex As Exception
                                                        SuperDebugPrint(ex.Message)
                                                        dbl_valore_letto = 0
                                                    End Try
                                                End If
                                        End Select
                                        ' B1 lights the LED only when the bit at BitIndex is set.
                                        ' Example: BitIndex 3 gives mask 8, and a value of 12
                                        ' gives 12 And 8 = 8, so the LED is on; a value of 0 is
                                        ' off.
                                        If (dbl_valore_letto > 0) Then
                                            If (CULng(dbl_valore_letto) And CULng(2 ^ CtrlMsg.BitIndex)) = CULng(2 ^ CtrlMsg.BitIndex) Then
                                                SetLedColor(CtrlMsg, CtrlMsg.LedColorID)
                                                SetLedOn(CtrlMsg)
                                            Else
                                                SetLedColor(CtrlMsg, CtrlMsg.LedColorID)
                                                SetLedOff(CtrlMsg)
                                            End If
                                        Else
                                            SetLedColor(CtrlMsg, CtrlMsg.LedColorID)
                                            SetLedOff(CtrlMsg)
                                        End If

                                    ElseIf CtrlMsg.CustomFormat = "B0" Then
                                        ' B0 is the inverse of B1 and reads the value the same
                                        ' way.
                                        Select Case CtrlMsg.CustomConversionANDType
                                            Case 0
                                                dbl_valore_letto = CtrlMsg.Valore_ULONG_DaDevice
                                            Case Else
                                                dbl_valore_letto = 0
                                                If CtrlMsg.DatoHex_Interpretato <> "" Then
                                                    Try
                                                        dbl_valore_letto = CDbl("&h" & CtrlMsg.DatoHex_Interpretato)
                                                    Catch ex As Exception
                                                        SuperDebugPrint(ex.Message)
                                                        dbl_valore_letto = 0
                                                    End Try
                                                End If
                                        End Select
                                        ' The LED is lit when the bit is clear, and also when the
                                        ' value is 0. Example: BitIndex 0 and value 6 give 6 And 1
                                        ' = 0, so the LED is on.
                                        If (dbl_valore_letto > 0) Then
                                            If (CULng(dbl_valore_letto) And CULng(2 ^ CtrlMsg.BitIndex)) = 0 Then
                                                SetLedColor(CtrlMsg, CtrlMsg.LedColorID)
                                                SetLedOn(CtrlMsg)
                                            Else
                                                SetLedColor(CtrlMsg, CtrlMsg.LedColorID)
                                                SetLedOff(CtrlMsg)
                                            End If
                                        Else
                                            SetLedColor(CtrlMsg, CtrlMsg.LedColorID)
                                            SetLedOn(CtrlMsg)
                                        End If
                                    Else
                                        ' Any other format compares the scaled value against the
                                        ' LED limits.
                                        dbl_valore_letto = CtrlMsg.Dato_ING_Scaled
                                        ' Normal window (min below max): the LED is lit outside
                                        ' the window. Example with min 10 and max 20: 25 is on and
                                        ' 15 is off.
                                        If CtrlMsg.LedLimMinIng < CtrlMsg.LedLimMaxIng Then
                                            If (dbl_valore_letto < CtrlMsg.LedLimMinIng Or dbl_valore_letto > CtrlMsg.LedLimMaxIng) Then
                                                SetLedColor(CtrlMsg, CtrlMsg.LedColorID)
                                                SetLedOn(CtrlMsg)
                                            Else
                                                ' At the limits themselves, the LowerBound and
                                                ' UpperBound flags decide. Example: 10 with
                                                ' LowerBound set is on.
                                                If (dbl_valore_letto = CtrlMsg.LedLimMinIng And CtrlMsg.LowerBound = True) Or (dbl_valore_letto = CtrlMsg.LedLimMaxIng And CtrlMsg.UpperBound = True) Then
                                                    SetLedColor(CtrlMsg, CtrlMsg.LedColorID)
                                                    SetLedOn(CtrlMsg)
                                                Else
                                                    SetLedColor(CtrlMsg, CtrlMsg.LedColorID)
                                                    SetLedOff(CtrlMsg)
                                                End If
                                            End If
                                        Else
                                            ' Reversed limits (min at or above max): the LED is
                                            ' lit strictly between max and min. Example with min
                                            ' 20 and max 10: 15 is on.
                                            If (dbl_valore_letto < CtrlMsg.LedLimMinIng And dbl_valore_letto > CtrlMsg.LedLimMaxIng) Then
                                                SetLedColor(CtrlMsg, CtrlMsg.LedColorID)
                                                SetLedOn(CtrlMsg)
                                            Else
                                                ' With reversed limits, the bound flags apply to the
                                                ' opposite limits: LowerBound at max and UpperBound
                                                ' at min.
                                                If (dbl_valore_letto = CtrlMsg.LedLimMaxIng And CtrlMsg.LowerBound = True) Or (dbl_valore_letto = CtrlMsg.LedLimMinIng And CtrlMsg.UpperBound = True) Then
                                                    SetLedColor(CtrlMsg, CtrlMsg.LedColorID)
                                                    SetLedOn(CtrlMsg)
                                                Else
                                                    SetLedColor(CtrlMsg, CtrlMsg.LedColorID)
                                                    SetLedOff(CtrlMsg)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                            ' Updatable text: its data is replaced by "#" when it is unauthorized
                            ' or cannot communicate, then the memory dump view is refreshed.
                            Case TalvaLor.MiscEnum.TipoControllo.CtrlTestoAggiornabileApparizioneDaDatoVar
                                If (CtrlMsg.Autorizzato = False) Or (CtrlMsg.CanCommunicate(AppContext.AppContext.Devices(0)) = False) Then
                                    CtrlMsg.DatoHex_Interpretato = "#"
                                End If
                                RefreshMemoryDump(CtrlMsg, True)
                        End Select
                    End If

                End If

            End If

            ' Editor check; it runs for every control that has an editor in this form, graphic
            ' ones included, whatever happened above.
            If MelriZaCommonModule.ItemControllers(CInt(FormIndex)).EditorsByKey.ContainsKey(CtrlMsg.MyKeyInCollection) Then
                Dim AnalizzatoreTemp As MelriZa.ValueWriterClass = MelriZaCommonModule.ItemControllers(CInt(FormIndex)).EditorsByKey(CtrlMsg.MyKeyInCollection)
                Dim EditFreedomTextBox As TextBox = AnalizzatoreTemp.EditFreedomTextBox
                Dim EditFreedomSlider As MelriZa.Controllo_SliderDouble = AnalizzatoreTemp.EditFreedomSlider
                Dim UGauge As MelriZa.Controllo_tipo_misura
                Dim ProprietàScrittura As Boolean

                ' GetMeasureControl also reports whether the control allows writing; only writable
                ' controls are checked.
                UGauge = GetMeasureControl(CtrlMsg.MyKeyInCollection, ProprietàScrittura)

                If (ProprietàScrittura = True) Then
                    Dim CampoTestoEditFortificatoCorrisponde As Boolean = False
                    If EditFreedomTextBox IsNot Nothing Then
                        ' The comparison depends on the conversion type: 1024 compares the trimmed
                        ' text directly, while the other types compare the parsed values.
                        Select Case CtrlMsg.CustomConversionANDType
                            Case 1024
                                CampoTestoEditFortificatoCorrisponde = UGauge.MyValue.Text.Trim = EditFreedomTextBox.Text.Trim
                            Case 768
                                ' conversione a esadecimale dei dati binari....
                                CampoTestoEditFortificatoCorrisponde = ValTollerante_EsaDecSeparatori(BIN_TO_ESA(UGauge.MyValue.Text.Trim), False) = ValTollerante_EsaDecSeparatori(BIN_TO_ESA(EditFreedomTextBox.Text.Trim), False)
                            Case Else
                                ' elimina tutti i punti e le virgole, converte esadecimali e mi dice se il numero corrisponde
                                CampoTestoEditFortificatoCorrisponde = ValTollerante_EsaDecSeparatori(UGauge.MyValue.Text.Trim, False) = ValTollerante_EsaDecSeparatori(EditFreedomTextBox.Text.Trim, False)
                        End Select

                        ' Blue marks an editor that matches the shown value and red marks one that
                        ' differs; the colour is assigned only when it changes.
                        If CampoTestoEditFortificatoCorrisponde = True Then
                            If EditFreedomTextBox.BackColor <> Color.Blue Then
                                EditFreedomTextBox.BackColor = Color.Blue
                            End If
                        Else
                            If EditFreedomTextBox.BackColor <> Color.Red Then
                                EditFreedomTextBox.BackColor = Color.Red
                            End If

                            ' When the text box is hidden, a mismatching slider is moved to the
                            ' current scaled value.
                            If (EditFreedomTextBox.Visible = False) Then
                                If Not (EditFreedomSlider Is Nothing) Then
                                    EditFreedomSlider.SetSlidingFreedomValueDouble(CtrlMsg, CtrlMsg.Dato_ING_Scaled)
                                End If
                            End If
                        End If
                    End If
                Else
                    ' A control without write permission only produces a debug trace.
                    SuperDebugPrint("!")
                End If

            End If

        Next

        ' Strip-chart mode appends one set of data points after all controls have been refreshed,
        ' and only in scan stage 2.
        If MelriZaCommonModule.FormStates(CInt(FormIndex)).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
            If PollingModule.ScanStage = 2 Then ChartPane.AppendDataPoints()
        End If

    End Sub

End Class
End Namespace
