''' <summary>
''' What the communication agent (019_ECTCommAgent) serves over IPC at
''' ipc://EFIECTCOMMIPCPort/EFIECTCOMMServer and RemotableCOMMStartStopClass reaches: the members
''' its serving class implements.
''' </summary>
Public Interface RemotableCOMMInterface
    ''' <summary>
    ''' Each call crosses the process boundary, so a failed IPC call reaches the caller as an
    ''' exception rather than as a False result.
    ''' </summary>
    Function ConnectToCommunicationServer(debugfile_parameter As Boolean) As Boolean
    Function DisconnectFromCommunicationServer() As Boolean
    ''' <summary>
    ''' Every argument is passed by value, so nothing comes back through them and only the Boolean
    ''' result reports the outcome.
    ''' </summary>
    Function InitializeDevice(FullDevicePath As String, bitrate_Application As Integer, applied_bitrate_Application As Integer, lineString_Application As String, bitrate_Kernel As Integer, applied_bitrate_Kernel As Integer, lineString_Kernel As String, KernelID As Byte, ProtocolType As Byte, FrameDelay As Integer, EcuInfo As String, NewKernel As Boolean, App_Extended_CAN_Id_Flag As Boolean, Kernel_Extended_CAN_Id_Flag As Boolean, AskBaseCANId_Application As Integer, AskBaseCANId_Kernel As Integer, AnswerBaseCANId_Application As Integer, AnswerBaseCANId_Kernel As Integer, AskBaseCANId_Application_IDEFI As Integer, AskBaseCANId_Kernel_IDEFI As Integer, LSBMSB As Boolean, ForceTSAddressToMSBLSB As Boolean, ElfOriented As Boolean, AddressMapLocation As Byte, SourceName As String, SourceIDName As String, SourceIDSize As Integer, SourceIDValue As String, SourceIDAddress As ULong) As Boolean
    ''' <summary>
    ''' AgentAnswers uses this call as a probe: a returned list, whatever it contains, counts as the
    ''' agent answering.
    ''' </summary>
    Function GetCANBitRateList() As List(Of String)
    ''' <summary>
    ''' Over remoting, ByRef arguments are marshalled both ways, so isok and Address reach the
    ''' caller's variables when the call returns.
    ''' </summary>
    Function GetStaticTableStartAddress(DeviceKeyWithOrWithoutMultiDeviceId As String, ByRef isok As Boolean, ByRef Address As Long) As Boolean
    ''' <summary>
    ''' Only the arguments from hexaddress to CANRxBuffer are ByRef and carry the read results back.
    ''' The ones before them are inputs only.
    ''' </summary>
    Function ReadChannelData(ByVal CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId As String, ByVal elforiented As Boolean, ByVal statictableindex As Integer, ByVal [float] As Boolean, ByVal signed As Boolean, ByVal representationtype As Integer, ByVal format As String, ByVal g1 As Double, ByVal o1 As Double, ByVal g2 As Double, ByVal o2 As Double, ByRef hexaddress As String, ByRef singlevaluelenght As Integer, ByRef overalllenght As Integer, ByRef value As String, ByRef CANRxBuffer() As Byte) As Boolean
End Interface
