' Validates and commits the CAN identifier base fields of the device editor: application and
' kernel, each toward the ECU and toward the PC. TextChanged handlers only colour a box: blue text
' when it differs from the value in DeviceDataSet, and a red background when it fails the
' bit-width and protocol checks. Leave and Return commit the edit. A box is written back through
' CanbaseECTIDEFI only if its value differs and its background is still White, so validation must
' colour the box before the commit runs. After a commit the box is reloaded from the repository,
' validated again, and passed to Formattazione.
Imports System.Drawing.Color
Imports System.Math
Imports System.Windows.Forms.Form
Imports CalneZa.StringModule
Imports CalneZa.EvneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.StringModule.TypedPrivateEncodings

Namespace DeviceEditor
Partial Friend Class frmDeviceEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' App_CAN_Id_Base_New is filled by EstrapolaDatiDaIdEstesoSingolo in TextChanged_App when the
    ''' application uses extended IDs. Formattazione compares it against App_CAN_Id_Base_Old.
    ''' </summary>
    Private App_CAN_Id_Base_Old, App_CAN_Id_Base_New As Integer
    ''' <summary>
    ''' Written by both kernel TextChanged handlers when kernel IDs are extended; within them it is
    ''' only checked against the 262143 limit.
    ''' </summary>
    Private Kernel_CAN_Id_Base_New As Integer
    ''' <summary>
    ''' Commits the application to-ECU box (VIRT1) when it holds a valid, different value, then
    ''' reloads the box from the repository so the screen and the stored data agree.
    ''' </summary>
    Public Sub Showing()

        Dim _stringa As String
        Dim _stringaPerSuperDebugPrint As Boolean
        Dim _valoreDouble As Double

        ' metto su schermo i dati coerenti

        _stringa = CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT1)
        ' The values are compared as parsed numbers rather than as text.
        _valoreDouble = ValTollerante_EsaDecSeparatori(_stringa, False)
        If _valoreDouble <> ValTollerante_EsaDecSeparatori(CanIDBaseToEcu_App.Text, False) Then
            ' Only a box left White by validation is stored; a red box skips this and is
            ' overwritten by the stored text below, so an invalid edit is discarded.
            If CanIDBaseToEcu_App.BackColor = White Then
                CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT1) = CanIDBaseToEcu_App.Text
                SetChangedflag(True)

                ' Shows the stored application base in decimal and hex: 1792 gives "1792 (0x700)".
                ' Trim removes the leading space that Str adds to positive numbers.
                CanAdrBox.Text = Trim(Str(DeviceSettingsList(DeviceKey).AskBaseCANId_Application_IDEFI)) & " (0x" & Hex(DeviceSettingsList(DeviceKey).AskBaseCANId_Application_IDEFI) & ")"
                ' Reloads the device settings so the value just stored feeds the displays and
                ' flags that depend on it.
                CaricaDeviceSettings(False)
            End If
        End If

        ' The colours are reset before revalidation, so the checks that follow start from a clean
        ' box.
        CanIDBaseToEcu_App.BackColor = White
        CanIDBaseToEcu_App.ForeColor = Black
        CanIDBaseToEcu_App.Text = CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT1)

        ' Runs validation again on the reloaded text, because assigning Text may have left colours
        ' from the old content.
        ValidateCanIDApp(True)
        TextChanged_App(True)

        ' metto anche il resto nella sua forma // QUINDI ABBIAMO QUI GIA' COERENZA NELLO SCHERMO E NEL REPOSITORY
        Formattazione()

    End Sub
    ''' <summary>
    ''' Colours the kernel to-ECU box as the user types; nothing is stored here. Storing happens in
    ''' CanIDBaseToEcu_App_Leave.
    ''' </summary>
    Private Sub CanIDBaseToEcu_Kernel_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If StartupModule.ApplicationReady Then

            Dim valoreInRegistroInesadecimale As Double
            valoreInRegistroInesadecimale = ValTollerante_EsaDecSeparatori(CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT2), False)
            Dim valoreInBoxInesadecimale As Double
            valoreInBoxInesadecimale = ValTollerante_EsaDecSeparatori(CanIDBaseToEcu_Kernel.Text, False)


            ' Blue text marks a pending edit whose number differs from the stored VIRT2 value.
            If valoreInBoxInesadecimale <> valoreInRegistroInesadecimale Then
                CanIDBaseToEcu_Kernel.ForeColor = Blue
            Else
                CanIDBaseToEcu_Kernel.ForeColor = Black
            End If

            ' Text that ValidEsa0x rejects turns red at once, with no range checks.
            If ValidEsa0x(CanIDBaseToEcu_Kernel.Text) Then
                Try
                    Dim TempValue As Integer
                    Dim valueOk As Boolean
                    Dim idFinalPart As Integer
                    Dim baseBits As Integer

                    ' CInt rounds the Double, and a value beyond Integer range throws; the Catch
                    ' below then marks the box red.
                    TempValue = CInt(ValTollerante_EsaDecSeparatori(CanIDBaseToEcu_Kernel.Text, False))

                    valueOk = True
                    baseBits = 11

                    ' With extended kernel IDs the value is split into a final part and a base.
                    ' The base may not exceed 262143, which is 2^18 - 1, and the whole ID may use
                    ' up to 29 bits instead of 11.
                    If DeviceSettingsList(DeviceKey).Kernel_Extended_CAN_Id_Flag Then
                        EstrapolaDatiDaIdEstesoSingolo(TempValue, idFinalPart, Kernel_CAN_Id_Base_New)
                        valueOk = Kernel_CAN_Id_Base_New <= 262143
                        baseBits = 29
                    Else
                        idFinalPart = TempValue

                    End If

                    ' verifico validita' rispetto al protocollo scelto
                    If valueOk Then
                        Select Case SharedVars.ECTDevicesXMLClassObj.GetLine_Kernel(DeviceDataSet)
                            Case "CAN"
                                ' On CAN with extended IDs the final part is not range-checked
                                ' here, leaving only the 29-bit limit below. With 11-bit IDs the
                                ' 0..65535 test is weaker than the 2^11 limit applied later.
                                valueOk = ((baseBits = 29) Or (idFinalPart >= 0 And idFinalPart <= 65535))
                            Case "ETHERNET"
                                valueOk = (idFinalPart >= 0 And idFinalPart <= 65535)
                            Case "K-LINE"
                                ' K-LINE accepts a final part from 0 to 255, so 0x100 (256) is
                                ' red.
                                valueOk = (idFinalPart >= 0 And idFinalPart <= 255)
                            ' For any other line type valueOk stays as computed above, so only the
                            ' bit-width limit applies.
                            Case Else
                                ' niente
                        End Select
                    End If

                    ' Or evaluates both sides. With 11 bits, 2047 passes and 2048 fails; with 29
                    ' bits, 0x1FFFFFFF (536870911) is the largest accepted value.
                    If valueOk = False Or TempValue >= 2 ^ baseBits Then
                        CanIDBaseToEcu_Kernel.BackColor = Red
                    Else
                        CanIDBaseToEcu_Kernel.BackColor = White
                    End If
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    CanIDBaseToEcu_Kernel.BackColor = Red
                End Try
            Else
                CanIDBaseToEcu_Kernel.BackColor = Red
            End If
        End If
        ' Formattazione runs even before ApplicationReady, after any colours set above.
        Formattazione()
    End Sub


    Private Sub CanIDBaseToEcu_Kernel_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Leave and Return are ignored until the window has loaded (ApplicationReady), so nothing reaches the
        ' repository before then.
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If
        ' Routes to the shared commit routine, the same one Return uses.
        Call CanIDBaseToEcu_App_Leave()
    End Sub

    Private Sub CanIDBaseToEcu_Kernel_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs)
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If
        ' Only Return commits; every other key is left to normal text editing.
        Dim Keycode As Short = eventArgs.KeyCode
        If Keycode = System.Windows.Forms.Keys.Return Then
            Call CanIDBaseToEcu_App_Leave()
        End If
    End Sub

    ''' <summary>
    ''' Commits the kernel to-ECU box (VIRT2) on the same rule as Showing: different value and White
    ''' background. Unlike Showing, it does not refresh CanAdrBox.
    ''' </summary>
    Public Sub CanIDBaseToEcu_App_Leave()

        Dim _stringa As String
        Dim _stringaPerSuperDebugPrint As Boolean
        Dim _valoreDouble As Double

        ' metto su schermo i dati coerenti
        _stringa = CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT2)
        _valoreDouble = ValTollerante_EsaDecSeparatori(_stringa, False)
        If _valoreDouble <> ValTollerante_EsaDecSeparatori(CanIDBaseToEcu_Kernel.Text, False) Then
            ' A red box is not stored; the reload below replaces it with the repository text.
            If CanIDBaseToEcu_Kernel.BackColor = White Then
                CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT2) = CanIDBaseToEcu_Kernel.Text
                SetChangedflag(True)
                CaricaDeviceSettings(False)
            End If
        End If

        CanIDBaseToEcu_Kernel.BackColor = White
        CanIDBaseToEcu_Kernel.ForeColor = Black
        ' The stored text is trimmed before display, so surrounding spaces never reach the box.
        CanIDBaseToEcu_Kernel.Text = CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT2).Trim()

        ' The range and ID checks run both before and after Formattazione, so the colours they set
        ' are the ones left on screen.
        ControlloEstremi_Kernel(True)
        ValidateCanIDKernel(True)
        Formattazione()

        ControlloEstremi_Kernel(True)
        ValidateCanIDKernel(True)

        ' metto anche il resto nella sua forma // QUINDI ABBIAMO QUI GIA' COERENZA NELLO SCHERMO E NEL REPOSITORY
        Formattazione()

    End Sub

    ''' <summary>
    ''' Applies cross-field colouring after the per-box checks. Because it runs last in each
    ''' handler, it can turn a box red that validation had made White. Only the application
    ''' CAN/ETHERNET branch has an effect; K-LINE and the kernel cases do nothing.
    ''' </summary>
    Public Sub Formattazione()

        ' metto anche il resto nella sua forma // QUINDI ABBIAMO QUI GIA' COERENZA NELLO SCHERMO E NEL REPOSITORY
        Select Case SharedVars.ECTDevicesXMLClassObj.GetLine_App(DeviceDataSet)
            Case "CAN", "ETHERNET"
                If DeviceSettingsList(DeviceKey).App_Extended_CAN_Id_Flag Then
                    ' With extended application IDs, a base that differs from the stored old base
                    ' marks both application boxes red, which also blocks their commit.
                    If (App_CAN_Id_Base_New <> App_CAN_Id_Base_Old) Then
                        CanIDBaseToEcu_App.BackColor = Red
                        CanIDBaseToPC_App.BackColor = Red
                    End If
                End If
            Case "K-LINE"
            Case Else
        End Select

        Select Case SharedVars.ECTDevicesXMLClassObj.GetLine_Kernel(DeviceDataSet)
            Case "CAN", "ETHERNET"

            Case "K-LINE"

            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Same checks as the kernel to-ECU handler, applied to the kernel to-PC box and compared with
    ''' VIRT4.
    ''' </summary>
    Private Sub CanIDBaseToPC_Kernel_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        If StartupModule.ApplicationReady Then

            Dim valoreInRegistroInesadecimale As Double
            valoreInRegistroInesadecimale = ValTollerante_EsaDecSeparatori(CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT4), False)
            Dim valoreInBoxInesadecimale As Double
            valoreInBoxInesadecimale = ValTollerante_EsaDecSeparatori(CanIDBaseToPC_Kernel.Text, False)


            If valoreInBoxInesadecimale <> valoreInRegistroInesadecimale Then
                CanIDBaseToPC_Kernel.ForeColor = Blue
            Else
                CanIDBaseToPC_Kernel.ForeColor = Black
            End If

            If ValidEsa0x(CanIDBaseToPC_Kernel.Text) Then
                Try
                    Dim TempValue As Integer
                    Dim valueOk As Boolean
                    Dim idFinalPart As Integer
                    Dim baseBits As Integer

                    TempValue = CInt(ValTollerante_EsaDecSeparatori(CanIDBaseToPC_Kernel.Text, False))

                    valueOk = True
                    baseBits = 11

                    If DeviceSettingsList(DeviceKey).Kernel_Extended_CAN_Id_Flag Then
                        EstrapolaDatiDaIdEstesoSingolo(TempValue, idFinalPart, Kernel_CAN_Id_Base_New)
                        valueOk = Kernel_CAN_Id_Base_New <= 262143
                        baseBits = 29
                    Else
                        idFinalPart = TempValue

                    End If

                    ' verifico validita' rispetto al protocollo scelto
                    If valueOk Then
                        Select Case SharedVars.ECTDevicesXMLClassObj.GetLine_Kernel(DeviceDataSet)
                            Case "CAN"
                                valueOk = ((baseBits = 29) Or (idFinalPart >= 0 And idFinalPart <= 65535))
                            Case "ETHERNET"
                                valueOk = (idFinalPart >= 0 And idFinalPart <= 65535)
                            Case "K-LINE"
                                valueOk = (idFinalPart >= 0 And idFinalPart <= 255)
                            Case Else
                                ' niente
                        End Select
                    End If

                    ' With 11 bits, 2048 and above is red; with 29 bits the limit is 2^29 =
                    ' 536870912.
                    If valueOk = False Or TempValue >= 2 ^ baseBits Then
                        CanIDBaseToPC_Kernel.BackColor = Red
                    Else
                        CanIDBaseToPC_Kernel.BackColor = White
                    End If
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    CanIDBaseToPC_Kernel.BackColor = Red
                End Try
            Else
                CanIDBaseToPC_Kernel.BackColor = Red
            End If
        End If
        Formattazione()
    End Sub


    Private Sub CanIDBaseToPC_Kernel_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If
        ' Leaving the box commits through CanIDBaseToPC_Kernel_App_Leave, as Return does.
        Call CanIDBaseToPC_Kernel_App_Leave()
    End Sub

    Private Sub CanIDBaseToPC_Kernel_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs)
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If
        Dim Keycode As Short = eventArgs.KeyCode
        If Keycode = System.Windows.Forms.Keys.Return Then
            Call CanIDBaseToPC_Kernel_App_Leave()
        End If
    End Sub
    ''' <summary>
    ''' Commits the kernel to-PC box (VIRT4) if it holds a valid, different value, then reloads and
    ''' revalidates it like the to-ECU routine.
    ''' </summary>
    Public Sub CanIDBaseToPC_Kernel_App_Leave()

        Dim _stringa As String
        Dim _stringaPerSuperDebugPrint As Boolean
        Dim _valoreDouble As Double

        ' metto su schermo i dati coerenti
        _stringa = CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT4)
        _valoreDouble = ValTollerante_EsaDecSeparatori(_stringa, False)
        If _valoreDouble <> ValTollerante_EsaDecSeparatori(CanIDBaseToPC_Kernel.Text, False) Then
            ' Only a White box is written back; an invalid entry is replaced by the stored value
            ' below.
            If CanIDBaseToPC_Kernel.BackColor = White Then
                CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT4) = CanIDBaseToPC_Kernel.Text
                SetChangedflag(True)
                CaricaDeviceSettings(False)
            End If
        End If

        CanIDBaseToPC_Kernel.BackColor = White
        CanIDBaseToPC_Kernel.ForeColor = Black
        CanIDBaseToPC_Kernel.Text = CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT4).Trim()

        ControlloEstremi_Kernel(True)
        ValidateCanIDKernel(True)
        Formattazione()

        ControlloEstremi_Kernel(True)
        ValidateCanIDKernel(True)

        ' metto anche il resto nella sua forma // QUINDI ABBIAMO QUI GIA' COERENZA NELLO SCHERMO E NEL REPOSITORY
        Formattazione()

    End Sub


    ''' <summary>
    ''' Colours the application to-PC box first, then revalidates the application to-ECU box.
    ''' Formattazione runs last so its cross-field red overrides both.
    ''' </summary>
    Private Sub CanIDBaseToPC_App_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If
        TextChanged_App(True)
        ValidateCanIDApp(True)
        Formattazione()
    End Sub

    ''' <summary>
    ''' Validates the application to-PC box (VIRT3). For CAN/ETHERNET it checks the bit width and
    ''' that it differs from the to-ECU box; for K-LINE it checks the byte range. Any other line
    ''' type leaves the colours unchanged. Perform_Draw set to False skips Formattazione, so the
    ''' caller can run it once after several checks.
    ''' </summary>
    Public Sub TextChanged_App(Optional ByVal Perform_Draw As Boolean = True)
        Dim Value_app, Value_to_commpare As Double

        '/////////////////////////////////////////
        ' black and red logic
        '/////////////////////////////////////////
        Select Case SharedVars.ECTDevicesXMLClassObj.GetLine_App(DeviceDataSet)
            Case "CAN", "ETHERNET"
                Dim App_Can_Id_dec As Integer


                ' logica di ingresso
                Value_app = ValTollerante_EsaDecSeparatori(CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT3), False)
                Value_to_commpare = ValTollerante_EsaDecSeparatori(CanIDBaseToPC_App.Text, False)

                ' Blue text means the box differs numerically from the stored VIRT3 value.
                If Value_app <> Value_to_commpare Then
                    CanIDBaseToPC_App.ForeColor = Blue
                Else
                    CanIDBaseToPC_App.ForeColor = Black
                End If

                If ValidEsa0x(CanIDBaseToPC_App.Text) Then
                    Try
                        Dim TempValue As Integer
                        Dim valueOk As Boolean

                        TempValue = CInt(ValTollerante_EsaDecSeparatori(CanIDBaseToPC_App.Text, False))

                        valueOk = True
                        Dim baseBits As Integer = 11

                        ' Extended IDs split the value and cap the base at 262143, as in the
                        ' kernel handlers. No protocol-specific range is applied in this branch.
                        If DeviceSettingsList(DeviceKey).App_Extended_CAN_Id_Flag Then
                            EstrapolaDatiDaIdEstesoSingolo(TempValue, App_Can_Id_dec, App_CAN_Id_Base_New)
                            valueOk = App_CAN_Id_Base_New <= 262143
                            baseBits = 29
                        Else
                            App_Can_Id_dec = TempValue
                        End If

                        ' 11-bit IDs must be below 2048; extended ones must be below 2^29.
                        If valueOk = False Or TempValue >= 2 ^ baseBits Then
                            CanIDBaseToPC_App.BackColor = Red
                        Else
                            CanIDBaseToPC_App.BackColor = White
                        End If
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        CanIDBaseToPC_App.BackColor = Red
                    End Try

                    ' The to-PC ID must not equal the to-ECU ID. This is an exact text match, so
                    ' "0x700" and "0X700" are not caught here.
                    If CanIDBaseToEcu_App.Text = CanIDBaseToPC_App.Text Then
                        CanIDBaseToPC_App.BackColor = Red
                    End If
                Else
                    CanIDBaseToPC_App.BackColor = Red
                End If
            Case "K-LINE"

                ' logica di ingresso
                Value_app = ValTollerante_EsaDecSeparatori(CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT3), False)
                Value_to_commpare = ValTollerante_EsaDecSeparatori(CanIDBaseToPC_App.Text, False)

                If Value_app <> Value_to_commpare Then
                    CanIDBaseToPC_App.ForeColor = Blue
                Else
                    CanIDBaseToPC_App.ForeColor = Black
                End If


                If ValidEsa0x(CanIDBaseToPC_App.Text) Then
                    Try
                        Dim TextValue As String
                        Dim valueOk As Boolean

                        TextValue = CanIDBaseToPC_App.Text
                        valueOk = True

                        If ValidEsa0x(TextValue) Then
                            ' More than four characters is rejected by length alone: "0x1F"
                            ' passes, while "0x100" is red.
                            If Len(TextValue) > 4 Then
                                valueOk = False
                            Else
                                Dim TempValue As Integer
                                TempValue = CInt(ValEsa(TextValue))
                                ' Unlike the kernel K-LINE check, 0 is rejected here, so only
                                ' values 1 to 255 pass.
                                valueOk = TempValue > 0 And TempValue <= 255
                            End If
                        End If

                        ' This comparison trims and uppercases both sides, so case and spacing
                        ' differences still count as a clash.
                        If CanIDBaseToEcu_App.Text.Trim.ToUpper() = CanIDBaseToPC_App.Text.Trim.ToUpper Then
                            ' ptrebbe coincidere con la risposta del driver ECU
                            valueOk = False
                        End If

                        If ValidEsa0x(CanIDBaseToPC_App.Text) And valueOk Then
                            CanIDBaseToPC_App.BackColor = White
                        Else
                            CanIDBaseToPC_App.BackColor = Red
                        End If
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        CanIDBaseToPC_App.BackColor = Red
                    End Try
                    ' Repeats the exact text check after the Try, so a clash stays red even if the
                    ' Catch path ran.
                    If CanIDBaseToEcu_App.Text = CanIDBaseToPC_App.Text Then
                        CanIDBaseToPC_App.BackColor = Red
                    End If
                Else
                    CanIDBaseToPC_App.BackColor = Red
                End If

            Case Else

        End Select

        If Perform_Draw Then
            Formattazione()
        End If

    End Sub


    ''' <summary>
    ''' Return commits the application to-PC box through CanIdAppUpdate, the same call made on
    ''' Leave.
    ''' </summary>
    Private Sub CanIDBaseToPC_App_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs)
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If
        Dim Keycode As Short = eventArgs.KeyCode
        If Keycode = System.Windows.Forms.Keys.Return Then
            CanIdAppUpdate()
        End If
    End Sub


    ''' <summary>
    ''' Leaving the box triggers the same commit; both paths are ignored until ApplicationReady is
    ''' set.
    ''' </summary>
    Private Sub CanIDBaseToPC_App_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If
        CanIdAppUpdate()
    End Sub

End Class
End Namespace
