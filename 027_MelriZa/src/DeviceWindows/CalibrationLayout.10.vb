' Redraws every control of this calibration window from the latest device readings and may write a
' clamped slider value back to the device. RefreshControls runs three phases for each control
' whose windowindex matches this window. It first works out a binary value, temp_BinValue, mainly
' for slider controls (tipo 6). It then turns the device data into a display string, dgfgffgr,
' which becomes "#" when the read is not usable. Finally it pushes both into the potentiometer,
' measure, gauge, LED or memory-dump widget for that tipo. After the loop it colours the edit
' textbox and refreshes the strip chart.
#Region "Imports"

Imports CalneZa
Imports MelriZa
Imports MelriZa.DisplayFormStateClass
Imports CalneZa.EvneZa

#End Region

Namespace DeviceWindows
Partial Friend Class CalibrationLayout


#Region "disegna"

    ''' <summary>
    ''' Reads AppContext.AppState.ControlList and DisplayStates(WindowIndex) and writes back into
    ''' the control objects (Dato_ING_Scaled, LastAssignedSwitchStatus,
    ''' LastF4ValoreBinarioPotComeStringa, ValoreBinarioDaDevice_positivo, DatoHex_Interpretato), so
    ''' later code that reads those fields sees what this pass computed.
    ''' </summary>
    Public Sub RefreshControls()

        ' Declared once, outside the loop. A control whose format case does not assign it (tipo 3,
        ' or tipo 4 with format "T", "B1" or "B0") keeps the text left by the previous control
        ' until the draw phase overwrites it or ignores it.
        Dim dgfgffgr As String = ""

        ' With an empty password and any connection mode other than 2, the whole method returns at
        ' once. Neither the controls, nor the textbox colour, nor the strip chart are touched.
        If AddressResolver.AddressResolver.PasswordEmpty And AddressResolver.AddressResolver.ConnectionMode <> 2 Then
            Exit Sub
        End If

        ' The shared list holds the controls of every window, so each one is filtered by
        ' windowindex just below.
        For Each ppppp As TalvaLor.CtrlWinClass In AppContext.AppState.ControlList

            ' Reset from the shared flag on every iteration. The slider-coupling search further
            ' down may clear it for this control only.
            Dim Updatable As Boolean = ControlValidation.BitMaskHelper.IsUpdatable
            ' A local copy, so that zeroing it during the slider-coupling search does not change
            ' the control object itself.
            Dim CustomSpedDefaultSeDisab As Short = ppppp.CustomSpedDefaultSeDisab

            If ppppp.windowindex <> Me.WindowIndex Then
                Continue For
            End If

            'Salta i controlli dichiarati "not visible" per la modalita di visualizzazione in comunicazione
            If ppppp.tipo = 1 Then Continue For

            ' Gates the read phase at the big condition below. A frozen display lets every type
            ' through. Otherwise tipo 11 depends on the switch permission, tipo 13 on the hex-text
            ' permission, and every other type passes.
            Dim VarArray_is_unLockable As Boolean = False
            If AppContext.AppState.DisplayStates(WindowIndex).Frozen Then
                VarArray_is_unLockable = True
            Else
                Select Case ppppp.tipo
                    Case 11
                        VarArray_is_unLockable = EditPermissions.SwitchesUnlocked
                    Case 13
                        VarArray_is_unLockable = EditPermissions.HexTextUnlocked
                    Case Else
                        'in teoria qua non ci dovrebbero piu' arrivare questi tipi...
                        VarArray_is_unLockable = True
                End Select
            End If

            'INIZIO LETTURA DAL DEVICE
            If ppppp.CtrlAggiornabile Then

                ' These locals live for one iteration. OK_pot_letto stays False when the control
                ' has no measurement name, which sends the control to the "#" branch.
                ' temp_BinValue is filled by the slider case and read again in the format and draw
                ' phases.
                Dim OK_pot_letto As Boolean
                Dim UM_up_low As Boolean = False
                Dim FormlyChanged As Boolean
                Dim temp_BinValue As Double
                Dim temp_crop_binvalue As ULong
                If Trim(ppppp.DbMisCompleto_get) <> "" Then
                    ' A read counts as good only if the device variable's static table address is
                    ' valid and the control's last read succeeded. Both are needed, because either
                    ' failing alone gives "#".
                    OK_pot_letto = AppContext2.AppContext.Channels(0).ECTCommObj.DevIDVAR(ppppp.DbMisBasePuro_get).StaticTableStartAddress.IsOK And ppppp.RisultatoUltimaLettura
                    ' The orientation flag only feeds the slider byte-count calculation
                    ' (NumeroByteFiltratoPerVarPotenziometro) below.
                    UM_up_low = AppContext2.AppContext.Channels(0).ECTCommObj.DevIDVAR(ppppp.DbMisBasePuro_get).ElfOriented
                End If
                'FINE LETTURA DAL DEVICE


                Select Case ppppp.tipo 'BMInterpretationType 
                    Case 6
                        ' Max_VAR_BIN_value is the largest unsigned value that fits in the
                        ' filtered byte count. For example, 2 bytes gives 256^2 - 1 = 65535. It is
                        ' used as the full scale when the slider position is scaled.
                        Dim bytes_filtrati As Integer = AppContext2.AppContext.Channels(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(ppppp, UM_up_low)
                        Dim Max_VAR_BIN_value As Double = ControlValidation.BitMaskHelper.IntPower(256, CShort(bytes_filtrati)) - 1
                        If Updatable Then
                            ' SliderID 7 sliders can share a device variable. If this slider is
                            ' not the focused object on the window being managed, look for a
                            ' sibling that is.
                            If ppppp.SliderID = 7 Then 'F4
                                If ((Not (Common.WindowManager.FormManagementIndex = Me.WindowIndex)) _
                                    Or (AppContext.AppState.DisplayStates(WindowIndex).Oggetto_focusato <> ppppp.ID)) Then
                                    'forzo a inizio ciclo sia che il controllo e' potenziometro sia che non lo e'
                                    For Each ppppp_B As TalvaLor.CtrlWinClass In AppContext.AppState.ControlList
                                        ' Skip the control itself by comparing collection keys.
                                        If ppppp_B.MyKeyInCollection <> ppppp.MyKeyInCollection Then
                                            If ppppp_B.tipo = 6 Then 'rotating +pushbasso P/D
                                                ' A sibling counts only if it is also a slider (tipo
                                                ' 6) bound to the same read-only address under the
                                                ' current main variable.
                                                If ppppp_B.VarAddressAndSize.VarSource.FullAddressProperty(AppContext.AppState.MainVariable).ReadOnlyAddressValue _
                                                    = ppppp.VarAddressAndSize.VarSource.FullAddressProperty(AppContext.AppState.MainVariable).ReadOnlyAddressValue Then
                                                    ' It must also belong to the same device, matched by
                                                    ' its base CAN application ID.
                                                    If AppContext2.AppContext.Channels(0).ECTCommObj.DevIDVAR(ppppp_B.DbMisBasePuro_get).AskBaseCANId_Application_IDEFI = AppContext2.AppContext.Channels(0).ECTCommObj.DevIDVAR(ppppp.DbMisBasePuro_get).AskBaseCANId_Application_IDEFI Then
                                                        ' When the sibling is the focused object on the
                                                        ' managed window, this slider stops being updatable
                                                        ' and its default is not forced. It then only
                                                        ' mirrors the device value instead of also driving
                                                        ' the write-back.
                                                        If (ppppp_B.windowindex = Common.WindowManager.FormManagementIndex And AppContext.AppState.DisplayStates(CInt(ppppp_B.windowindex)).Oggetto_focusato = ppppp_B.ID) Then
                                                            Updatable = False
                                                            CustomSpedDefaultSeDisab = 0
                                                            ' The first focused sibling is enough, so the search
                                                            ' stops there.
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                        ' Second pass over Updatable, after the coupling search may have cleared
                        ' it. It decides where temp_BinValue comes from.
                        If Updatable Then
                            If ppppp.SliderID = 7 Then
                                'Gestione slider
                                SetUserChangeAllowed(ppppp, True) ' abilitazione
                                ' For an active F4 slider the value comes from the slider pointer,
                                ' so the user's drag is what gets clamped and possibly written.
                                temp_BinValue = GetPointerValue(ppppp)
                                ' Marking FormlyChanged allows the write-back in the draw phase
                                ' once the read is good.
                                FormlyChanged = True

                            Else 'NON f4
                                SetUserChangeAllowed(ppppp, False) ' blocco
                                ' The slider is blocked. FormlyChanged is True when the value is
                                ' shown and accepted by the form, or when no display was
                                ' requested. When it is False, the XML default is forced instead.
                                FormlyChanged = (ControlValidation.BitMaskHelper.ShowAcceptedAnyway And ControlValidation.BitMaskHelper.AllowedByForm) Or (Not ControlValidation.BitMaskHelper.ShowRequested) 'Controllo se il controllo e' bloccato al valore di default forzato da xml
                                'Imposto il valore da forzare
                                If Not FormlyChanged Then
                                    ' Forces the XML default onto the pointer first, then reads
                                    ' the pointer back, so temp_BinValue holds the default in
                                    ' pointer units.
                                    ControlValidation.BitMaskHelper.ForceSliderDefaultFromXml(ppppp)
                                    temp_BinValue = GetPointerValue(ppppp)
                                Else
                                    ' Otherwise the value is derived from SliderID, scaled against
                                    ' the full scale above and the control's min/max limits over
                                    ' the filtered byte count.
                                    temp_BinValue = ControlValidation.BitMaskHelper.ScaleSliderValue(ppppp.SliderID, Max_VAR_BIN_value, CInt(GetMinLimit(ppppp)), CInt(GetMaxLimit(ppppp)), bytes_filtrati)

                                End If
                            End If
                        Else 'NON aggiornabile
                            ' For a non-updatable slider the value is the device reading, or the
                            ' custom binary default when the disable-default flag is 1.
                            SetUserChangeAllowed(ppppp, False) ' blocco
                            Dim NosliderValue As ULong = ppppp.ValoreBinarioDaDevice_positivo
                            If CustomSpedDefaultSeDisab = 1 Then
                                NosliderValue = ppppp.CustomDatoDefaultInBinario_positivo
                            End If
                            If NosliderValue >= 0 Then
                                Dim Nosliderbinary = CDbl(NosliderValue)
                                Dim temp_sign As Double = 0
                                ' Two's-complement decode over CustomSize bytes. With 2 bytes,
                                ' temp_sign is 65536, and a reading of 40000 is at least 32768, so
                                ' it becomes 40000 - 65536 = -25536.
                                If IsSigned(ppppp.CustomConversionANDType) Then 'segnale a 2 complementi
                                    temp_sign = ControlValidation.BitMaskHelper.IntPower(256, CShort(ppppp.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable)))
                                    If Nosliderbinary >= temp_sign / 2 Then 'bit piu' alto e' 1
                                        Nosliderbinary = Nosliderbinary - temp_sign
                                    End If
                                End If
                                temp_BinValue = Nosliderbinary
                            End If
                        End If
                End Select

                ' Set to False on a usable read and to True on the "#" path. The switch decoding
                ' and the LED case use it to tell a failed read apart from a real value.
                Dim FalseReadFlag As Boolean
                ' A read is usable only when it is good, the variable passes the lock gate, it has
                ' a positive size and is readable, and, for tipo 103, the base word is also OK.
                If OK_pot_letto And VarArray_is_unLockable And ppppp.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable) > 0 And _
                    Not (ppppp.VarAddressAndSize.VarSource.Illeggibile()) And _
                    (Not (ppppp.tipo = 103) Or (AppContext.AppState.DisplayStates(WindowIndex).Base.Parola_Ok)) Then

                    FalseReadFlag = False

                    Select Case ppppp.tipo 'BMInterpretationType 
                        Case 2, 103 '2:cicle,cyclei4digits,cicleEFlfID//103:cicleEFlfID_outputlocker
                            'Aggiornamento Dato
                            dgfgffgr = ConvertHexToText(ppppp)

                        Case 11 'Prelevato Dalla prima versione,special switch,motecklike
                            ' Reads from the internal buffer, not from a fresh device request.
                            dgfgffgr = FormatHexValue(ppppp) ' LETTURA DAL BUFFER INTERNO

                        Case 6

                            ' Slider conversion. The binary limits become engineering values, the
                            ' current value is converted and clamped to them, and the clamped
                            ' value is converted back to binary (temp_crop_binvalue) and then
                            ' again to engineering.
                            Dim bytes_filtrati As Integer = AppContext2.AppContext.Channels(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(ppppp, UM_up_low)
                            'Conversione ing - bin - per caricamento controllo 
                            Dim temp_phys_min As Double = Bintoing_X(ForcePositive(CDbl(ppppp.PotLimMinBinario_positivo), bytes_filtrati, IsSigned(ppppp.CustomConversionANDType)), ppppp.CustomG1, ppppp.CustomO1, ppppp.CustomG2, ppppp.CustomO2, bytes_filtrati, IsSigned(ppppp.CustomConversionANDType))
                            Dim temp_phys_max As Double = Bintoing_X(ForcePositive(CDbl(ppppp.PotLimMaxBinario_positivo), bytes_filtrati, IsSigned(ppppp.CustomConversionANDType)), ppppp.CustomG1, ppppp.CustomO1, ppppp.CustomG2, ppppp.CustomO2, bytes_filtrati, IsSigned(ppppp.CustomConversionANDType))
                            Dim temp_BinValue_d As Double = temp_BinValue

                            If IsSigned(ppppp.CustomConversionANDType) Then 'segnale a 2 complementi
                                ' The read phase may have left a negative two's-complement value.
                                ' Adding 256^n restores the unsigned form before CULng, for
                                ' example -25536 + 65536 = 40000 with 2 bytes.
                                If temp_BinValue_d < 0 Then
                                    temp_BinValue_d += 256 ^ CDbl(bytes_filtrati)
                                End If
                            End If
                            Dim tmp_DatoConv As Double = Bintoing_X(CULng(temp_BinValue_d), ppppp.CustomG1, ppppp.CustomO1, ppppp.CustomG2, ppppp.CustomO2, bytes_filtrati, IsSigned(ppppp.CustomConversionANDType))

                            ' Clamp in engineering units. A value below the converted minimum is
                            ' shown as the minimum, and likewise for the maximum.
                            If tmp_DatoConv < temp_phys_min Then
                                tmp_DatoConv = temp_phys_min
                            End If
                            If tmp_DatoConv > temp_phys_max Then
                                tmp_DatoConv = temp_phys_max
                            End If
                            ' temp_crop_binvalue is the binary that the draw phase compares with
                            ' the device value and may write.
                            temp_crop_binvalue = Ingtobin_X(tmp_DatoConv, ppppp.CustomG1, ppppp.CustomO1, ppppp.CustomG2, ppppp.CustomO2, bytes_filtrati, IsSigned(ppppp.CustomConversionANDType))
                            ' The second conversion makes the displayed number exactly what the
                            ' clamped binary represents, rather than the unrounded engineering
                            ' value.
                            tmp_DatoConv = Bintoing_X(temp_crop_binvalue, ppppp.CustomG1, ppppp.CustomO1, ppppp.CustomG2, ppppp.CustomO2, bytes_filtrati, IsSigned(ppppp.CustomConversionANDType))

                            ppppp.Dato_ING_Scaled = tmp_DatoConv
                            'conversione in stringa senza segno
                            dgfgffgr = StringModule.NUM_to_STRINGA_formato(ppppp.Dato_ING_Scaled, ppppp.CustomFormat)


                            ' Only an updatable F4 slider records the clamped binary as decimal
                            ' text, because that is the case where the user is driving the value.
                            If (Updatable And ppppp.SliderID = 7) Then ' Solo F4 forzo in binario durante lo slider
                                ppppp.LastF4ValoreBinarioPotComeStringa = Trim(Str(temp_crop_binvalue))
                            End If

                        Case 5 'Analog
                            Dim binvalue As Double
                            ' Devices with variable type 3 deliver a float that only needs
                            ' gain/offset scaling. Every other type goes through ForcePositive and
                            ' the binary-to-engineering conversion over CustomSize bytes.
                            If ppppp.DtbELFVarType = 3 Then 'ELFVARTYPE.ELF_ing4
                                binvalue = ppppp.ValoreFloatDaDevice
                                binvalue = IngOrigToScaledIng_X_Single(CSng(binvalue), ppppp.CustomG1, ppppp.CustomO1, ppppp.CustomG2, ppppp.CustomO2)
                            Else
                                binvalue = ppppp.ValoreBinarioDaDevice_positivo
                                binvalue = Bintoing_X(ForcePositive(binvalue, ppppp.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable), IsSigned(ppppp.CustomConversionANDType)), ppppp.CustomG1, ppppp.CustomO1, ppppp.CustomG2, ppppp.CustomO2, ppppp.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable), IsSigned(ppppp.CustomConversionANDType))
                            End If
                            ' The gauge in the draw phase reads Dato_ING_Scaled, not the string.
                            ppppp.Dato_ING_Scaled = binvalue
                            'conversione in stringa senza segno
                            dgfgffgr = StringModule.NUM_to_STRINGA_formato(ppppp.Dato_ING_Scaled, ppppp.CustomFormat)

                        Case 4

                            Dim binvalue As Double
                            If ppppp.DtbELFVarType = 3 Then 'ELFVARTYPE.ELF_ing4
                                binvalue = ppppp.ValoreFloatDaDevice
                                binvalue = IngOrigToScaledIng_X_Single(CSng(binvalue), ppppp.CustomG1, ppppp.CustomO1, ppppp.CustomG2, ppppp.CustomO2)
                            Else
                                binvalue = ppppp.ValoreBinarioDaDevice_positivo
                                binvalue = Bintoing_X(ForcePositive(binvalue, ppppp.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable), IsSigned(ppppp.CustomConversionANDType)), ppppp.CustomG1, ppppp.CustomO1, ppppp.CustomG2, ppppp.CustomO2, ppppp.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable), IsSigned(ppppp.CustomConversionANDType))
                            End If
                            ' For tipo 4 the stored engineering value feeds the LED limit
                            ' comparisons in the draw phase, even when the format skips the string
                            ' conversion.
                            ppppp.Dato_ING_Scaled = binvalue
                            ' For "T", "B1" and "B0" the draw phase works from the hex or binary
                            ' fields directly, so no string is built here.
                            Select Case ppppp.CustomFormat
                                'PRENDO SOLO CARATTERI SENZA CONVERSIONI
                                Case "T", "B1", "B0"

                                Case Else
                                    'conversione in stringa senza segno
                                    dgfgffgr = StringModule.NUM_to_STRINGA_formato(ppppp.Dato_ING_Scaled, ppppp.CustomFormat)
                            End Select
                        ' Nothing is formatted for tipo 3 in this method.
                        Case 3
                            'lasciamo stare solo comunicazione

                    End Select 'BMInterpretationType 
                    'FINE NUOVA GESTIONE
                Else 'Illeggibile
                    ' FalseReadFlag and "#" together mark a read that could not be used. The
                    ' widgets show "#", and the LED and switch logic take their failed-read
                    ' branches.
                    FalseReadFlag = True
                    dgfgffgr = "#"
                End If ' OK_pot_letto  Then 
                'FINE AGGIORNAMENTO NUOVA GESTIONE
                'INIZIO DISEGNO

                If AppContext.AppState.DisplayStates(WindowIndex).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY _
                    Or AppContext.AppState.DisplayStates(WindowIndex).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                    '***********************************************************************
                    'Potenziometro
                    '***********************************************************************

                    Select Case ppppp.tipo 'BMInterpretationType 
                        Case 6
                            ' An updatable slider, or one with its default forced, takes the full
                            ' path, including a possible write to the device. Every other slider
                            ' only redraws.
                            If Updatable Or CustomSpedDefaultSeDisab = 1 Then

                                Dim temp_BinValue_d As Double
                                'Aggiornamento Controlli

                                temp_BinValue_d = temp_BinValue
                                Dim bytes_filtrati As Integer = AppContext2.AppContext.Channels(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(ppppp, UM_up_low)
                                'Se signed testo se negativo
                                If IsSigned(ppppp.CustomConversionANDType) Then 'segnale a 2 complementi
                                    ' Same two's-complement decode, over the filtered byte count.
                                    ' A value already made negative in the read phase fails the
                                    ' test and stays as it is.
                                    If temp_BinValue_d >= (256 ^ CDbl(bytes_filtrati) / 2) Then 'bit piu' alto e' 1
                                        temp_BinValue_d = temp_BinValue_d - 256 ^ CDbl(bytes_filtrati) 'converto a negativo, per controlli prossima istruzione
                                    End If
                                End If

                                Dim controllo_diplay_tmp As Controllo_tipo_potenziometro
                                Dim format_is_true As Boolean

                                ' Lookup by collection key. When no widget is found, the text
                                ' update is skipped, but the pointer and width layout calls still
                                ' run.
                                controllo_diplay_tmp = GetPotentiometer(ppppp.MyKeyInCollection, format_is_true)

                                If Not controllo_diplay_tmp Is Nothing Then
                                    ' With a unit of measure enabled, the auxiliary text is
                                    ' appended after a space.
                                    If (ppppp.UMisEn > 0) Then
                                        SetPotentiometerValueText(controllo_diplay_tmp, PassThrough(dgfgffgr & " " & ppppp.CustomAuxiliaryText))
                                    Else
                                        SetPotentiometerValueText(controllo_diplay_tmp, PassThrough(dgfgffgr))
                                    End If
                                End If

                                SetPointerValue(ppppp, temp_BinValue_d)
                                ApplyWidthLayout(ppppp, controllo_diplay_tmp)

                                ' A write is considered only when the read is good and the value
                                ' came from the form or from a forced default. It happens only if
                                ' the device value differs from the clamped binary.
                                If OK_pot_letto And (FormlyChanged Or CustomSpedDefaultSeDisab = 1) Then

                                    If ppppp.ValoreBinarioDaDevice_positivo <> temp_crop_binvalue Then
                                        ' Writes the clamped binary to the same address and size
                                        ' the control reads from, using the device variable's byte
                                        ' order.
                                        AppContext2.AppContext.Channels(0).ECTCommObj.WriteCAN_numero_versioni(ppppp.DbMisBasePuro_get, _
                                                                ppppp.VarAddressAndSize.VarSource.FullAddressProperty(AppContext.AppState.MainVariable).ReadOnlyAddressValue, _
                                                                temp_crop_binvalue, _
                                                                ppppp.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable), _
                                                               AppContext2.AppContext.Channels(0).ECTCommObj.DevIDVAR(ppppp.DbMisBasePuro_get).LSBMSB)

                                        ' The device is read back in a loop until it reports the
                                        ' written value or 500 ms of the computer clock have
                                        ' passed. This refresh blocks for that time.
                                        Dim dummy_rcdwan As Byte() = New Byte() {}
                                        Dim temp_datasent_confirmed As UInt64
                                        Dim temp_sent_size As Integer
                                        Dim T1 As Long = My.Computer.Clock.TickCount
                                        Do

                                            AppContext2.AppContext.Channels(0).ECTCommObj.SCO_ReadDataCAN(True, ppppp.DbMisBasePuro_get, _
                                                ppppp.VarAddressAndSize.VarSource.FullAddressProperty(AppContext.AppState.MainVariable).ReadOnlyAddressValue, _
                                                ppppp.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable), _
                                                temp_sent_size, temp_datasent_confirmed, dummy_rcdwan)
                                            If My.Computer.Clock.TickCount - T1 > 500 Then
                                                Exit Do
                                            End If
                                        Loop While temp_datasent_confirmed <> temp_crop_binvalue

                                        ' When the device did not confirm, the pointer, the stored
                                        ' device value and the F4 string are all resynchronised to
                                        ' what the device actually reports.
                                        If temp_datasent_confirmed <> temp_crop_binvalue Then

                                            Dim temp_in_calc As Double = temp_datasent_confirmed
                                            Dim tmp_sign As Double = 0 'Temporaneamente uso questa variabile come indicatore se negativo
                                            If IsSigned(ppppp.CustomConversionANDType) Then 'segnale a 2 complementi
                                                ' Decode against CustomSize bytes. With 1 byte,
                                                ' tmp_sign is 256, and 200 >= 128 gives -56 for the
                                                ' pointer.
                                                tmp_sign = ControlValidation.BitMaskHelper.IntPower(256, CShort(ppppp.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable)))
                                                If temp_in_calc >= (tmp_sign / 2) Then 'bit piu' alto e' 1
                                                    temp_in_calc = temp_in_calc - tmp_sign
                                                End If
                                            End If

                                            SetPointerValue(ppppp, temp_in_calc)
                                            ' The stored device value keeps the raw unsigned
                                            ' reading, not the decoded signed one.
                                            ppppp.ValoreBinarioDaDevice_positivo = temp_datasent_confirmed

                                            ppppp.LastF4ValoreBinarioPotComeStringa = Trim(Str(temp_datasent_confirmed))

                                        End If
                                    End If
                                End If


                            Else 'Cosi funziona!!

                                ' A slider that is neither updatable nor default-forced only shows
                                ' the device value. It never writes.
                                Dim temp_BinValue_d As Double
                                'Aggiornamento Controlli

                                temp_BinValue_d = temp_BinValue
                                Dim bytes_filtrati As Integer = AppContext2.AppContext.Channels(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(ppppp, UM_up_low)
                                'Verifico se negativo
                                If IsSigned(ppppp.CustomConversionANDType) Then 'segnale a 2 complementi
                                    If temp_BinValue_d >= (256 ^ CDbl(bytes_filtrati) / 2) Then 'bit piu' alto e' 1
                                        temp_BinValue_d = temp_BinValue_d - 256 ^ CDbl(bytes_filtrati) 'converto a negativo, per controlli prossima istruzione
                                    End If
                                End If

                                Dim controllo_diplay_tmp As Controllo_tipo_potenziometro
                                Dim format_is_true As Boolean

                                controllo_diplay_tmp = GetPotentiometer(ppppp.MyKeyInCollection, format_is_true)

                                If (ppppp.UMisEn > 0) Then
                                    SetPotentiometerValueText(controllo_diplay_tmp, PassThrough(dgfgffgr & " " & ppppp.CustomAuxiliaryText))
                                Else
                                    SetPotentiometerValueText(controllo_diplay_tmp, PassThrough(dgfgffgr))
                                End If

                                SetPointerValue(ppppp, temp_BinValue_d)
                                ApplyWidthLayout(ppppp, controllo_diplay_tmp)
                            End If

                        Case 11
                            '***********************************************************************
                            'ingeg text
                            '***********************************************************************
                            Dim controllo_dipl_TEXT_loc As Controllo_tipo_misura
                            Dim format_is_true As Boolean
                            ' format_is_true is returned by the lookup but not used in this case.
                            controllo_dipl_TEXT_loc = GetMeasure(ppppp.MyKeyInCollection, format_is_true)

                            '***********************************************************************
                            'SELECTED IMAGE 
                            '***********************************************************************
                            'Aggiornamento Controlli
                            SetMeasureValueText(controllo_dipl_TEXT_loc, PassThrough(dgfgffgr))


                            ' With switches unlocked, the status is decoded from the display
                            ' string and the read flag. Otherwise no image is shown and status 2
                            ' is recorded.
                            If EditPermissions.SwitchesUnlocked Then
                                ppppp.LastAssignedSwitchStatus = DecodeSwitchStatus(ppppp, dgfgffgr, FalseReadFlag)
                            Else
                                SetSwitchImage(ppppp, BitOperation.NoImage) 'Default no image
                                ppppp.LastAssignedSwitchStatus = 2
                            End If

                            ' The image is refreshed from the status just assigned in either
                            ' branch.
                            RefreshSwitchImage(ppppp)

                        Case 5
                            '***********************************************************************
                            'Analogico concreto (con finestra di dialogo)
                            '***********************************************************************
                            Dim controllo_display_GRAP As Controllo_tipo_Gauge
                            Dim format_is_true As Boolean
                            controllo_display_GRAP = GetGauge(ppppp.MyKeyInCollection, format_is_true)


                            ' Tests OK_pot_letto, not FalseReadFlag. A bad device read puts the
                            ' needle at the engineering minimum and shows "#" text.
                            If Not OK_pot_letto Then
                                'DA TENERE QUI CI PENSO....
                                SetGaugeValue(ppppp, ppppp.CustomLimMinimumIng) 'FALSE
                                ' The text is compared before it is assigned, so an unchanged
                                ' gauge item is not set again on every refresh.
                                If CType(controllo_display_GRAP.MyGauge.GaugeItems("MyValue"), DevComponents.Instrumentation.GaugeText).Text = "#" Then
                                    'Già fatto
                                Else
                                    CType(controllo_display_GRAP.MyGauge.GaugeItems("MyValue"), DevComponents.Instrumentation.GaugeText).Text = "#"
                                End If

                            Else
                                'DA TENERE QUI CI PENSO....
                                SetGaugeValue(ppppp, ppppp.Dato_ING_Scaled)


                                ' On a good read the needle takes the scaled value and the text
                                ' takes the formatted string, again only when the text changed.
                                If CType(controllo_display_GRAP.MyGauge.GaugeItems("MyValue"), DevComponents.Instrumentation.GaugeText).Text <> dgfgffgr Then
                                    CType(controllo_display_GRAP.MyGauge.GaugeItems("MyValue"), DevComponents.Instrumentation.GaugeText).Text = dgfgffgr
                                End If
                            End If
                        Case 2 'cicle, cyclei4digits, EFlfID // FRAME CYCLE(2) C OPZIONE i4
                            'Aggiornamento Controlli
                            Dim controllo_dipl_TEXT_loc As Controllo_tipo_misura
                            Dim format_is_true As Boolean
                            controllo_dipl_TEXT_loc = GetMeasure(ppppp.MyKeyInCollection, format_is_true)
                            SetMeasureValueText(controllo_dipl_TEXT_loc, PassThrough(dgfgffgr))


                            ' Switch status is decoded from the same string shown in the measure,
                            ' with the failed-read flag passed through.
                            ppppp.LastAssignedSwitchStatus = DecodeSwitchStatus(ppppp, dgfgffgr, FalseReadFlag)
                            RefreshSwitchImage(ppppp)

                        Case 103 ' Non editabile
                            'Aggiornamento Controlli
                            Dim controllo_dipl_TEXT_loc As Controllo_tipo_misura
                            Dim format_is_true As Boolean
                            controllo_dipl_TEXT_loc = GetMeasure(ppppp.MyKeyInCollection, format_is_true)
                            SetMeasureValueText(controllo_dipl_TEXT_loc, PassThrough(dgfgffgr))

                            ' Same display and status decoding as tipo 2, but for the non-editable
                            ' variant.
                            ppppp.LastAssignedSwitchStatus = DecodeSwitchStatus(ppppp, dgfgffgr, FalseReadFlag)
                            RefreshSwitchImage(ppppp)

                        Case 4

                            Dim tmp_BinValue As Double
                            ' On a failed read the LED image is switched off, whatever the format.
                            If FalseReadFlag Then
                                UpdateLedImage(ppppp, False, False)
                            Else
                                ' Format "T" rebuilds text from the interpreted hex. Half the hex
                                ' length is the byte count, so "414243" is decoded as 3 bytes.
                                If ppppp.CustomFormat = "T" Then
                                    'devo gestire stringa
                                    dgfgffgr = StringModule.STRING_FROM_HEX(ppppp.DatoHex_Interpretato, Len(ppppp.DatoHex_Interpretato) * 0.5)
                                    'visualizzo solo se uguale a valore da attendere, non e' previsto schema generico
                                    If Trim(dgfgffgr) = Trim(ppppp.CustomTitle) Then
                                        UpdateLedImage(ppppp, True, False)
                                    Else
                                        UpdateLedImage(ppppp, False, False)
                                    End If

                                Else

                                    Select Case ppppp.CustomFormat

                                        Case "B1" 'bit req on

                                            ' Unsigned variables use the device binary directly.
                                            ' Every other conversion type parses the interpreted
                                            ' hex, and text that does not parse is logged and
                                            ' treated as 0.
                                            Select Case ppppp.CustomConversionANDType

                                                Case 0 'BinType_unsigned
                                                    tmp_BinValue = ppppp.ValoreBinarioDaDevice_positivo

                                                Case Else
                                                    If ppppp.DatoHex_Interpretato <> "" Then
                                                        Try
                                                            tmp_BinValue = CDbl("&h" & ppppp.DatoHex_Interpretato)
                                                        Catch ex As Exception
                                                            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                                                            tmp_BinValue = 0
                                                        End Try
                                                    End If

                                            End Select


                                            ' A value of 0 or less always leaves a "B1" LED off.
                                            If tmp_BinValue > 0 Then
                                                ' Bit test against 2^BitIndex. With BitIndex 3 the
                                                ' mask is 8, so 12 (binary 1100) lights the LED and
                                                ' 4 does not.
                                                If (CULng(tmp_BinValue) And CULng((2 ^ (ppppp.BitIndex)))) = CULng((2 ^ (ppppp.BitIndex))) Then
                                                    SetLedColor(ppppp, ppppp.LedColorID)
                                                    SetLedOn(ppppp)
                                                Else
                                                    SetLedColor(ppppp, ppppp.LedColorID)
                                                    SetLedOff(ppppp)
                                                End If
                                            Else
                                                SetLedColor(ppppp, ppppp.LedColorID)
                                                SetLedOff(ppppp)
                                            End If

                                        ' "B0" inverts the test: the LED lights when the selected
                                        ' bit is clear.
                                        Case "B0" 'bit req on

                                            Select Case ppppp.CustomConversionANDType

                                                Case 0 'BinType_unsigned
                                                    tmp_BinValue = ppppp.ValoreBinarioDaDevice_positivo

                                                Case Else
                                                    If ppppp.DatoHex_Interpretato <> "" Then
                                                        Try
                                                            tmp_BinValue = CDbl("&h" & ppppp.DatoHex_Interpretato)
                                                        Catch ex As Exception
                                                            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                                                            tmp_BinValue = 0
                                                        End Try
                                                    End If
                                            End Select



                                            ' A value of 0 or less always lights a "B0" LED,
                                            ' because no bit is set.
                                            If tmp_BinValue > 0 Then
                                                If (CULng(tmp_BinValue) And CULng((2 ^ (ppppp.BitIndex)))) = 0 Then
                                                    SetLedColor(ppppp, ppppp.LedColorID)
                                                    SetLedOn(ppppp)
                                                Else
                                                    SetLedColor(ppppp, ppppp.LedColorID)
                                                    SetLedOff(ppppp)
                                                End If
                                            Else
                                                SetLedColor(ppppp, ppppp.LedColorID)
                                                SetLedOn(ppppp)
                                            End If

                                        Case Else

                                            ' The range formats compare the engineering value
                                            ' stored in the format phase with the LED limits.
                                            tmp_BinValue = ppppp.Dato_ING_Scaled

                                            ' With min below max, the LED lights outside the
                                            ' range. For min 10 and max 20, 25 lights it and 15
                                            ' does not. A value equal to a limit lights it only
                                            ' when the matching bound flag is set.
                                            If (ppppp.LedLimMinIng < ppppp.LedLimMaxIng) Then 'TT
                                                If (tmp_BinValue < ppppp.LedLimMinIng) Or (tmp_BinValue > ppppp.LedLimMaxIng) Then
                                                    SetLedColor(ppppp, ppppp.LedColorID)
                                                    SetLedOn(ppppp)
                                                Else
                                                    If (tmp_BinValue = ppppp.LedLimMinIng And ppppp.LowerBound) _
                                                    Or (tmp_BinValue = ppppp.LedLimMaxIng And ppppp.UpperBound) _
                                                    Then
                                                        SetLedColor(ppppp, ppppp.LedColorID)
                                                        SetLedOn(ppppp)
                                                    Else
                                                        SetLedColor(ppppp, ppppp.LedColorID)
                                                        SetLedOff(ppppp)
                                                    End If
                                                End If
                                            Else 'FF
                                                ' With min not below max, the LED lights strictly
                                                ' inside the gap. For min 20 and max 10, 15 lights
                                                ' it. Equality with max uses LowerBound and equality
                                                ' with min uses UpperBound.
                                                If (tmp_BinValue < ppppp.LedLimMinIng) And (tmp_BinValue > ppppp.LedLimMaxIng) Then
                                                    SetLedColor(ppppp, ppppp.LedColorID)
                                                    SetLedOn(ppppp)
                                                Else
                                                    If (tmp_BinValue = ppppp.LedLimMaxIng And ppppp.LowerBound) _
                                                    Or (tmp_BinValue = ppppp.LedLimMinIng And ppppp.UpperBound) _
                                                    Then
                                                        SetLedColor(ppppp, ppppp.LedColorID)
                                                        SetLedOn(ppppp)
                                                    Else
                                                        SetLedColor(ppppp, ppppp.LedColorID)
                                                        SetLedOff(ppppp)
                                                    End If
                                                End If
                                            End If

                                    End Select
                                End If
                            End If

                        ' An invalid address, a failed lock gate or a bad read each force "#"
                        ' before the dump is redrawn.
                        Case 13
                            If Not ppppp.VarAddressAndSize.VarSource.FullAddressProperty(AppContext.AppState.MainVariable).IsOK Then
                                ppppp.DatoHex_Interpretato = "#"
                            End If
                            If (Not (VarArray_is_unLockable)) Then
                                ppppp.DatoHex_Interpretato = "#"
                            End If
                            If (Not (OK_pot_letto)) Then
                                ppppp.DatoHex_Interpretato = "#"
                            End If
                            'VISUALIZZA HEX -> TESTO
                            RefreshMemoryDump(ppppp, True)

                    End Select


                    'FINE DISEGNO
                    'FINE NUOVA GESTIONE
                End If

            End If 'CtrlAggiornabile

        Next


        'Textbox

        If AppContext.AppState.DisplayStates(WindowIndex).EditFreedomFlag Then
            ' In free-edit mode, the text typed for the edited control is compared with the value
            ' the matching measure widget shows. The box turns blue when they match and red
            ' otherwise. Nothing changes when the lookup reports format_is_true as False.
            Dim controllo_dipl_TEXT_loc As Controllo_tipo_misura
            Dim format_is_true As Boolean
            controllo_dipl_TEXT_loc = GetMeasure(Me.EditedControl.MyKeyInCollection, format_is_true)
            If format_is_true Then
                Dim testo_uguale As Boolean = False
                Select Case Me.EditedControl.CustomConversionANDType
                    ' String variables compare the trimmed text literally.
                    Case 1024 'custom: BinType_string--64, 
                        testo_uguale = (controllo_dipl_TEXT_loc.MyValue.Text.Trim = _valueTextBox.Text.Trim)
                    ' Hex variables convert both sides through BIN_TO_ESA and the
                    ' separator-tolerant parse, so differing spellings of the same number still
                    ' match.
                    Case 768 'custom: BinType_hexadecim, 
                        testo_uguale = (ValTollerante_EsaDecSeparatori(BIN_TO_ESA(controllo_dipl_TEXT_loc.MyValue.Text.Trim)) = ValTollerante_EsaDecSeparatori(BIN_TO_ESA(_valueTextBox.Text.Trim)))
                    ' Every other type compares the parsed numbers, so "1.0" and "1" count as
                    ' equal.
                    Case Else
                        'problema di signed e unsigned
                        testo_uguale = (ValTollerante_EsaDecSeparatori(controllo_dipl_TEXT_loc.MyValue.Text.Trim) = ValTollerante_EsaDecSeparatori(_valueTextBox.Text.Trim))

                End Select
                If testo_uguale Then
                    ' The colour is assigned only on change, to avoid repainting the box on every
                    ' refresh.
                    If _valueTextBox.BackColor <> Color.Blue Then
                        _valueTextBox.BackColor = Color.Blue
                    End If
                Else
                    If _valueTextBox.BackColor <> Color.Red Then
                        _valueTextBox.BackColor = Color.Red
                    End If
                End If
            End If
        End If

#Region "AGGIORNAMENTO CONTATORE DA CANC"
        ' The strip chart is redrawn only in strip-chart submode and only when the connection mode
        ' is 2.
        If AppContext.AppState.DisplayStates(WindowIndex).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
            If AddressResolver.AddressResolver.ConnectionMode = 2 Then
                StripChart.UpdatePlot()
            End If

        End If
#End Region

    End Sub


#End Region

End Class
End Namespace
