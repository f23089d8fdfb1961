''' <summary>
''' Numbers as the devices hold them: bytes and bits of raw values, two's complement, byte order,
''' and comparisons with a tolerance.
''' </summary>
Public Module MathModule

    Public Enum DirezioniCOnfronto
        Maggiore = 1
        Minore = 2
        MAGGIORE_RISPETTOA = Maggiore
        MINORE_RISPETTOA = Minore
    End Enum

    ''' <summary>The largest raw value of nBytes bytes, 256^nBytes - 1.</summary>
    Public Function MAXINTERO(ByVal nBytes As Integer) As ULong
        If nBytes >= 8 Then Return ULong.MaxValue
        If nBytes <= 0 Then Return 0UL
        Return (1UL << (8 * nBytes)) - 1UL
    End Function

    ''' <summary>value, but never more than limit.</summary>
    Public Function LimitaIntegerA(ByVal limit As Integer, ByVal value As Integer) As Integer
        Return Math.Min(value, limit)
    End Function

    Public Function MaxOfInt(ByVal first As Integer, ByVal second As Integer) As Integer
        Return Math.Max(first, second)
    End Function

    Public Function MinOfInt(ByVal first As Integer, ByVal second As Integer) As Integer
        Return Math.Min(first, second)
    End Function

    Public Function MaxOfDouble(ByVal first As Double, ByVal second As Double) As Double
        Return Math.Max(first, second)
    End Function

    Public Function MinOfDouble(ByVal first As Double, ByVal second As Double) As Double
        Return Math.Min(first, second)
    End Function

    ''' <summary>1 for True, 0 for False.</summary>
    Public Function BoolToInt01(ByVal value As Boolean) As Integer
        Return If(value, 1, 0)
    End Function

    ''' <summary>
    ''' value brought into first..last by wrapping round: with 8 and 14, 15 gives 8 again, so a
    ''' running count cycles through the range.
    ''' </summary>
    Public Function NumeroDaAaB(ByVal first As Integer, ByVal last As Integer, ByVal value As Integer) As Integer
        Dim span As Integer = last - first + 1
        Return first + (((value - first) Mod span) + span) Mod span
    End Function

    ''' <summary>False for 0, True for any other value: the reverse of BoolToInt01.</summary>
    Public Function Int01ToBool(ByVal value As Integer) As Boolean
        Return value <> 0
    End Function

    ''' <summary>1 for True, 0 for False, as the settings store a flag.</summary>
    Public Function TrueToOne(ByVal value As Boolean) As Integer
        Return BoolToInt01(value)
    End Function

    ''' <summary>The whole part of value, toward zero.</summary>
    Public Function DoubleToInt32(ByVal value As Double) As Integer
        Return CInt(Math.Truncate(value))
    End Function

    Public Sub swap(ByRef first As Double, ByRef second As Double)
        Dim temp As Double = first
        first = second
        second = temp
    End Sub

    ''' <summary>True when the two values differ by no more than tolerance.</summary>
    Public Function uguaglianzaTollerante(ByVal first As Double, ByVal second As Double, ByVal tolerance As Double) As Boolean
        Return Math.Abs(first - second) <= tolerance
    End Function

    ''' <summary>
    ''' True when value is above (Maggiore) or below (Minore) reference by more than tolerance.
    ''' </summary>
    Public Function confrontoTollerante(ByVal value As Double, ByVal direction As DirezioniCOnfronto, ByVal reference As Double, ByVal tolerance As Double) As Boolean
        If direction = DirezioniCOnfronto.Maggiore Then Return value > reference + tolerance
        Return value < reference - tolerance
    End Function

    ''' <summary>
    ''' Reads an unsigned raw value of fullScale + 1 steps as two's complement: a value above
    ''' half of fullScale becomes negative. 65535 with a 16-bit full scale becomes -1.
    ''' </summary>
    Public Sub CONV_COMP2_Limite_con_segno(ByRef value As Double, ByVal fullScale As ULong)
        If value > fullScale \ 2UL Then value = value - (CDbl(fullScale) + 1)
    End Sub

    ''' <summary>
    ''' The reverse of CONV_COMP2_Limite_con_segno: a negative value becomes its two's complement
    ''' in nBytes bytes (up to 7), so -1 with 2 bytes becomes 65535. Other values are kept.
    ''' </summary>
    Public Sub CONV_COMP2_INVERSA_seCCA(ByRef value As Long, ByVal nBytes As Integer)
        If value < 0 AndAlso nBytes < 8 Then value = value + CLng(MAXINTERO(nBytes)) + 1
    End Sub

    ''' <summary>The bytes as one unsigned number, the byte at index 0 the least significant.</summary>
    Public Function CalcolavaloreDaArray(ByVal bytes() As Byte) As ULong
        Dim result As ULong = 0
        For i As Integer = Math.Min(bytes.Length, 8) - 1 To 0 Step -1
            result = (result << 8) Or bytes(i)
        Next
        Return result
    End Function

    ''' <summary>The 16-bit word at offset; lsbMsb True when its low byte comes first.</summary>
    Public Function ValoreIndianoWord(ByVal data() As Byte, ByVal offset As Integer, ByVal lsbMsb As Boolean) As Integer
        If lsbMsb Then Return data(offset) + 256 * data(offset + 1)
        Return data(offset) * 256 + data(offset + 1)
    End Function

    ''' <summary>
    ''' An IEEE float of nBytes (4 or 8) from the start of buffer; lsbMsb True when its low byte
    ''' comes first. ok is False, and the result 0, for any other size.
    ''' </summary>
    Public Function GeneralReadFloatDataFromBuffer(ByVal buffer() As Byte, ByVal nBytes As Integer, ByVal lsbMsb As Boolean, ByRef ok As Boolean) As Double
        ok = (nBytes = 4 OrElse nBytes = 8) AndAlso buffer IsNot Nothing AndAlso buffer.Length >= nBytes
        If Not ok Then Return 0
        Dim bytes(nBytes - 1) As Byte
        Array.Copy(buffer, bytes, nBytes)
        If lsbMsb <> BitConverter.IsLittleEndian Then Array.Reverse(bytes)
        If nBytes = 4 Then Return BitConverter.ToSingle(bytes, 0)
        Return BitConverter.ToDouble(bytes, 0)
    End Function

    ''' <summary>True when bit number bit (0 the lowest) of value is set.</summary>
    Public Function bit_on(ByVal value As ULong, ByVal bit As Byte) As Boolean
        Return ((value >> bit) And 1UL) = 1UL
    End Function

    Public Sub Setta_Bit_on(ByRef value As ULong, ByVal bit As Byte)
        value = value Or (1UL << bit)
    End Sub

    Public Sub Setta_Bit_off(ByRef value As ULong, ByVal bit As Byte)
        value = value And Not (1UL << bit)
    End Sub

    ''' <summary>
    ''' The bits fromBit to toBit of value, shifted down to bit 0. With signed, the highest of
    ''' them is the sign.
    ''' </summary>
    Public Function valore_dei_bit(ByVal value As ULong, ByVal fromBit As Integer, ByVal toBit As Integer, ByVal signed As Boolean) As Long
        Dim width As Integer = toBit - fromBit + 1
        Dim mask As ULong = If(width >= 64, ULong.MaxValue, (1UL << width) - 1UL)
        Dim field As ULong = (value >> fromBit) And mask
        If signed AndAlso width < 64 AndAlso bit_on(field, CByte(width - 1)) Then Return CLng(field) - (1L << width)
        Return CLng(field And &H7FFFFFFFFFFFFFFFUL)
    End Function

    ''' <summary>
    ''' A bit field of at most one byte that may spill from firstByte into the next byte:
    ''' firstByte holds bits 0 to 7 and nextByte bits 8 to 15, whatever the device's byte order
    ''' (lsbMsb), since both bytes come in address order.
    ''' </summary>
    Public Function valore_dei_bit_integer(ByVal firstByte As Byte, ByVal nextByte As Byte, ByVal fromBit As Integer, ByVal toBit As Integer, ByVal lsbMsb As Boolean) As Integer
        Return CInt(valore_dei_bit(CULng(firstByte) Or (CULng(nextByte) << 8), fromBit, toBit, False))
    End Function

    ''' <summary>The divisor that the ZN1 code of a limit stands for, 10^ZN1.</summary>
    Public Function common_mult_zn1(ByVal zn1 As Double) As Double
        Return 10 ^ zn1
    End Function

    ''' <summary>
    ''' A limit read from the device: raw times its full scale, over 10^ZN1 times ZN2 (1 when ZN2
    ''' is 0).
    ''' </summary>
    Private Function ScaledLimit(ByVal raw As Double, ByVal fullScale As Double, ByVal zn1 As Double, ByVal zn2 As Double) As Double
        If zn2 = 0 Then zn2 = 1
        Return raw * fullScale / (common_mult_zn1(zn1) * zn2)
    End Function

    Public Function MinUpdate(ByVal raw As Double, ByVal fullScale As Double, ByVal zn1 As Double, ByVal zn2 As Double) As Double
        Return ScaledLimit(raw, fullScale, zn1, zn2)
    End Function

    Public Function MaxUpdate(ByVal raw As Double, ByVal fullScale As Double, ByVal zn1 As Double, ByVal zn2 As Double) As Double
        Return ScaledLimit(raw, fullScale, zn1, zn2)
    End Function

    Public Function TnomUpdate(ByVal raw As Double, ByVal fullScale As Double, ByVal zn1 As Double, ByVal zn2 As Double) As Double
        Return ScaledLimit(raw, fullScale, zn1, zn2)
    End Function

End Module
