Namespace Global.CalneZa

''' <summary>
''' What the tools know of one device (one DEVICE\*.XML, with or without a multi-device key): its
''' name and path, CAN identifiers, lines and bit rates, static-table address, ELF source and the
''' variable memory map. Callers name it CalneZa.DeviceMapClass (GallaNor.DeviceMapClass before).
''' </summary>
<Serializable()>
Public Class DeviceMapClass
    Implements ICloneable

    Public Enum AddressMapLocationEnumeration As Integer
        noElfINFO_ADDR = 0
        PrgOnElf_ADDR = 2
    End Enum

    Private _fullPath As String = ""
    Private _path As String = ""
    Private _extendedName As String = ""
    Private _deviceKey As String = ""
    Private _multiDeviceSpec As String = ""
    Private _spok(30) As String
    Private _memoryMap As DataTable

    Public StaticTableStartAddress As New AddressS
    Public StRequestedLocation As Integer
    Public AddressMapLocation As AddressMapLocationEnumeration
    Public ElfOriented As Boolean
    Public ElfIsFullyValidated As Boolean
    Public DescriptorsAreValidated As Boolean
    Public LSBMSB As Boolean
    Public ForceTSAddressToMSBLSB As Boolean
    Public CpVersion As Integer
    Public ProtocolType As Integer
    Public KernelID As Integer
    Public FrameDelay As Integer
    Public EcuInfo As String = ""
    Public NewKernel As Boolean

    Public AskBaseCANId_Application As Long
    Public AnswerBaseCANId_Application As Long
    Public AskBaseCANId_Kernel As Long
    Public AnswerBaseCANId_Kernel As Long
    Public AskBaseCANId_Application_IDEFI As Integer
    Public AskBaseCANId_Kernel_IDEFI As Integer
    Public DB_AskBaseCANId_Application As Long
    Public DB_AnswerBaseCANId_Application As Long
    Public DB_AskBaseCANId_Kernel As Long
    Public DB_AnswerBaseCANId_Kernel As Long
    Public App_Extended_CAN_Id_Flag As Boolean
    Public Kernel_Extended_CAN_Id_Flag As Boolean
    Public Extended_CAN_Id_MS18BITS_Application As Long
    Public Extended_CAN_Id_MS18BITS_Kernel_ToECU As Long
    Public Extended_CAN_Id_MS18BITS_Kernel_ToPC As Long

    Public LineString_Application As String = ""
    Public LineString_Kernel As String = ""
    Public LineState_Application As Boolean
    Public LIneState_Kernel As Boolean
    Public BitRate_Application As Integer
    Public BitRate_Kernel As Integer
    Public BitRateState_Application As Boolean
    Public BitRateState_Kernel As Boolean
    Public Applied_BitRate_Application As Integer
    Public Applied_BitRate_Kernel As Integer

    Public SourceName As String = ""
    Public SourceIDName As String = ""
    Public SourceIDSize As Integer
    Public SourceIDValue As String = ""
    Public SourceIDAddress As ULong
    Public SourceError As Integer
    Public SourceErrorText As String = ""
    Public DevIDVar_AllMyChannelsAreWorking As Boolean = True

    ''' <summary>
    ''' Takes the device file path: folder\NAME[#KEY][.REST].XML. The device name is NAME, the key
    ''' NAME#KEY (or NAME), the extended name the file name without extension.
    ''' </summary>
    Public Sub SetDevice(ByVal DeviceFullPath As String)
        _fullPath = DeviceFullPath
        _path = System.IO.Path.GetDirectoryName(DeviceFullPath)
        _extendedName = System.IO.Path.GetFileNameWithoutExtension(DeviceFullPath)
        _deviceKey = Split(_extendedName, ".")(0).ToUpper
        Dim k As Integer = _deviceKey.IndexOf("#"c)
        _multiDeviceSpec = If(k >= 0, _deviceKey.Substring(k + 1), "")
    End Sub

    Public Function GetDevicename() As String
        Dim k As Integer = _deviceKey.IndexOf("#"c)
        Return If(k >= 0, _deviceKey.Substring(0, k), _deviceKey)
    End Function

    Public Function GetDevicepath() As String
        Return _path
    End Function

    Public Function GetDeviceExtendedName() As String
        Return _extendedName
    End Function

    Public Function GetDeviceFileFullRealPathWITHMultiDeviceID() As String
        Return _fullPath
    End Function

    ''' <summary>The device file itself: the path without the #KEY of a multi-device.</summary>
    Public Function GetDeviceFileFullRealPathWithOUTMultiDeviceID() As String
        If _multiDeviceSpec = "" Then Return _fullPath
        Return System.IO.Path.Combine(_path, _extendedName.Remove(GetDevicename().Length, _multiDeviceSpec.Length + 1) & System.IO.Path.GetExtension(_fullPath))
    End Function

    Public Function GetMultiDeviceSpec() As String
        Return _multiDeviceSpec
    End Function

    Public Function GetDeviceKeyWithOrWithoutMultiDeviceId() As String
        Return _deviceKey
    End Function

    Public Function GetSpok() As String()
        Return CType(_spok.Clone(), String())
    End Function

    Public Sub SetSpok(ByVal Spok() As String)
        _spok = If(Spok Is Nothing, New String() {}, CType(Spok.Clone(), String()))
    End Sub

    ''' <summary>Bytes of an address in a 6-byte static-table entry (address, size, type).</summary>
    Public Function GetStaticTableAddressSize() As Integer
        Return 4
    End Function

    ''' <summary>Keeps the ELF variables (table Variable: name, address, byteSize) of the device dataset.</summary>
    Public Sub EFIDtbLoadMemoryMap(ByVal MyDataSet As DataSet, ByVal DeviceIsEncrypted As Boolean)
        _memoryMap = Nothing
        If MyDataSet IsNot Nothing AndAlso MyDataSet.Tables.Contains("Variable") Then
            _memoryMap = MyDataSet.Tables("Variable").Copy()
        End If
    End Sub

    ''' <summary>
    ''' Looks a variable up in the memory map: Index gets its row (-1 when missing), Address its
    ''' address, Size its bytes and ElfAddress its address in the ELF.
    ''' </summary>
    Public Sub GetVariableMapAT(ByVal Name As String, ByVal TableName As String, ByVal Descriptor As String,
                                ByRef Index As Integer, ByRef Address As Long, ByRef Size As Integer, ByRef ElfAddress As Long)
        Index = -1
        If _memoryMap Is Nothing Then Exit Sub
        For i As Integer = 0 To _memoryMap.Rows.Count - 1
            Dim r As DataRow = _memoryMap.Rows(i)
            If String.Equals(CStr(r("name")), Name, StringComparison.OrdinalIgnoreCase) Then
                Index = i
                Address = CLng(Val(r("address")))
                Size = CInt(Val(r("byteSize")))
                ElfAddress = Address
                Exit Sub
            End If
        Next
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim c As DeviceMapClass = CType(MemberwiseClone(), DeviceMapClass)
        c.StaticTableStartAddress = CType(StaticTableStartAddress.Clone(), AddressS)
        c._spok = CType(_spok.Clone(), String())
        Return c
    End Function
End Class

''' <summary>Where a device's static table is read (DeviceMapClass.StRequestedLocation): the tools ask for local data, 0.</summary>
Public Enum StLocationEnum
    ST_LOCAL_DATA = 0
End Enum
End Namespace
