Namespace Global.ECTCheckSumProvider
    ''' <summary>
    ''' The checksum of a calibration table (its descriptor's SubType names the kind, byte_inizio
    ''' where the checksum sits). The table's bytes are summed with the checksum's own bytes left
    ''' out: XorCheckSum gives one byte, the XOR of the bytes; the other kinds two bytes, the 16-bit
    ''' sum of the bytes, low byte first.
    ''' </summary>
    Public Class CheckSum

        Public Enum CheckSumTypeId
            XorCheckSum = 0
            BootloaderAndOtherStuff = 1
        End Enum

        ''' <summary>
        ''' False, with errorCode 1, when the checksum position lies outside the buffer.
        ''' </summary>
        Public Function CalculateCheckSum(ByVal kind As CheckSumTypeId, ByVal buffer() As Byte, ByVal checksumOffset As Integer, ByRef checksum() As Byte, ByRef errorCode As Integer) As Boolean
            Dim size As Integer = If(kind = CheckSumTypeId.XorCheckSum, 1, 2)
            errorCode = 0
            If buffer Is Nothing OrElse checksumOffset < 0 OrElse checksumOffset + size > buffer.Length Then
                errorCode = 1
                Return False
            End If
            Dim total As Integer = 0
            For i As Integer = 0 To buffer.Length - 1
                If i >= checksumOffset AndAlso i < checksumOffset + size Then Continue For
                If kind = CheckSumTypeId.XorCheckSum Then total = total Xor buffer(i) Else total = (total + buffer(i)) And &HFFFF
            Next
            If size = 1 Then
                checksum = New Byte() {CByte(total)}
            Else
                checksum = New Byte() {CByte(total And &HFF), CByte(total >> 8)}
            End If
            Return True
        End Function

    End Class
End Namespace
