' A user control that lets a device variable be edited in engineering units through an integer
' slider, converting in both directions through the first device's communication object.
' SetSlidingFreedomMinMaxDouble sets the slider range and SetSlidingFreedomValueDouble places the
' value; GetSlidingFreedomValueDouble reads it back in engineering units. Keyboard and wheel
' handlers step the value, and ValueChanging cancels large user jumps while SliderPNEpermetted is
' True. Code-driven changes clear that flag first, so they are never cancelled.
' SetWindowIndexAndControlKey must run before the first user change, because ValueChanging looks
' up its limit by ControlKey.
Imports CalneZa

Namespace MelriZa
Public Class Controllo_SliderDouble

    Public Event SD_MySlider_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event SD_MySlider_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    Public Event SD_MySlider_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Last engineering value passed to SetSlidingFreedomValueDouble; the slider holds only its raw
    ''' equivalent.
    ''' </summary>
    Private MyRealValueSD As Double
    Private MyMaxSD As Double
    Private MyMinSD As Double
    Private MyNumRegisters As Integer
    ''' <summary>
    ''' Enables the jump limit in ValueChanging; it is False during every code-driven change.
    ''' </summary>
    Private SliderPNEpermetted As Boolean

    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' The limit stays off until SetSlidingFreedomValueDouble first runs, so earlier user drags
        ' are not capped.
        SliderPNEpermetted = False
        ' Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent().


    End Sub

    ''' <summary>
    ''' Returns False if the raw range overflows or cannot be applied; when only Maximum fails, the
    ''' new Minimum is already on the slider.
    ''' </summary>
    Public Function SetSlidingFreedomMinMaxDouble(ByVal contro As TalvaLor.CtrlWinClass) As Boolean

        Dim MyOldTempValIngegneristico As Ulong
        Dim MyOldTempValLongdoubleBin As Ulong

        Dim MyTempValIngegneristico As Double
        Dim MyTempValLongdoubleBin As Double

        ' Custom limits are narrowed to the database limits, never widened.
        MyMinSD = contro.Custom_TEXTCONTROL_LimMinimum_ING_scaled
        MyMaxSD = contro.Custom_TEXTCONTROL_LimMaximum_ING_scaled

        If MyMinSD < contro.DtbLimMinimum_ING_scaled Then
            MyMinSD = contro.DtbLimMinimum_ING_scaled
        End If

        'FORCE MIN-MAX
        If MyMaxSD > contro.DtbLimMaximum_ING_scaled Then
            MyMaxSD = contro.DtbLimMaximum_ING_scaled
        End If
        ' Width of the raw variable in bytes; it sets both the fallback range and how Segnato
        ' reads raw values.
        MyNumRegisters = AppContext.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(contro, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(contro.DbMisBasePuro_get).ElfOriented)

        ' Both limits zero means no usable range, so the full raw range of the variable is used.
        ' Example, unsigned with 2 bytes: minBIN = 0, MaxBIN = 256^2 - 1 = 65535.
        If (MyMinSD = 0 And MyMaxSD = 0) Then
            Dim minBIN As Ulong = 0
            Dim MaxBIN As Ulong = 0
            ' 256 ^ n is a Double, and the conversion to ULong can overflow for wide variables.
            ' When it does, the function returns False.
            Try
                If IsSigned(contro.CustomConversionANDType) Then
                    minBIN = (256 ^ MyNumRegisters) / 2
                    MaxBIN = ((256 ^ MyNumRegisters) / 2) - 1
                Else
                    minBIN = 0
                    MaxBIN = (256 ^ MyNumRegisters) - 1
                End If
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                SetSlidingFreedomMinMaxDouble = False
                Exit Function
            End Try

            ' The fallback raw bounds go back to engineering units so the conversion below handles
            ' both cases alike.
            MyMinSD = AppContext.AppContext.Devices(0).ECTCommObj.Bintoing_X(minBIN, contro)
            MyMaxSD = AppContext.AppContext.Devices(0).ECTCommObj.Bintoing_X(MaxBIN, contro)
        End If
        ' Each bound goes engineering to raw, then through Segnato with the byte width and
        ' signedness, giving the integer the slider uses.
        MyOldTempValIngegneristico = AppContext.AppContext.Devices(0).ECTCommObj.Ingtobin_X(MyMinSD, contro, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(contro.DbMisBasePuro_get).ElfOriented)
        MyTempValIngegneristico = Segnato(MyOldTempValIngegneristico, MyNumRegisters, IsSigned(contro.CustomConversionANDType))
        MyOldTempValLongdoubleBin = AppContext.AppContext.Devices(0).ECTCommObj.Ingtobin_X(MyMaxSD, contro, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(contro.DbMisBasePuro_get).ElfOriented)
        MyTempValLongdoubleBin = Segnato(MyOldTempValLongdoubleBin, MyNumRegisters, IsSigned(contro.CustomConversionANDType))
        ' Bounds past these limits are rejected before the slider is touched.
        If MyTempValLongdoubleBin > 2147483462 Or MyTempValIngegneristico < -2147483648 Then
            SetSlidingFreedomMinMaxDouble = False
            Exit Function
        End If
        Try
            MySlider.Minimum = MyTempValIngegneristico
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            SetSlidingFreedomMinMaxDouble = False
            Exit Function
        End Try
        Try
            MySlider.Maximum = MyTempValLongdoubleBin
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            SetSlidingFreedomMinMaxDouble = False
            Exit Function
        End Try
        SetSlidingFreedomMinMaxDouble = True
    End Function

    ''' <summary>
    ''' Converts the value like the bounds and places it with the jump limit off; an out-of-range
    ''' value is swallowed, leaving the slider where it was while MyRealValueSD already holds the
    ''' new value.
    ''' </summary>
    Public Sub SetSlidingFreedomValueDouble(ByVal contro As TalvaLor.CtrlWinClass, ByVal in_value As Double)
        Dim MyOldTempValBin As Ulong
        Dim MyTempValNew As Double

        MyRealValueSD = in_value
        MyOldTempValBin = AppContext.AppContext.Devices(0).ECTCommObj.Ingtobin_X(MyRealValueSD, contro, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(contro.DbMisBasePuro_get).ElfOriented)
        MyTempValNew = Segnato(MyOldTempValBin, AppContext.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(contro, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(contro.DbMisBasePuro_get).ElfOriented), IsSigned(contro.CustomConversionANDType))
        SliderPNEpermetted = False
        Try
            MySlider.Value = MyTempValNew
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        SliderPNEpermetted = True
    End Sub
    ''' <summary>
    ''' Reverse path: the raw slider position goes through ForcePositive and then Bintoing_X.
    ''' </summary>
    Public Function GetSlidingFreedomValueDouble(ByVal contro As TalvaLor.CtrlWinClass) As Double
        Dim SliderValue As Double = MySlider.Value
        Dim BinValue As Ulong = AppContext.AppContext.Devices(0).ECTCommObj.ForcePositive(SliderValue, contro)
        GetSlidingFreedomValueDouble = AppContext.AppContext.Devices(0).ECTCommObj.Bintoing_X(BinValue, contro)
    End Function
    ''' <summary>
    ''' Raw slider position with no conversion.
    ''' </summary>
    Public Function GetSlidingFreedomValueBin() As Double
        GetSlidingFreedomValueBin = MySlider.Value
    End Function

    Private Sub TheSlider_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MySlider.GotFocus
        RaiseEvent SD_MySlider_GotFocus(sender, e)

    End Sub

    ''' <summary>
    ''' Modifier flags occupy the high word of KeyData, so key is nonzero when Shift, Ctrl or Alt is
    ''' held, selecting the big step.
    ''' </summary>
    Private Sub TheSlider_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MySlider.KeyDown
        ' Key handling can be removed if not wanted. 
        ' This adds increment/decrement functionalities to support keyboard
        Dim key As Integer = e.KeyData \ &H10000 ' Find which modifier keys are pressed
        Select Case e.KeyCode
            Case Keys.Add, Keys.Oemplus
                incrementa(key)
            Case Keys.Subtract, Keys.OemMinus
                decrementa(key)
        End Select

    End Sub

    ''' <summary>
    ''' Step is 1, or with a modifier 1% of the range, at least 1. Example: range 0..1000 gives 10;
    ''' range 0..50 gives 0.5, which rounds to 0 in an Integer and is raised to 1.
    ''' </summary>
    Sub incrementa(ByVal shift As Integer)
        Dim step1 As Integer = 1
        ' Decide between normal and jump steps according to shift
        If shift <> 0 Then
            step1 = (CLng(MySlider.Maximum) - MySlider.Minimum) / 100 'big step changed from 25 to 100 because too big
            If step1 < 1 Then step1 = 1
        End If
        ' Increment without exceeding range
        If CLng(MySlider.Value) + step1 <= MySlider.Maximum Then
            ' Jump limit off, so a 1% step is not cancelled when the allowed jump is smaller.
            SliderPNEpermetted = False
            MySlider.Value += step1
            SliderPNEpermetted = True
        End If
    End Sub
    ''' <summary>
    ''' Mirror of incrementa toward Minimum.
    ''' </summary>
    Sub decrementa(ByVal shift As Integer)
        Dim step1 As Integer = 1
        ' Decide between normal and jump steps according to shift
        If shift <> 0 Then
            step1 = (CLng(MySlider.Maximum) - MySlider.Minimum) / 100 'big step changed from 25 to 100 because too big
            If step1 < 1 Then step1 = 1
        End If
        ' Decrement without exceeding range
        If CLng(MySlider.Value) - step1 >= MySlider.Minimum Then
            SliderPNEpermetted = False
            MySlider.Value -= step1
            SliderPNEpermetted = True
        End If
    End Sub

    Private Sub TheSlider_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MySlider.KeyPress
        RaiseEvent SD_MySlider_KeyPress(sender, e)
    End Sub

    Private Sub TheSlider_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MySlider.MouseDown
        ' Middle click is reported to the host as a carriage-return key press, like Enter.
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            Dim evento As New KeyPressEventArgs(ControlChars.Cr)
            RaiseEvent SD_MySlider_KeyPress(sender, evento)
        End If
    End Sub

    ''' <summary>
    ''' Each wheel notch moves one step whatever the size of Delta; Shift selects the big step.
    ''' </summary>
    Private Sub TheSlider_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MySlider.MouseWheel
        Dim shift As Boolean = My.Computer.Keyboard.ShiftKeyDown
        Dim key As Integer = 0
        If shift Then key = 1
        ' Changes the value in a slider by wheel rotation
        If e.Delta > 0 Then
            incrementa(key)
        ElseIf e.Delta < 0 Then
            decrementa(key)
        End If
    End Sub

    ''' <summary>
    ''' Forwarded for every change, including those made by code.
    ''' </summary>
    Private Sub TheSlider_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MySlider.ValueChanged
        RaiseEvent SD_MySlider_ValueChanged(sender, e)
    End Sub


    Private Sub TheSlider_ValueChanging(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.CancelIntValueEventArgs) Handles MySlider.ValueChanging
        If SliderPNEpermetted Then
            ' Looks up the configured maximum change percentage for this control through
            ' ControlKey.
            Dim MyPercent As Double = 100 / App.DeviceStatus.CalibrationTools.FindControlByKey(ControlKey, False).SliderMaximumPercentageChange
            ' Allowed jump is range * percentage / 100. Example: range 0..1000, percentage 5:
            ' MyPercent = 20, jump = 50, so dragging from 100 to 160 is cancelled and 100 to 140
            ' passes.
            Dim jump As Long = (CLng(MySlider.Maximum) - MySlider.Minimum) / MyPercent
            If jump < 1 Then jump = 1
            If Math.Abs(CLng(e.NewValue) - MySlider.Value) > jump Then
                ' Big change. Avoid it.
                e.Cancel = True

            End If
        End If
    End Sub

    ''' <summary>
    ''' The window and the key of the control (CtrlWinClass.MyKeyInCollection) this slider edits.
    ''' </summary>
    Public WindowIndex As Integer
    ''' <summary>
    ''' Used by ValueChanging to find this control's settings.
    ''' </summary>
    Public ControlKey As String

    Public Sub SetWindowIndexAndControlKey(ByVal index As Integer, ByVal key As String)
        WindowIndex = index
        ControlKey = key
    End Sub

End Class
End Namespace
