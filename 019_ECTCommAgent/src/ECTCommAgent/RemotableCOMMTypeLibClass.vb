' Exposes communication-server operations to remote tools through a MarshalByRefObject that
' implements the shared remotable interface. ConnectToCommunicationServer fills m_ECTServerNode,
' starts the server on its first node and initializes communication; the other methods then work
' through that first node's communication object. InitializeDevice registers a device map under a
' device key, and GetStaticTableStartAddress and ReadChannelData later look the device up by that
' same key. ReadChannelData resolves a variable's address, reads its bytes over CAN and turns them
' into hex, binary, string or scaled numeric text. DisconnectFromCommunicationServer closes the
' first node's communication.
Option Explicit On

Imports GallaNor
Imports CalneZa
Imports TalvaLor


Namespace ECTCommAgent


    Public Class RemotableCOMMTypeLibClass
        Inherits MarshalByRefObject
        Implements GallaNor.RemotableCOMMInterface

        ''' <summary>
        ''' Server nodes, of which only element 0 is ever read. Until ConnectToCommunicationServer
        ''' has stored a non-empty list, every method that touches it fails on that index. Most
        ''' methods catch the failure and return False or log it, but ReadChannelData has no Try, so
        ''' the exception reaches the caller.
        ''' </summary>
        Dim m_ECTServerNode As List(Of ECTServerNode)

        Public Sub New()

            MyBase.New()

            m_ECTServerNode = New List(Of ECTServerNode)

        End Sub

        ''' <summary>
        ''' Replaces the node list with the result of GetIps, which is the only place
        ''' debugfile_parameter is used. It then calls InizializzaVariabiliComunicazioneParallela on
        ''' the first node and starts and initializes the server. An empty list from GetIps throws
        ''' at index 0, is logged in the Catch and gives False.
        ''' </summary>
        Function ConnectToCommunicationServer(debugfile_parameter As Boolean) As Boolean Implements GallaNor.RemotableCOMMInterface.ConnectToCommunicationServer

            Try

                m_ECTServerNode = New List(Of ECTServerNode)

                m_ECTServerNode = GetIps(debugfile_parameter)

                m_ECTServerNode(0).ECTCommObj.InizializzaVariabiliComunicazioneParallela()

                Dim res As Boolean
                res = Connect2CommunicationServer()

                ' A False result from the server is logged here and exceptions are logged in the
                ' Catch with their message. Both paths end in False.
                If Not res Then
                    Call SendDebugMessage(53, "Error while trying to init communication")
                End If

                Return res

            Catch ex As Exception
                Call SendDebugMessage(53, "Error while trying to connect to communication server:" & ex.Message)
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Launches the server first, then returns the result of SCO_InitComunicazione with the
        ''' name "ECTCommAgent". Any exception from either step becomes False without logging, so
        ''' the caller does the reporting.
        ''' </summary>
        Private Function Connect2CommunicationServer() As Boolean

            Try

                'attivo il server
                m_ECTServerNode(0).ECTCommObj.LanciaServer()

                Return m_ECTServerNode(0).ECTCommObj.SCO_InitComunicazione("ECTCommAgent")

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Delegates closing to the first node, and any exception, including having no node at all,
        ''' becomes False.
        ''' </summary>
        Private Function CloseCommunicationWithCommServer() As Boolean

            Try

                Return m_ECTServerNode(0).CloseCommunicationWithTheNode()

            Catch ex As Exception
                Return False
            End Try

        End Function

        Function DisconnectFromCommunicationServer() As Boolean Implements GallaNor.RemotableCOMMInterface.DisconnectFromCommunicationServer
            Return CloseCommunicationWithCommServer()
        End Function

        ''' <summary>
        ''' Copies every parameter into a new DeviceMapClass, with line and bit-rate states forced
        ''' to True. It stores the map in the first node's DevIDVAR under the key derived from
        ''' FullDevicePath. Only an exception gives False.
        ''' </summary>
        Function InitializeDevice(FullDevicePath As String, _
                                    bitrate_Application As Integer, _
                                    applied_bitrate_Application As Integer, _
                                    lineString_Application As String, _
                                    bitrate_Kernel As Integer, _
                                    applied_bitrate_Kernel As Integer, _
                                    lineString_Kernel As String, _
                                    KernelID As Byte, _
                                    ProtocolType As Byte, _
                                    FrameDelay As Integer, _
                                    EcuInfo As String, _
                                    NewKernel As Boolean, _
                                    App_Extended_CAN_Id_Flag As Boolean, _
                                    Kernel_Extended_CAN_Id_Flag As Boolean, _
                                    AskBaseCANId_Application As Integer, _
                                    AskBaseCANId_Kernel As Integer, _
                                    AnswerBaseCANId_Application As Integer, _
                                    AnswerBaseCANId_Kernel As Integer, _
                                    AskBaseCANId_Application_IDEFI As Integer, _
                                    AskBaseCANId_Kernel_IDEFI As Integer, _
                                    LSBMSB As Boolean, _
                                    ForceTSAddressToMSBLSB As Boolean, _
                                    ElfOriented As Boolean, _
                                    AddressMapLocation As Byte, _
                                    SourceName As String, _
                                    SourceIDName As String, _
                                    SourceIDSize As Integer, _
                                    SourceIDValue As String, _
                                    SourceIDAddress As ULong) As Boolean Implements GallaNor.RemotableCOMMInterface.InitializeDevice

            Try

                Dim dev1 As DeviceMapClass
                dev1 = New DeviceMapClass

                dev1.SetDevice(FullDevicePath)

                Dim x_k As String
                ' The other methods look the device up in DevIDVAR with
                ' DeviceKeyWithOrWithoutMultiDeviceId, so callers must pass this same key back to
                ' find the entry.
                x_k = dev1.GetDeviceKeyWithOrWithoutMultiDeviceId

                dev1.StRequestedLocation = StLocationEnum.ST_LOCAL_DATA

                dev1.LineState_Application = True
                dev1.LIneState_Kernel = True   'per compatibilità, se non è presente il kernel questi campi sono comunque significativi

                dev1.BitRate_Application = bitrate_Application
                dev1.BitRate_Kernel = bitrate_Kernel

                dev1.BitRateState_Application = True     'per compatibilità, se non è presente il kernel questi campi sono comunque significativi
                dev1.BitRateState_Kernel = True     'per compatibilità, se non è presente il kernel questi campi sono comunque significativi

                dev1.Applied_BitRate_Application = applied_bitrate_Application
                dev1.Applied_BitRate_Kernel = applied_bitrate_Kernel

                dev1.LineString_Application = lineString_Application
                dev1.LineString_Kernel = lineString_Kernel
                dev1.KernelID = KernelID
                dev1.ProtocolType = ProtocolType
                dev1.FrameDelay = FrameDelay

                dev1.EcuInfo = EcuInfo

                dev1.NewKernel = NewKernel

                dev1.App_Extended_CAN_Id_Flag = App_Extended_CAN_Id_Flag
                dev1.Kernel_Extended_CAN_Id_Flag = Kernel_Extended_CAN_Id_Flag
                dev1.AskBaseCANId_Application = AskBaseCANId_Application
                dev1.AskBaseCANId_Kernel = AskBaseCANId_Kernel
                dev1.AnswerBaseCANId_Application = AnswerBaseCANId_Application
                dev1.AnswerBaseCANId_Kernel = AnswerBaseCANId_Kernel
                'GESTIONE LSEF ESTESA
                dev1.AskBaseCANId_Application_IDEFI = AskBaseCANId_Application_IDEFI
                dev1.AskBaseCANId_Kernel_IDEFI = AskBaseCANId_Kernel_IDEFI

                'GESTIONE LSEF ESTESA
                dev1.LSBMSB = LSBMSB
                dev1.ForceTSAddressToMSBLSB = ForceTSAddressToMSBLSB
                dev1.ElfOriented = ElfOriented
                dev1.AddressMapLocation = AddressMapLocation
                dev1.SourceName = SourceName
                dev1.SourceIDName = SourceIDName
                dev1.SourceIDSize = SourceIDSize
                dev1.SourceIDValue = SourceIDValue
                dev1.SourceIDAddress = SourceIDAddress

                ' A key that is already present keeps its first map and the call still returns
                ' True. Calling again with new settings for the same device therefore does not
                ' replace what is stored.
                If Not m_ECTServerNode(0).ECTCommObj.DevIDVAR.ContainsKey(x_k) Then
                    Call m_ECTServerNode(0).ECTCommObj.DevIDVAR.Add(x_k, dev1)
                End If

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function


        ''' <summary>
        ''' Fills a fresh list through the shared SCO_GetCANBitRateList. It does not use
        ''' m_ECTServerNode, so it works before any connection.
        ''' </summary>
        Function GetCANBitRateList() As List(Of String) Implements GallaNor.RemotableCOMMInterface.GetCANBitRateList

            Dim mylist As New List(Of String)

            TalvaLor.EvneZa.SCO_GetCANBitRateList(mylist)

            Return mylist

        End Function

        ''' <summary>
        ''' Returns True whenever the query completes, even for an invalid address; validity is
        ''' reported in isok and the address in Address. Both are reset first, so an exception
        ''' leaves isok False and Address 0 alongside the False result.
        ''' </summary>
        Function GetStaticTableStartAddress(DeviceKeyWithOrWithoutMultiDeviceId As String, _
                                            ByRef isok As Boolean, _
                                            ByRef Address As Long) As Boolean Implements GallaNor.RemotableCOMMInterface.GetStaticTableStartAddress

            isok = False
            Address = 0

            Try

                Dim temp11 As AddressS
                temp11 = New AddressS

                temp11 = m_ECTServerNode(0).ECTCommObj.SCO_Get_Indirizzo_Inizio_Tab_Statica(True, DeviceKeyWithOrWithoutMultiDeviceId, False, True)

                Address = CLng(temp11.ReadOnlyAddressValue)

                isok = temp11.IsOK

                Return True

            Catch
                Return False
            End Try

        End Function


        ''' <summary>
        ''' Builds a CtrlWinClass describing the variable and resolves its address, either from
        ''' hexaddress when ELF-oriented or through the communication object. It then reads the
        ''' bytes with SCO_ReadDataCAN into CANRxBuffer and turns them into value according to
        ''' representationtype. hexaddress and overalllenght are both inputs and outputs.
        ''' </summary>
        Function ReadChannelData(ByVal CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId As String, _
                                   ByVal elforiented As Boolean, _
                                   ByVal statictableindex As Integer, _
                                   ByVal [float] As Boolean, _
                                   ByVal signed As Boolean, _
                                   ByVal representationtype As Integer, _
                                   ByVal format As String, _
                                   ByVal g1 As Double, _
                                   ByVal o1 As Double, _
                                   ByVal g2 As Double, _
                                   ByVal o2 As Double, _
                                   ByRef hexaddress As String, _
                                   ByRef singlevaluelenght As Integer, _
                                   ByRef overalllenght As Integer, _
                                   ByRef value As String, _
                                   ByRef CANRxBuffer() As Byte) As Boolean Implements GallaNor.RemotableCOMMInterface.ReadChannelData


            Dim myctrlwin As New CtrlWinClass

            Dim bintoing_X As ULong = 0
            Dim res4 As Integer
            Dim issigned As Boolean


            myctrlwin.DbMisBasePuro_set(CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId)

            ' float takes precedence over signed: float and signed both True give type 3, signed
            ' alone gives 2 and neither gives 1.
            If [float] Then
                myctrlwin.DtbELFVarType = 3
            ElseIf signed Then
                myctrlwin.DtbELFVarType = 2
            Else
                myctrlwin.DtbELFVarType = 1
            End If

            myctrlwin.VarAddressAndSize.VarSource.Type = ECTConst.AddressType._api_Type_RealIndirect
            myctrlwin.VarAddressAndSize.VarSource.StaticTableIndex = statictableindex

            If elforiented Then

                ' A blank hexaddress resets the source. Otherwise the hex text is parsed with
                ' ValEsa, and overalllenght becomes both the designed and the custom size.
                If Trim(hexaddress) = "" Then
                    myctrlwin.VarAddressAndSize.VarSource.Initialize()
                Else
                    myctrlwin.VarAddressAndSize.VarSource.FullAddressProperty(True).SetAddress(ValEsa(hexaddress))
                    myctrlwin.VarAddressAndSize.VarSource.VariableDesignedSize(True) = overalllenght
                    myctrlwin.VarAddressAndSize.VarSource.CustomSize(True) = myctrlwin.VarAddressAndSize.VarSource.VariableDesignedSize(True)
                End If

                'ho gia' definito con cella C/C++ dello Studio
                Dim temp11 As New AddressS
                ' The static table start is only checked for validity here. If it is not OK, the
                ' source is reset just as for a blank hexaddress.
                temp11 = m_ECTServerNode(0).ECTCommObj.SCO_Get_Indirizzo_Inizio_Tab_Statica(True, CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId, False, True)

                If Not temp11.IsOK Then
                    myctrlwin.VarAddressAndSize.VarSource.Initialize()
                End If

            Else
                ' Resets the device's stored static table start before
                ' SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2 resolves myctrlwin's
                ' address. This lookup needs the key registered by InitializeDevice.
                m_ECTServerNode(0).ECTCommObj.DevIDVAR.Item(CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId).StaticTableStartAddress.Initialize()
                Call m_ECTServerNode(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(True, myctrlwin)
            End If

            ' An unresolved address is not treated as an error: the caller gets True with "#"
            ' markers and a zero length, and no read is attempted.
            If Not myctrlwin.VarAddressAndSize.VarSource.FullAddressProperty(True).IsOK Then
                hexaddress = "#"
                value = "#"
                overalllenght = 0
                Return True
            End If

            Dim x As String

            ' From here on, hexaddress and overalllenght report the resolved address and designed
            ' size, overwriting what the caller passed in.
            hexaddress = "0x" & FixedSizeAddressHex(myctrlwin.VarAddressAndSize.VarSource.FullAddressProperty(True).ReadOnlyAddressValue, 4)
            overalllenght = myctrlwin.VarAddressAndSize.VarSource.VariableDesignedSize(True)

            ' Shrinks CANRxBuffer to zero elements (upper bound -1), so no bytes from an earlier
            ' call remain when SCO_ReadDataCAN receives it.
            ReDim Preserve CANRxBuffer(-1)

            m_ECTServerNode(0).ECTCommObj.SCO_ReadDataCAN(True, CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId, _
                                                    myctrlwin.VarAddressAndSize.VarSource.FullAddressProperty(True).ReadOnlyAddressValue, _
                                                    myctrlwin.VarAddressAndSize.VarSource.VariableDesignedSize(True), _
                                                    res4, _
                                                    bintoing_X, _
                                                    CANRxBuffer)

            ' The hex, binary and string forms all start from FromOneBasedByteArrayToHexString
            ' over the designed size. Only representationtype 1280 passes the device's LSBMSB
            ' setting; 512, 768 and 1024 pass False.
            If representationtype = 1280 Then

                x = FromOneBasedByteArrayToHexString(myctrlwin.VarAddressAndSize.VarSource.VariableDesignedSize(True), m_ECTServerNode(0).ECTCommObj.DevIDVAR.Item(CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId).LSBMSB, CANRxBuffer)
                value = "0x" & x

            ElseIf representationtype = 512 Then

                x = FromOneBasedByteArrayToHexString(myctrlwin.VarAddressAndSize.VarSource.VariableDesignedSize(True), False, CANRxBuffer)
                value = "0x" & x

            ElseIf representationtype = 768 Then

                x = FromOneBasedByteArrayToHexString(myctrlwin.VarAddressAndSize.VarSource.VariableDesignedSize(True), False, CANRxBuffer)
                ' Turns the hex digits into binary text with BIN_FROM_HEX, with no 0x prefix.
                value = BIN_FROM_HEX(x)

            ElseIf representationtype = 1024 Then

                x = FromOneBasedByteArrayToHexString(myctrlwin.VarAddressAndSize.VarSource.VariableDesignedSize(True), False, CANRxBuffer)
                ' Converts the hex text into a string of the designed size with STRING_FROM_HEX.
                value = STRING_FROM_HEX(x, myctrlwin.VarAddressAndSize.VarSource.VariableDesignedSize(True))

            Else

                Dim ing_X As Double

                ' Floats are decoded from the buffer only for sizes 4 and 8, using the device's
                ' byte order. Any other size yields 0 before scaling.
                If myctrlwin.DtbELFVarType = 3 Then

                    Select Case myctrlwin.VarAddressAndSize.VarSource.VariableDesignedSize(True)
                        'Legge il dato REALE dalla CDB
                        Case 4, 8 'GESTIONE VARIABILI RTE IN LSEF ESTESA
                            ing_X = GeneralReadFloatDataFromBuffer(CANRxBuffer, myctrlwin.VarAddressAndSize.VarSource.VariableDesignedSize(True), m_ECTServerNode(0).ECTCommObj.DevIDVAR.Item(CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId).LSBMSB, issigned)
                        Case Else
                            'non dovrebbe succedere mai
                            ing_X = 0
                    End Select
                    Dim myscaleconverter As ScaleConverter
                    ' Both numeric branches scale with g1, o1, g2 and o2 and format the result
                    ' with the caller's format string.
                    myscaleconverter = New ScaleConverter(g1, o1, g2, o2, 1, 0, 1, 0, 0, 0, 0)
                    ing_X = myscaleconverter.IngOrigToScaledIng_X_Single(CSng(ing_X))
                    value = VB6_Formatxx(ing_X, format)

                Else

                    Dim myscaleconverter As ScaleConverter
                    myscaleconverter = New ScaleConverter(g1, o1, g2, o2, 1, 0, 1, 0, 0, 0, 0)
                    ' Integer values use bintoing_X, which starts at 0 and is passed to
                    ' SCO_ReadDataCAN, together with the designed size and a flag that is True
                    ' only when representationtype is 256.
                    ing_X = myscaleconverter.Bintoing_X(bintoing_X, myctrlwin.VarAddressAndSize.VarSource.VariableDesignedSize(True), representationtype = 256)
                    value = VB6_Formatxx(ing_X, format)

                End If

            End If

            ' Every return in this method reports True, so failures surface only as exceptions
            ' from the calls above.
            Return True

        End Function

    End Class
End Namespace
