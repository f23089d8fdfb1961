' Asks the operator for a calibration value, or takes one passed in directly for a restore, and
' writes the result back through the ByRef value argument. Each entry point builds a localized
' prompt from the description, an optional label, the allowed range and the unit, and shows it
' with InputDialog.ShowInputBox. It then parses the reply, clamps it to the range and reports
' cancellation through the ByRef cancelled flag. The first two routines also convert the value to
' a raw Byte index and back, then clamp again, so the returned value is one the raw encoding can
' produce; the third only clamps. IsOutOfRange is shared by all three to decide whether a clamp is
' worth a warning, comparing the values as formatted for display.
Imports CalneZa
Imports Localization
Imports Dialogs
Imports MessageHelpers

Namespace Calibration
Partial Module CalibrationLoader

    'AGGIORNA IL VALORE DA TASTIERINO PRENDENDO IL VALORE NATIVO E CONVERTENDOLO
    ' OPPURE DIRETTAMENTE DA RIPRISTINO
    Public Sub ShowCalibrationInput(ByVal owner As System.Windows.Forms.Control, ByRef value As Double, ByVal byteCount As Byte, ByVal description As String, ByVal descriptor As OggettoDescrittoreClass, ByVal label As String, ByVal valueFormat As String, ByVal unit As String, ByVal coeffA As Double, ByVal coeffB As Double, ByVal coeffC As Double, ByVal coeffD As Double, ByVal minValue As Double, ByVal maxValue As Double, ByVal isSigned As Boolean, ByRef cancelled As Boolean, Optional ByVal directInput As Boolean = False, Optional ByVal directValue As String = "")
        ' On entry value is the current setting, offered as the default text; on exit it holds the
        ' parsed, clamped and round-tripped value, or the entry value again when cancelled.
        Dim message As String = ""
        Dim title As String = ""
        Dim notes As String = ""
        Dim currentText As String = ""
        Dim inputText As String = ""
        Dim rawIndex As Byte
        ' Kept so that both cancel paths, a cancelled dialog and an empty reply, can give the
        ' caller back exactly what it passed in.
        Dim originalValue As Double = value
        ' Reset before the dialog; it is passed to ShowInputBox, and its value after that call
        ' decides the branch below.
        cancelled = False
        message = message & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_DESCRIPTION", Nothing) & " " & description & vbCrLf & vbCrLf
        ' The label line is added only when descriptor.tipondim is above zero.
        If descriptor.tipondim > 0 Then
            message = message & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_LABEL", Nothing) & " " & Trim(label) & vbCrLf & vbCrLf
        End If
        ' The bounds are formatted with the same valueFormat as the value, so the prompt shows
        ' them at display precision.
        message = message & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_RANGE", Nothing) & " " & "(" & Trim(FORMATTA_VALORE(minValue, valueFormat)) & " ; " & Trim(FORMATTA_VALORE(maxValue, valueFormat)) & ")" & vbCrLf & vbCrLf & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_UNIT", Nothing) & " " & unit
        title = descriptor.DisplayIdentifierOggetto(AppContext.AppState.USERLANG + 1)
        notes = descriptor.Notes
        ' The current value, formatted and trimmed, becomes the dialog's default text.
        currentText = Trim(FORMATTA_VALORE(value, valueFormat))
        If Not directInput Then
            inputText = InputDialog.ShowInputBox(message, title, notes, currentText, cancelled, False, False)
            If cancelled Then
                value = originalValue
            Else
                ' An empty reply goes to the Else branch and counts as a cancel, not as zero.
                If inputText <> "" Then
                    ' The typed text can hold any number, so both range clamps below run on the
                    ' parsed result.
                    value = ValTollerante_EsaDecSeparatori(inputText, False)

                    ' Lower clamp: when the tolerant comparison in mode 2 with tolerance
                    ' 0.00000001 against minValue holds, value is replaced by minValue.
                    If confrontoTollerante(value, 2, minValue, 0.00000001) Then
                        ' The warning appears only when the value is still outside the range once
                        ' formatted with valueFormat. A value that passes a bound by less than the
                        ' display precision is clamped without a message.
                        If IsOutOfRange(valueFormat, value, minValue, maxValue) Then
                            MessageBoxer.ShowWarning(owner,
                                              LocalizationService.GetLocalizedText("MsgBox", "MSG157",
                                                             New String() {Trim(FORMATTA_VALORE(value, valueFormat)), Trim(FORMATTA_VALORE(minValue, valueFormat)), Trim(FORMATTA_VALORE(maxValue, valueFormat))})
                                              )
                        End If

                        ' The clamp happens whether or not the warning was shown.
                        value = minValue
                    End If


                    ' Upper clamp, the same pattern in mode 1 against maxValue, applied to the
                    ' value left by the lower clamp.
                    If confrontoTollerante(value, 1, maxValue, 0.00000001) Then

                        If IsOutOfRange(valueFormat, value, minValue, maxValue) Then
                            MessageBoxer.ShowWarning(owner,
                                              LocalizationService.GetLocalizedText("MsgBox", "MSG157",
                                                             New String() {Trim(FORMATTA_VALORE(value, valueFormat)), Trim(FORMATTA_VALORE(minValue, valueFormat)), Trim(FORMATTA_VALORE(maxValue, valueFormat))})
                                              )

                        End If

                        value = maxValue
                    End If


                    'METTE IL VALORE NELL'INTERVALLO DESIDERATO
                    rawIndex = ComputeQuantizedIndex(value, byteCount, coeffA, coeffB, coeffC, coeffD, isSigned)

                    ' The clamped value is turned into a raw index by ComputeQuantizedIndex and
                    ' back by ConvertRawToValue, using byteCount and the four coefficients. The
                    ' index is held in a Byte, so value becomes a value the raw encoding can
                    ' produce.
                    value = ConvertRawToValue(CUInt(rawIndex), byteCount, coeffA, coeffB, coeffC, coeffD, isSigned)

                    ' The round-tripped value can fall outside the range, so both clamps and their
                    ' warnings run again on it.
                    If confrontoTollerante(value, 2, minValue, 0.00000001) Then

                        If IsOutOfRange(valueFormat, value, minValue, maxValue) Then
                            MessageBoxer.ShowWarning(owner,
                                              LocalizationService.GetLocalizedText("MsgBox", "MSG157",
                                                             New String() {Trim(FORMATTA_VALORE(value, valueFormat)), Trim(FORMATTA_VALORE(minValue, valueFormat)), Trim(FORMATTA_VALORE(maxValue, valueFormat))})
                                              )
                        End If

                        ' After this re-clamp the returned value may be a bound itself rather than
                        ' a value read back from a raw index.
                        value = minValue
                    End If

                    If confrontoTollerante(value, 1, maxValue, 0.00000001) Then

                        If IsOutOfRange(valueFormat, value, minValue, maxValue) Then
                            MessageBoxer.ShowWarning(owner,
                                              LocalizationService.GetLocalizedText("MsgBox", "MSG157",
                                                             New String() {Trim(FORMATTA_VALORE(value, valueFormat)), Trim(FORMATTA_VALORE(minValue, valueFormat)), Trim(FORMATTA_VALORE(maxValue, valueFormat))})
                                              )

                        End If

                        value = maxValue
                    End If

                Else
                    ' cancelled is set here as well, so the caller sees an empty reply and a
                    ' cancelled dialog the same way.
                    cancelled = True
                    value = originalValue
                End If
            End If


        Else 'INSERIMENTO DIRETTO DEL VALORE

            ' Val reads the leading number with a dot as decimal separator, whatever the culture,
            ' and ignores trailing text. An empty or non-numeric directValue therefore gives 0,
            ' which the clamp below then handles.
            value = Val(directValue)    'OTTIENE IL VALORE INSERITO DIMENTICATI DI CINT (PER IL RIPRISTINO SI NECESSITA DEL DECIMALE COMPLETO)

            'TESTA L'INTERVALLO PER CORREGGERLO SE NECESSARIO
            If value < minValue Then
                ' The direct path clamps with plain comparisons and no tolerance, and shows no
                ' warning.
                value = minValue
            ElseIf value > maxValue Then
                value = maxValue
            End If

            'METTE IL VALORE NELL'INTERVALLO DESIDERATO
            rawIndex = ComputeQuantizedIndex(value, byteCount, coeffA, coeffB, coeffC, coeffD, isSigned)

            ' For example, with range 0 to 10 and directValue "12.7", Val gives 12.7 and the clamp
            ' gives 10. Value then becomes whatever ConvertRawToValue returns for the index
            ' computed from 10, clamped once more into 0 to 10.
            value = ConvertRawToValue(CUInt(rawIndex), byteCount, coeffA, coeffB, coeffC, coeffD, isSigned)

            If value < minValue Then
                value = minValue
            ElseIf value > maxValue Then
                value = maxValue
            End If

        End If

    End Sub

    ''' <summary>
    ''' Formats the value and both bounds with valueFormat, parses each text back with Val and
    ''' reports True when the value lies below the minimum or above the maximum. If the three texts
    ''' parse to 10.5, 0 and 10 the result is True. If they parse to 10, 0 and 10 the result is
    ''' False, even when the unformatted value was slightly above 10. Or evaluates both comparisons.
    ''' </summary>
    Public Function IsOutOfRange(ByVal valueFormat As String, ByVal value As Double, ByVal minValue As Double, ByVal maxValue As Double) As Boolean
        'CONFRONTA APPROSSIMANDO DUE VALORI (PASSATO VARIANTE, DOUBLE FISSO, ENTRAMBI AL CONFRONTO CON LA PRECISIONE PRESCRITTA
        Try
            'ho inserire in questi casi la formattazione dei suddetti valori
            'sempre per gli stessi scopi per cui la nostra clFormatto e' stata creata
            ' --> mi riferisco alla formattazione ai fini display
            ' e di eliminazione degli errori di floating point

            Return Val(FORMATTA_VALORE(value, valueFormat)) < Val(FORMATTA_VALORE(minValue, valueFormat)) Or Val(FORMATTA_VALORE(value, valueFormat)) > Val(FORMATTA_VALORE(maxValue, valueFormat))
        Catch ex As Exception
            ' Any exception while formatting or parsing is logged and treated as out of range, so
            ' the caller shows the warning.
            SuperDebugPrint(ex.Message)
            Return True
        End Try
    End Function


    '' AGGIORNAMENTO DA TASTIERA DELLE VARIABILI DOUBLE
    Public Sub ShowCalibrationInputWithHeader(ByVal owner As System.Windows.Forms.Control, ByRef value As Double, ByVal header As String, ByVal description As String, ByVal descriptor As OggettoDescrittoreClass, ByVal label As String, ByVal valueFormat As String, ByVal unit As String, ByVal coeffA As Double, ByVal coeffB As Double, ByVal coeffC As Double, ByVal coeffD As Double, ByVal minValue As Double, ByVal maxValue As Double, ByVal isSigned As Boolean, ByRef cancelled As Boolean, Optional ByVal directInput As Boolean = False, Optional ByVal directValue As String = "")

        ' Follows the same flow as ShowCalibrationInput, with two differences: an optional header
        ' is placed above the prompt, and the raw round trip uses Ingtobin_X and Bintoing_X with a
        ' literal 1 (plus False for Ingtobin_X) in place of byteCount.
        Dim message As String = ""
        Dim title As String = ""
        Dim notes As String = ""
        Dim currentText As String = ""
        Dim inputText As String = ""
        Dim rawIndex As Byte
        Dim originalValue As Double = value
        cancelled = False
        message = message & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_DESCRIPTION", Nothing) & " " & description & vbCrLf & vbCrLf
        If descriptor.tipondim > 0 Then
            message = message & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_LABEL", Nothing) & " " & Trim(label) & vbCrLf & vbCrLf
        End If
        message = message & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_RANGE", Nothing) & " " & "(" & Trim(FORMATTA_VALORE(minValue, valueFormat)) & " ; " & Trim(FORMATTA_VALORE(maxValue, valueFormat)) & ")" & vbCrLf & vbCrLf & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_UNIT", Nothing) & " " & unit

        ' The header is prepended only after the message is complete, so it sits above the
        ' description line; an empty header leaves the message unchanged.
        If header <> "" Then message = header & vbCrLf & message
        title = descriptor.DisplayIdentifierOggetto(AppContext.AppState.USERLANG + 1)
        notes = descriptor.Notes
        currentText = Trim(FORMATTA_VALORE(value, valueFormat))
        If Not directInput Then

            inputText = InputDialog.ShowInputBox(message, title, notes, currentText, cancelled, False, False)
            If cancelled Then
                value = originalValue
            Else
                If inputText <> "" Then
                    ' The parsed reply goes through the same tolerant lower and upper clamps as in
                    ' ShowCalibrationInput, each warning only when IsOutOfRange agrees.
                    value = ValTollerante_EsaDecSeparatori(inputText, False)
                    If confrontoTollerante(value, 2, minValue, 0.00000001) Then

                        If IsOutOfRange(valueFormat, value, minValue, maxValue) Then
                            MessageBoxer.ShowWarning(owner,
                                              LocalizationService.GetLocalizedText("MsgBox", "MSG157",
                                                             New String() {Trim(FORMATTA_VALORE(value, valueFormat)), Trim(FORMATTA_VALORE(minValue, valueFormat)), Trim(FORMATTA_VALORE(maxValue, valueFormat))})
                                              )
                        End If

                        value = minValue
                    End If

                    If confrontoTollerante(value, 1, maxValue, 0.00000001) Then

                        If IsOutOfRange(valueFormat, value, minValue, maxValue) Then
                            MessageBoxer.ShowWarning(owner,
                                              LocalizationService.GetLocalizedText("MsgBox", "MSG157",
                                                             New String() {Trim(FORMATTA_VALORE(value, valueFormat)), Trim(FORMATTA_VALORE(minValue, valueFormat)), Trim(FORMATTA_VALORE(maxValue, valueFormat))})
                                              )
                        End If

                        value = maxValue
                    End If

                    'METTE IL VALORE NELL'INTERVALLO DESIDERATO
                    rawIndex = Ingtobin_X(value, coeffA, coeffB, coeffC, coeffD, 1, isSigned, False)
                    ' The index from Ingtobin_X is held in a Byte, and Bintoing_X turns it back
                    ' into the value that the encoding represents.
                    value = Bintoing_X(rawIndex, coeffA, coeffB, coeffC, coeffD, 1, isSigned)
                    ' The value read back is clamped again, because the round trip can move it
                    ' past a bound.
                    If confrontoTollerante(value, 2, minValue, 0.00000001) Then

                        If IsOutOfRange(valueFormat, value, minValue, maxValue) Then
                            MessageBoxer.ShowWarning(owner,
                                              LocalizationService.GetLocalizedText("MsgBox", "MSG157",
                                                             New String() {Trim(FORMATTA_VALORE(value, valueFormat)), Trim(FORMATTA_VALORE(minValue, valueFormat)), Trim(FORMATTA_VALORE(maxValue, valueFormat))})
                                              )
                        End If

                        value = minValue
                    End If

                    If confrontoTollerante(value, 1, maxValue, 0.00000001) Then

                        If IsOutOfRange(valueFormat, value, minValue, maxValue) Then
                            MessageBoxer.ShowWarning(owner,
                                              LocalizationService.GetLocalizedText("MsgBox", "MSG157",
                                                             New String() {Trim(FORMATTA_VALORE(value, valueFormat)), Trim(FORMATTA_VALORE(minValue, valueFormat)), Trim(FORMATTA_VALORE(maxValue, valueFormat))})
                                              )
                        End If

                        value = maxValue
                    End If

                Else
                    ' An empty reply restores the entry value and reports a cancel, as in
                    ' ShowCalibrationInput.
                    cancelled = True
                    value = originalValue
                End If
            End If

        Else 'INSERIMENTO DIRETTO DEL VALORE

            ' Val reads a dot-decimal number and stops at the first character it cannot use; an
            ' empty directValue gives 0 before clamping.
            value = Val(directValue)    'OTTIENE IL VALORE INSERITO DIMENTICATI DI CINT (PER IL RIPRISTINO SI NECESSITA DEL DECIMALE COMPLETO)


            'TESTA L'INTERVALLO PER CORREGGERLO SE NECESSARIO
            If value < minValue Then
                value = minValue
            ElseIf value > maxValue Then
                value = maxValue
            End If

            'METTE IL VALORE NELL'INTERVALLO DESIDERATO
            rawIndex = Ingtobin_X(value, coeffA, coeffB, coeffC, coeffD, 1, isSigned, False)
            ' The direct path repeats the raw round trip, then clamps without warnings.
            value = Bintoing_X(rawIndex, coeffA, coeffB, coeffC, coeffD, 1, isSigned)

            If value < minValue Then
                value = minValue
            ElseIf value > maxValue Then
                value = maxValue
            End If

        End If
    End Sub

    Public Sub ShowRangeCalibrationInput(ByVal owner As System.Windows.Forms.Control, ByRef value As Double, ByVal description As String, ByVal descriptor As OggettoDescrittoreClass, ByVal label As String, ByVal valueFormat As String, ByVal unit As String, ByVal coeffA As Double, ByVal coeffB As Double, ByVal coeffC As Double, ByVal coeffD As Double, ByVal minValue As Double, ByVal maxValue As Double, ByRef cancelled As Boolean, Optional ByVal directInput As Boolean = False, Optional ByVal directValue As String = "")

        ' Prompts and clamps like the routines above, but with no raw round trip, so the accepted
        ' value keeps full precision inside the range.
        Dim message As String = ""
        Dim title As String = ""
        Dim notes As String = ""

        Dim currentText As String
        Dim inputText As String

        Dim originalValue As Double = value

        cancelled = False
        message = message & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_DESCRIPTION", Nothing) & " " & description & vbCrLf & vbCrLf
        If descriptor.tipondim > 0 Then
            message = message & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_LABEL", Nothing) & " " & Trim(label) & vbCrLf & vbCrLf
        End If
        message = message & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_RANGE", Nothing) & " " & "(" & Trim(FORMATTA_VALORE(minValue, valueFormat)) & " ; " & Trim(FORMATTA_VALORE(maxValue, valueFormat)) & ")" & vbCrLf & vbCrLf & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_UNIT", Nothing) & " " & unit
        title = descriptor.DisplayIdentifierOggetto(AppContext.AppState.USERLANG + 1)
        notes = descriptor.Notes
        ' The dialog's default text is the current value formatted with valueFormat.
        currentText = Trim(FORMATTA_VALORE(value, valueFormat))

        If Not directInput Then

            inputText = InputDialog.ShowInputBox(message, title, notes, currentText, cancelled, False, False)
            If cancelled Then
                value = originalValue
            Else

                If inputText <> "" Then
                    value = ValTollerante_EsaDecSeparatori(inputText, False)
                    ' The bounds are checked with plain comparisons and no tolerance, so a value
                    ' below minValue by any amount is clamped; the warning still depends on the
                    ' formatted comparison.
                    If value < minValue Then

                        If IsOutOfRange(valueFormat, value, minValue, maxValue) Then
                            MessageBoxer.ShowWarning(owner,
                                              LocalizationService.GetLocalizedText("MsgBox", "MSG157",
                                                             New String() {Trim(FORMATTA_VALORE(value, valueFormat)), Trim(FORMATTA_VALORE(minValue, valueFormat)), Trim(FORMATTA_VALORE(maxValue, valueFormat))})
                                              )
                        End If

                        value = minValue
                    End If
                    ' Upper clamp, run on the value left by the lower clamp.
                    If value > maxValue Then
                        If IsOutOfRange(valueFormat, value, minValue, maxValue) Then
                            MessageBoxer.ShowWarning(owner,
                                              LocalizationService.GetLocalizedText("MsgBox", "MSG157",
                                                             New String() {Trim(FORMATTA_VALORE(value, valueFormat)), Trim(FORMATTA_VALORE(minValue, valueFormat)), Trim(FORMATTA_VALORE(maxValue, valueFormat))})
                                              )
                        End If

                        value = maxValue
                    End If
                Else
                    ' An empty reply counts as a cancel and restores the entry value.
                    cancelled = True
                    value = originalValue
                End If
            End If

        Else 'INSERIMENTO DIRETTO DEL VALORE

            ' Val parses directValue with a dot as decimal separator; empty or non-numeric text
            ' gives 0.
            value = Val(directValue)    'OTTIENE IL VALORE INSERITO DIMENTICATI DI CINT (PER IL RIPRISTINO SI NECESSITA DEL DECIMALE COMPLETO)


            'TESTA L'INTERVALLO PER CORREGGERLO SE NECESSARIO
            If value < minValue Then
                ' Out-of-range direct values are clamped to a bound without any message, and the
                ' result is returned unquantized.
                value = minValue
            ElseIf value > maxValue Then
                value = maxValue
            End If

        End If

    End Sub

End Module
End Namespace
