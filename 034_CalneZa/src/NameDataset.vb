''' <summary>
''' Holds the state of one dataset taken from an XML extraction: its name, file date, type, checksum
''' state and bytes, two device flags, a completeness flag and a DataSet of results. Name is trimmed
''' and uppercased when set and again when read, and GetName needs SetName to have run first,
''' because Name starts as Nothing. GetData and SetData both go through DataSet.Copy, so the
''' instance and its callers each hold their own copy of the results. Lock and UnLock share
''' LockFlag: Lock returns False while the flag is set and otherwise sets it and returns True, and
''' IsBusy reports it.
''' </summary>
Public Class NameDataset
    Private Name As String
    Private XMLFileDate As Date
    Private XMLType As Integer
    Private ChecksumExists As Boolean
    Private ChecksumResult As Boolean
    Private Checksum_b1_value As Byte
    Private Checksum_b2_value As Byte
    Private DeviceIsEncryptedFlag As Boolean
    Private DeviceIsPPFlag As Boolean
    Private _data As DataSet = New DataSet   'dataset dal senso americano perche' contiene i risultati dell*estrazione xml
    Private FullyDefined As Boolean = False
    Private LockFlag As Boolean = False


    Public Function GetFullyDefined() As Boolean
        Return FullyDefined
    End Function

    Public Sub SetFullyDefined(ByVal FullyDefined_in As Boolean)
        FullyDefined = FullyDefined_in
    End Sub

    Public Function IsBusy() As Boolean
        Return LockFlag
    End Function

    Public Function Lock() As Boolean
        If LockFlag Then
            Return False        'flag non accordato
        End If
        LockFlag = True
        Return True
    End Function

    Public Sub UnLock()
        LockFlag = False
    End Sub

    Public Function GetName() As String
        Return Name.Trim.ToUpper
    End Function
    Public Sub SetName(ByVal name_in As String)
        Name = name_in.Trim.ToUpper
    End Sub

    Public Function GetXMLFileDate() As Date
        Return XMLFileDate
    End Function

    Public Sub SetXMLFileDate(ByVal XMLFileDate_in As Date)
        XMLFileDate = XMLFileDate_in
    End Sub

    Public Function GetXMLType() As Integer
        Return XMLType
    End Function

    Public Sub SetXMLType(ByVal XMLType_in As Integer)
        XMLType = XMLType_in
    End Sub

    Public Function GetChecksumExists() As Boolean
        Return ChecksumExists
    End Function

    Public Sub SetChecksumExists(ByVal ChecksumExists_in As Boolean)
        ChecksumExists = ChecksumExists_in
    End Sub

    Public Function GetChecksumResult() As Boolean
        Return ChecksumResult
    End Function

    Public Sub SetChecksumResult(ByVal ChecksumResult_in As Boolean)
        ChecksumResult = ChecksumResult_in
    End Sub

    Public Function GetChecksum_b1_value() As Byte
        Return Checksum_b1_value
    End Function

    Public Sub SetChecksum_b1_value(ByVal Checksum_b1_value_in As Byte)
        Checksum_b1_value = Checksum_b1_value_in
    End Sub

    Public Function GetChecksum_b2_value() As Byte
        Return Checksum_b2_value
    End Function

    Public Sub SetChecksum_b2_value(ByVal Checksum_b2_value_in As Byte)
        Checksum_b2_value = Checksum_b2_value_in
    End Sub

    Public Function GetDeviceIsEncryptedFlag() As Boolean
        Return DeviceIsEncryptedFlag
    End Function

    Public Sub SetDeviceIsEncryptedFlag(ByVal DeviceIsEncryptedFlag_in As Boolean)
        DeviceIsEncryptedFlag = DeviceIsEncryptedFlag_in
    End Sub

    Public Function GetDeviceIsPPFlag() As Boolean
        Return DeviceIsPPFlag
    End Function

    Public Sub SetDeviceIsPPFlag(ByVal DeviceIsPPFlag_in As Boolean)
        DeviceIsPPFlag = DeviceIsPPFlag_in
    End Sub

    Public Function GetData() As DataSet
        Return _data.Copy
    End Function

    Public Sub SetData(ByVal Data_in As DataSet)
        _data = New DataSet
        _data = Data_in.Copy
    End Sub
End Class
