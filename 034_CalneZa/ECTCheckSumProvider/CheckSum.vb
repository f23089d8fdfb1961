''' <summary>
''' The checksum of a calibration table, kept in the table itself by its Type 10 value (its
''' SubType names the kind). The two checksum bytes are left out of the computation, so a stored
''' checksum can be checked and rewritten in place. The result is two bytes, low byte first.
''' </summary>
Public Class CheckSum

    ''' <summary>The kinds of checksum, as the SubType column stores them (0 is no checksum).</summary>
    Public Enum CheckSumTypeId As UShort
        ''' <summary>XOR of the table's 16-bit words, low byte first.</summary>
        XorCheckSum = 1
        ''' <summary>Sum of the table's bytes, kept to 16 bits.</summary>
        BootloaderAndOtherStuff = 2
    End Enum

    ''' <summary>A checksum kind and the name the device editor lists it under.</summary>
    Public Structure CheckSumType
        Public Name As String
        Public Type As CheckSumTypeId
    End Structure

    Private Const CheckSumLength As Integer = 2

    ''' <summary>Fills Types with every checksum kind and returns how many there are.</summary>
    Public Function GetCheckSumTypes(ByRef Types() As CheckSumType) As Integer
        Dim ids() As CheckSumTypeId = CType([Enum].GetValues(GetType(CheckSumTypeId)), CheckSumTypeId())
        ReDim Types(ids.Length - 1)
        For i As Integer = 0 To ids.Length - 1
            Types(i).Name = ids(i).ToString()
            Types(i).Type = ids(i)
        Next
        Return ids.Length
    End Function

    ''' <summary>
    ''' Computes the checksum of Buffer, whose checksum bytes start at CheckSumPosition, into
    ''' CheckSumBytes (low byte first) and CheckSumValue. False, with CheckSumValue -1, for an
    ''' unknown kind or a position whose two bytes do not lie inside the buffer.
    ''' </summary>
    Public Function CalculateCheckSum(ByVal TypeId As CheckSumTypeId, ByVal Buffer() As Byte, ByVal CheckSumPosition As Integer, ByRef CheckSumBytes() As Byte, ByRef CheckSumValue As Integer) As Boolean
        CheckSumValue = -1
        If Buffer Is Nothing OrElse CheckSumPosition < 0 OrElse CheckSumPosition + CheckSumLength > Buffer.Length Then Return False
        Dim result As Integer = 0
        Select Case TypeId
            Case CheckSumTypeId.XorCheckSum
                For i As Integer = 0 To Buffer.Length - 1
                    If Not IsCheckSumByte(i, CheckSumPosition) Then result = result Xor (CInt(Buffer(i)) << (8 * (i Mod 2)))
                Next
            Case CheckSumTypeId.BootloaderAndOtherStuff
                For i As Integer = 0 To Buffer.Length - 1
                    If Not IsCheckSumByte(i, CheckSumPosition) Then result = (result + Buffer(i)) And &HFFFF
                Next
            Case Else
                Return False
        End Select
        CheckSumBytes = New Byte() {CByte(result And &HFF), CByte(result >> 8)}
        CheckSumValue = result
        Return True
    End Function

    Private Shared Function IsCheckSumByte(ByVal index As Integer, ByVal CheckSumPosition As Integer) As Boolean
        Return index >= CheckSumPosition AndAlso index < CheckSumPosition + CheckSumLength
    End Function

End Class
