' Updates the on-screen widgets of the display editor (command buttons, LEDs, gauges,
' potentiometers, measure fields, memory dumps and their tooltips) from the settings held in a
' CtrlWinClass. Every method finds its widget by the object's MyKeyInCollection, either through a
' typed lookup helper or directly in ControlsByKey. Most appearance methods then use the numeric
' tipo to pick the sub-control to change. State is shared both ways: LedCondition and
' comando_image_index remember what is already drawn, so repeated calls with the same state skip
' the redraw. SetPotValue depends on GetMinLimit and GetMaxLimit, which read byte sizes from the
' first device's communication object, so that device must exist before a value is pushed.
Imports AppAccessors
Imports DevComponents.DotNetBar
Imports TalvaLor
Imports MelriZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.EvneZa
Imports CalneZa.FormAndControlModule
Imports CalneZa.MathModule
Imports PotentiometerCalibration
Imports PropertiesPanel
Imports MelriZaCommon
Imports CalneZa.MessageModule

Namespace DisplayEditor
Partial Friend Class DisplayController


#Region "Comandi"

    ''' <summary>
    ''' Draws the command picture for a measure control whose command is enabled; disabled commands
    ''' are left untouched. ByVal_stati selects the image: pressed, normal, or anything else (the
    ''' disabled/unknown image). Comandi_image_type picks between two resource sets, and the chosen
    ''' bitmap is recoloured with the control's CommandHue.
    ''' </summary>
    Public Sub UpdateCommandImage(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal ByVal_stati As BitOperation)
        Dim found As Boolean
        If ByVal_NUCLEOBaseClass.CommandEnabled Then
            Dim ECTCMT As Controllo_tipo_misura = GetMeasureControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)

            ' The picture box comes back from CreateCommandPictureBox, and its Image is checked
            ' below to force a first draw.
            Dim FindNewCmdPic As PictureBox = CreateCommandPictureBox(ECTCMT, ByVal_NUCLEOBaseClass)

            ' The image type is copied from the settings object on every call, so a change of type
            ' takes effect at the next state change or when the picture has no image yet.
            ECTCMT.Comandi_image_type = ByVal_NUCLEOBaseClass.CommandImage_Type
            Dim cambiacolore As Single = ByVal_NUCLEOBaseClass.CommandHue

            ' Redraws only when the state differs from the cached index or the picture is empty.
            ' For example, two calls in a row with commandpressed change the image once; the
            ' second call finds index equal to the state and an image present, and does nothing.
            If ((ECTCMT.comando_image_index <> CByte(ByVal_stati)) Or (FindNewCmdPic.Image Is Nothing)) Then
                If (ByVal_stati = BitOperation.commandpressed) Then
                    ' Only image types 0 and 1 have bitmaps; any other type leaves the current
                    ' image as it is.
                    Select Case ECTCMT.Comandi_image_type
                        Case 0
                            FindNewCmdPic.Image = ChangeHue(cambiacolore, My.Resources.pressedQ)
                        Case 1
                            FindNewCmdPic.Image = ChangeHue(cambiacolore, My.Resources.qon)
                    End Select
                ElseIf (ByVal_stati = BitOperation.commandnormal) Then
                    Select Case ECTCMT.Comandi_image_type
                        Case 0
                            FindNewCmdPic.Image = ChangeHue(cambiacolore, My.Resources.normalQG)
                        Case 1
                            FindNewCmdPic.Image = ChangeHue(cambiacolore, My.Resources.qoff)
                    End Select
                Else
                    Select Case ECTCMT.Comandi_image_type
                        Case 0
                            FindNewCmdPic.Image = ChangeHue(cambiacolore, My.Resources.disabledQ)
                        Case 1
                            FindNewCmdPic.Image = ChangeHue(cambiacolore, My.Resources.qunknown)
                    End Select
                End If

                ' Caches the drawn state. This happens even when the image type matched no case,
                ' so a later call with the same state is skipped unless the image is still
                ' Nothing.
                ECTCMT.comando_image_index = CByte(ByVal_stati)
            End If
        End If
    End Sub

#End Region 'Comandi

#Region "Led"

    ''' <summary>
    ''' ourled is the requested state (True on, False off), and LedCondition is the state currently
    ''' drawn. The image is replaced only when the two differ or forcevisual is set. The off state
    ''' uses the *_L bitmaps and the on state the *_H bitmaps, indexed by coloreled_interno 0 to 5.
    ''' </summary>
    Public Sub UpdateLedImage(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal ourled As Boolean, ByVal forcevisual As Boolean)
        Dim found As Boolean
        If Not ourled Then
            ' Turning off needs the LED to be currently on. forcevisual repaints it anyway, which
            ' SetLedColor relies on.
            If (ByVal_NUCLEOBaseClass.LedCondition Or forcevisual) Then
                Dim ECTled As Controllo_tipo_led = GetLedControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)

                Select Case ECTled.coloreled_interno
                    Case 0
                        ECTled.MyLed.Image = My.Resources.green_led_L 'verde
                    Case 1
                        ECTled.MyLed.Image = My.Resources.red_led_L 'rosso
                    Case 2
                        ECTled.MyLed.Image = My.Resources.orange_led_L 'arancio
                    Case 3
                        ECTled.MyLed.Image = My.Resources.yellow_led_L 'giallo
                    Case 4
                        ECTled.MyLed.Image = My.Resources.blue_led_L 'blu
                    Case 5
                        ECTled.MyLed.Image = My.Resources.magenta_led_L 'magenta
                End Select
                ' Records the drawn state even if the colour index was outside 0 to 5 and no image
                ' was set.
                ByVal_NUCLEOBaseClass.LedCondition = ourled
            End If
        Else
            ' Turning on needs the LED to be currently off, or forcevisual to be set.
            If ((Not ByVal_NUCLEOBaseClass.LedCondition) Or forcevisual) Then
                Dim ECTled As Controllo_tipo_led = GetLedControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)

                Select Case ECTled.coloreled_interno
                    Case 0
                        ECTled.MyLed.Image = My.Resources.green_led_H 'verde
                    Case 1
                        ECTled.MyLed.Image = My.Resources.red_led_H 'rosso
                    Case 2
                        ECTled.MyLed.Image = My.Resources.orange_led_H 'arancio
                    Case 3
                        ECTled.MyLed.Image = My.Resources.yellow_led_H 'giallo
                    Case 4
                        ECTled.MyLed.Image = My.Resources.blue_led_H 'blu
                    Case 5
                        ECTled.MyLed.Image = My.Resources.magenta_led_H 'magenta
                End Select
                ByVal_NUCLEOBaseClass.LedCondition = ourled
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as UpdateLedImage with ourled True and no forcing: nothing happens if LedCondition is
    ''' already True.
    ''' </summary>
    Public Sub SetLedOn(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass)
        Dim found As Boolean
        If Not ByVal_NUCLEOBaseClass.LedCondition Then
            Dim ECTled As Controllo_tipo_led = GetLedControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)

            Select Case ECTled.coloreled_interno
                Case 0
                    ECTled.MyLed.Image = My.Resources.green_led_H 'verde
                Case 1
                    ECTled.MyLed.Image = My.Resources.red_led_H 'rosso
                Case 2
                    ECTled.MyLed.Image = My.Resources.orange_led_H 'arancio
                Case 3
                    ECTled.MyLed.Image = My.Resources.yellow_led_H 'giallo
                Case 4
                    ECTled.MyLed.Image = My.Resources.blue_led_H 'blu
                Case 5
                    ECTled.MyLed.Image = My.Resources.magenta_led_H 'magenta
            End Select
            ByVal_NUCLEOBaseClass.LedCondition = True
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of SetLedOn: repaints with the *_L bitmap only when LedCondition is True, then
    ''' clears it.
    ''' </summary>
    Public Sub SetLedOff(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass)
        Dim found As Boolean
        If ByVal_NUCLEOBaseClass.LedCondition Then
            Dim ECTled As Controllo_tipo_led = GetLedControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)

            Select Case ECTled.coloreled_interno
                Case 0
                    ECTled.MyLed.Image = My.Resources.green_led_L 'verde
                Case 1
                    ECTled.MyLed.Image = My.Resources.red_led_L 'rosso
                Case 2
                    ECTled.MyLed.Image = My.Resources.orange_led_L 'arancio
                Case 3
                    ECTled.MyLed.Image = My.Resources.yellow_led_L 'giallo
                Case 4
                    ECTled.MyLed.Image = My.Resources.blue_led_L 'blu
                Case 5
                    ECTled.MyLed.Image = My.Resources.magenta_led_L 'magenta
            End Select
            ByVal_NUCLEOBaseClass.LedCondition = False
        End If
    End Sub

    ''' <summary>
    ''' Stores the new colour index and repaints the LED. The same index returns at once, so nothing
    ''' is redrawn.
    ''' </summary>
    Public Sub SetLedColor(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal ByVal_color As Short)
        Dim found As Boolean
        Dim ECTled As Controllo_tipo_led = GetLedControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)

        'cambio colore solo se sono realmente diversi: per comando risorse.
        If ECTled.coloreled_interno = ByVal_color Then Return
        ECTled.coloreled_interno = ByVal_color

        ' The forced repaint goes through the off branch. After any real colour change the LED
        ' therefore shows the *_L image and LedCondition becomes False. For example, a lit red LED
        ' changed to index 0 ends up as the unlit green bitmap.
        UpdateLedImage(ByVal_NUCLEOBaseClass, False, True)
    End Sub

    ''' <summary>
    ''' Resizes the LED image to a square of ByVal_width per side, e.g. 24 gives 24x24.
    ''' </summary>
    Public Sub SetLedSize(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal ByVal_width As Integer)
        Dim found As Boolean
        Dim ECTled As Controllo_tipo_led = GetLedControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)

        ' The early exit compares against the LED control's own Size.Width, while the new size is
        ' applied to MyLed.
        If ECTled.Size.Width = ByVal_width Then Return
        ECTled.MyLed.Size = New Size(ByVal_width, ByVal_width)
    End Sub

#End Region 'Led

#Region "Gauge"

    ''' <summary>
    ''' Makes the gauge a square of ByVal_width per side. It returns without change when the gauge
    ''' control's width already matches.
    ''' </summary>
    Public Sub SetGaugeSize(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal ByVal_width As Integer)
        Dim found As Boolean
        Dim ECTG As Controllo_tipo_Gauge = GetGaugeControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)

        If ECTG.Size.Width = ByVal_width Then Return
        ECTG.MyGauge_Size = New Size(ByVal_width, ByVal_width)
    End Sub

#End Region 'Gauge

#Region "Aspetto"

    ''' <summary>
    ''' Converts the integer colour with GetNETColorFromInt and applies it to the value part of the
    ''' widget, chosen by tipo. Types 1 and 110 colour the title instead, and type 13 the dump
    ''' grid's default cell style. Any other tipo changes nothing.
    ''' </summary>
    Public Sub SetForeColor(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal ByVal_color As Integer)
        Dim found As Boolean
        Dim NETcolor As Color = GetNETColorFromInt(ByVal_color)

        Select Case ByVal_NUCLEOBaseClass.tipo
            Case 6 'potenziometri
                Dim ECTPOT As Controllo_tipo_potenziometro = FindPotentiometer(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTPOT.MyPotValue.ForeColor = NETcolor

            Case 2, 11, 103 'tre tipi di misura senza hexa
                Dim ECTMIS As Controllo_tipo_misura = GetMeasureControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTMIS.MyValue.ForeColor = NETcolor

            Case 1, 110 'Titolo
                Dim ECTMIS As Controllo_tipo_misura = GetMeasureControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTMIS.MyTitle.ForeColor = NETcolor

            Case 13
                Dim ECTMemDump As Controllo_tipo_memorydump = GetMemoryDump(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTMemDump.MyDump.DefaultCellStyle.ForeColor = NETcolor
        End Select
    End Sub

    ''' <summary>
    ''' Same tipo mapping as SetForeColor, applied to the background colour.
    ''' </summary>
    Public Sub SetBackColor(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal ByVal_color As Integer)
        Dim found As Boolean
        Dim NETcolor As Color = GetNETColorFromInt(ByVal_color)

        Select Case ByVal_NUCLEOBaseClass.tipo
            Case 6 'potenziometri
                Dim ECTPOT As Controllo_tipo_potenziometro = FindPotentiometer(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTPOT.MyPotValue.BackColor = NETcolor

            Case 2, 11, 103 'tre tipi di misura senza hexa
                Dim ECTMIS As Controllo_tipo_misura = GetMeasureControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTMIS.MyValue.BackColor = NETcolor

            Case 1, 110 'Titolo
                Dim ECTMIS As Controllo_tipo_misura = GetMeasureControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTMIS.MyTitle.BackColor = NETcolor

            Case 13
                Dim ECTMemDump As Controllo_tipo_memorydump = GetMemoryDump(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTMemDump.MyDump.DefaultCellStyle.BackColor = NETcolor
        End Select
    End Sub

    ''' <summary>
    ''' Colours the title area. For types 2, 11 and 103 the auxiliary text is coloured as well, so
    ''' both stay matched. The LED (4) and memory dump (13) have their own title controls. Type 5
    ''' and unlisted types change nothing.
    ''' </summary>
    Public Sub SetTitleForeColor(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal ByVal_color As Integer)
        Dim found As Boolean
        Dim NETcolor As Color = GetNETColorFromInt(ByVal_color)

        Select Case ByVal_NUCLEOBaseClass.tipo
            Case 6 'potenziometri
                Dim ECTPOT As Controllo_tipo_potenziometro = FindPotentiometer(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTPOT.MyPotTitle.ForeColor = NETcolor

            Case 2, 11, 103 'tre tipi di misura senza hexa... Non è più lo stesso titolo.
                Dim ECTMIS As Controllo_tipo_misura = GetMeasureControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTMIS.MyTitle.ForeColor = NETcolor
                ECTMIS.MyAuxiliaryText.ForeColor = NETcolor

            Case 4 'Led
                Dim ECTLED As Controllo_tipo_led = GetLedControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTLED.MyTitle.ForeColor = NETcolor

            Case 13
                Dim ECTMemDump As Controllo_tipo_memorydump = GetMemoryDump(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTMemDump.MyMemoryDumpTitle.ForeColor = NETcolor

            Case 5
        End Select
    End Sub

    ''' <summary>
    ''' Background counterpart of SetTitleForeColor with the same tipo mapping, including the
    ''' auxiliary text for measure types.
    ''' </summary>
    Public Sub SetTitleBackColor(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal ByVal_color As Integer)
        Dim found As Boolean
        Dim NETcolor As Color = GetNETColorFromInt(ByVal_color)

        Select Case ByVal_NUCLEOBaseClass.tipo
            Case 6 'potenziometri
                Dim ECTPOT As Controllo_tipo_potenziometro = FindPotentiometer(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTPOT.MyPotTitle.BackColor = NETcolor


            Case 2, 11, 103 'tre tipi di misura senza hexa
                Dim ECTMIS As Controllo_tipo_misura = GetMeasureControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTMIS.MyTitle.BackColor = NETcolor
                ECTMIS.MyAuxiliaryText.BackColor = NETcolor

            Case 4 'Led
                Dim ECTLED As Controllo_tipo_led = GetLedControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTLED.MyTitle.BackColor = NETcolor

            Case 13
                Dim ECTMemDump As Controllo_tipo_memorydump = GetMemoryDump(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ECTMemDump.MyMemoryDumpTitle.BackColor = NETcolor

            Case 5
        End Select
    End Sub

    ''' <summary>
    ''' Returns the pixel width of the title control for potentiometers, memory dumps and the
    ''' measure/title types.
    ''' </summary>
    Public Function GetTitleWidth(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass) As Long
        Dim found As Boolean
        Select Case ByVal_NUCLEOBaseClass.tipo
            Case 6 'potenziometri
                Dim ECTPOT As Controllo_tipo_potenziometro = FindPotentiometer(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                Return ECTPOT.MyPotTitle.Width

            Case 13
                Dim ECTMemDump As Controllo_tipo_memorydump = GetMemoryDump(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                Return ECTMemDump.MyMemoryDumpTitle.Width

            Case 1, 2, 11, 103, 110   'tipi di misura e titolo
                Dim ECTMIS As Controllo_tipo_misura = GetMeasureControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                Return ECTMIS.MyTitle.Width
        End Select

        ' Any other tipo returns Nothing, which becomes 0 for a Long.
        Return Nothing
    End Function

    ''' <summary>
    ''' Measures s in iFont using the application's shared Graphics and returns the size through the
    ''' ByRef arguments. Assigning the Single results to Integers rounds them to whole pixels.
    ''' </summary>
    Public Sub MeasureText(ByVal iFont As Font, ByVal s As String, ByRef iWidth As Integer, ByRef iHeight As Integer)
        Dim ResultingSize As System.Drawing.SizeF = MessageBoxHelper.MeasureTextSize(AppContext.AppContext.gGraphic, s, iFont)

        iWidth = ResultingSize.Width
        iHeight = ResultingSize.Height
    End Sub

    'Funzione extra: calcola la dimensione ottimale per allargarlo oltre una soglia
    Public Function GetPotSideGridHeight(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass) As Integer
        ' Only potentiometers (tipo 6) get a value; every other tipo returns Nothing, i.e. 0.
        Dim found As Boolean

        Select Case ByVal_NUCLEOBaseClass.tipo
            Case 6 'potenziometri
                Dim ECTPOT As Controllo_tipo_potenziometro = FindPotentiometer(ByVal_NUCLEOBaseClass.MyKeyInCollection, found)
                ' Sums widths, not heights: row header, plus first column, plus the last column's
                ' width times (MinOfInt of DisplayMode and the column count, minus 1), plus 17.
                ' For example, header 40, first column 60, last column 50 and MinOfInt yielding 3
                ' give 40 + 60 + 50*2 + 17 = 217.
                Return (ECTPOT.MySideGrid.RowHeadersWidth + ECTPOT.MySideGrid.Columns(0).Width + ECTPOT.MySideGrid.Columns(ECTPOT.MySideGrid.Columns.Count - 1).Width * (MinOfInt(MelriZaCommonModule.DisplayMode, ECTPOT.MySideGrid.Columns.Count) - 1)) + 17

            Case Else : Return Nothing

        End Select
    End Function


#End Region 'Aspetto

#Region "Titolo - Testo - Stringhe - Tooltips"

    ''' <summary>
    ''' Returns the string unchanged.
    ''' </summary>
    Public Function PassThroughText(ByVal ByVal_s As String) As String
        Return ByVal_s
    End Function

    ''' <summary>
    ''' Builds the label shown on the control without changing the stored title. The prefix marks
    ''' the database state ("~" for 1, "?" for 2) and is followed by "»" when a bit sequence is set.
    ''' The suffix depends on tipo. Unlisted types return an empty string.
    ''' </summary>
    Public Function BuildDisplayLabel(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal ByVal_s As String) As String
        'Compongo i titoli: uno unico per tutte le variabili esistenti
        Dim beginearly As String = ""
        ' endlate is never filled, so it adds nothing to any of the returned labels.
        Dim endlate As String = ""


        'Cambio il sistema: non modifico il titolo, e ridisegno il controllo componendo questo come pare a me
        Select Case ByVal_NUCLEOBaseClass.CondizioneRispettoADatabase
            Case 1
                beginearly = "~"
            Case 2
                beginearly = "?"
            Case Else
                beginearly = ""
        End Select

        ' Appended after the database marker, so a control in state 2 with a bit sequence starts
        ' with "?»".
        If ByVal_NUCLEOBaseClass.BitSequence <> "" Then beginearly = beginearly + "»"


        Select Case ByVal_NUCLEOBaseClass.tipo
            Case 6 'potenziometri
                Dim [short] As String

                ' Slider IDs below 7 add " - P<id>". Str puts a leading space before non-negative
                ' numbers, and Trim removes it. For example, condition 2, a bit sequence, title "
                ' Speed " and slider 3 give "?»Speed - P3".
                If ByVal_NUCLEOBaseClass.PotSliderID < 7 Then
                    [short] = " - P" & Trim(Str(ByVal_NUCLEOBaseClass.PotSliderID))
                Else
                    [short] = ""
                End If

                Return beginearly & Trim(ByVal_s) & endlate & [short]

            Case 2, 11 'tipi di misura senza hexa
                Dim [short] As String

                ' A shortcut suffix is added only when the command is enabled and has a positive
                ' shortcut index, formatted by FormController.DigitToText between quotes.
                If ByVal_NUCLEOBaseClass.CommandEnabled And ByVal_NUCLEOBaseClass.CommandShortCutIndex > 0 Then
                    [short] = " - '" & FormController.DigitToText(ByVal_NUCLEOBaseClass.CommandShortCutIndex) & "'"
                Else
                    [short] = ""
                End If

                If beginearly = "" Then
                    ' Measure labels with no marker get a single leading space, so every label of
                    ' these types starts with one character before the title.
                    beginearly = " "
                End If

                Return beginearly & Trim(ByVal_s) & endlate & [short]

            ' Type 103 keeps the markers but never gets a slider or shortcut suffix.
            Case 103 'Senza "-P1", senza "-Q?", senza scorciatoia comandi...
                Return beginearly & Trim(ByVal_s) & endlate
        End Select

        Return ""
    End Function

    ''' <summary>
    ''' Reads the value text stored on the measure control found directly in ControlsByKey; there is
    ''' no tipo check or Contains test first.
    ''' </summary>
    Public Function GetValueText(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass) As String
        Dim ECTMIS As Controllo_tipo_misura = ControlsByKey(ByVal_NUCLEOBaseClass.MyKeyInCollection)
        Return ECTMIS.MyValueText
    End Function

    ''' <summary>
    ''' Writes the value text on the measure control under the same key, with the same direct lookup
    ''' as GetValueText.
    ''' </summary>
    Public Sub SetValueText(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal ByVal_s As String)
        Dim ECTMIS As Controllo_tipo_misura = ControlsByKey(ByVal_NUCLEOBaseClass.MyKeyInCollection)
        ECTMIS.MyValueText = ByVal_s
    End Sub

    ''' <summary>
    ''' Returns the text of the auxiliary label of the measure control.
    ''' </summary>
    Public Function GetAuxiliaryText(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass) As String
        Dim ECTMIS As Controllo_tipo_misura = ControlsByKey(ByVal_NUCLEOBaseClass.MyKeyInCollection)
        Return ECTMIS.MyAuxiliaryText.Text
    End Function

    ''' <summary>
    ''' Finds the control under the key through TryGetControl, which also sets MustChange. When
    ''' MustChange is True, the tooltip is applied to the control and all its children.
    ''' </summary>
    Public Sub SetTooltipText(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal ByVal_s As String)
        Dim MustChange As Boolean
        Dim TheControl As Control = New Control
        TryGetControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, MustChange, TheControl)

        If MustChange Then ApplyTooltipRecursive(TheControl, ByVal_s)
    End Sub

    ''' <summary>
    ''' Returns the tooltip body set on the looked-up control, or an empty string when the lookup
    ''' fails or no tooltip is attached.
    ''' </summary>
    Public Function GetTooltipText(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass) As String
        Dim MustChange As Boolean
        Dim TheControl As Control = New Control
        TryGetControl(ByVal_NUCLEOBaseClass.MyKeyInCollection, MustChange, TheControl)

        If MustChange Then
            'Tooltip già settato
            If My.Forms.frmMDI.SuperTooltip1.GetSuperTooltip(TheControl) Is Nothing Then
                Return ""
            Else
                Return My.Forms.frmMDI.SuperTooltip1.GetSuperTooltip(TheControl).BodyText
            End If
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Sets the same SuperTooltip text on a control and, by recursion, on every descendant, so
    ''' hovering any child shows it. An empty string removes the tooltip from the whole subtree
    ''' instead.
    ''' </summary>
    Public Sub ApplyTooltipRecursive(ByVal ca As Control, ByVal ByVal_s As String)
        Dim texttooltip As SuperTooltipInfo
        Dim f As Font
        Dim bm As Bitmap
        Dim g As Graphics
        Dim sz As SizeF
        Dim c As Control

        If ByVal_s <> "" Then
            texttooltip = New SuperTooltipInfo()
            texttooltip.Color = eTooltipColor.System

            f = New Font(My.Forms.frmMDI.Font, FontStyle.Regular)

            ' A temporary 600x200 bitmap supplies a Graphics for measuring. It is disposed right
            ' after, along with the font copy.
            bm = New Bitmap(600, 200)
            g = Graphics.FromImage(bm)

            sz = New SizeF
            ' Measures with a 600-pixel layout width, so longer text wraps and grows in height
            ' instead of width.
            sz = g.MeasureString(ByVal_s, f, 600)

            g.Dispose()
            g = Nothing
            bm.Dispose()
            bm = Nothing

            f.Dispose()
            f = Nothing

            ' Adds 4 pixels to each measured dimension. For example, 123.6 x 31.2 becomes 124 x 31
            ' after CInt, giving a tooltip of 128 x 35.
            texttooltip.CustomSize = New Size(CInt(sz.Width) + 4, CInt(sz.Height) + 4)

            texttooltip.BodyText = ByVal_s
            My.Forms.frmMDI.SuperTooltip1.SetSuperTooltip(ca, texttooltip)

            ' Each child gets its own SuperTooltipInfo, built again inside the recursive call.
            For Each c In ca.Controls
                ApplyTooltipRecursive(c, ByVal_s)
            Next c
        Else

            'Annullo il Tooltip: devo annullare il testo di tooltip ricorsivamente all'interno dei figli
            My.Forms.frmMDI.SuperTooltip1.SetSuperTooltip(ca, Nothing)
            For Each c In ca.Controls
                ApplyTooltipRecursive(c, ByVal_s)
            Next c
        End If

    End Sub

#End Region 'Titolo - Testo - Stringhe - Tooltips

#Region "Grafici"

    ''' <summary>
    ''' Changes only the minimum and maximum of the first linear scale of the potentiometer cursor.
    ''' No pointer value is clamped or redrawn here.
    ''' </summary>
    Public Sub SetPotRange(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal d1 As Double, ByVal d2 As Double)
        'Cambio d1, d2 del potenziometro... Velocissimo senza disegnare
        Dim ECTPOT As Controllo_tipo_potenziometro = ControlsByKey(ByVal_NUCLEOBaseClass.MyKeyInCollection)
        ECTPOT.MyCursor.LinearScales(0).MinValue = d1
        ECTPOT.MyCursor.LinearScales(0).MaxValue = d2
        ECTPOT = Nothing
    End Sub

    ''' <summary>
    ''' Gives focus to the potentiometer container, then to its cursor. Any exception from the
    ''' lookup, cast or focus calls is only printed with SuperDebugPrint.
    ''' </summary>
    Public Sub FocusControl(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass)
        'Richiesta di reimpostare il System Focus (dopo che hanno fatto quel casino su alcuni eventi di grid altrimenti ne esco pazzo per quel maledetto arrow)
        Try
            Dim ECTPOT As Controllo_tipo_potenziometro = ControlsByKey(ByVal_NUCLEOBaseClass.MyKeyInCollection)
            ECTPOT.Focus()
            ECTPOT.MyCursor.Focus()
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turns user dragging of the InitialMode pointer on or off. A key missing from ControlsByKey
    ''' is ignored.
    ''' </summary>
    Public Sub SetPointerAllowUserChange(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal ByVal_userchange As Boolean)
        'Ho modificato lo stato di cambio d1, d2 da parte dell'utente
        If ControlsByKey.Contains(ByVal_NUCLEOBaseClass.MyKeyInCollection) Then
            CType(ControlsByKey(ByVal_NUCLEOBaseClass.MyKeyInCollection), Controllo_tipo_potenziometro).MyCursor.LinearScales(0).Pointers(CalibrationTableTools.InitialMode).AllowUserChange = ByVal_userchange
        End If
    End Sub

    ''' <summary>
    ''' Returns the InitialMode pointer value clamped to the first scale's range. For example, with
    ''' range 0..100, a value of 130 gives 100 and -5 gives 0.
    ''' </summary>
    Public Function GetClampedPointerValue(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass) As Double
        'Leggo il risultato corrente (letto dall'utente o settato a mano)
        Dim RetVal As Double = CType(ControlsByKey(ByVal_NUCLEOBaseClass.MyKeyInCollection), Controllo_tipo_potenziometro).MyCursor.LinearScales(0).Pointers(CalibrationTableTools.InitialMode).Value
        Dim d1 As Double = CType(ControlsByKey(ByVal_NUCLEOBaseClass.MyKeyInCollection), Controllo_tipo_potenziometro).MyCursor.LinearScales(0).MinValue
        Dim d2 As Double = CType(ControlsByKey(ByVal_NUCLEOBaseClass.MyKeyInCollection), Controllo_tipo_potenziometro).MyCursor.LinearScales(0).MaxValue

        If RetVal < d1 Then
            RetVal = d1
        End If
        If RetVal > d2 Then
            RetVal = d2
        End If

        ' NaN fails both comparisons above, so it reaches this point unchanged and is replaced by
        ' the minimum.
        If Double.IsNaN(RetVal) Then
            RetVal = d1
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' Puts a value on the potentiometer pointer, clamped to the limits from GetMinLimit and
    ''' GetMaxLimit rather than to the scale's own range. An in-range value draws a light green
    ''' pointer; a clamped one draws a gray pointer. The border is MidnightBlue in every case.
    ''' </summary>
    Public Sub SetPotValue(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal VarValre As Double)
        'In tutti i casi: niente valori fuori range.
        Dim mind1d2 As Double = GetMinLimit(ByVal_NUCLEOBaseClass)
        Dim maxd1d2 As Double = GetMaxLimit(ByVal_NUCLEOBaseClass)

        Dim SetVarValue As Double
        Dim colore_puntatore As Color
        Dim colore_bordo As Color

        ' Every variable type except 3 is treated as an integer: the value is rounded to a Long
        ' before the range check.
        If ByVal_NUCLEOBaseClass.DtbELFVarType <> 3 Then
            'Caso interi
            Dim RetVallong As Long

            Try
                ' If rounding throws, the value falls back to 0, which then goes through the same
                ' range checks.
                RetVallong = RoundToLong(VarValre)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                RetVallong = 0
            End Try

            ' For example, with limits -10..10, an input of 12.4 rounds to 12, is set to 10 and
            ' shown gray; 7.6 rounds to 8 and is shown light green.
            If (RetVallong >= mind1d2) And (RetVallong <= maxd1d2) Then
                SetVarValue = RetVallong
                colore_puntatore = Color.LightGreen
                colore_bordo = Color.MidnightBlue
            ElseIf RetVallong < mind1d2 Then
                SetVarValue = mind1d2
                colore_puntatore = Color.Gray
                colore_bordo = Color.MidnightBlue
            ElseIf RetVallong > maxd1d2 Then
                SetVarValue = maxd1d2
                colore_puntatore = Color.Gray
                colore_bordo = Color.MidnightBlue
            End If
        Else
            'Caso floats... Non serve il controllo: non ho cifre significative perse
            Dim RetValdouble As Double = VarValre

            ' Type 3 values are compared and stored as Double without rounding.
            If (RetValdouble >= mind1d2) And (RetValdouble <= maxd1d2) Then
                SetVarValue = RetValdouble
                colore_puntatore = Color.LightGreen
                colore_bordo = Color.MidnightBlue
            ElseIf RetValdouble < mind1d2 Then
                SetVarValue = mind1d2
                colore_puntatore = Color.Gray
                colore_bordo = Color.MidnightBlue
            ElseIf RetValdouble > maxd1d2 Then
                SetVarValue = maxd1d2
                colore_puntatore = Color.Gray
                colore_bordo = Color.MidnightBlue
            End If


        End If

        If ControlsByKey.Contains(ByVal_NUCLEOBaseClass.MyKeyInCollection) Then
            Dim ECTPOT As Controllo_tipo_potenziometro = ControlsByKey(ByVal_NUCLEOBaseClass.MyKeyInCollection)
            ' Updates the pointers only when the stored control reports the same CtrlWinKey as the
            ' key used to find it.
            If ECTPOT.CtrlWinKey = ByVal_NUCLEOBaseClass.MyKeyInCollection Then
                'aggiorno sempre tutti i valori...
                'N.B.: ho cambiato tipo invece di colore.
                ECTPOT.MyCursor.LinearScales(0).Pointers(CalibrationTableTools.InitialMode).Value = SetVarValue
                ECTPOT.MyCursor.LinearScales(0).Pointers(CalibrationTableTools.InitialMode).FillColor = New DevComponents.Instrumentation.GradientFillColor(colore_puntatore, colore_puntatore) With {.BorderColor = colore_bordo, .BorderWidth = 2}
                ' Copies the new InitialMode value onto the InitialState pointer, so both pointers
                ' show the same position.
                ECTPOT.MyCursor.LinearScales(0).Pointers(CalibrationTableTools.InitialState).Value = ECTPOT.MyCursor.LinearScales(0).Pointers(CalibrationTableTools.InitialMode).Value
            End If
            ECTPOT = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Returns the potentiometer's lower limit, taken from PotLimMinCustom_NOT_scaled. The byte
    ''' count comes from the first device's communication object for this variable. For signed,
    ''' non-float variables, the limit goes through CONV_COMP2_Limite_con_segno together with the
    ''' full mask for that many bytes.
    ''' </summary>
    Public Function GetMinLimit(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass) As Double
        Dim nbytes As Integer = AppContext.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(ByVal_NUCLEOBaseClass, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ByVal_NUCLEOBaseClass.DbMisBasePuro_get()).ElfOriented)
        Dim d1 As Double = ByVal_NUCLEOBaseClass.PotLimMinCustom_NOT_scaled

        If Not (ByVal_NUCLEOBaseClass.DtbELFVarType = 3) Then
            If IsSigned(ByVal_NUCLEOBaseClass.CustomConversionANDType) Then
                ' 256 ^ nbytes - 1 is the all-ones value for nbytes bytes, e.g. 2 bytes give 65535
                ' and 4 bytes give 4294967295.
                CONV_COMP2_Limite_con_segno(d1, CULng(256 ^ nbytes - 1))
            End If
        End If

        Return d1
    End Function

    Public Function GetMaxLimit(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass) As Double
        ' The byte count is obtained exactly as in GetMinLimit, so both limits use the same mask.
        Dim nbytes As Integer = AppContext.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(ByVal_NUCLEOBaseClass, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ByVal_NUCLEOBaseClass.DbMisBasePuro_get()).ElfOriented)
        Dim d2 As Double = ByVal_NUCLEOBaseClass.PotLimMaxCustom_NOT_scaled

        ' As in GetMinLimit, the conversion applies only to signed, non-float variables.
        If Not (ByVal_NUCLEOBaseClass.DtbELFVarType = 3) AndAlso IsSigned(ByVal_NUCLEOBaseClass.CustomConversionANDType) Then
            ' With 1 byte the mask passed is 255; with 2 bytes it is 65535.
            CONV_COMP2_Limite_con_segno(d2, CULng(256 ^ nbytes - 1))
        End If

        Return d2
    End Function

    ''' <summary>
    ''' Passes the database range, decimals and the pz, pk and uv parameters on to the gauge through
    ''' Let_Gauge_MinMaxValuesRangesUnitTicks.
    ''' </summary>
    Public Sub SetGaugeRange(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal d1 As Double, ByVal d2 As Double, ByVal nDec As Integer, ByVal pz As Double, ByVal pk As Double, ByVal uv As Double)
        'Min e max dal db... Devo aggiornare anche d1onGraph e d2onGraph.
        Dim WaveG As Controllo_tipo_Gauge = ControlsByKey(ByVal_NUCLEOBaseClass.MyKeyInCollection)

        'In caso di grafico... Aggiorna anche i lineari...
        WaveG.Divider = nDec
        ' Divider is assigned first, so it already holds nDec when the range, ticks and unit are
        ' passed on.
        WaveG.Let_Gauge_MinMaxValuesRangesUnitTicks(ByVal_NUCLEOBaseClass, d1, d2, nDec, pz, pk, uv)

    End Sub

    ''' <summary>
    ''' Forwards the new value to the gauge's Let_Gauge_Pointer_Value along with the settings
    ''' object; no clamping is done here.
    ''' </summary>
    Public Sub SetGaugePointerValue(ByVal ByVal_NUCLEOBaseClass As CtrlWinClass, ByVal varvalue As Double)
        Dim WaveG As Controllo_tipo_Gauge = ControlsByKey(ByVal_NUCLEOBaseClass.MyKeyInCollection)
        WaveG.Let_Gauge_Pointer_Value(ByVal_NUCLEOBaseClass, varvalue)
    End Sub

#End Region 'Grafici

End Class
End Namespace
