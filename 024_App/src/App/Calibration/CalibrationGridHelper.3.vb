' Interactive editors for one calibration value. Each prompt builds a localized message: the name,
' an optional original value, the allowed range and the unit. It shows that message in an input
' box titled from the descriptor, parses the reply and clamps it between minimo and massimo. The
' user is warned only when IsOutOfRange sees a difference at display precision. The integer, byte
' and bit-field variants also encode and decode the value through the ScaleConverter and clamp a
' second time; the ranged variant only clamps. The edited value travels ByRef: it is read first as
' the backup and the pre-filled text, then overwritten with the result or restored on cancel,
' while simulation mode skips the dialog and passes SimValue through the same limits without
' messages.
Imports GallaNor
Imports CalneZa
Imports CalneZa.StringModule
Imports CalneZa.MathModule
Imports CalneZa.CommonModuleAC
Imports Localization
Imports AppState
Imports InputDialogs
Imports FileChangeNotifier

Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' On return valore_modificato holds the clamped value after an encode/decode round trip for
    ''' BytesSingolaVar bytes, or the caller's value if Cancel was pressed. An empty reply leaves
    ''' the value untouched with PressedCancel still False, whereas the byte and bit-field prompts
    ''' report an empty reply as a cancel.
    ''' </summary>
    Public Sub PromptForIntegerValue(ByVal form_apparente As Control, ByRef valore_modificato As Double, ByVal Parametro_Aggiuntivo As String, ByVal NOME As String, _
                                     ByVal ODE As OggettoDescrittoreClass, ByVal Valore_Originale As String, ByVal UnitaDiMisura As String, ByVal FormatoVisualizzazione As String, _
                                     ByVal converter As ScaleConverter, ByVal minimo As Double, ByVal massimo As Double, ByVal SignedNumberStyleBinaryZero As Boolean, ByRef PressedCancel As Boolean, _
                                     Optional ByVal EnableSimulationMode As Boolean = False, Optional ByVal SimValue As String = "")


        Dim messaggio As String = ""
        Dim TitoloDellaFinestra As String = ""
        Dim suffisso As String = ""
        ' Reset first so the caller sees False unless the dialog itself reports a cancel.
        PressedCancel = False


        Dim backup_valore_modificato As Double


        Dim nuovostring As String
        Dim appmax As Double
        ' The backup is taken before anything writes to the ByRef argument, so a cancel restores
        ' exactly what the caller passed in.
        backup_valore_modificato = valore_modificato

        messaggio &= LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_DESCRIPTION", Nothing) & " " & NOME & vbCrLf & vbCrLf

        ' The original-value line appears only for descriptors whose tipondim is positive.
        If ODE.tipondim > 0 Then messaggio &= LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_LABEL", Nothing) & " " & Trim(Valore_Originale) & vbCrLf & vbCrLf

        messaggio &= LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_RANGE", Nothing) & " (" & Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)) & " ; " & _
            Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione)) & ")" & vbCrLf & vbCrLf & LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_UNIT", Nothing) & " " & UnitaDiMisura


        ' Extra caller text is placed above the whole message, separated by a single line break.
        If Not Parametro_Aggiuntivo = "" Then messaggio = Parametro_Aggiuntivo & vbCrLf & messaggio


        ' The title is read from DisplayIdentifierOggetto at LanguageId + 1, not at LanguageId
        ' itself.
        TitoloDellaFinestra = ODE.DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1)
        suffisso = ODE.Notes
        ' The box is pre-filled with the display-formatted value, so accepting it unchanged
        ' re-parses that text. The result can therefore differ from the incoming Double by the
        ' rounding of FormatoVisualizzazione.
        Dim StringaContenutoTextBox As String = Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione))

        If Not EnableSimulationMode Then

            ' ShowInputBox sets PressedCancel through its ByRef argument, which is why the flag is
            ' tested right after the call.
            nuovostring = InputBoxHelper.ShowInputBox(messaggio, TitoloDellaFinestra, suffisso, StringaContenutoTextBox, PressedCancel, False, False)
            If PressedCancel Then
                valore_modificato = backup_valore_modificato
                Exit Sub
            End If
            ' Only a non-empty reply is parsed and checked; otherwise the value keeps what the
            ' caller passed.
            If Not nuovostring = "" Then
                ' The reply is parsed with ValTollerante_EsaDecSeparatori rather than Val, unlike
                ' the simulation branch below.
                valore_modificato = ValTollerante_EsaDecSeparatori(nuovostring, False)


                ' Verifica min-max
                If confrontoTollerante(valore_modificato, MathModule.DirezioniCOnfronto.minore, minimo, 0.00000001) Then
                    ' The warning depends on formatted values, not raw ones. If the format renders
                    ' the typed value and minimo as the same number, no message appears, but the
                    ' value is still clamped on the next line.
                    If IsOutOfRange(FormatoVisualizzazione, valore_modificato, minimo, massimo) Then
                        AppSettingsKeys.ShowMessage(form_apparente, LanguageStrings.GetLocalizedString("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione)), _
                                                                          Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)), Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione))}))

                    End If
                    ' Clamping happens whether or not the warning was shown.
                    valore_modificato = minimo
                End If

                ' With minimo not above massimo, at most one of the two checks can fire, because a
                ' value raised to minimo is no longer above massimo.
                If confrontoTollerante(valore_modificato, MathModule.DirezioniCOnfronto.maggiore, massimo, 0.00000001) Then
                    If IsOutOfRange(FormatoVisualizzazione, valore_modificato, minimo, massimo) Then
                        AppSettingsKeys.ShowMessage(form_apparente, LanguageStrings.GetLocalizedString("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione)), _
                                                                          Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)), Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione))}))
                    End If
                    valore_modificato = massimo
                End If


                ' Verifica min-max
                appmax = converter.Ingtobin_X(valore_modificato, ODE.BytesSingolaVar, SignedNumberStyleBinaryZero, False)
                ' Ingtobin_X encodes the clamped value into BytesSingolaVar bytes with the signed
                ' flag, and Bintoing_X decodes it back. The result is the value the stored form
                ' actually represents, which is what the user will get.
                valore_modificato = converter.Bintoing_X(appmax, ODE.BytesSingolaVar, SignedNumberStyleBinaryZero)

                ' A second clamp is needed because the round trip may land just outside the
                ' limits. For example, with massimo 100, a decoded 100.2 is pulled back to 100,
                ' with a message only if 100.2 and 100 format differently.
                If confrontoTollerante(valore_modificato, MathModule.DirezioniCOnfronto.minore, minimo, 0.00000001) Then
                    If IsOutOfRange(FormatoVisualizzazione, valore_modificato, minimo, massimo) Then
                        AppSettingsKeys.ShowMessage(form_apparente, LanguageStrings.GetLocalizedString("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione)), _
                                                                          Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)), Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione))}))
                    End If
                    valore_modificato = minimo
                End If

                If confrontoTollerante(valore_modificato, MathModule.DirezioniCOnfronto.maggiore, massimo, 0.00000001) Then
                    If IsOutOfRange(FormatoVisualizzazione, valore_modificato, minimo, massimo) Then
                        AppSettingsKeys.ShowMessage(form_apparente, LanguageStrings.GetLocalizedString("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione)), _
                                                                          Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)), Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione))}))

                    End If
                    ' After this point valore_modificato is both within limits and a round-tripped
                    ' value.
                    valore_modificato = massimo
                End If

            End If
        Else

            Dim appo As Double
            ' Val reads only a leading number, so an empty or non-numeric SimValue gives 0, which
            ' is then clamped like any other input.
            appo = Val(SimValue)
            ' The first simulated clamp uses plain comparisons and never shows a message.
            If appo < minimo Then
                appo = minimo
            ElseIf appo > massimo Then
                appo = massimo
            End If

            ' Verifica min-max
            appmax = converter.Ingtobin_X(appo, ODE.BytesSingolaVar, SignedNumberStyleBinaryZero, False)
            ' This is the same encode/decode round trip as the interactive path, so simulated and
            ' typed inputs are stored the same way.
            appo = converter.Bintoing_X(appmax, ODE.BytesSingolaVar, SignedNumberStyleBinaryZero)

            ' After the round trip the limits are enforced again through confrontoTollerante,
            ' silently.
            If confrontoTollerante(appo, MathModule.DirezioniCOnfronto.minore, minimo, 0.00000001) Then appo = minimo
            If confrontoTollerante(appo, MathModule.DirezioniCOnfronto.maggiore, massimo, 0.00000001) Then appo = massimo


            ' The caller's variable is written only once, with the final result.
            valore_modificato = appo

        End If

    End Sub

    ''' <summary>
    ''' This prompt has no extra-text parameter. The converter's edit_bit pair, driven by pos,
    ''' replaces the byte-width round trip. An empty reply is treated as a cancel.
    ''' </summary>
    Public Sub PromptForBitField(ByVal form_apparente As Control, ByRef valore_modificato As Double, ByVal pos As Byte, ByVal nome As String, _
                                 ByVal ode As OggettoDescrittoreClass, ByVal Valore_Originale As String, ByVal UnitaDiMisura As String, ByVal FormatoVisualizzazione As String, _
                                 ByVal converter As ScaleConverter, ByVal minimo As Double, ByVal massimo As Double, ByVal SignedNumberStyleBinaryZero As Boolean, _
                                 ByRef Pressed_Cancel_flag As Boolean, Optional ByVal EnableSimulationMode As Boolean = False, Optional ByVal SimValue As String = "")

        Dim messaggio As String = ""
        Dim TitoloDellaFinestra As String = ""
        Dim suffisso As String = ""
        Dim nuovostring As String
        Dim ValoreOriginale As Double
        Dim StringaContenutoTextBox As String = ""

        ' Cancel defaults to False; it is set True by the dialog or by an empty reply.
        Pressed_Cancel_flag = False
        ' The original value is kept for both the Cancel button and the empty-reply path.
        ValoreOriginale = valore_modificato

        messaggio &= LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_DESCRIPTION", Nothing) & " " & nome & vbCrLf & vbCrLf

        If ode.tipondim > 0 Then messaggio &= LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_LABEL", Nothing) & " " & Trim(Valore_Originale) & vbCrLf & vbCrLf

        messaggio &= LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_RANGE", Nothing) & " (" & Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)) & " ; " & _
            Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione)) & ")" & vbCrLf & vbCrLf & LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_UNIT", Nothing) & " " & UnitaDiMisura


        ' The title uses the same LanguageId + 1 index as the other prompts.
        TitoloDellaFinestra = ode.DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1)
        suffisso = ode.Notes
        ' The text box starts with the current value in display format.
        StringaContenutoTextBox = Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione))

        If Not EnableSimulationMode Then

            ' The Cancel button is reported through Pressed_Cancel_flag by ShowInputBox.
            nuovostring = InputBoxHelper.ShowInputBox(messaggio, TitoloDellaFinestra, suffisso, StringaContenutoTextBox, Pressed_Cancel_flag, False, False)
            If Pressed_Cancel_flag Then
                valore_modificato = ValoreOriginale
                Exit Sub
            End If
            If Not nuovostring = "" Then

                ' The parsed reply replaces the value before any range check.
                valore_modificato = ValTollerante_EsaDecSeparatori(nuovostring, False)
                ' Verifica min-max
                If confrontoTollerante(valore_modificato, MathModule.DirezioniCOnfronto.minore, minimo, 0.00000001) Then
                    ' A warning appears only when the value is outside the range at display
                    ' precision; clamping follows regardless.
                    If IsOutOfRange(FormatoVisualizzazione, valore_modificato, minimo, massimo) Then
                        AppSettingsKeys.ShowMessage(form_apparente, LanguageStrings.GetLocalizedString("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione)), _
                                                                          Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)), Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione))}))

                    End If
                    ' The value is raised to minimo even when the difference was too small to warn
                    ' about.
                    valore_modificato = minimo
                End If


                ' The upper check runs on the possibly already raised value.
                If confrontoTollerante(valore_modificato, MathModule.DirezioniCOnfronto.maggiore, massimo, 0.00000001) Then
                    If IsOutOfRange(FormatoVisualizzazione, valore_modificato, minimo, massimo) Then
                        AppSettingsKeys.ShowMessage(form_apparente, LanguageStrings.GetLocalizedString("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione)), _
                                                                          Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)), Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione))}))
                    End If
                    ' The value is lowered to massimo.
                    valore_modificato = massimo
                End If


                ' Verifica min-max
                valore_modificato = converter.bintoing_edit_bit(converter.ingtobin_edit_bit(valore_modificato, pos, SignedNumberStyleBinaryZero), pos, SignedNumberStyleBinaryZero)

                ' The value was just passed through ingtobin_edit_bit and bintoing_edit_bit at
                ' position pos, so it is re-checked here against both limits.
                If confrontoTollerante(valore_modificato, MathModule.DirezioniCOnfronto.minore, minimo, 0.00000001) Then
                    If IsOutOfRange(FormatoVisualizzazione, valore_modificato, minimo, massimo) Then
                        AppSettingsKeys.ShowMessage(form_apparente, LanguageStrings.GetLocalizedString("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione)), _
                                                                          Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)), Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione))}))
                    End If
                    ' The value is pulled back to minimo after the bit round trip.
                    valore_modificato = minimo
                End If

                If confrontoTollerante(valore_modificato, MathModule.DirezioniCOnfronto.maggiore, massimo, 0.00000001) Then
                    If IsOutOfRange(FormatoVisualizzazione, valore_modificato, minimo, massimo) Then
                        AppSettingsKeys.ShowMessage(form_apparente, LanguageStrings.GetLocalizedString("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione)), _
                                                                          Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)), Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione))}))
                    End If
                    ' The value is pulled back to massimo after the bit round trip.
                    valore_modificato = massimo
                End If

            Else

                ' An empty reply is reported as a cancel and the original is restored, so the
                ' caller cannot tell it apart from the Cancel button.
                Pressed_Cancel_flag = True
                valore_modificato = ValoreOriginale

            End If
        Else
            Dim appo As Double
            ' A non-numeric SimValue gives 0 through Val before clamping.
            appo = Val(SimValue)
            If appo < minimo Then
                appo = minimo
            ElseIf appo > massimo Then
                appo = massimo
            End If

            ' The simulated value goes through the same bit round trip at pos as typed input.
            valore_modificato = converter.bintoing_edit_bit(converter.ingtobin_edit_bit(appo, pos, SignedNumberStyleBinaryZero), pos, SignedNumberStyleBinaryZero)

            ' This final clamp uses plain comparisons, without the tolerance argument used by the
            ' other simulation paths.
            If valore_modificato < minimo Then
                valore_modificato = minimo
            ElseIf valore_modificato > massimo Then
                valore_modificato = massimo
            End If

        End If
    End Sub

    ''' <summary>
    ''' Both bounds and the value are formatted with the same display format and read back with Val.
    ''' Values that render as the same number count as in range, so tiny differences do not raise a
    ''' warning.
    ''' </summary>
    Public Function IsOutOfRange(ByVal formatoVisualizzazione As String, ByVal valore_modificato As Double, ByVal nuovo_valore_min As Double, ByVal nuovo_valore_max As Double) As Boolean
        Try


            ' The result is True when the value reads below the formatted minimum or above the
            ' formatted maximum.
            IsOutOfRange = Val(FORMATTA_VALORE(valore_modificato, formatoVisualizzazione)) < Val(FORMATTA_VALORE(nuovo_valore_min, formatoVisualizzazione)) Or _
                Val(FORMATTA_VALORE(valore_modificato, formatoVisualizzazione)) > Val(FORMATTA_VALORE(nuovo_valore_max, formatoVisualizzazione))

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            ' Any formatting or parsing error counts as out of range, so the caller shows the
            ' warning rather than suppressing it.
            IsOutOfRange = True
        End Try

    End Function

    ''' <summary>
    ''' This follows the same flow as PromptForIntegerValue, with the same byte-width round trip,
    ''' except that an empty reply is reported as a cancel and restores the original value.
    ''' </summary>
    Public Sub PromptForByteValue(ByVal form_apparente As Control, ByRef valore_modificato As Double, ByVal Parametro_Aggiuntivo As String, ByVal nome As String, _
                                  ByVal ode As OggettoDescrittoreClass, ByVal Valore_Originale As String, ByVal UnitaDiMisura As String, ByVal FormatoVisualizzazione As String, _
                                  ByVal converter As ScaleConverter, ByVal minimo As Double, ByVal massimo As Double, ByVal SignedNumberStyleBinaryZero As Boolean, _
                                  ByRef Pressed_Cancel_flag As Boolean, Optional ByVal EnableSimulationMode As Boolean = False, Optional ByVal SimValue As String = "")


        Dim messaggio As String = ""
        Dim TitoloDellaFinestra As String = ""
        Dim suffisso As String = ""
        Dim nuovostring As String
        Dim ValoreOriginale As Double
        Dim StringaContenutoTextBox As String = ""


        ' The cancel flag starts False; the dialog or an empty reply sets it True.
        Pressed_Cancel_flag = False
        ' The incoming value is saved before any write, so either cancel path can restore it.
        ValoreOriginale = valore_modificato

        messaggio &= LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_DESCRIPTION", Nothing) & " " & nome & vbCrLf & vbCrLf

        If ode.tipondim > 0 Then messaggio &= LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_LABEL", Nothing) & " " & Trim(Valore_Originale) & vbCrLf & vbCrLf

        messaggio &= LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_RANGE", Nothing) & " (" & Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)) & " ; " & _
            Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione)) & ")" & vbCrLf & vbCrLf & LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_UNIT", Nothing) & " " & UnitaDiMisura

        ' Caller-supplied text is prefixed above the standard message.
        If Not Parametro_Aggiuntivo = "" Then messaggio = Parametro_Aggiuntivo & vbCrLf & messaggio

        TitoloDellaFinestra = ode.DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1)
        suffisso = ode.Notes
        ' The pre-filled text is the display-formatted current value, so an unchanged reply may
        ' carry that format's rounding.
        StringaContenutoTextBox = Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione))

        If Not EnableSimulationMode Then

            ' ShowInputBox reports the Cancel button through Pressed_Cancel_flag.
            nuovostring = InputBoxHelper.ShowInputBox(messaggio, TitoloDellaFinestra, suffisso, StringaContenutoTextBox, Pressed_Cancel_flag, False, False)
            If Pressed_Cancel_flag Then
                valore_modificato = ValoreOriginale
                Exit Sub
            End If
            If Not nuovostring = "" Then
                ' The reply replaces the value, then goes through the two-stage clamp.
                valore_modificato = ValTollerante_EsaDecSeparatori(nuovostring, False)


                ' Verifica min-max
                If confrontoTollerante(valore_modificato, MathModule.DirezioniCOnfronto.minore, minimo, 0.00000001) Then
                    ' The warning shows only when the difference is visible at display precision.
                    If IsOutOfRange(FormatoVisualizzazione, valore_modificato, minimo, massimo) Then
                        AppSettingsKeys.ShowMessage(form_apparente, LanguageStrings.GetLocalizedString("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione)), _
                                                                          Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)), Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione))}))

                    End If
                    ' The value is clamped to minimo regardless of the warning.
                    valore_modificato = minimo
                End If

                ' The value is checked against massimo after the lower clamp.
                If confrontoTollerante(valore_modificato, MathModule.DirezioniCOnfronto.maggiore, massimo, 0.00000001) Then
                    If IsOutOfRange(FormatoVisualizzazione, valore_modificato, minimo, massimo) Then
                        AppSettingsKeys.ShowMessage(form_apparente, LanguageStrings.GetLocalizedString("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione)), _
                                                                          Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)), Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione))}))
                    End If
                    ' The value is clamped to massimo.
                    valore_modificato = massimo
                End If


                ' Verifica min-max
                valore_modificato = converter.bintoing_X(converter.Ingtobin_X(valore_modificato, ode.BytesSingolaVar, SignedNumberStyleBinaryZero, False), ode.BytesSingolaVar, SignedNumberStyleBinaryZero)

                ' The line above passes the value through Ingtobin_X and bintoing_X for
                ' BytesSingolaVar bytes, so these checks catch a decoded result that fell outside
                ' the limits.
                If confrontoTollerante(valore_modificato, MathModule.DirezioniCOnfronto.minore, minimo, 0.00000001) Then
                    If IsOutOfRange(FormatoVisualizzazione, valore_modificato, minimo, massimo) Then
                        AppSettingsKeys.ShowMessage(form_apparente, LanguageStrings.GetLocalizedString("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione)), _
                                                                          Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)), Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione))}))
                    End If
                    ' The value is pulled back to minimo after the round trip.
                    valore_modificato = minimo
                End If

                If confrontoTollerante(valore_modificato, MathModule.DirezioniCOnfronto.maggiore, massimo, 0.00000001) Then
                    If IsOutOfRange(FormatoVisualizzazione, valore_modificato, minimo, massimo) Then
                        AppSettingsKeys.ShowMessage(form_apparente, LanguageStrings.GetLocalizedString("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione)), _
                                                                          Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)), Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione))}))

                    End If
                    ' The value is pulled back to massimo after the round trip.
                    valore_modificato = massimo
                End If

            Else

                ' An empty reply is treated exactly like pressing Cancel.
                Pressed_Cancel_flag = True
                valore_modificato = ValoreOriginale

            End If

        Else

            Dim appo As Double
            ' Val gives 0 for a missing or non-numeric SimValue.
            appo = Val(SimValue)
            If appo < minimo Then
                appo = minimo
            ElseIf appo > massimo Then
                appo = massimo
            End If

            ' Verifica min-max
            appo = converter.bintoing_X(converter.Ingtobin_X(appo, ode.BytesSingolaVar, SignedNumberStyleBinaryZero, False), ode.BytesSingolaVar, SignedNumberStyleBinaryZero)

            ' After the round trip the limits are re-applied through confrontoTollerante, with no
            ' message.
            If confrontoTollerante(appo, MathModule.DirezioniCOnfronto.minore, minimo, 0.00000001) Then appo = minimo
            If confrontoTollerante(appo, MathModule.DirezioniCOnfronto.maggiore, massimo, 0.00000001) Then appo = massimo


            ' The caller's value is set once, at the end.
            valore_modificato = appo

        End If

    End Sub

    ''' <summary>
    ''' This prompt only clamps to minimo and massimo, with no encode/decode round trip. It takes no
    ''' signed-number flag, and an empty reply counts as a cancel.
    ''' </summary>
    Public Sub PromptForRangedValue(ByVal form_apparente As Control, ByRef valore_modificato As Double, ByVal Parametro_Aggiuntivo As String, _
                                    ByVal nome As String, ByVal ode As OggettoDescrittoreClass, ByVal Valore_Originale As String, ByVal UnitaDiMisura As String, _
                                    ByVal FormatoVisualizzazione As String, ByVal converter As ScaleConverter, ByVal minimo As Double, ByVal massimo As Double, _
                                    ByRef PressedCancel As Boolean, Optional ByVal EnableSimulationMode As Boolean = False, _
                                    Optional ByVal SimValue As String = "")


        Dim messaggio As String = ""
        Dim TitoloDellaFinestra As String = ""
        Dim suffisso As String = ""
        Dim nuovostring As String
        Dim ValoreOriginale As Double
        Dim StringaContenutoTextBox As String = ""
        ' The cancel flag is cleared before the dialog can set it.
        PressedCancel = False
        ' The value is saved for restoration on cancel or on an empty reply.
        ValoreOriginale = valore_modificato

        messaggio &= LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_DESCRIPTION", Nothing) & " " & nome & vbCrLf & vbCrLf

        If ode.tipondim > 0 Then messaggio &= LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_LABEL", Nothing) & " " & Trim(Valore_Originale) & vbCrLf & vbCrLf

        ' The range label is followed by minimo and massimo, each on its own line, instead of the
        ' "(min ; max)" layout of the other prompts.
        messaggio &= LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_RANGE", Nothing)
        messaggio &= Environment.NewLine & Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione))
        messaggio &= Environment.NewLine & Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione))

        messaggio &= vbCrLf & vbCrLf & LanguageStrings.GetLocalizedString("CalibrationModifier", "INPUT_BOX_UNIT", Nothing) & " " & UnitaDiMisura

        ' Extra caller text goes above the message.
        If Not Parametro_Aggiuntivo = "" Then messaggio = Parametro_Aggiuntivo & vbCrLf & messaggio

        TitoloDellaFinestra = ode.DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1)
        suffisso = ode.Notes
        ' The box is pre-filled with the current value in display format.
        StringaContenutoTextBox = Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione))
        If Not EnableSimulationMode Then

            ' ShowInputBox sets PressedCancel when the user cancels.
            nuovostring = InputBoxHelper.ShowInputBox(messaggio, TitoloDellaFinestra, suffisso, StringaContenutoTextBox, PressedCancel, False, False)
            If PressedCancel Then
                valore_modificato = ValoreOriginale
                Exit Sub
            End If
            If Not nuovostring = "" Then

                ' The reply is parsed and then only clamped, so a value between the limits is
                ' returned exactly as parsed.
                valore_modificato = ValTollerante_EsaDecSeparatori(nuovostring, False)


                ' Verifica min-max
                If confrontoTollerante(valore_modificato, MathModule.DirezioniCOnfronto.minore, minimo, 0.00000001) Then
                    ' The warning depends on IsOutOfRange at display precision; clamping to minimo
                    ' follows anyway.
                    If IsOutOfRange(FormatoVisualizzazione, valore_modificato, minimo, massimo) Then
                        AppSettingsKeys.ShowMessage(form_apparente, LanguageStrings.GetLocalizedString("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione)), _
                                                                          Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)), Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione))}))
                    End If
                    ' The value is raised to minimo.
                    valore_modificato = minimo
                End If

                ' The value is checked against massimo after the lower clamp.
                If confrontoTollerante(valore_modificato, MathModule.DirezioniCOnfronto.maggiore, massimo, 0.00000001) Then
                    If IsOutOfRange(FormatoVisualizzazione, valore_modificato, minimo, massimo) Then
                        AppSettingsKeys.ShowMessage(form_apparente, LanguageStrings.GetLocalizedString("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(valore_modificato, FormatoVisualizzazione)), _
                                                                          Trim(FORMATTA_VALORE(minimo, FormatoVisualizzazione)), Trim(FORMATTA_VALORE(massimo, FormatoVisualizzazione))}))

                    End If
                    ' The value is lowered to massimo.
                    valore_modificato = massimo
                End If
            Else

                ' An empty reply is reported as a cancel and restores the original value.
                PressedCancel = True
                valore_modificato = ValoreOriginale

            End If

        Else

            Dim appo As Double

            ' Val yields 0 for an empty or non-numeric SimValue.
            appo = Val(SimValue)

            If appo < minimo Then
                appo = minimo
            ElseIf appo > massimo Then
                appo = massimo
            End If

            ' The simulated result is just SimValue clamped with plain comparisons, with no
            ' tolerance and no messages.
            valore_modificato = appo

        End If
    End Sub


End Module
End Namespace
