' Declares one mutable value-type structure of header fields with no methods or checks.
Namespace RecordLayouts
Friend Module HeaderModule

    Public Structure RecordHeader
        Public StartOffset As Integer
        Public EndOffset As Integer
        Public IsActive As Boolean
        Public Priority As Integer
        ''' <summary>
        ''' As a Byte, Kind holds only 0 through 255.
        ''' </summary>
        Public Kind As Byte
    End Structure

End Module
End Namespace
