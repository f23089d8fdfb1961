' Edits and writes the calibration value of a window control: keys typed into the value text box
' either step the slider or, on Enter, queue the text as a write to the device. HandleKeyDown
' stores the modifier keys in _activeSlot, and HandleKeyPress passes that on to KeyPressed as the
' step multiplier. A queued write goes through PreparoScritturaSuECT into _bookQueue, and
' ProcessNextWrite then takes items off the head one at a time. Each write is parsed and
' range-checked by TryParseValue, sent over ECTCommObj, and recorded as a changed memory area.
' _isLoaded keeps a second write from starting while one is running.
Imports System.IO
Imports System.Threading
Imports MelriZa
Imports TalvaLor, DorroLio
Imports CalneZa
Imports CalneZa.DBprj
Imports MelriZa.DisplayFormStateClass

Namespace DeviceWindows
Partial Class CalibrationLayout
#Region "Scrittura su ECT"
#Region "Variabili"
#End Region
#End Region
#Region "Varie"
    ''' <summary>
    ''' Only controls of this window that are updatable and have a non-blank full measure name are
    ''' used. If several match, the last one in ListaControlli sets all four ByRef outputs. If none
    ''' match, the outputs keep whatever the caller passed in.
    ''' </summary>
    Public Sub GetDbNames(ByRef Base As String, ByRef FileBase As String, ByRef VariabileCorrente As String, ByRef FileCorrente As String)
        Dim DataSetName As String = ""
        For Each cntrl As CtrlWinClass In AppContext.AppState.ListaControlli
            If cntrl.windowindex = WindowIndex Then
                If cntrl.CtrlAggiornabile = True Then
                    If Trim(cntrl.DbMisCompleto_get) <> "" Then
                        If Path.GetFileNameWithoutExtension(cntrl.DbMisCompleto_get) <> "" Then
                            VariabileCorrente = Path.GetFileNameWithoutExtension(cntrl.DbMisCompleto_get)
                            FileCorrente = cntrl.DbMisCompleto_get
                            Base = Path.GetFileNameWithoutExtension(cntrl.DbMisBase_get)
                            FileBase = cntrl.DbMisBase_get
                        End If
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Each tick of the poll timer ends the value edit. This is why Enter turns the timer off
    ''' before it queues a write.
    ''' </summary>
    Public Sub OnPollTick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        EndValueEdit()
    End Sub
    Public Sub HandleKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim VaiAvantiAgg As Boolean = False
        Dim asci As Integer
        ' The character is turned into its code so that KeyPressed can match both character codes
        ' and key codes.
        asci = Asc(e.KeyChar)
        ' _activeSlot was set by HandleKeyDown from the modifier keys held down, and here it
        ' becomes the slider step multiplier.
        KeyPressed(asci, _activeSlot, VaiAvantiAgg)
        ' KeyPressed sets the flag only when it used the key for a slider step, so only those
        ' keystrokes have their character cleared.
        If VaiAvantiAgg = True Then
            e.KeyChar = ""
        End If
    End Sub
    ''' <summary>
    ''' Does nothing unless the window is in edit mode. VaiAvantiAgg is reset first and comes back
    ''' True only after a slider step.
    ''' </summary>
    Public Sub KeyPressed(ByVal asci As Integer, ByVal moltiplicatore As Integer, ByRef VaiAvantiAgg As Boolean)
        VaiAvantiAgg = False
        If AppContext.AppState.ListaFinestre(WindowIndex).EditFreedomFlag Then
            Select Case asci
                ' 43 is the '+' character, and 107 and 187 are the numpad-add and OEM-plus key
                ' codes, so any plus key steps the value up.
                Case 43, 107, 187
                    ' When the caret sits at the very start with no selection, the key is left
                    ' alone and no step happens.
                    If (_valueTextBox.SelectionStart + _valueTextBox.SelectionLength = 0) Then
                    Else
                        _valueSlider.incrementa(moltiplicatore)
                        SetSliderValue(_valueSlider.GetSlidingFreedomValueBin)
                        VaiAvantiAgg = True
                    End If
                ' The same rule as for plus, using '-' (45) and the numpad-subtract and OEM-minus
                ' key codes (109, 189).
                Case 45, 109, 189
                    If (_valueTextBox.SelectionStart + _valueTextBox.SelectionLength = 0) Then
                    Else
                        _valueSlider.decrementa(moltiplicatore)
                        SetSliderValue(_valueSlider.GetSlidingFreedomValueBin)
                        VaiAvantiAgg = True
                    End If
                ' Enter commits the typed text. The poll timer is stopped first, so its tick
                ' cannot call EndValueEdit in the middle of the commit.
                Case 13
                    Dim kk As String = _valueTextBox.Text
                    _pollTimer.Enabled = False
                    ' With the timer off, PreparoScritturaSuECT already empties the queue. This
                    ' loop then handles anything still left, for example items skipped while
                    ' _isLoaded was set.
                    PreparoScritturaSuECT(EditedControl, kk)
                    While ProcessNextWrite()

                    End While
                ' Escape leaves edit mode without writing anything.
                Case 27
                    EndValueEdit()
            End Select
        End If
    End Sub
    Public Sub HandleKeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub
    ''' <summary>
    ''' Tracks the modifier keys and moves the caret by hand when the window is in edit mode.
    ''' </summary>
    Public Sub HandleKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If AppContext.AppState.ListaFinestre(WindowIndex).EditFreedomFlag Then
            ' The modifier bits of KeyData sit above 65536 (Shift 0x10000, Control 0x20000, Alt
            ' 0x40000). So Shift gives 1, Control gives 2, Alt gives 4, and Shift+Control gives 3.
            _activeSlot = e.KeyData \ 65536
            Select Case e.KeyCode
                Case Keys.Left
                    ' The caret is taken as the end of the selection. Moving left sets it one
                    ' place before that end and clears the selection.
                    If (_valueTextBox.SelectionStart + _valueTextBox.SelectionLength > 0) Then
                        Try
                            _valueTextBox.SelectionStart = _valueTextBox.SelectionStart + _valueTextBox.SelectionLength - 1
                            _valueTextBox.SelectionLength = 0
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                    End If
                Case Keys.Right
                    If (_valueTextBox.SelectionStart + _valueTextBox.SelectionLength < _valueTextBox.TextLength) Then
                        Try
                            ' Moving right sets the caret one place after the end of the
                            ' selection. The guard above keeps it within TextLength.
                            _valueTextBox.SelectionStart = _valueTextBox.SelectionStart + _valueTextBox.SelectionLength + 1
                            _valueTextBox.SelectionLength = 0
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                    End If
                Case Keys.Home
                    _valueTextBox.SelectionStart = 0
                    _valueTextBox.SelectionLength = 0
                ' SelectionLength is cleared before SelectionStart moves to TextLength, so the
                ' caret ends up collapsed at the end of the text.
                Case Keys.End
                    _valueTextBox.SelectionLength = 0
                    _valueTextBox.SelectionStart = _valueTextBox.TextLength
            End Select
        Else
            ' Outside edit mode no multiplier is kept, so a later KeyPressed call gets 0.
            _activeSlot = 0
        End If
    End Sub
    Public Sub HandleFocusCheck(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommitIfTextBoxActive()
    End Sub
    ''' <summary>
    ''' Only in edit mode, and only when the value text box has focus, is its text pushed into the
    ''' slider. No device write happens here.
    ''' </summary>
    Public Sub CommitIfTextBoxActive()
        If AppContext.AppState.ListaFinestre(WindowIndex).EditFreedomFlag Then
            Dim NameActiveControl As String
            Try
                ' If reading the active control's name throws, the error is logged and an empty
                ' name is used instead.
                NameActiveControl = Screen.ActiveControl.Name
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                NameActiveControl = ""
            End Try
            If NameActiveControl = _valueTextBox.Name Then
                ElaboraUscitaDalTextBox()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Parses the text without showing any message boxes. Only on success does the slider move to
    ''' the parsed engineering value. An invalid entry is simply ignored.
    ''' </summary>
    Private Sub ElaboraUscitaDalTextBox()
        Dim kk As String = _valueTextBox.Text
        Dim a As Double
        Dim s1 As String = ""
        Dim s2 As String = ""
        If TryParseValue(EditedControl, kk, False, a, s1, s2) Then
            _valueSlider.SetSlidingFreedomValueDouble(EditedControl, a)
        End If
    End Sub
    ''' <summary>
    ''' Returns False as soon as any check fails; OkMessage decides whether the user also sees a
    ''' message. On success ff2 holds the "0x" hex that will be written, vp holds the numeric value
    ''' for the branches that parse a number, and t1 holds the display text.
    ''' </summary>
    Private Function TryParseValue(ByVal mioctrl As CtrlWinClass, ByVal ff As String, ByVal OkMessage As Boolean, ByRef vp As Double, ByRef ff2 As String, ByRef t1 As String) As Boolean
        'Carica mioctrl.DatoConv  e t1 e vp con il valore in binario contenuto in ff dopo averlo interpretato con tutte le regole MSB LSB ANDs ...
        Dim strtmp As String
        Dim kq As Short
        Dim x As ULong
        Dim traducivp As Double
        ' t1 starts as the raw input and is replaced only where a scaled value gets reformatted.
        t1 = ff
        Dim VP_max As Double = Double.MaxValue
        Dim VP_min As Double = Double.MinValue
        Dim _NUMnewG1 As Double = mioctrl.CustomG1
        Dim _NUMnewO1 As Double = mioctrl.CustomO1
        Dim _NUMnewG2 As Double = mioctrl.CustomG2
        Dim _NUMnewO2 As Double = mioctrl.CustomO2
        Dim _NUMnewsize As Integer = mioctrl.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable)
        Dim _NUMshift As Integer = 0
        Dim _NUMsign As Boolean = IsSigned(mioctrl.CustomConversionANDType)
        Dim _NUMifloat As Boolean = IsFloat(mioctrl.DtbELFVarType)
        Dim valore_minimo As Double
        Dim VP_max_UInt As ULong = 0
        Dim VP_min_UInt As ULong = 0

        ' VP_max and VP_min are filled in from the custom gains, offsets, size, sign and float
        ' flag of the control.
        MinMaxIngCalcolato(_NUMnewG1, _NUMnewO1, _NUMnewG2, _NUMnewO2, _NUMnewsize, _NUMshift, _NUMsign, _NUMifloat, VP_max, VP_min, VP_max_UInt, VP_min_UInt)

        ' This is the engineering size of one binary step. For a 1-byte variable with a range of
        ' 0..255 it is 255/(2^8-1) = 1. It is used below as the tolerance at the limits.
        valore_minimo = (VP_max - VP_min) / (2 ^ (mioctrl.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable) * 8) - 1)

        ' In the signed case, a decimal comma is turned into a dot before Val, so "1,5" reads as
        ' 1.5.
        If IsSigned(mioctrl.CustomConversionANDType) Then
            strtmp = ff
            SostituisciStringa(strtmp, ",", ".")
            vp = Val(strtmp)
            If vp < mioctrl.DtbLimMinimumIng Or vp > mioctrl.DtbLimMaximumIng Then
                ' A value outside the limits by less than one step is snapped onto the limit. For
                ' example, with limit 10 and step 1, an input of 10.4 becomes 10, while 11.5 is
                ' rejected with message 70.
                If (vp < mioctrl.DtbLimMinimumIng And Math.Abs(vp - mioctrl.DtbLimMinimumIng) < valore_minimo) Then
                    vp = mioctrl.DtbLimMinimumIng
                ElseIf (vp > mioctrl.DtbLimMaximumIng And Math.Abs(vp - mioctrl.DtbLimMaximumIng) < valore_minimo) Then
                    vp = mioctrl.DtbLimMaximumIng
                Else
                    If OkMessage Then
                        MessageDispatcher.CommunicationModes.ShowMessage(AppContext2.AppContext.GetMessageText("MsgBox", "MSG" & Format(70, "#0"), New String() {NUM_to_STRINGA_formato(mioctrl.DtbLimMinimumIng, mioctrl.DtbFormat), NUM_to_STRINGA_formato(mioctrl.DtbLimMaximumIng, mioctrl.DtbFormat)}))
                    End If
                    Return False
                End If
            End If
            Dim _NUMya As Double = vp
            Dim _NUMyG1 As Double = mioctrl.CustomG1
            Dim _NUMyO1 As Double = mioctrl.CustomO1
            Dim _NUMyG2 As Double = mioctrl.CustomG2
            Dim _NUMyO2 As Double = mioctrl.CustomO2
            Dim _NUMysize As Integer = mioctrl.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable)
            Dim _NUMysign As Boolean = True
            Dim _NUMtrovatoIncompatibilitàTraFloatESignatureOUnsigned As Boolean = False
            ' The value is converted to binary as signed and then converted back, so the check
            ' below can see whether the binary form kept the sign of the input.
            x = Ingtobin_X(_NUMya, _NUMyG1, _NUMyO1, _NUMyG2, _NUMyO2, _NUMysize, _NUMysign, _NUMtrovatoIncompatibilitàTraFloatESignatureOUnsigned)
            traducivp = Bintoing_X(x, mioctrl.CustomG1, mioctrl.CustomO1, mioctrl.CustomG2, mioctrl.CustomO2, mioctrl.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable), True)
            ' When the round-trip flips the sign, 0x0 is written unless the round-trip is within
            ' one step of the input. Note that Math.Sign(0) is 0, so an exact zero input also
            ' takes this path.
            If Math.Sign(traducivp) = Math.Sign(vp) Then
                ff2 = "0x" + HEX_From_Dec(x)
            Else
                ff2 = "0x0"
                If (Math.Abs(traducivp - vp) < valore_minimo) Then
                    ff2 = "0x" + HEX_From_Dec(x)
                End If
            End If
            ' The round-tripped value, not the typed one, becomes the stored scaled value and the
            ' display text.
            mioctrl.Dato_ING_Scaled = traducivp
            t1 = NUM_to_STRINGA_formato(mioctrl.Dato_ING_Scaled, mioctrl.CustomFormat)
        ElseIf mioctrl.CustomConversionANDType = DBprj.CustomConversionType.ANDS Then
            strtmp = Trim(ff)
            If Len(strtmp) < 3 Then
                If OkMessage Then
                    MessageDispatcher.CommunicationModes.ShowMessage(AppContext2.AppContext.GetMessageText("MsgBox", "MSG" & Format(160, "#0"), New String() {ff}))
                End If
                Return False
            End If
            If Len(strtmp) > 1 Then
                If UCase(Left(strtmp, 2)) <> "0X" Then
                    If OkMessage Then
                        MessageDispatcher.CommunicationModes.ShowMessage(AppContext2.AppContext.GetMessageText("MsgBox", "MSG" & Format(160, "#0"), New String() {ff}))
                    End If
                    Return False
                End If
            End If
            ' Everything after the two-character prefix has to be a hex digit.
            Dim jju As String = Right(strtmp, Len(strtmp) - 2)
            If caratteri_proibiti(UCase(jju), "0123456789ABCDEF") = True Then
                'ERRORE DATO 
                If OkMessage Then
                    MessageDispatcher.CommunicationModes.ShowMessage(AppContext2.AppContext.GetMessageText("MsgBox", "MSG" & Format(160, "#0"), New String() {ff}))
                End If
                Return False
            Else
                Dim rad As String = Right(strtmp, Len(strtmp) - 2)
                ff2 = "0x" + rad
            End If
        ElseIf mioctrl.CustomConversionANDType = DBprj.CustomConversionType.BYTEANDS Then
            strtmp = Trim(ff)
            If Len(strtmp) < 3 Then
                If OkMessage Then
                    MessageDispatcher.CommunicationModes.ShowMessage(AppContext2.AppContext.GetMessageText("MsgBox", "MSG" & Format(160, "#0"), New String() {ff}))
                End If
                Return False
            End If
            If Len(strtmp) > 1 Then
                If UCase(Left(strtmp, 2)) <> "0X" Then
                    If OkMessage Then
                        MessageDispatcher.CommunicationModes.ShowMessage(AppContext2.AppContext.GetMessageText("MsgBox", "MSG" & Format(160, "#0"), New String() {ff}))
                    End If
                    Return False
                End If
            End If
            Dim jju As String = Right(strtmp, Len(strtmp) - 2)
            If caratteri_proibiti(UCase(jju), "0123456789ABCDEF") = True Then
                'ERRORE DATO 
                If OkMessage Then
                    MessageDispatcher.CommunicationModes.ShowMessage(AppContext2.AppContext.GetMessageText("MsgBox", "MSG" & Format(160, "#0"), New String() {ff}))
                End If
                Return False
            Else
                Dim rad As String = Right(strtmp, Len(strtmp) - 2)
                ' When the device variable for the base name is flagged LSBMSB, Esadec_MSBLSB
                ' swaps the byte order of the hex digits before writing.
                If mioctrl.DbMisBasePuro_get() <> "" Then
                    If AppContext2.AppContext.SottoApplicazione(0).ECTCommObj.DevIDVAR(mioctrl.DbMisBasePuro_get).LSBMSB = True Then
                        rad = Esadec_MSBLSB(rad)
                    End If
                End If
                ff2 = "0x" + rad
                vp = ValEsa(ff2)
            End If
        ElseIf mioctrl.CustomConversionANDType = DBprj.CustomConversionType.BYTEARRAY Then
            Dim strtmpsc As String = BIN_TO_ESA(ff)
            If strtmpsc = "" Then
                If OkMessage Then
                    MessageDispatcher.CommunicationModes.ShowMessage(AppContext2.AppContext.GetMessageText("MsgBox", "MSG" & Format(160, "#0"), New String() {ff}))
                End If
                Return False
            End If
            If mioctrl.DbMisBasePuro_get() <> "" Then
                If AppContext2.AppContext.SottoApplicazione(0).ECTCommObj.DevIDVAR(mioctrl.DbMisBasePuro_get).LSBMSB = True Then
                    strtmpsc = Esadec_MSBLSB(strtmpsc)
                End If
            End If
            ff2 = "0x" + strtmpsc
            vp = ValEsa(ff2)
        ElseIf mioctrl.CustomConversionANDType = DBprj.CustomConversionType.ASCII Then
            strtmp = ff
            Dim ss As String = ""
            Dim bytes As Integer
            For kq = 1 To Len(strtmp)
                ss = ss & Hex(Asc(Mid(strtmp, kq, 1)))
            Next
            bytes = mioctrl.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable) * 2
            If Len(ss) < bytes Then
                ss = ss.PadRight(bytes, "0")
            End If

            If mioctrl.DbMisBasePuro_get() <> "" Then
                If AppContext2.AppContext.SottoApplicazione(0).ECTCommObj.DevIDVAR(mioctrl.DbMisBasePuro_get).LSBMSB = True Then
                    ss = Esadec_MSBLSB(ss)
                End If
            End If
            ff2 = "0x" + ss
        Else
            ' For this variable type, FormatVariableValue makes the hex from the parsed number and
            ' reports failure through errore.
            If mioctrl.DtbELFVarType = 3 Then
                strtmp = Trim(ff)
                SostituisciStringa(strtmp, ",", ".")
                vp = Val(strtmp)
                Dim errore As Boolean
                ff2 = "0x" + FormatVariableValue(mioctrl, vp, errore)
                If errore Then
                    If OkMessage Then
                        MessageDispatcher.CommunicationModes.ShowMessage(AppContext2.AppContext.GetMessageText("MsgBox", "MSG" & Format(160, "#0"), New String() {ff}))
                    End If
                    Return False
                End If
            Else
                ' Otherwise the number is converted to binary as unsigned. An empty hex result
                ' counts as invalid input.
                strtmp = Trim(ff)
                SostituisciStringa(strtmp, ",", ".")
                vp = Val(strtmp)
                Dim _NUMya As Double = vp
                Dim _NUMyG1 As Double = mioctrl.CustomG1
                Dim _NUMyO1 As Double = mioctrl.CustomO1
                Dim _NUMyG2 As Double = mioctrl.CustomG2
                Dim _NUMyO2 As Double = mioctrl.CustomO2
                Dim _NUMysize As Integer = mioctrl.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable)
                Dim _NUMysign As Boolean = False
                Dim _NUMtrovatoIncompatibilitàTraFloatESignatureOUnsigned As Boolean = False
                x = Ingtobin_X(_NUMya, _NUMyG1, _NUMyO1, _NUMyG2, _NUMyO2, _NUMysize, _NUMysign, _NUMtrovatoIncompatibilitàTraFloatESignatureOUnsigned)
                Dim kk1 As String = HEX_From_Dec(x)
                If kk1 = "" Then
                    If OkMessage Then
                        MessageDispatcher.CommunicationModes.ShowMessage(AppContext2.AppContext.GetMessageText("MsgBox", "MSG" & Format(160, "#0"), New String() {ff}))
                    End If
                    Return False
                End If
                ff2 = "0x" + kk1
            End If
        End If

        ' The hex may have at most two digits per byte, plus the "0x" prefix. For a 2-byte
        ' variable, "0x1234" passes and "0x12345" is rejected.
        If Len(ff2) > (mioctrl.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable) * 2 + 2) Then
            If OkMessage Then
                MessageDispatcher.CommunicationModes.ShowMessage(AppContext2.AppContext.GetMessageText("MsgBox", "MSG" & Format(160, "#0"), New String() {ff}))
            End If
            Return False
        End If

        ' For tipo 2, when both conversion types are signed or NOTCONVERTED, the final hex is
        ' decoded again and checked against the limits.
        Select Case mioctrl.tipo
            Case 2

                If mioctrl.DtbELFVarType <> 3 Then

                    If (IsSigned(mioctrl.DtbConversionANDType) Or mioctrl.DtbConversionANDType = DBprj.DataConversionType.NOTCONVERTED) And (IsSigned(mioctrl.CustomConversionANDType) Or mioctrl.CustomConversionANDType = DBprj.CustomConversionType.NOTCONVERTED) Then
                        Dim kj As ULong = ValEsa(ff2)
                        Dim traducivp2 As Double = Bintoing_X(kj, mioctrl.CustomG1, mioctrl.CustomO1, mioctrl.CustomG2, mioctrl.CustomO2, mioctrl.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable), IsSigned(mioctrl.DtbConversionANDType))
                        ' This time a value within one step outside a limit is accepted as it is,
                        ' not snapped. Only a larger overshoot fails with message 70.
                        If traducivp2 < mioctrl.DtbLimMinimumIng Or traducivp2 > mioctrl.DtbLimMaximumIng Then
                            If (traducivp2 < mioctrl.DtbLimMinimumIng And Math.Abs(traducivp2 - mioctrl.DtbLimMinimumIng) < valore_minimo) Then
                            ElseIf (traducivp2 > mioctrl.DtbLimMaximumIng And Math.Abs(traducivp2 - mioctrl.DtbLimMaximumIng) < valore_minimo) Then
                            Else
                                If OkMessage Then
                                    MessageDispatcher.CommunicationModes.ShowMessage(AppContext2.AppContext.GetMessageText("MsgBox", "MSG" & Format(70, "#0"), New String() {NUM_to_STRINGA_formato(mioctrl.DtbLimMinimumIng, mioctrl.DtbFormat), NUM_to_STRINGA_formato(mioctrl.DtbLimMaximumIng, mioctrl.DtbFormat)}))
                                End If
                                Return False
                            End If
                        End If
                        mioctrl.Dato_ING_Scaled = traducivp2
                        t1 = NUM_to_STRINGA_formato(mioctrl.Dato_ING_Scaled, mioctrl.CustomFormat)
                    End If
                End If
        End Select
        Return True
    End Function
#End Region

#Region "I primi 3 decentemente funzionanti"
    ''' <summary>
    ''' Adds a write to the queue. If the last queued item already holds the same text it is
    ''' skipped, so only back-to-back duplicates are dropped.
    ''' </summary>
    Private Sub PreparoScritturaSuECT(ByVal mioctrl As CtrlWinClass, ByVal ff As String)


        If _bookQueue.Count > 0 Then
            If _bookQueue(_bookQueue.Count - 1).GetContentToWrite() = ff Then
                Exit Sub
            End If
        End If

        Dim kl As New BookWritingClass(mioctrl, ff)
        _bookQueue.Add(kl)

        ' While the poll timer runs, items just wait in the queue. Once it is off, the queue is
        ' emptied here right away.
        If Not _pollTimer.Enabled Then
            While ProcessNextWrite()

            End While
        End If
    End Sub
    ''' <summary>
    ''' Handles the head of the queue. It returns True after each item it consumes, so callers can
    ''' loop until it returns False. It returns False when a write is already running or the queue
    ''' is empty.
    ''' </summary>
    Private Function ProcessNextWrite() As Boolean

        ' Re-entry guard. A call made during a write, for example from a message box or a nested
        ' event, leaves the queue alone.
        If _isLoaded Then
            Return False
        End If

        If _bookQueue.Count = 0 Then
            Return False
        End If


        Dim kl As BookWritingClass
        Dim bin_ing As Double
        Dim MioValoreBin, ff2 As String

        kl = _bookQueue.Item(0)
        Dim mioctrl As CtrlWinClass = kl.GetControl
        Dim ff As String = kl.GetContentToWrite()

        ' In calibration mode with a read-only window, the item is thrown away without being
        ' written, and True keeps the caller's loop going.
        If AppContext.AppState.ListaFinestre(mioctrl.windowindex).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
            If AppContext.AppState.ListaFinestre(mioctrl.windowindex).Base.ReadOnlyFlag = True Then
                'Siamo in calibrazione in ReadOnly quindi non faccio nulla
                _bookQueue.RemoveAt(0)
                Return True
            End If
        End If

        _isLoaded = True


        ' The control's original hex is kept so that GetChangedBufferInfo can compare it with the
        ' new value.
        MioValoreBin = "0x" & mioctrl.DatoHex_Originale
        ff2 = ""
        Dim oldflagasincrono As Boolean = AppContext2.AppContext.ASINCRONO
        ' Asynchronous mode is off for the whole write; the Finally below restores it.
        AppContext2.AppContext.ASINCRONO = False
        Try
        ' Everything below runs inside Try/Finally with no Catch. Whatever happens, the item is
        ' removed and the flags are restored, but an exception still reaches the caller and ends
        ' its loop.
        AddressResolver.AddressResolver.nobusy()

        Dim addressariferimento As ULong
        ' The reference address is only looked up in calibration mode. Otherwise it stays 0 when
        ' passed to ResolveReferenceAddress.
        If AppContext.AppState.ListaFinestre(mioctrl.windowindex).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
            addressariferimento = AddressResolver.AddressResolver.GetControlAddress(AppContext2.AppContext.ApplicazioneCorrente, mioctrl).ReadOnlyAddressValue
        End If
        Dim ff8 As String = ""
        ' A parse failure shows its message, since OkMessage is True. Nothing is written, but the
        ' Finally still removes the item and True is returned.
        If Not TryParseValue(mioctrl, ff, True, bin_ing, ff2, ff8) Then
        Else
            ' Write-enable and write-disable wrap the write for every base name except
            ' "_PPCI_244_".
            If mioctrl.DbMisBasePuro_get <> "_PPCI_244_" Then
                AppContext2.AppContext.SottoApplicazione(0).ECTCommObj.SCO_EnWren()
            End If
            Dim ePrima As New AddressS
            ePrima = AddressResolver.AddressResolver.ResolveReferenceAddress(mioctrl, addressariferimento).Clone

            ' The value is written only when the address resolved. The 10 ms sleep after it runs
            ' before write-disable.
            If ePrima.IsOK Then
                AppContext2.AppContext.SottoApplicazione(0).ECTCommObj.WriteCAN_Hex_versioni(mioctrl.DbMisBasePuro_get, ePrima.ReadOnlyAddressValue, ff2, mioctrl.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable), 4, 20)
                Thread.Sleep(10)
            End If
            If mioctrl.DbMisBasePuro_get <> "_PPCI_244_" Then
                AppContext2.AppContext.SottoApplicazione(0).ECTCommObj.SCO_DisWren()
            End If


            ' Only the first control in this window with the same collection key has its changed
            ' area recorded and its reading restarted.
            For Each c1 As CtrlWinClass In AppContext.AppState.ListaControlli
                If c1.windowindex = WindowIndex Then
                    If c1.MyKeyInCollection = mioctrl.MyKeyInCollection Then
                        'includo l'area modificata
                        'PRIMA DI FARE LA LETTURA
                        AppContext.AppState.ListaFinestre(WindowIndex).CalibrazionePassaggio.ChangedMemoryAreaStartAddress = ePrima.ReadOnlyAddressValue
                        AppContext.AppState.ListaFinestre(WindowIndex).CalibrazionePassaggio.ChangedMemoryAreaSize = mioctrl.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable)
                        ' The changed bytes are found by comparing the old hex in MioValoreBin
                        ' with the written hex in ff2 over the variable's size and calibration
                        ' offset.
                        Dim kk2() As ModifiedByteInfo = AppContext2.AppContext.SottoApplicazione(0).ECTCommObj.GetChangedBufferInfo(mioctrl.DbMisBasePuro_get, mioctrl.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable), mioctrl.VarAddressAndSize.VarSource.CalibrationOffset, MioValoreBin, ff2)
                        CalibrationWriter.DelayHelper.AddChangedAreaInfo(AppContext.AppState.ListaFinestre(WindowIndex).CalibrazionePassaggio, 1300, kk2)
                        ' The control is switched to continuous reading, and its last read is
                        ' marked as failed so the new value gets read back.
                        c1.SettaLetturaContinua()
                        c1.RisultatoUltimaLettura = False
                        ' When parsing changed the text, for example a snapped or reformatted
                        ' value, the text box is updated to show what was actually written. Errors
                        ' from that update are ignored.
                        If ff <> ff8 Then
                            Try
                                Dim datoaStringax As New TextMessageHandler(AddressOf SetValueText)
                                datoaStringax.Invoke(ff8)
                            Catch ex As Exception
                            End Try
                        End If
                        Exit For
                    End If
                End If
            Next

        End If
        Finally
        ' The head item is always removed here, after a failed parse and after an exception too,
        ' so a bad entry cannot block the queue.
        _bookQueue.RemoveAt(0)
        AppContext2.AppContext.ASINCRONO = oldflagasincrono
        _isLoaded = False
        End Try
        Return True
    End Function
#End Region


End Class
End Namespace
