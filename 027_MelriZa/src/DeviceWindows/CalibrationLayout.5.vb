' Updates how the controls of a calibration layout look and what they hold. Each call starts from
' a CtrlWinClass and finds its control by MyKeyInCollection, either through the GetLed, GetGauge,
' GetPotentiometer, GetMeasure and GetMemoryDump helpers or by casting the entry in ControlsByKey
' directly. LED methods swap between the _H and _L resource images for the colour index in
' coloreled_interno, and ctrl.LedCondition records which one is shown so repeated calls do nothing
' unless forced. Colour and width methods branch on ctrl.tipo to choose which child label or grid
' to change. Pointer methods bound values to the scale or to device-derived limits and write the
' shown value back onto ctrl.
Namespace DeviceWindows
Partial Friend Class CalibrationLayout

    ''' <summary>
    ''' Shows the _H image when turnOn is True and the _L image otherwise. LedCondition acts as a
    ''' guard, so the image is replaced only when the requested state differs from the stored one.
    ''' force skips that guard, which SetLedColor relies on. Colour indexes 0 to 5 map to green,
    ''' red, orange, yellow, blue and magenta. With any other index the image is left as it was, but
    ''' LedCondition is still set. The found flag returned by GetLed is not checked.
    ''' </summary>
    Public Sub UpdateLedImage(ByVal ctrl As TalvaLor.CtrlWinClass, ByVal turnOn As Boolean, ByVal force As Boolean)
        Dim led As MelriZa.Controllo_tipo_led
        Dim found As Boolean
        If turnOn = True Then 'accendi il led
            If (ctrl.LedCondition = False) Or (force = True) Then
                led = Me.GetLed(ctrl.MyKeyInCollection, found)
                Select Case led.coloreled_interno
                    Case 0
                        led.MyLed.Image = My.Resources.green_led_H
                    Case 1
                        led.MyLed.Image = My.Resources.red_led_H
                    Case 2
                        led.MyLed.Image = My.Resources.orange_led_H
                    Case 3
                        led.MyLed.Image = My.Resources.yellow_led_H
                    Case 4
                        led.MyLed.Image = My.Resources.blue_led_H
                    Case 5
                        led.MyLed.Image = My.Resources.magenta_led_H
                End Select
                ' The state is recorded even when the colour index matched no case, so a later
                ' non-forced call for the same state does nothing.
                ctrl.LedCondition = True
            End If
        Else 'spegni il led
            If (ctrl.LedCondition = True) Or (force = True) Then
                led = Me.GetLed(ctrl.MyKeyInCollection, found)
                Select Case led.coloreled_interno
                    Case 0
                        led.MyLed.Image = My.Resources.green_led_L
                    Case 1
                        led.MyLed.Image = My.Resources.red_led_L
                    Case 2
                        led.MyLed.Image = My.Resources.orange_led_L
                    Case 3
                        led.MyLed.Image = My.Resources.yellow_led_L
                    Case 4
                        led.MyLed.Image = My.Resources.blue_led_L
                    Case 5
                        led.MyLed.Image = My.Resources.magenta_led_L
                End Select
                ctrl.LedCondition = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Behaves like UpdateLedImage(ctrl, True, False): it shows the _H image only when LedCondition
    ''' is currently False.
    ''' </summary>
    Public Sub SetLedOn(ByVal ctrl As TalvaLor.CtrlWinClass)
        Dim found As Boolean
        Dim led As MelriZa.Controllo_tipo_led

        If ctrl.LedCondition = False Then
            led = Me.GetLed(ctrl.MyKeyInCollection, found)
            Select Case led.coloreled_interno
                Case 0
                    led.MyLed.Image = My.Resources.green_led_H
                Case 1
                    led.MyLed.Image = My.Resources.red_led_H
                Case 2
                    led.MyLed.Image = My.Resources.orange_led_H
                Case 3
                    led.MyLed.Image = My.Resources.yellow_led_H
                Case 4
                    led.MyLed.Image = My.Resources.blue_led_H
                Case 5
                    led.MyLed.Image = My.Resources.magenta_led_H
            End Select
            ctrl.LedCondition = True
        End If


    End Sub

    ''' <summary>
    ''' Behaves like UpdateLedImage(ctrl, False, False): it shows the _L image only when
    ''' LedCondition is currently True.
    ''' </summary>
    Public Sub SetLedOff(ByVal ctrl As TalvaLor.CtrlWinClass)
        Dim found As Boolean
        Dim led As MelriZa.Controllo_tipo_led


        If ctrl.LedCondition = True Then
            led = Me.GetLed(ctrl.MyKeyInCollection, found)
            Select Case led.coloreled_interno
                Case 0
                    led.MyLed.Image = My.Resources.green_led_L
                Case 1
                    led.MyLed.Image = My.Resources.red_led_L
                Case 2
                    led.MyLed.Image = My.Resources.orange_led_L
                Case 3
                    led.MyLed.Image = My.Resources.yellow_led_L
                Case 4
                    led.MyLed.Image = My.Resources.blue_led_L
                Case 5
                    led.MyLed.Image = My.Resources.magenta_led_L
            End Select
            ctrl.LedCondition = False
        End If

    End Sub


    ''' <summary>
    ''' Stores the new index and then forces a redraw with turnOn False. After any real colour
    ''' change the LED therefore shows its _L image and LedCondition is False, whatever it was
    ''' before. For example, a lit green LED (index 0) set to index 1 ends up showing red_led_L.
    ''' Passing the current index changes nothing.
    ''' </summary>
    Public Sub SetLedColor(ByVal ctrl As TalvaLor.CtrlWinClass, ByVal colorIndex As Short)
        Dim led As MelriZa.Controllo_tipo_led
        Dim found As Boolean

        led = Me.GetLed(ctrl.MyKeyInCollection, found)
        If led.coloreled_interno <> colorIndex Then
            led.coloreled_interno = colorIndex
            Me.UpdateLedImage(ctrl, False, True)
        End If
    End Sub
    ''' <summary>
    ''' Does nothing when the led object's own width already equals size. Otherwise it makes the
    ''' inner MyLed square, so size 24 gives 24 by 24.
    ''' </summary>
    Public Sub SetLedSize(ByVal ctrl As TalvaLor.CtrlWinClass, ByVal size As Integer)
        Dim led As MelriZa.Controllo_tipo_led
        Dim found As Boolean = False
        Dim newSize As System.Drawing.Size


        led = Me.GetLed(ctrl.MyKeyInCollection, found)
        If led.Size.Width <> size Then
            newSize = New System.Drawing.Size(size, size)
            led.MyLed.Size = newSize
        End If
    End Sub
    ''' <summary>
    ''' Same square resize for a gauge. MyGauge is cast to Control so that its Size property can be
    ''' set.
    ''' </summary>
    Public Sub SetGaugeSize(ByVal ctrl As TalvaLor.CtrlWinClass, ByVal size As Integer)
        Dim gauge As MelriZa.Controllo_tipo_Gauge
        Dim found As Boolean = False
        Dim newSize As System.Drawing.Size


        gauge = Me.GetGauge(ctrl.MyKeyInCollection, found)
        If gauge.Size.Width <> size Then
            newSize = New System.Drawing.Size(size, size)
            CType(gauge.MyGauge, System.Windows.Forms.Control).Size = newSize
        End If
    End Sub
    ''' <summary>
    ''' Converts the integer with GetNETColorFromInt and picks the target from tipo. Code 6 sets the
    ''' potentiometer value label, 2, 11 and 103 the measure value, 1 and 110 the measure title, and
    ''' 13 the dump grid's default cell style. Any other tipo converts the colour but changes
    ''' nothing.
    ''' </summary>
    Public Sub SetForeColor(ByVal ctrl As TalvaLor.CtrlWinClass, _
                          ByVal colorValue As Integer)
        Dim found As Boolean
        Dim color As System.Drawing.Color
        Dim pot As MelriZa.Controllo_tipo_potenziometro

        Dim measure As MelriZa.Controllo_tipo_misura
        Dim dump As MelriZa.Controllo_tipo_memorydump

        color = CalneZa.FormAndControlModule.GetNETColorFromInt(colorValue)
        Select Case ctrl.tipo
            Case 6
                pot = Me.GetPotentiometer(ctrl.MyKeyInCollection, found)
                pot.MyPotValue.ForeColor = color
            Case 2, 11, 103
                measure = Me.GetMeasure(ctrl.MyKeyInCollection, found)
                measure.MyValue.ForeColor = color
            Case 1, 110
                measure = Me.GetMeasure(ctrl.MyKeyInCollection, found)
                measure.MyTitle.ForeColor = color
            Case 13
                dump = Me.GetMemoryDump(ctrl.MyKeyInCollection, found)
                dump.MyDump.DefaultCellStyle.ForeColor = color
        End Select

    End Sub

    ''' <summary>
    ''' Uses the same tipo-to-target mapping as SetForeColor, but sets the background colour.
    ''' </summary>
    Public Sub SetBackColor(ByVal ctrl As TalvaLor.CtrlWinClass, ByVal colorValue As Integer)
        Dim found As Boolean
        Dim color As System.Drawing.Color
        Dim pot As MelriZa.Controllo_tipo_potenziometro
        Dim measure As MelriZa.Controllo_tipo_misura
        Dim dump As MelriZa.Controllo_tipo_memorydump

        color = CalneZa.FormAndControlModule.GetNETColorFromInt(colorValue)

        Select Case ctrl.tipo
            Case 6
                pot = Me.GetPotentiometer(ctrl.MyKeyInCollection, found)
                pot.MyPotValue.BackColor = color
            Case 2, 11, 103
                measure = Me.GetMeasure(ctrl.MyKeyInCollection, found)
                measure.MyValue.BackColor = color

            Case 1, 110
                measure = Me.GetMeasure(ctrl.MyKeyInCollection, found)
                measure.MyTitle.BackColor = color
            Case 13
                dump = Me.GetMemoryDump(ctrl.MyKeyInCollection, found)
                dump.MyDump.DefaultCellStyle.BackColor = color
        End Select

    End Sub

    ''' <summary>
    ''' The mapping differs from SetForeColor. Measure codes 2, 11 and 103 colour both the title and
    ''' the auxiliary text, and tipo 4 colours the LED title. Case 5 has an empty body, so it leaves
    ''' things unchanged just like codes that are not listed.
    ''' </summary>
    Public Sub SetTitleForeColor(ByVal ctrl As TalvaLor.CtrlWinClass, _
                          ByVal colorValue As Integer)
        Dim found As Boolean
        Dim color As System.Drawing.Color
        Dim pot As MelriZa.Controllo_tipo_potenziometro
        Dim measure As MelriZa.Controllo_tipo_misura
        Dim led As MelriZa.Controllo_tipo_led
        Dim dump As MelriZa.Controllo_tipo_memorydump

        color = CalneZa.FormAndControlModule.GetNETColorFromInt(colorValue)
        Select Case ctrl.tipo
            Case 6
                pot = Me.GetPotentiometer(ctrl.MyKeyInCollection, found)
                pot.MyPotTitle.ForeColor = color
            Case 2, 11, 103
                measure = Me.GetMeasure(ctrl.MyKeyInCollection, found)
                measure.MyTitle.ForeColor = color
                measure.MyAuxiliaryText.ForeColor = color
            Case 4
                led = Me.GetLed(ctrl.MyKeyInCollection, found)
                led.MyTitle.ForeColor = color
            Case 13
                dump = Me.GetMemoryDump(ctrl.MyKeyInCollection, found)
                dump.MyMemoryDumpTitle.ForeColor = color
            Case 5
        End Select

    End Sub

    ''' <summary>
    ''' Background counterpart of SetTitleForeColor, with the same tipo mapping and the same empty
    ''' case 5.
    ''' </summary>
    Public Sub SetTitleBackColor(ByVal ctrl As TalvaLor.CtrlWinClass, ByVal colorValue As Integer)
        Dim found As Boolean
        Dim color As System.Drawing.Color
        Dim pot As MelriZa.Controllo_tipo_potenziometro
        Dim measure As MelriZa.Controllo_tipo_misura
        Dim led As MelriZa.Controllo_tipo_led
        Dim dump As MelriZa.Controllo_tipo_memorydump

        color = CalneZa.FormAndControlModule.GetNETColorFromInt(colorValue)
        Select Case ctrl.tipo
            Case 6
                pot = Me.GetPotentiometer(ctrl.MyKeyInCollection, found)
                pot.MyPotTitle.BackColor = color
            Case 2, 11, 103
                measure = Me.GetMeasure(ctrl.MyKeyInCollection, found)
                measure.MyTitle.BackColor = color
                measure.MyAuxiliaryText.BackColor = color
            Case 4
                led = Me.GetLed(ctrl.MyKeyInCollection, found)
                led.MyTitle.BackColor = color
            Case 13
                dump = Me.GetMemoryDump(ctrl.MyKeyInCollection, found)
                dump.MyMemoryDumpTitle.BackColor = color
            Case 5
        End Select


    End Sub

    ''' <summary>
    ''' Returns the width in pixels of the title control for potentiometers (6), memory dumps (13)
    ''' and the measure codes. Every other tipo returns 0.
    ''' </summary>
    Public Function GetTitleWidth(ByVal ctrl As TalvaLor.CtrlWinClass) As Long
        Dim found As Boolean
        Dim pot As MelriZa.Controllo_tipo_potenziometro
        Dim dump As MelriZa.Controllo_tipo_memorydump
        Dim measure As MelriZa.Controllo_tipo_misura

        Select Case ctrl.tipo
            Case 6
                pot = Me.GetPotentiometer(ctrl.MyKeyInCollection, found)
                Return pot.MyPotTitle.Width
            Case 13
                dump = Me.GetMemoryDump(ctrl.MyKeyInCollection, found)
                Return dump.MyMemoryDumpTitle.Width
            Case 1, 2, 11, 103, 110
                measure = Me.GetMeasure(ctrl.MyKeyInCollection, found)
                Return measure.MyTitle.Width
        End Select
        found = False
        Return 0
    End Function

    ''' <summary>
    ''' Measures the text against the application's main form. CInt rounds each Single dimension to
    ''' the nearest integer, with halves going to the even value, so 12.5 becomes 12 and 13.5
    ''' becomes 14.
    ''' </summary>
    Public Sub MeasureText(ByVal font As System.Drawing.Font, _
                          ByVal text As String, ByRef width As Integer, ByRef height As Integer)
        Dim textSize As System.Drawing.SizeF

        textSize = MessageServices.MessageBoxService.MeasureString(AppContext2.AppContext.MainForm, text, font)
        width = CInt(textSize.Width)
        height = CInt(textSize.Height)

    End Sub
    ''' <summary>
    ''' Only tipo 6 gives a nonzero result. The width is the row header width, plus the first
    ''' column, plus the last column's width multiplied by one less than the smaller of
    ''' MaxVisibleColumns and the column count, plus a fixed 17. Every column after the first is
    ''' counted at the last column's width. Example: header 40, first column 60, last column 50, 10
    ''' columns, MaxVisibleColumns 4 gives 40 + 60 + 50 × 3 + 17 = 267.
    ''' </summary>
    Public Function GetGridWidth(ByVal ctrl As TalvaLor.CtrlWinClass) As Integer
        Dim found As Boolean
        Dim pot As MelriZa.Controllo_tipo_potenziometro

        Select Case ctrl.tipo
            Case 6
                pot = Me.GetPotentiometer(ctrl.MyKeyInCollection, found)
                Return pot.MySideGrid.RowHeadersWidth + _
                        pot.MySideGrid.Columns(0).Width + _
                        pot.MySideGrid.Columns(pot.MySideGrid.Columns.Count - 1).Width * (CalneZa.MathModule.MinOfInt(AppContext.AppState.MaxVisibleColumns, pot.MySideGrid.Columns.Count) - 1) + _
                        17
        End Select
        found = False
        Return 0
    End Function
    ''' <summary>
    ''' Returns its argument unchanged.
    ''' </summary>
    Public Function PassThrough(ByVal text As String) As String

        Return text
    End Function
#Region " oggetto generico binario opzionato "
    ''' <summary>
    ''' Builds the caption shown for a control. The prefix is "~" for CondizioneRispettoADatabase 1,
    ''' "?" for 2 and empty otherwise, and "»" is added to it whenever BitSequence is non-empty.
    ''' extra stays empty on every path. Types other than 6, 2, 11 and 103 return an empty string.
    ''' </summary>
    Public Function BuildDisplayText(ByVal ctrl As TalvaLor.CtrlWinClass, _
                               ByVal caption As String) As String

        Dim suffix As String = ""
        Dim prefix As String = ""
        Dim extra As String = ""

        Select Case ctrl.CondizioneRispettoADatabase
            Case 1
                prefix = "~"
            Case 2
                prefix = "?"
            Case Else
                prefix = ""
        End Select

        If ctrl.BitSequence <> "" Then prefix &= "»"

        Select Case ctrl.tipo
            Case 6

                ' Str puts a leading space before non-negative numbers, and Trim removes it. For
                ' example, condition 1, a non-empty BitSequence, SliderID 3 and caption " Gain "
                ' produce "~»Gain - P3". SliderID 7 or higher gets no suffix.
                If ctrl.SliderID < 7 Then
                    suffix = " - P" & Trim(Str(ctrl.SliderID))
                Else
                    suffix = ""
                End If
                Return prefix & Trim(caption) & extra & suffix

            Case 2, 11
                ' The shortcut suffix needs both an enabled command and an index above 0. The
                ' index is formatted by FormatDigit and wrapped in single quotes.
                If ctrl.CommandEnabled And (ctrl.CommandShortCutIndex > 0) Then
                    suffix = " - '" & FormManagement.FormManager.FormatDigit(ctrl.CommandShortCutIndex) & "'"
                Else
                    suffix = ""
                End If
                ' For these types an empty prefix becomes one space, so captions with and without
                ' a marker start at the same position.
                If prefix = "" Then prefix = " "
                Return prefix & Trim(caption) & extra & suffix

            ' Type 103 keeps the prefix but never gets a suffix.
            Case 103
                Return prefix & Trim(caption) & extra

        End Select
        Return ""

    End Function
#End Region

#Region " compilazione misura "

    ''' <summary>
    ''' Unlike the Get* helpers, there is no found flag here. The caller must make sure the key
    ''' refers to a measure control, because the cast assumes that type.
    ''' </summary>
    Public Function GetValueText(ByVal ctrl As TalvaLor.CtrlWinClass) As String

        Return CType(ControlsByKey(ctrl.MyKeyInCollection), MelriZa.Controllo_tipo_misura).MyValueText

    End Function

    Public Sub SetValueText(ByVal ctrl As TalvaLor.CtrlWinClass, _
                          ByVal text As String)

        CType(ControlsByKey(ctrl.MyKeyInCollection), MelriZa.Controllo_tipo_misura).MyValueText = text


    End Sub

    ''' <summary>
    ''' Reads the text of the measure's auxiliary label, the same label the title colour methods
    ''' recolour for codes 2, 11 and 103.
    ''' </summary>
    Public Function GetAuxiliaryText(ByVal ctrl As TalvaLor.CtrlWinClass) As String

        Return CType(ControlsByKey(ctrl.MyKeyInCollection), MelriZa.Controllo_tipo_misura).MyAuxiliaryText.Text

    End Function

    ''' <summary>
    ''' TryGetControl sets found and replaces target, so the new Control is only a placeholder. The
    ''' tooltip is applied only when the key was found.
    ''' </summary>
    Public Sub SetToolTipText(ByVal ctrl As TalvaLor.CtrlWinClass, _
                          ByVal text As String)
        Dim found As Boolean
        Dim target As System.Windows.Forms.Control

        target = New System.Windows.Forms.Control

        TryGetControl(ctrl.MyKeyInCollection, found, target)
        If found = True Then SetToolTipRecursive(target, text)
    End Sub

    ''' <summary>
    ''' Walks the control tree depth-first and gives every control the same tooltip text. A control
    ''' named "MyCursor" is skipped together with all of its children.
    ''' </summary>
    Public Sub SetToolTipRecursive(ByVal target As System.Windows.Forms.Control, _
                          ByVal text As String)
        Dim child As System.Windows.Forms.Control

        If target.Name = "MyCursor" Then Exit Sub

        _hintTip.SetToolTip(target, text)

        For Each child In target.Controls
            SetToolTipRecursive(child, text)
        Next

    End Sub


    ''' <summary>
    ''' Sets the bounds of the first linear scale on the potentiometer's cursor. GetPointerValue
    ''' later bounds readings to these values.
    ''' </summary>
    Public Sub SetScaleRange(ByVal ctrl As TalvaLor.CtrlWinClass, _
                          ByVal minValue As Double, _
                          ByVal maxValue As Double)
        Dim pot As MelriZa.Controllo_tipo_potenziometro

        pot = CType(ControlsByKey(ctrl.MyKeyInCollection), MelriZa.Controllo_tipo_potenziometro)
        pot.MyCursor.LinearScales(0).MinValue = minValue
        pot.MyCursor.LinearScales(0).MaxValue = maxValue
        pot = Nothing
    End Sub


    ''' <summary>
    ''' Focuses the potentiometer container first and then its cursor. Any exception, for example
    ''' from a key of another type, is only printed through SuperDebugPrint and is not passed on.
    ''' </summary>
    Public Sub FocusControl(ByVal ctrl As TalvaLor.CtrlWinClass)

        Try
            CType(ControlsByKey(ctrl.MyKeyInCollection), MelriZa.Controllo_tipo_potenziometro).Focus()
            CType(CType(ControlsByKey(ctrl.MyKeyInCollection), MelriZa.Controllo_tipo_potenziometro).MyCursor, System.Windows.Forms.Control).Focus()
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The Contains check makes an unknown key a silent no-op. When the key exists, this toggles
    ''' whether the user can drag the main pointer.
    ''' </summary>
    Public Sub SetUserChangeAllowed(ByVal ctrl As TalvaLor.CtrlWinClass, _
                          ByVal allowed As Boolean)
        If ControlsByKey.Contains(ctrl.MyKeyInCollection) Then
            CType(ControlsByKey(ctrl.MyKeyInCollection), MelriZa.Controllo_tipo_potenziometro).MyCursor.LinearScales(0).Pointers(ControlTypes.DataBinder.MainPointer).AllowUserChange = allowed
        End If
    End Sub

    ''' <summary>
    ''' Bounds the main pointer's value to the first scale's MinValue..MaxValue. With a range of 0
    ''' to 100, a value of 130 returns 100 and -5 returns 0.
    ''' </summary>
    Public Function GetPointerValue(ByVal ctrl As TalvaLor.CtrlWinClass) As Double
        Dim value As Double
        Dim minValue As Double
        Dim maxValue As Double

        value = CType(ControlsByKey(ctrl.MyKeyInCollection), MelriZa.Controllo_tipo_potenziometro).MyCursor.LinearScales(0).Pointers(ControlTypes.DataBinder.MainPointer).Value
        minValue = CType(ControlsByKey(ctrl.MyKeyInCollection), MelriZa.Controllo_tipo_potenziometro).MyCursor.LinearScales(0).MinValue
        maxValue = CType(ControlsByKey(ctrl.MyKeyInCollection), MelriZa.Controllo_tipo_potenziometro).MyCursor.LinearScales(0).MaxValue

        If value < minValue Then value = minValue
        If value > maxValue Then value = maxValue
        ' NaN compares False with both bounds, so it gets through the two checks above. It is
        ' replaced here by the minimum.
        If Double.IsNaN(value) Then value = minValue
        Return value

    End Function

    ''' <summary>
    ''' Rounds the value with RoundToLong, using 0 if that throws, and compares it with the limits
    ''' from GetMinLimit and GetMaxLimit. An in-range value is shown as it is with a light green
    ''' fill. An out-of-range value is replaced by the nearer limit and shown with a gray fill, so
    ''' colour marks clamping. For example, limits -128..127 and value 200.4 give rounded 200, shown
    ''' 127, gray.
    ''' </summary>
    Public Sub SetPointerValue(ByVal ctrl As TalvaLor.CtrlWinClass, ByVal value As Double)
        Dim minLimit As Double
        Dim maxLimit As Double
        Dim rounded As Long
        Dim shown As Double
        Dim fill As System.Drawing.Color
        Dim border As System.Drawing.Color

        minLimit = Me.GetMinLimit(ctrl)
        maxLimit = Me.GetMaxLimit(ctrl)
        Try
            rounded = Me.RoundToLong(value)
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            rounded = 0
        End Try


        If (rounded >= minLimit) And (rounded <= maxLimit) Then
            shown = rounded
            fill = System.Drawing.Color.LightGreen 'green 
            border = System.Drawing.Color.MidnightBlue
        ElseIf rounded < minLimit Then
            shown = minLimit
            fill = System.Drawing.Color.Gray
            border = System.Drawing.Color.MidnightBlue
        ElseIf rounded > maxLimit Then
            shown = maxLimit
            fill = System.Drawing.Color.Gray
            border = System.Drawing.Color.MidnightBlue
        End If


        ' The pointer is updated only when the key exists and the stored control's CtrlWinKey
        ' matches it, but PotCursorCurrentValue below is written in every case.
        If ControlsByKey.Contains(ctrl.MyKeyInCollection) Then

            With CType(ControlsByKey(ctrl.MyKeyInCollection), MelriZa.Controllo_tipo_potenziometro)
                If .CtrlWinKey = ctrl.MyKeyInCollection Then
                    .MyCursor.LinearScales(0).Pointers.Item(ControlTypes.DataBinder.MainPointer).Value = shown
                    .MyCursor.LinearScales(0).Pointers.Item(ControlTypes.DataBinder.MainPointer).FillColor = New DevComponents.Instrumentation.GradientFillColor(fill, fill)
                    .MyCursor.LinearScales(0).Pointers.Item(ControlTypes.DataBinder.MainPointer).FillColor.BorderColor = border
                    .MyCursor.LinearScales(0).Pointers.Item(ControlTypes.DataBinder.MainPointer).FillColor.BorderWidth = 2
                    ' The cached pointer copies the value the main pointer now holds, so both
                    ' pointers agree after the update.
                    .MyCursor.LinearScales(0).Pointers.Item(ControlTypes.DataBinder.CachedPointer).Value = .MyCursor.LinearScales(0).Pointers.Item(ControlTypes.DataBinder.MainPointer).Value
                End If
            End With

        End If


        ' Keeps the bounded value on the CtrlWinClass as a Long, so it matches what the cursor
        ' displays.
        ctrl.PotCursorCurrentValue = CLng(shown)

    End Sub

    ''' <summary>
    ''' Reads the byte width of the variable from device 0's communication object, using the
    ''' ElfOriented flag of the variable found through DbMisBasePuro_get. Starts from the stored
    ''' positive binary minimum. For signed conversion types, the limit is passed to
    ''' CONV_COMP2_Limite_con_segno together with 256^n - 1, for example 65535 for 2 bytes.
    ''' </summary>
    Public Function GetMinLimit(ByVal ctrl As TalvaLor.CtrlWinClass) As Double
        Dim byteCount As Integer
        Dim limit As Double

        byteCount = AppContext2.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(ctrl, AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)
        limit = ctrl.PotLimMinBinario_positivo

        If CalneZa.EvneZa.IsSigned(ctrl.CustomConversionANDType) Then CalneZa.MathModule.CONV_COMP2_Limite_con_segno(limit, CULng(Math.Pow(256, byteCount) - 1))

        Return limit
    End Function

    ''' <summary>
    ''' Same derivation as GetMinLimit but starting from PotLimMaxBinario_positivo. SetPointerValue
    ''' uses the pair to decide clamping and colour.
    ''' </summary>
    Public Function GetMaxLimit(ByVal ctrl As TalvaLor.CtrlWinClass) As Double
        Dim byteCount As Integer
        Dim limit As Double

        byteCount = AppContext2.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(ctrl, AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)
        limit = ctrl.PotLimMaxBinario_positivo

        If CalneZa.EvneZa.IsSigned(ctrl.CustomConversionANDType) Then CalneZa.MathModule.CONV_COMP2_Limite_con_segno(limit, CULng(Math.Pow(256, byteCount) - 1))

        Return limit
    End Function
#End Region


End Class
End Namespace
