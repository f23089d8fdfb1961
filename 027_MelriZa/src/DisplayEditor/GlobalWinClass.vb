' Routes editing of calibration controls from their text boxes and sliders. Key presses from a
' text box, or from a child of a slider, go through HandleKeyPress. It looks up the editor pair in
' EditorsByKey and resolves the control through FindControlByKey using the text box Tag. Then it
' steps the slider, queues the text on Enter, or calls DisableOtherEditors on Escape. Entering a
' text box converts the typed text through ConvertInput and pushes it to the slider when instant
' apply allows it. Enter writes go to PendingWrites and are drained through ProcessNextWrite.
Imports System.Windows.Forms
Imports TalvaLor
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa


Namespace DisplayEditor
Partial Friend Class DisplayController



    ''' <summary>
    ''' Scans every cached control of this form's FormIndex and overwrites all four ByRef outputs
    ''' for each updatable control whose full measure path is non-blank and yields a file name. The
    ''' last matching control in the cache wins. When none match, the caller's values are left as
    ''' they were. The base path is copied without its own emptiness check.
    ''' </summary>
    Public Sub GetMeasureDatabaseNames(ByRef baseName As String, ByRef basePath As String, ByRef fullName As String, ByRef fullPath As String)
        Dim currentName As String = ""
        Dim ctrl As TalvaLor.CtrlWinClass

        For Each ctrl In MelriZaCommonModule.ControlCache(Me.FormIndex).Values
            If ctrl.CtrlAggiornabile Then
                If Trim(ctrl.DbMisCompleto_get()) <> "" Then
                    ' GetFileNameWithoutExtension returns "" for a path ending in a separator, so
                    ' a folder-only path such as "C:\data\" is skipped here.
                    If System.IO.Path.GetFileNameWithoutExtension(ctrl.DbMisCompleto_get()) <> "" Then
                        fullName = System.IO.Path.GetFileNameWithoutExtension(ctrl.DbMisCompleto_get())
                        fullPath = ctrl.DbMisCompleto_get()
                        baseName = System.IO.Path.GetFileNameWithoutExtension(ctrl.DbMisBase_get())
                        basePath = ctrl.DbMisBase_get()
                    End If
                End If

            End If
        Next
    End Sub

    Public Sub OnTextBoxLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim found As Boolean = False
        Dim ctrl As TalvaLor.CtrlWinClass
        ' The text box Tag carries the control's collection key. An unknown key means no control
        ' is found and nothing is disabled.
        ctrl = App.DeviceStatus.CalibrationTools.FindControlByKey(Convert.ToString(DirectCast(sender, System.Windows.Forms.TextBox).Tag), found)
        If found Then DisableOtherEditors(ctrl, Nothing, False)
    End Sub
    Public Sub OnSliderKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim handled As Boolean = False
        Dim keyCode As Integer = Asc(e.KeyChar)
        Dim slider As MelriZa.Controllo_SliderDouble
        ' The KeyPress comes from an inner control of the slider, so the slider key is read from
        ' the sender's Parent.
        slider = CType(DirectCast(sender, Control).Parent, MelriZa.Controllo_SliderDouble)

        HandleKeyPress(slider.ControlKey, keyCode, handled)
        ' Replacing the character with Chr(0) keeps a handled '+' or '-' from being typed into the
        ' box as ordinary text.
        If handled Then e.KeyChar = Chr(0)
    End Sub
    Public Sub OnTextBoxKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim handled As Boolean = False
        Dim keyCode As Integer = Asc(e.KeyChar)
        Dim textBox As System.Windows.Forms.TextBox
        Dim key As String
        textBox = DirectCast(sender, System.Windows.Forms.TextBox)
        key = CType(textBox.Tag, String)

        HandleKeyPress(key, keyCode, handled)
        If handled Then e.KeyChar = Chr(0)
    End Sub

    ''' <summary>
    ''' Shared by the text box and slider key handlers. key selects the slider and text box pair,
    ''' but the control itself is resolved from the text box Tag. handled becomes True only when '+'
    ''' or '-' actually moved a visible slider. Enter and Escape leave it False, so their characters
    ''' pass through unchanged.
    ''' </summary>
    Public Sub HandleKeyPress(ByVal key As String, ByVal keyCode As Integer, ByRef handled As Boolean)
        ' An unknown key leaves handled as the caller initialised it.
        If EditorsByKey.ContainsKey(key) = False Then Exit Sub
        Dim slider As MelriZa.Controllo_SliderDouble
        Dim textBox As System.Windows.Forms.TextBox
        slider = EditorsByKey.Item(key).EditFreedomSlider
        textBox = EditorsByKey.Item(key).EditFreedomTextBox
        Dim found As Boolean = False
        Dim ctrl As TalvaLor.CtrlWinClass = App.DeviceStatus.CalibrationTools.FindControlByKey(Convert.ToString(textBox.Tag), found)
        If Not found Then

            Exit Sub
        End If
        handled = False

        ' Without an enabled writer no key is acted on, and handled stays False.
        If HasEnabledWriters() = False Then Exit Sub
        Dim text As String

        ' se mando il carattere come numerico
        Select Case keyCode
            Case 43 ' "+"
                ' On an empty box the sign is not consumed, so a leading '-' or '+' can still be
                ' typed as the start of a number.
                If textBox.TextLength = 0 Then Exit Sub
                If slider.Visible Then
                    ' Whether Shift is held is passed to the step call. The slider's resulting
                    ' binary value is then applied through ApplySliderValue.
                    slider.incrementa(My.Computer.Keyboard.ShiftKeyDown)
                    ApplySliderValue(slider, CInt(slider.GetSlidingFreedomValueBin))
                    handled = True
                End If
            Case 45 ' "-"
                If textBox.TextLength = 0 Then Exit Sub
                If slider.Visible Then
                    slider.decrementa(My.Computer.Keyboard.ShiftKeyDown)
                    ApplySliderValue(slider, CInt(slider.GetSlidingFreedomValueBin))
                    handled = True
                End If

            Case Keys.Enter
                text = textBox.Text
                ' The timer is switched off first so PushHistory finds it disabled and drains the
                ' queue itself. The loop below then repeats ProcessNextWrite until it returns
                ' False, leaving nothing pending.
                RefreshTimer.Enabled = False
                PushHistory(ctrl, text)

                While ProcessNextWrite()
                End While
            Case Keys.Escape
                DisableOtherEditors(ctrl, Nothing, False)
        End Select
    End Sub
    Public Sub OnTextBoxKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub
    ''' <summary>
    ''' Moves the caret one position from the end of the current selection and collapses the
    ''' selection. With SelectionStart 2 and SelectionLength 3, Left puts the caret at 4 and Right
    ''' at 6. The guards keep the target inside 0..TextLength.
    ''' </summary>
    Public Sub OnCaretKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If HasEnabledWriters() = False Then Exit Sub
        Dim textBox As System.Windows.Forms.TextBox
        Dim key As String
        textBox = DirectCast(sender, System.Windows.Forms.TextBox)
        key = CType(textBox.Tag, String)
        Select Case e.KeyCode
            Case Keys.Left
                If textBox.SelectionStart + textBox.SelectionLength > 0 Then
                    Try
                        textBox.SelectionStart = textBox.SelectionStart + textBox.SelectionLength - 1
                        textBox.SelectionLength = 0
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                End If
            Case Keys.Right
                If textBox.SelectionStart + textBox.SelectionLength < textBox.TextLength Then
                    Try
                        textBox.SelectionStart = textBox.SelectionStart + textBox.SelectionLength + 1
                        textBox.SelectionLength = 0
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                End If
            Case Keys.Home
                textBox.SelectionStart = 0
                textBox.SelectionLength = 0
            ' The length is cleared before moving the start, so the caret lands on TextLength with
            ' nothing selected.
            Case Keys.End
                textBox.SelectionLength = 0
                textBox.SelectionStart = textBox.TextLength
        End Select

    End Sub
    Public Sub OnTextBoxEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        ApplyTextBox(DirectCast(sender, System.Windows.Forms.TextBox))
    End Sub
    ''' <summary>
    ''' Both this and HandleKeyPress refuse to act while HasEnabledWriters returns False.
    ''' </summary>
    Public Sub ApplyTextBox(ByVal textBox As System.Windows.Forms.TextBox)
        If HasEnabledWriters() = False Then Exit Sub
        ApplyTypedValue(textBox)
    End Sub

    ''' <summary>
    ''' Converts the box text silently, with showMessages False, and hands the resulting value to
    ''' the slider of the same control key. hexValue and formatted are discarded. Depending on the
    ''' conversion branch, ConvertInput may still set ctrl.Dato_ING_Scaled as a side effect.
    ''' </summary>
    Private Sub ApplyTypedValue(ByVal textBox As System.Windows.Forms.TextBox)
        Dim input As String
        input = textBox.Text

        Dim value As Double
        Dim hexValue As String = ""
        Dim formatted As String = ""

        Dim found As Boolean = False
        Dim ctrl As TalvaLor.CtrlWinClass
        ctrl = App.DeviceStatus.CalibrationTools.FindControlByKey(Convert.ToString(textBox.Tag), found)


        If Not found Then Exit Sub

        ' Live typing is applied only when InstantApplyMode is 1. A control with custom slider
        ' management decides this through SliderChangeInstantlyApplied instead.
        Dim applyNow As Boolean = MelriZaCommonModule.InstantApplyMode = 1
        If ctrl.CustomSliderManagement Then
            applyNow = ctrl.SliderChangeInstantlyApplied
        End If
        If Not applyNow Then Exit Sub
        ' Invalid text simply leaves the slider unchanged, because no toast is shown in this path.
        If ConvertInput(ctrl, input, False, value, hexValue, formatted) Then
            If EditorsByKey.ContainsKey(ctrl.MyKeyInCollection) Then

                Dim slider As MelriZa.Controllo_SliderDouble
                slider = EditorsByKey.Item(ctrl.MyKeyInCollection).EditFreedomSlider
                If slider IsNot Nothing Then

                    slider.SetSlidingFreedomValueDouble(ctrl, value)
                End If
            End If


        End If

    End Sub

    ''' <summary>
    ''' Returns True when input is accepted for the control. value receives the engineering number
    ''' where the branch computes one. formatted receives the "0x" hex image to write. hexValue
    ''' receives Dato_ING_Scaled formatted with CustomFormat, only in the branches that set it. The
    ''' branch is chosen from CustomConversionANDType, then DtbELFVarType. A shared length check
    ''' and, for tipo 2, a limit check follow.
    ''' </summary>
    Private Function ConvertInput(ByVal ctrl As TalvaLor.CtrlWinClass, ByVal input As String, ByVal showMessages As Boolean, ByRef value As Double, ByRef hexValue As String, ByRef formatted As String) As Boolean
        Dim index As Short
        Dim normalized As String
        Dim trimmed As String = ""
        Dim binValue As ULong
        Dim conversionError As Boolean

        Dim scaledValue As Double = 0
        ' formatted starts as the raw input. Every accepting branch replaces it with a "0x" string
        ' before the length check.
        formatted = input
        ' The minimum and maximum start as inverted extremes before being passed to
        ' MinMaxIngCalcolato for the first device's statistics.
        Dim minIng As Double = Double.MaxValue
        Dim maxIng As Double = Double.MinValue


        '=========================================================================================
        Dim scaler As GallaNor.ScaleConverter = ctrl.CustomScaling
        Dim mysize As Integer = ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)
        'statistiche
        Dim mydevindex As Integer = 0 ' statistiche della prima periferica selezionata
        Dim issigned As Boolean = EvneZa.IsSigned(ctrl.CustomConversionANDType)
        Dim isfloat As Boolean = EvneZa.IsFloat(ctrl.DtbELFVarType)

        EvneZa.MinMaxIngCalcolato(scaler, mysize, mydevindex, issigned, isfloat, minIng, maxIng, 0, 0)
        '=========================================================================================

        Dim risol1 As Double
        ' risol1 is one binary step in engineering units: range divided by (2^(bytes*8) - 1). For
        ' 0..255 in 1 byte it is 255/255 = 1. Type 3 sets it to 0, so the "within one step"
        ' tolerances below can never match (Abs < 0 is never true).
        If ctrl.DtbELFVarType = 3 Then
            risol1 = 0
        Else
            risol1 = (maxIng - minIng) / (Math.Pow(2, ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 8) - 1)
        End If

        If EvneZa.IsSigned(ctrl.CustomConversionANDType) Then
            normalized = input
            ' Val only recognises '.' as decimal separator, so "1,5" would read as 1 without this
            ' replacement.
            SostituisciStringa(normalized, ",", ".")

            value = Val(normalized)
            ' A value beyond a limit by less than one step is snapped onto that limit; anything
            ' further is rejected. With min 0 and risol1 0.5, input -0.3 becomes 0, while -0.6
            ' shows message 70 with both limits formatted by DtbFormat.
            If value < ctrl.DtbLimMinimum_ING_scaled Or value > ctrl.DtbLimMaximum_ING_scaled Then
                If (value < ctrl.DtbLimMinimum_ING_scaled And Math.Abs(value - ctrl.DtbLimMinimum_ING_scaled) < risol1) Then
                    value = ctrl.DtbLimMinimum_ING_scaled
                ElseIf (value > ctrl.DtbLimMaximum_ING_scaled And Math.Abs(value - ctrl.DtbLimMaximum_ING_scaled) < risol1) Then
                    value = ctrl.DtbLimMaximum_ING_scaled
                Else
                    If showMessages Then
                        Dim args(1) As String
                        args(0) = CalneZa.StringModule.NUM_to_STRINGA_formato(ctrl.DtbLimMinimum_ING_scaled, ctrl.DtbFormat)
                        args(1) = CalneZa.StringModule.NUM_to_STRINGA_formato(ctrl.DtbLimMaximum_ING_scaled, ctrl.DtbFormat)
                        ClientHelpers.ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("MsgBox", "MSG" & Format$(70, "#0"), args))
                    End If
                    Return False
                End If
            End If

            ' The round trip through binary gives the nearest value the variable can actually
            ' hold. That value, not the typed one, is stored in Dato_ING_Scaled.
            binValue = ctrl.CustomScaling.Ingtobin_X(value, ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), True)
            scaledValue = ctrl.CustomScaling.Bintoing_X(binValue, ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), True)

            ' When quantisation changes the sign (for example a tiny negative becoming 0), the hex
            ' is forced to "0x0". The exception is when the difference stays under one step, in
            ' which case the binary's own hex is kept.
            If Math.Sign(scaledValue) = Math.Sign(value) Then
                formatted = "0x" & CalneZa.StringModule.HEX_From_Dec(binValue)
            Else
                formatted = "0x" & "0"
                If Math.Abs(scaledValue - value) < risol1 Then
                    formatted = "0x" & CalneZa.StringModule.HEX_From_Dec(binValue)
                End If
            End If


            ctrl.Dato_ING_Scaled = scaledValue

            hexValue = CalneZa.StringModule.NUM_to_STRINGA_formato(ctrl.Dato_ING_Scaled, ctrl.CustomFormat)


        ElseIf ctrl.CustomConversionANDType = 1280 Then
            ' Accepts only "0x"/"0X" followed by at least one character. Rejection happens when
            ' caratteri_proibiti returns True for the digits against the hex alphabet. value is
            ' not assigned in this branch.
            trimmed = Trim(input)

            If Len(trimmed) < 3 Then
                If showMessages Then
                    Dim args(0) As String
                    args(0) = input
                    ClientHelpers.ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("MsgBox", "MSG" & Format$(160, "#0"), args))
                End If
                Return False
            End If

            If Len(trimmed) > 1 Then

                If Left(UCase(trimmed), 2) <> "0X" Then
                    If showMessages Then
                        Dim args(0) As String
                        args(0) = input
                        ClientHelpers.ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("MsgBox", "MSG" & Format$(160, "#0"), args))
                    End If
                    Return False
                End If
            End If
            Dim digits As String
            ' Strips the two-character prefix: "0x1A" leaves "1A".
            digits = Right(trimmed, Len(trimmed) - 2)
            If caratteri_proibiti(UCase(digits), "0123456789ABCDEF") Then
                If showMessages Then
                    Dim args(0) As String
                    args(0) = input
                    ClientHelpers.ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("MsgBox", "MSG" & Format$(160, "#0"), args))
                End If
                Return False
            End If
            Dim hexDigits As String = Right(trimmed, Len(trimmed) - 2)
            formatted = "0x" & hexDigits

        ElseIf ctrl.CustomConversionANDType = 512 Then 'hex

            ' Same prefix and digit validation as the branch above. Here the digits are
            ' byte-swapped when the device variable named by DbMisBasePuro_get on Devices(0) has
            ' LSBMSB set. value is then parsed from the final hex string.
            trimmed = Trim(input)

            If Len(trimmed) < 3 Then
                If showMessages Then
                    Dim args(0) As String
                    args(0) = input
                    ClientHelpers.ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("MsgBox", "MSG" & Format$(160, "#0"), args))
                End If
                Return False
            End If

            If Len(trimmed) > 1 Then

                If Left(UCase(trimmed), 2) <> "0X" Then
                    If showMessages Then
                        Dim args(0) As String
                        args(0) = input
                        ClientHelpers.ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("MsgBox", "MSG" & Format$(160, "#0"), args))
                    End If
                    Return False
                End If
            End If
            Dim digits As String
            digits = Right(trimmed, Len(trimmed) - 2)
            If caratteri_proibiti(UCase(digits), "0123456789ABCDEF") Then
                If showMessages Then
                    Dim args(0) As String
                    args(0) = input
                    ClientHelpers.ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("MsgBox", "MSG" & Format$(160, "#0"), args))
                End If
                Return False
            End If
            Dim hexDigits As String = Right(trimmed, Len(trimmed) - 2)

            If ctrl.DbMisBasePuro_get <> "" Then
                If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get).LSBMSB) Then
                    hexDigits = SwapHexBytes(hexDigits)
                End If
            End If

            formatted = "0x" & hexDigits
            value = StringModule.ValEsa(formatted)


        ElseIf ctrl.CustomConversionANDType = 768 Then 'inserisco direttamente un binario, ma la conversione è SENZA SEGNO
            'potrei voler inserire un 00000000111010101111010101110101 senza voler mettere prima uno 0 che il sistema lo intende con segno MSB esteso
            'quindi lo inserisco così, ma poi lo devo considerare senza segno
            Dim converted As String

            ' An empty result from BIN_TO_ESA is the only rejection signal for binary input.
            converted = BIN_TO_ESA(input) 'output senza 0x

            If converted = "" Then
                If showMessages Then
                    Dim args(0) As String
                    args(0) = input
                    ClientHelpers.ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("MsgBox", "MSG" & Format$(160, "#0"), args))
                End If
                Return False
            End If


            Dim hexDigits As String = converted

            If ctrl.DbMisBasePuro_get <> "" Then
                If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get).LSBMSB) Then
                    hexDigits = SwapHexBytes(hexDigits)
                End If
            End If


            formatted = "0x" & hexDigits
            value = StringModule.ValEsa(formatted)


        ElseIf ctrl.CustomConversionANDType = 1024 Then 'stringa
            ' Each character's code is appended in hex, so "AB" gives "4142". The result is
            ' right-padded with '0' to two digits per byte: a 4-byte variable gives "41420000". It
            ' is then byte-swapped under the same LSBMSB rule as the hex branch.
            trimmed = input
            Dim hexDigits As String = ""
            Dim hexLength As Integer
            For index = 1 To Len(trimmed)
                hexDigits = hexDigits & Hex(Asc(Mid(trimmed, index, 1)))
            Next
            hexLength = ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2
            If Len(hexDigits) < hexLength Then hexDigits = hexDigits.PadRight(hexLength, "0"c)

            If ctrl.DbMisBasePuro_get <> "" Then
                If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get).LSBMSB) Then
                    hexDigits = SwapHexBytes(hexDigits)
                End If
            End If

            formatted = "0x" & hexDigits
        Else
            ' Type 3 values are turned into hex by FormatScaledHex, which reports failure through
            ' conversionError.
            If ctrl.DtbELFVarType = 3 Then

                'gestione manuale float, da input a output formattato in esadecimale
                trimmed = Trim(input)
                SostituisciStringa(trimmed, ",", ".")


                value = Val(trimmed)


                formatted = "0x" & FormatScaledHex(ctrl, value, conversionError)
                If conversionError Then
                    If showMessages Then

                        Dim args(0) As String
                        args(0) = input
                        ClientHelpers.ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("MsgBox", "MSG" & Format$(160, "#0"), args))
                    End If
                    Return False
                End If

            Else

                trimmed = Trim(input)
                SostituisciStringa(trimmed, ",", ".")


                value = Val(trimmed)

                ' Other numeric types are scaled to binary with False as the third argument,
                ' unlike the True used in the signed branch. An empty hex result is treated as a
                ' conversion failure.
                Dim myres As ULong = ctrl.CustomScaling.Ingtobin_X(value, ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), False)
                Dim myoutstr As String = CalneZa.StringModule.HEX_From_Dec(myres)
                If myoutstr = "" Then
                    If showMessages Then
                        Dim args(0) As String
                        args(0) = input
                        ClientHelpers.ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("MsgBox", "MSG" & Format$(160, "#0"), args))
                    End If
                    Return False
                Else
                    formatted = "0x" & myoutstr
                End If

            End If


        End If
        ' The hex image may use at most two digits per byte plus the "0x" prefix. For a 2-byte
        ' variable "0x1234" passes and "0x12345" is rejected.
        If Len(formatted) > (ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2 + 2) Then
            If showMessages Then
                Dim args(0) As String
                args(0) = input
                ClientHelpers.ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("MsgBox", "MSG" & Format$(160, "#0"), args))
            End If
            Return False
        End If


        ' tipo 2 gets a second limit check, but only when both the Dtb and Custom conversion types
        ' are signed or zero.
        Select Case ctrl.tipo
            Case 2
                If ctrl.DtbELFVarType = 3 Then

                    If (EvneZa.IsSigned(ctrl.DtbConversionANDType) Or ctrl.DtbConversionANDType = 0) And (EvneZa.IsSigned(ctrl.CustomConversionANDType) Or ctrl.CustomConversionANDType = 0) Then 'o entrambi con segno o entrambi senza
                        Dim myuj As Double = 0
                        Try
                            ' A parse failure is swallowed and leaves myuj at 0, so 0 is what gets
                            ' checked against the limits and stored.
                            myuj = ValTollerante_EsaDecSeparatori(input)
                        Catch ex As Exception
                        End Try

                        If myuj < ctrl.DtbLimMinimum_ING_scaled Or myuj > ctrl.DtbLimMaximum_ING_scaled Then
                            If showMessages Then
                                Dim args(1) As String
                                args(0) = CalneZa.StringModule.NUM_to_STRINGA_formato(ctrl.DtbLimMinimum_ING_scaled, ctrl.DtbFormat)
                                args(1) = CalneZa.StringModule.NUM_to_STRINGA_formato(ctrl.DtbLimMaximum_ING_scaled, ctrl.DtbFormat)
                                ClientHelpers.ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("MsgBox", "MSG" & Format$(70, "#0"), args))
                            End If
                            Return False
                        End If
                        ctrl.Dato_ING_Scaled = myuj

                        hexValue = CalneZa.StringModule.NUM_to_STRINGA_formato(ctrl.Dato_ING_Scaled, ctrl.CustomFormat)
                    End If
                Else 'controllo con i valori limite
                    If (EvneZa.IsSigned(ctrl.DtbConversionANDType) Or ctrl.DtbConversionANDType = 0) And (EvneZa.IsSigned(ctrl.CustomConversionANDType) Or ctrl.CustomConversionANDType = 0) Then 'o entrambi con segno o entrambi senza
                        ' The final hex is decoded back to engineering units, with signedness
                        ' taken from DtbConversionANDType, to compare against the limits.
                        Dim myuj2 As ULong = StringModule.ValEsa(formatted)
                        Dim mytmpdouble As Double = ctrl.CustomScaling.Bintoing_X(myuj2, ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), EvneZa.IsSigned(ctrl.DtbConversionANDType))

                        If mytmpdouble < ctrl.DtbLimMinimum_ING_scaled Or mytmpdouble > ctrl.DtbLimMaximum_ING_scaled Then
                            ' Unlike the signed branch, a value within one step past a limit is
                            ' accepted as it is, not snapped onto the limit.
                            If (mytmpdouble < ctrl.DtbLimMinimum_ING_scaled And Math.Abs(mytmpdouble - ctrl.DtbLimMinimum_ING_scaled) < risol1) Then

                            ElseIf (mytmpdouble > ctrl.DtbLimMaximum_ING_scaled And Math.Abs(mytmpdouble - ctrl.DtbLimMaximum_ING_scaled) < risol1) Then

                            Else
                                If showMessages Then
                                    Dim args(1) As String
                                    args(0) = CalneZa.StringModule.NUM_to_STRINGA_formato(ctrl.DtbLimMinimum_ING_scaled, ctrl.DtbFormat)
                                    args(1) = CalneZa.StringModule.NUM_to_STRINGA_formato(ctrl.DtbLimMaximum_ING_scaled, ctrl.DtbFormat)
                                    ClientHelpers.ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("MsgBox", "MSG" & Format$(70, "#0"), args))
                                End If
                                Return False
                            End If
                        End If

                        ctrl.Dato_ING_Scaled = mytmpdouble

                        hexValue = CalneZa.StringModule.NUM_to_STRINGA_formato(ctrl.Dato_ING_Scaled, ctrl.CustomFormat)
                    End If
                End If
        End Select

        Return True
    End Function
    ''' <summary>
    ''' Appends content to PendingWrites unless it equals the content of the last queued entry. Only
    ''' consecutive duplicates are dropped. When RefreshTimer is off, the queue is drained at once
    ''' through ProcessNextWrite. Otherwise the entry stays in PendingWrites.
    ''' </summary>
    Private Sub PushHistory(ByVal ctrl As CtrlWinClass, ByVal content As String)
        If PendingWrites.Count > 0 Then
            If PendingWrites(PendingWrites.Count - 1).GetContentToWrite = content Then Exit Sub
        End If

        Dim entry As MelriZa.BookWritingClass = New MelriZa.BookWritingClass(ctrl, content)
        PendingWrites.Add(entry)


        If Not RefreshTimer.Enabled Then
            While ProcessNextWrite()
            End While
        End If
    End Sub


End Class
End Namespace
