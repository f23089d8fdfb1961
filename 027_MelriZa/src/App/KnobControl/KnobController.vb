' Links the application to an external device with six knob value slots, and keeps the knob
' controls (tipo 6) of the loaded windows in step with the device variables they are bound to.
' HandleKnobLinkState opens or closes the link depending on IsEnabled, IsCommunicating and whether
' any window shows an active knob. The link is a NetComm.Host TCP server when ConnectionMode is 1,
' and the main form's serial port otherwise. PollSerialPort then fills the shared _channelValues
' or _wordValues and sets IsDataValid, either from TCP frames stored by the DataReceived handler
' or from a query-and-reply exchange on the serial port; when IsEnabled is False it reads the six
' values from device memory instead. ConvertKnobToRaw and StoreKnobRaw translate between stored
' slot values and scaled values. The range routines and BuildKnobConfigString derive limits and
' steps from each control's byte size, sign and scaling, and BuildKnobConfigString feeds the
' configuration that SendHandshake sends.
Option Explicit On

Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.MathModule
Imports CalneZa.EvneZa
Imports CalneZa.StringModule
Imports TalvaLor
Imports TalvaLor.CommToECUBaseClass
Imports TalvaLor.ECUSharedResources
Imports TalvaLor.ECUBaseClass

Imports System.IO.Ports
Imports TalvaLor.ECUtechnicalData
Imports MelriZaCommon

Namespace App.KnobControl
''' <summary>
''' Module-level state is shared by every caller and nothing here locks it; the TCP handlers below
''' write _receivedFrame and _replyReceived from NetComm.Host events while PollSerialPort reads
''' them.
''' </summary>
Module KnobController

    ''' <summary>
    ''' Slots 1 to 6 hold the six knob values. PollSerialPort stores one byte per slot for
    ''' DeviceType 1, one UInt32 per slot for DeviceType 2, and byte 1 of each memory read when
    ''' IsEnabled is False. ConvertKnobToRaw reads the slots and StoreKnobRaw writes them by the
    ''' same index. No routine here writes slot 0.
    ''' </summary>
    Public _channelValues As UInteger()
    ''' <summary>
    ''' Used only in TCP mode. ParseBinaryFrame fills it from index 0 with the UInt32 words that
    ''' start at frame byte 4, and its length caps how many words one frame can fill.
    ''' </summary>
    Public _wordValues As System.UInt32()
    ''' <summary>
    ''' Holds the latest frame from a client whose id starts with "EVK@"; each arrival replaces the
    ''' previous one whole, so ParseBinaryFrame only ever sees the newest.
    ''' </summary>
    Private _receivedFrame As Byte()
    ''' <summary>
    ''' Set on each arrival and cleared only by ResetReplyReceived, which runs from OpenPort in TCP
    ''' mode and when the last client leaves. ParseBinaryFrame does not clear it, so the same frame
    ''' is parsed again on every poll until a newer one arrives.
    ''' </summary>
    Private _replyReceived As Boolean

    ''' <summary>
    ''' A value of 1 selects the TCP host, and every other value selects the serial port in
    ''' OpenPort, ClosePort, PollSerialPort and the conversions. SendHandshake, however, writes to
    ''' the serial port only when the value is exactly 0.
    ''' </summary>
    Public ConnectionMode As Integer
    ''' <summary>
    ''' Reset to 0 by OpenPort and set by PollSerialPort from the first byte of a serial reply: 33
    ''' or 63 give 1, while 64, 65 or 34 give 2. It selects the reply layout, the conversion
    ''' formulas and the status label text.
    ''' </summary>
    Public DeviceType As Integer

    ''' <summary>
    ''' Listening port for NetComm.Host in TCP mode; it is also shown in the status label.
    ''' </summary>
    Public TcpPort As Integer
    ''' <summary>
    ''' Master switch for polling and value updates. PollSerialPort clears it when a serial
    ''' operation throws and the port name has disappeared from the system list.
    ''' </summary>
    Public IsCommunicating As Boolean
    ''' <summary>
    ''' When False, HandleKnobLinkState does nothing, no port is opened, and PollSerialPort reads
    ''' the six values from device memory instead.
    ''' </summary>
    Public IsEnabled As Boolean
    ''' <summary>
    ''' Set by HandleKnobLinkState after a successful OpenPort and cleared when it closes the port.
    ''' </summary>
    Public IsConnected As Boolean
    ''' <summary>
    ''' Cleared at the start of every PollSerialPort call and set again only by a reply or memory
    ''' read that passes its checks; UpdateStoreCommands needs it to enable the store command.
    ''' </summary>
    Public IsDataValid As Boolean
    ''' <summary>
    ''' Raised by HandleKnobLinkState on every call while connected. It is cleared once
    ''' SendHandshake succeeds, either in PollSerialPort for DeviceType 2 or in RetryHandshake.
    ''' </summary>
    Public RetryPending As Boolean
    ''' <summary>
    ''' Created by OpenPort in TCP mode; the Handles clauses below attach to whichever instance is
    ''' assigned here.
    ''' </summary>
    Private WithEvents KnobHost As NetComm.Host


#Region "Gestione tcp"

    ''' <summary>
    ''' Frames from other clients are dropped. The frame is only stored here; ParseBinaryFrame does
    ''' the parsing on the next poll.
    ''' </summary>
    Private Sub KnobHost_DataReceived(ByVal userId As String, ByVal data As Byte()) Handles KnobHost.DataReceived
        If userId.StartsWith("EVK@") Then

            _receivedFrame = data
            _replyReceived = True
            CalneZa.CommonModuleAC.SuperDebugPrint(My.Computer.Clock.TickCount & " ricevuta riposta via tcp")
        End If

    End Sub

    Private Sub KnobHost_DataTransferred(ByVal sender As String, ByVal recipient As String, ByVal data As Byte()) Handles KnobHost.DataTransferred
    End Sub

    ''' <summary>
    ''' The configuration handshake goes out as soon as any client connects. Its result is ignored
    ''' here, and RetryHandshake can send it again later.
    ''' </summary>
    Public Sub OnConnected(ByVal userId As String) Handles KnobHost.OnConnection
        Call SendHandshake()
    End Sub

    ''' <summary>
    ''' The reply flag is cleared only when the last client leaves, which stops ParseBinaryFrame
    ''' from reparsing the final frame; while any client remains, the flag is kept.
    ''' </summary>
    Private Sub KnobHost_LostConnection(ByVal userId As String) Handles KnobHost.LostConnection
        If KnobHost.Users.Count = 0 Then
            ResetReplyReceived()
        End If

    End Sub

    Private Sub KnobHost_ErrEncounter(ByVal ex As Exception) Handles KnobHost.ErrEncounter


    End Sub

#End Region

    ''' <summary>
    ''' Returns True unless the serial port name is missing from the system list or a statement
    ''' raises an error. With IsEnabled False it returns True without opening anything. DeviceType
    ''' is reset so that the next serial replies detect the device again.
    ''' </summary>
    Public Function OpenPort() As Boolean
        OpenPort = True

        ' Resume Next in the handler continues with the statement after the one that failed. A
        ' failure in one setting therefore still lets the remaining steps run, and the result
        ' stays False.
        On Error GoTo ErrorHandler
        DeviceType = 0

        If IsEnabled Then
            If ConnectionMode = 1 Then
                ResetReplyReceived()
                ' The same buffer sizes, 400 for sending and 64 for receiving, are applied again
                ' before every send in SendHandshake and SendShutdownFrame.
                KnobHost = New NetComm.Host(TcpPort) With {.SendBufferSize = 400, .ReceiveBufferSize = 64}
                KnobHost.StartConnection()
            Else
                ' ComPort is zero-based, so ComPort 2 gives "COM3". Str puts a leading space
                ' before a non-negative number, and Trim removes it.
                Dim stringaPorta As String = "COM" & Trim(Str(MelriZaCommonModule.ComPort + 1))

                If My.Computer.Ports.SerialPortNames.Contains(stringaPorta) Then

                    ' The port object belongs to the main form and is shared with PollSerialPort,
                    ' SendHandshake and ClosePort. Setting the local variable to Nothing
                    ' afterwards only drops this reference and leaves the port open.
                    Dim RicercaComm As SerialPort = AppContext.AppContext.MainForm.SerialPortPot

                    If IsEnabled Then

                        If RicercaComm.PortName <> stringaPorta Then
                            RicercaComm.PortName = stringaPorta
                        End If
                    End If

                    ' The baud rate chosen in frmSetCom (MelriZaCommonModule.BaudRate): 1 selects 19200 baud, and any other value selects 9600.
                    Select Case MelriZaCommonModule.BaudRate
                        Case 0
                            RicercaComm.BaudRate = 9600
                        Case 1
                            RicercaComm.BaudRate = 19200
                        Case Else
                            RicercaComm.BaudRate = 9600
                    End Select
                    ' The frame format is 8 data bits, no parity and one stop bit. The 1 ms read
                    ' timeout works alongside PollSerialPort, which reads only as many bytes as
                    ' BytesToRead reports.
                    RicercaComm.Parity = Parity.None
                    RicercaComm.DataBits = 8
                    RicercaComm.StopBits = StopBits.One
                    RicercaComm.ReadTimeout = 1
                    RicercaComm.WriteTimeout = 500
                    RicercaComm.Open()
                    RicercaComm = Nothing

                Else

                    OpenPort = False
                End If
            End If


        End If
        ' Exit Function keeps the normal path out of the error handler below.
        Exit Function
ErrorHandler:
        OpenPort = False
        Resume Next

    End Function
    ''' <summary>
    ''' In TCP mode this disconnects every client and stops the host. In serial mode it closes the
    ''' shared port and returns False only if Close throws. With IsEnabled False it returns True
    ''' without touching anything.
    ''' </summary>
    Public Function ClosePort() As Boolean
        'Chiude i canali

        If IsEnabled Then
            If ConnectionMode = 1 Then
                DisconnectAllUsers()
            Else
                Dim RicercaComm As SerialPort = AppContext.AppContext.MainForm.SerialPortPot


                Try
                    RicercaComm.Close()
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    Return False
                End Try

                RicercaComm = Nothing
            End If

        End If

        Return True
    End Function

    ''' <summary>
    ''' Requires KnobHost to have been created by OpenPort. DoEvents processes pending window
    ''' messages between disconnecting the clients and closing the host.
    ''' </summary>
    Public Sub DisconnectAllUsers()

        For Each utente As String In KnobHost.Users
            KnobHost.DisconnectUser(utente)
        Next
        My.Application.DoEvents()
        KnobHost.CloseConnection(Nothing)
    End Sub

    ''' <summary>
    ''' In TCP mode, port 5000 shows "PORT:5000 (POT)". In serial mode, ComPort 2 with DeviceType 0
    ''' shows "COM:3 ()", because no name is assigned to an undetected device. The label is hidden
    ''' whenever IsConnected is False.
    ''' </summary>
    Public Sub UpdateConnectionLabel()

        'Visualizzazione comunicazione con pot su Form
        If IsConnected Then
            If ConnectionMode = 1 Then
                AppContext.AppContext.MainForm.SBL_COMUNICAZIONE_POT.Text = "PORT:" & TcpPort & " (POT)"
            Else
                Dim pot As String = ""

                If DeviceType = 1 Then
                    pot = "AMC"
                ElseIf DeviceType = 2 Then
                    pot = "EFI Virtual Knobs"
                ElseIf DeviceType = 0 Then

                End If

                AppContext.AppContext.MainForm.SBL_COMUNICAZIONE_POT.Text = "COM:" & Trim(Str(MelriZaCommonModule.ComPort + 1)) & " (" & pot & ")"

            End If
            AppContext.AppContext.MainForm.SBL_COMUNICAZIONE_POT.Visible = True
        Else
            AppContext.AppContext.MainForm.SBL_COMUNICAZIONE_POT.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' Walks every loaded window that holds at least one object and looks for an updatable knob
    ''' control (tipo 6) with a PotSliderID below 7, stopping at the first match. Slider 7 does not
    ''' count: RefreshKnobValue feeds it from a stored string, and BuildKnobConfigString skips it.
    ''' </summary>
    Public Function HasActiveKnobs() As Boolean
        'restituisce True se c'è almeno un potenziometro monitorato

        Dim w As Short
        Dim flashQty As Integer
        Dim outfunction As Boolean = False
        For w = 0 To UBound(FormStates)

            If FormStates(w).Loaded Then


                flashQty = FormStates(w).QuantitaOggettiFinestra

                If flashQty > 0 Then

                    For Each ctrlx As TalvaLor.CtrlWinClass In ControlCache(w).Values
                        If ctrlx.CtrlAggiornabile Then
                            If ctrlx.tipo = 6 Then
                                If ctrlx.PotSliderID < 7 Then
                                    outfunction = True
                                    ' Exit For leaves only the inner loop over controls; the
                                    ' outfunction test below then ends the outer loop over
                                    ' windows.
                                    Exit For
                                End If
                            End If
                        End If
                    Next

                    If outfunction Then
                        Exit For
                    End If

                End If
            End If
        Next

        Return outfunction

    End Function

    ''' <summary>
    ''' Refreshes only the updatable knob controls (tipo 6) of the given window; controls of any
    ''' other type are left alone.
    ''' </summary>
    Public Sub UpdateKnobsInWindow(ByVal windowIndex As Short)

        For Each ControlloAttuale As TalvaLor.CtrlWinClass In ControlCache(windowIndex).Values
            If ControlloAttuale.CtrlAggiornabile Then
                Select Case ControlloAttuale.tipo
                    Case 6
                        RefreshKnobValue(ControlloAttuale)
                End Select

            End If
        Next
    End Sub

    ''' <summary>
    ''' Picks the raw value in three steps. For slider 7 while communicating, it uses the stored
    ''' string value unless that is "NONE". Otherwise it uses a CAN read of the variable, when the
    ''' static table address is valid and the designed size is positive. If neither gives a value,
    ''' it falls back to the control's default binary value. Signed types are then converted from
    ''' two's complement before SetPotValue.
    ''' </summary>
    Public Sub RefreshKnobValue(ByVal ctrldatacode As TalvaLor.CtrlWinClass)

        Dim vDataFromRAM As Long = 0
        Dim VarLocale As Boolean
        Dim ByteFiltrati As Integer
        Dim RawValue As ULong


        ' The real address is resolved only when the stored one fails AddressIsOk and the variable
        ' source is not marked unreadable; And evaluates both tests.
        If Not ctrldatacode.VarAddressAndSize.AddressIsOk(IsGridVisible) And Not ctrldatacode.VarAddressAndSize.VarSource.Illeggibile Then
            AppContext.AppContext.Devices(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(IsGridVisible, ctrldatacode)
        End If


        Dim ValoreBinarioIniziale As Double = ItemControllers(ctrldatacode.windowindex).GetMaxLimit(ctrldatacode) - ItemControllers(ctrldatacode.windowindex).GetMinLimit(ctrldatacode)

        If IsCommunicating And ctrldatacode.PotSliderID = 7 And ctrldatacode.LastF4ValorePotComeStringa_ING <> "NONE" Then
            ' Val reads the leading number of the string, so "12abc" gives 12 and a non-numeric
            ' string gives 0.
            vDataFromRAM = CLng(Val(ctrldatacode.LastF4ValorePotComeStringa_ING))
            VarLocale = True
        Else

            If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrldatacode.DbMisBasePuro_get()).StaticTableStartAddress.IsOK Then


                Dim buffer() As Byte = {}


                If ctrldatacode.VarAddressAndSize.VarSource.VariableDesignedSize(IsGridVisible) > 0 Then
                    ' The Boolean result of the read sets VarLocale, so a failed read falls back
                    ' to the default value below; RawValue carries the value read.
                    VarLocale = AppContext.AppContext.Devices(0).ECTCommObj.SCO_ReadDataCAN(IsGridVisible, ctrldatacode.DbMisBasePuro_get, ctrldatacode.VarAddressAndSize.VarSource.FullAddressProperty(IsGridVisible).ReadOnlyAddressValue, ctrldatacode.VarAddressAndSize.VarSource.VariableDesignedSize(IsGridVisible), ByteFiltrati, RawValue, buffer)
                    vDataFromRAM = CLng(RawValue)
                Else
                    VarLocale = False
                End If

            Else
                VarLocale = False
            End If
        End If


        Dim dummyRAMValue As Long



        If VarLocale = False Then

            ' When no value was read, the control's default binary value is displayed instead.
            dummyRAMValue = ctrldatacode.CustomDatoDefaultInBinario_positivo
        Else
            dummyRAMValue = vDataFromRAM
        End If

        Dim binaryValue As ULong = dummyRAMValue


        Dim FF As Double = dummyRAMValue
        Dim MM As Double = 0
        ' Sign extension for signed types: with a 2-byte size MM is 65536, so a raw 65535 is at
        ' least 32768 and becomes -1, while 32767 stays positive. A size of 0 yields MM = 256,
        ' because IntPower treats exponent 0 as 1.
        If CalneZa.EvneZa.IsSigned(ctrldatacode.CustomConversionANDType) Then
            MM = IntPower(256S, CShort(ctrldatacode.VarAddressAndSize.VarSource.CustomSize(IsGridVisible)))
            If FF >= MM / 2 Then
                FF -= MM
            End If
        End If

        Dim FFF As Long = FF
        ' The control is updated only while communicating; otherwise the value is computed and
        ' dropped.
        If IsCommunicating Then ItemControllers(ctrldatacode.windowindex).SetPotValue(ctrldatacode, FFF)

    End Sub

    ''' <summary>
    ''' Not a general power function. Exponent 0 is treated as 1, so IntPower(256, 0) is 256, and
    ''' exponents above 8 return the base unchanged. IntPower(256, 2) is 65536, while IntPower(256,
    ''' 8) overflows Long on return, so the Catch fires and 256 comes back.
    ''' </summary>
    Public Function IntPower(ByVal base As Short, ByVal exponent As Short) As Long
        'restituisce base ^ exponent
        If exponent = 0 Then exponent = 1
        If exponent > 8 Then
            Return base
        End If

        Try
            Return base ^ exponent
        Catch
            SuperDebugPrint("catch")
            Return base
        End Try

    End Function

    ''' <summary>
    ''' Keeps the link in line with need: it is opened while knobs are active and communication is
    ''' on, and closed otherwise. A failed open shows message 13S and leaves IsConnected False, so
    ''' the next call tries again. The status label is refreshed on every call made while enabled.
    ''' </summary>
    Public Sub HandleKnobLinkState()

        If Not IsEnabled Then Exit Sub

        Dim result As Boolean = HasActiveKnobs()


        If result Then
            If IsCommunicating = True Then

                If IsConnected = False Then
                    If OpenPort() Then
                        IsConnected = True
                    Else

                        Dim noParams() As String = {}
                        Dim risposta As MsgBoxResult = DialogService.MessageBoxHelper.Messaggio(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, vbOKOnly, 13S, noParams)
                        IsConnected = False
                    End If


                End If

                If IsConnected Then
                    ' RetryPending is raised on every call while connected. The configuration is
                    ' therefore resent, by the DeviceType 2 serial poll or by RetryHandshake,
                    ' until a send succeeds.
                    RetryPending = True
                End If

            Else

                ' When communication is switched off, an open link is closed even though knobs are
                ' still active.
                If IsConnected Then
                    result = ClosePort()
                    IsConnected = False
                End If

            End If
        Else
            If IsConnected Then
                result = ClosePort()
                IsConnected = False
            End If
        End If

        UpdateConnectionLabel()

    End Sub

    ''' <summary>
    ''' Every knob control (tipo 6) of the window is recalculated, whether updatable or not.
    ''' </summary>
    Public Sub RecalculateKnobRanges(ByVal windowIndex As Short)
        'associa logicamente ogni pot alla sezione BSW

        For Each knob As TalvaLor.CtrlWinClass In ControlCache(windowIndex).Values
            If knob.tipo = 6 Then
                RecalculateKnobRange(windowIndex, knob)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Structural limits come from the number of bytes read for the knob. For n bytes, unsigned
    ''' limits run from 0 to 256^n - 1 and signed ones from -256^n/2 to 256^n/2 - 1, so 2 signed
    ''' bytes give -32768 to 32767. The custom limits are then clamped into that span in engineering
    ''' units, before ApplyKnobRange sets the control's range, snap and tick intervals.
    ''' </summary>
    Public Sub RecalculateKnobRange(ByVal b As Integer, ByRef e As TalvaLor.CtrlWinClass)

        Dim NumByteLeggiPot As Integer = AppContext.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(e, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(e.DbMisBasePuro_get).ElfOriented)
        Dim MasterminimoCustomEAssoluto As Double = 0
        If CalneZa.EvneZa.IsSigned(e.CustomConversionANDType) Then
            ' The type is overwritten with 256 here. The second IsSigned test below, and every
            ' later test in this routine, therefore sees 256 rather than the original type.
            e.CustomConversionANDType = 256
            MasterminimoCustomEAssoluto = -IntPower(256S, CShort(NumByteLeggiPot)) / 2

        End If

        ' Unsigned maximum: for 1 byte this gives 256 - 1 = 255.
        Dim MasterMassimoCustomEAssoluto As Double = IntPower(256S, NumByteLeggiPot) - 1
        If CalneZa.EvneZa.IsSigned(e.CustomConversionANDType) Then
            e.CustomConversionANDType = 256
            MasterMassimoCustomEAssoluto = ((IntPower(256S, NumByteLeggiPot) / 2)) - 1

        End If

        e.PotMinStrutturale_ING_scaled = MasterminimoCustomEAssoluto
        e.PotMaxStrutturale_ING_scaled = MasterMassimoCustomEAssoluto

        ' ForcePositive turns the structural limits into non-negative binary form, so they can go
        ' through Bintoing_X in the same way as the stored custom limits.
        Dim slaveminimo_ing As Double = CalneZa.EvneZa.ForcePositive(e.PotMinStrutturale_ING_scaled, NumByteLeggiPot, CalneZa.EvneZa.IsSigned(e.CustomConversionANDType))
        Dim slavemassimo_ing As Double = CalneZa.EvneZa.ForcePositive(e.PotMaxStrutturale_ING_scaled, NumByteLeggiPot, CalneZa.EvneZa.IsSigned(e.CustomConversionANDType))

        '''''''''''''''''''''' primo giro massimi e minimi assoluti

        '/////trasformazione dei numeri binari in numeri interpretabili in Ingegneria
        Dim xxxstringa1 As Double = (e.CustomScaling.Bintoing_X(slaveminimo_ing, NumByteLeggiPot, CalneZa.EvneZa.IsSigned(e.CustomConversionANDType)))
        Dim xxxstringa3 As Double = (e.CustomScaling.Bintoing_X(slavemassimo_ing, NumByteLeggiPot, CalneZa.EvneZa.IsSigned(e.CustomConversionANDType)))
        Dim xxxstringa_limi As Double = (e.CustomScaling.Bintoing_X(e.PotLimMinCustom_NOT_scaled, NumByteLeggiPot, CalneZa.EvneZa.IsSigned(e.CustomConversionANDType)))
        Dim xxxstringa_limamx As Double = (e.CustomScaling.Bintoing_X(e.PotLimMaxCustom_NOT_scaled, NumByteLeggiPot, CalneZa.EvneZa.IsSigned(e.CustomConversionANDType)))
        ' The custom limits are compared in engineering units. Only a limit that lies beyond the
        ' structural range is replaced; a custom range that lies inside it is kept.
        If xxxstringa_limi < xxxstringa1 Then e.PotLimMinCustom_NOT_scaled = CalneZa.EvneZa.ForcePositive(e.PotMinStrutturale_ING_scaled, NumByteLeggiPot, CalneZa.EvneZa.IsSigned(e.CustomConversionANDType))
        If xxxstringa_limamx > xxxstringa3 Then e.PotLimMaxCustom_NOT_scaled = CalneZa.EvneZa.ForcePositive(e.PotMaxStrutturale_ING_scaled, NumByteLeggiPot, CalneZa.EvneZa.IsSigned(e.CustomConversionANDType))

        ApplyKnobRange(b, e)

    End Sub

    ''' <summary>
    ''' ComputeKnobStep also sets the control's range. Its origin output becomes the pointer snap
    ''' interval and its step output the minor tick interval.
    ''' </summary>
    Public Sub ApplyKnobRange(ByVal b As Integer, ByVal e As TalvaLor.CtrlWinClass)
        '''''''''''''''''''''' guardare attentamente
        Dim xxx1 As Double
        Dim xxx2 As Double

        ComputeKnobStep(b, e, xxx1, xxx2)
        ItemControllers(b).SetPointerSnapInterval(e, xxx1)
        ItemControllers(b).SetMinorTickInterval(e, xxx2)
    End Sub


    ''' <summary>
    ''' Works on the raw custom limits. For signed types that are not ELF type 3, both limits are
    ''' first converted with the mask below. SetPotRange then receives them, and the step is one
    ''' sixteenth of the span, rounded by CInt and never 0. For example, 0 to 65535 gives 4095.94,
    ''' so 4096; 0 to 8 gives 0.5, which CInt rounds to 0, so the step becomes 1.
    ''' </summary>
    Public Sub ComputeKnobStep(ByVal b As Integer, ByVal e As TalvaLor.CtrlWinClass, ByRef origin As Double, ByRef stepSize As Double)
        'in ingnegneria sull'asse x conferiamo al pot un intervallo di 16 step:
        'tra limite minmmo e massimo assoluto

        Dim NumByteLeggiPot As Integer = AppContext.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(e, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(e.DbMisBasePuro_get).ElfOriented)

        Dim xxxNEI_C_in1 As Double = e.PotLimMinCustom_NOT_scaled
        Dim xxxNEI_C_in3 As Double = e.PotLimMaxCustom_NOT_scaled
        If Not (e.DtbELFVarType = 3) AndAlso IsSigned(e.CustomConversionANDType) Then

            ' Signed limits of non-float variables are converted with the mask 256 ^ bytes - 1
            ' before the range is measured, so for 2 bytes the mask is 65535.
            CalneZa.MathModule.CONV_COMP2_Limite_con_segno(xxxNEI_C_in1, CULng(Math.Pow(256, NumByteLeggiPot) - 1))
            CalneZa.MathModule.CONV_COMP2_Limite_con_segno(xxxNEI_C_in3, CULng(Math.Pow(256, NumByteLeggiPot) - 1))
        End If


        'intervallo in counts
        Dim XXXnei_varlocale_in3a1 As Double = (xxxNEI_C_in3 - xxxNEI_C_in1)

        ItemControllers(b).SetPotRange(e, xxxNEI_C_in1, xxxNEI_C_in3)

        'intervallo in ingegneria
        stepSize = CInt((xxxNEI_C_in3 - xxxNEI_C_in1) / 16)
        If stepSize = 0 Then stepSize = 1

        ' The origin is always 1, whatever the limits.
        origin = 1

    End Sub

    ''' <summary>
    ''' Runs only when three conditions hold: the channel id is valid for the variable, the
    ''' correction type is still negative, and the device database can be made current. It then
    ''' looks the channel up in the Channels table and copies its CorrectionType onto the knob; if
    ''' the lookup does not give exactly one row, it clears the reference channel instead.
    ''' </summary>
    Public Sub BindKnobToChannel(ByRef knob As TalvaLor.CtrlWinClass, ByRef potControl As MelriZa.Controllo_tipo_potenziometro)

        Dim channelId As String = ""
        Dim isElf As Boolean  'stato elfo
        isElf = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(knob.DbMisBasePuro_get()).ElfOriented
        channelId = potControl.DataRow_ReferenceChannel.TemporaryChannelID

        If AppContext.AppContext.Devices(0).ECTCommObj.StoElfNameValidoRigido(knob.DbMisBasePuro_get(), channelId) And knob.CorrectionTypeDaDDBReadOnly < 0 Then

            If FormStates(knob.windowindex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, knob.DbMisCompleto_get(), AppContext.AppContext.DeviceCatalog) Then

                'ok: carico il record
                Dim dtb As DataTable = FormStates(knob.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels")

                Dim dtRows As DataRow()

                If isElf Then

                    ' Apostrophes are doubled for the DataTable filter syntax, so a'b becomes
                    ' a''b.
                    Dim escapedId As String = Replace(channelId, "'", "''")
                    Dim q As String
                    ' Knob controls (tipo 6) match rows with an odd Type, and every other control
                    ' matches rows with an even Type; for example, Type 5 matches a knob and Type
                    ' 4 does not.
                    If knob.tipo = 6 Then
                        q = "FactoryName = '" & escapedId & "' AND (Type % 2 = 1)"
                    Else
                        q = "FactoryName = '" & escapedId & "' AND ((Type % 2 = 0))"
                    End If


                    ' The Validated and Open filters are added only when those columns exist, and
                    ' Open only for an encrypted device, so tables without these columns can still
                    ' be queried.
                    If dtb.Columns.Contains("Validated") Then
                        q &= " AND (Validated=true)"
                    End If
                    If dtb.Columns.Contains("Open") Then
                        If FormStates(knob.windowindex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
                            q &= " AND (Open = True)"
                        End If
                    End If


                    dtRows = dtb.Select(q)

                    ' The selected rows go to RiduciRigheInBaseACase2, together with the
                    ' FactoryName column and the id, before the single-row check below.
                    CalneZa.CommonModuleAC.RiduciRigheInBaseACase2(dtRows, "FactoryName", channelId, isElf)
                Else

                    ' The id is inserted without quotes, so it must be text the Select expression
                    ' can parse as a value, such as a number.
                    Dim q As String = "(TabAdr=" & channelId & ")"

                    If dtb.Columns.Contains("Open") Then
                        If FormStates(knob.windowindex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
                            q &= " AND (Open = True)"
                        End If
                    End If

                    dtRows = dtb.Select(q)

                End If


                If dtRows.Length = 1 Then
                    If dtb.Columns.Contains("CorrectionType") Then
                        knob.CorrectionTypeDaDDBReadOnly = dtRows(0)!CorrectionType
                    Else
                        ' A table without a CorrectionType column gets one added, and both the
                        ' matched row and the knob take 0.
                        dtb.Columns.Add(AggiungiCampo("CorrectionType", 4, Nothing))
                        knob.CorrectionTypeDaDDBReadOnly = 0
                        dtRows(0)!CorrectionType = CStr(knob.CorrectionTypeDaDDBReadOnly)
                    End If
                Else
                    ' Zero or several matching rows clear the reference channel.
                    potControl.DataRow_ReferenceChannel.InitAsChannel("", Nothing, "", False, False)
                End If

            End If


        End If


    End Sub


    ''' <summary>
    ''' The store command is visible whenever CheckPendingCalibration reports the log as visible. It
    ''' is enabled only when the data is also valid and no notification is pending.
    ''' NotificationCounter holds a tick count and is cleared after more than 5000 ms: set at tick
    ''' 10000, it is cleared at 15001 but not at 15000.
    ''' </summary>
    Public Sub UpdateStoreCommands()

        Dim LogAttivo As Boolean
        Dim LogVisibile As Boolean
        PotentiometerCalibration.CalibrationTableTools.CheckPendingCalibration(LogAttivo, LogVisibile)

        If CalibrationMessaging.CalibrationNotifier.NotificationCounter > 0 Then
            If My.Computer.Clock.TickCount - CalibrationMessaging.CalibrationNotifier.NotificationCounter > 5000 Then CalibrationMessaging.CalibrationNotifier.NotificationCounter = 0
        End If


        AppContext.AppContext.MainForm.StoreCommandVisible = LogVisibile

        ' The property is written only when the new state differs from the current one.
        If AppContext.AppContext.MainForm.StoreCommandEnabled <> (IsDataValid And LogVisibile And CalibrationMessaging.CalibrationNotifier.NotificationCounter = 0) Then AppContext.AppContext.MainForm.StoreCommandEnabled = (IsDataValid And LogVisibile And CalibrationMessaging.CalibrationNotifier.NotificationCounter = 0)
        AppContext.AppContext.MainForm.LogSeparator.Visible = LogVisibile

    End Sub


    ''' <summary>
    ''' The pot command in the main window follows IsCommunicating: it is on while communicating and
    ''' off otherwise.
    ''' </summary>
    Public Sub RefreshKnobService()

        If IsCommunicating Then
            MainWindow.MainWindowModule.SetPotCommandOn()
        Else
            MainWindow.MainWindowModule.SetPotCommandOff()

        End If

    End Sub

    ''' <summary>
    ''' True only when the store descriptor name is non-empty and the password flag is set; And
    ''' evaluates both operands.
    ''' </summary>
    Public Function HasCalibrationPassword(ByVal ctrldatacode As TalvaLor.CtrlWinClass) As Boolean

        Return ctrldatacode.StoreDescriptorName <> "" And ctrldatacode.PotentiometerStoreMap_ECUOnLine_CalibrationPasswordIsOk

    End Function

    ''' <summary>
    ''' Clearing the flag stops ParseBinaryFrame from handling the stored frame until DataReceived
    ''' stores a new one.
    ''' </summary>
    Public Sub ResetReplyReceived()
        _replyReceived = False
    End Sub

    ''' <summary>
    ''' Expected frame layout: bytes 0 to 3 hold a UInt32 header that must equal 1, bytes 4 to 7
    ''' hold a UInt32 command, and a checksum byte comes last. Frames shorter than 8 bytes are
    ''' ignored. BitConverter reads in the machine's byte order, which is little-endian on x86. The
    ''' checksum makes the sum of all bytes, the last one included, a multiple of 256.
    ''' </summary>
    Public Sub ParseBinaryFrame()
        Dim header As UInteger
        Dim Manipolato As Byte()
        Dim command As UInteger


        If _replyReceived Then
            If _receivedFrame.Length >= 8 Then

                ' GetBytes only supplies a 4-byte scratch array, and the copy overwrites its
                ' contents.
                Manipolato = System.BitConverter.GetBytes(header)
                System.Array.ConstrainedCopy(_receivedFrame, 0, Manipolato, 0, Manipolato.Length)
                header = System.BitConverter.ToUInt32(Manipolato, 0)

                'lunghezza

                Manipolato = System.BitConverter.GetBytes(command)
                System.Array.ConstrainedCopy(_receivedFrame, 4, Manipolato, 0, Manipolato.Length)
                command = System.BitConverter.ToUInt32(Manipolato, 0)


                ' Any other header leaves the frame unused and IsDataValid False.
                If header <> 1 Then ' assumo UKey costante = 1

                Else

                    Dim wordIndex As Integer
                    Dim byteIndex As Integer
                    Dim checksum As Short
                    ' The word count comes from the frame length. A 32-byte frame gives 8 - 2 = 6,
                    ' so words 0 to 6 are read. A 14-byte frame gives 1.5, which CInt rounds to 2,
                    ' but the bounds test stops after word 1, because word 2 would need bytes 12
                    ' to 15. Word 0 repeats the command bytes, and in a 32-byte frame word 6
                    ' includes the checksum byte.
                    Dim lastWord As Integer = CInt(_receivedFrame.Length / 4 - 2)
                    If lastWord > _wordValues.Length - 1 Then lastWord = _wordValues.Length - 1
                    For wordIndex = 0 To lastWord

                        If 4 + wordIndex * 4 + Manipolato.Length > _receivedFrame.Length Then Exit For
                        Dim Buffer(3) As Byte
                        System.Array.ConstrainedCopy(_receivedFrame, (4 + wordIndex * 4), Buffer, 0, Manipolato.Length)
                        ' The words are stored before the checksum is tested, so a frame that
                        ' fails the check still updates _wordValues and only leaves IsDataValid
                        ' False.
                        _wordValues(wordIndex) = System.BitConverter.ToUInt32(Buffer, 0)

                    Next
                    checksum = 0
                    ' The checksum covers every byte except the last. For example, bytes summing
                    ' to 0x1234 keep 0x34 (52); 52 Xor 255 is 203, and adding 1 gives 204, which
                    ' the last byte must equal.
                    For byteIndex = 0 To _receivedFrame.Length - 2
                        checksum = (checksum + _receivedFrame(byteIndex)) And 255S
                    Next
                    checksum = (checksum Xor 255S) + 1S And 255S

                    If _receivedFrame(_receivedFrame.Length - 1) = checksum Then
                        ' io devo riempire il vettore in memoria
                        IsDataValid = True
                        ' Command 33 in a valid frame triggers SendCalibrationToDevice.
                        If command = 33 Then PotentiometerCalibration.CalibrationTableTools.SendCalibrationToDevice()
                    End If

                End If

            End If


        End If

    End Sub

    ''' <summary>
    ''' Runs one poll cycle. In TCP mode it only parses the latest stored frame. In serial mode it
    ''' either sends "!" when a shutdown is requested, or sends "?" and parses the reply, whose
    ''' first byte identifies the device type. With IsEnabled False, the six values are read from
    ''' device memory. IsDataValid ends True only when a reply or read passes its checks.
    ''' </summary>
    Public Sub PollSerialPort()
        IsDataValid = False

        If IsCommunicating Then
            If IsEnabled Then
                If IsConnected Then
                    If ConnectionMode = 1 Then
                        ParseBinaryFrame()
                        Exit Sub
                    End If

                    ' A shutdown request sends "!" once and clears the flag without reading any
                    ' reply, so this poll leaves IsDataValid False.
                    If MelriZaCommonModule.ShutdownRequested Then

                        Try

                            AppContext.AppContext.MainForm.SerialPortPot.Write("!")
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                            ' A write error counts as a lost device only if the port name has
                            ' vanished from the system list. In that case communication stops,
                            ' HandleKnobLinkState closes the open port, and the pot command is
                            ' switched off. The same test follows every serial operation below.
                            If My.Computer.Ports.SerialPortNames.Contains(AppContext.AppContext.MainForm.SerialPortPot.PortName) = False Then
                                IsCommunicating = False
                                HandleKnobLinkState()
                                MainWindow.MainWindowModule.SetPotCommandOff()

                            End If

                        End Try
                        MelriZaCommonModule.ShutdownRequested = False

                    Else
                        ' For DeviceType 2, a pending configuration is resent before each query
                        ' until SendHandshake reports success.
                        If DeviceType = 2 Then
                            If RetryPending Then
                                If SendHandshake() Then
                                    RetryPending = False
                                End If

                            End If
                        End If


                        Dim ritornook As Boolean = False
                        Try
                            AppContext.AppContext.MainForm.SerialPortPot.Write("?")
                            ritornook = True
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                            ritornook = False
                            IsDataValid = False
                            If My.Computer.Ports.SerialPortNames.Contains(AppContext.AppContext.MainForm.SerialPortPot.PortName) = False Then
                                IsCommunicating = False
                                HandleKnobLinkState()
                                MainWindow.MainWindowModule.SetPotCommandOff()

                            End If

                        End Try


                        If ritornook Then
                            Dim startClock As Long = My.Computer.Clock.TickCount
                            Dim lastCount As Integer
                            Dim bytesAvailable As Integer = 0
                            Dim receivedCount As Integer

                            ' Waits up to 100 ms for BytesToRead to change from 0 and stops at the
                            ' first change, so reading starts as soon as any bytes arrive. A reply
                            ' that has only partly arrived is read short, for example 3 bytes, and
                            ' then fails the length checks below. With no bytes at all, nothing is
                            ' read.
                            While My.Computer.Clock.TickCount - startClock < 100

                                Try
                                    bytesAvailable = AppContext.AppContext.MainForm.SerialPortPot.BytesToRead
                                    If lastCount <> bytesAvailable Then 'se ho ricevuto qualcosa  interrompo il ciclo
                                        startClock = My.Computer.Clock.TickCount
                                        lastCount = bytesAvailable
                                        Exit While

                                    End If
                                Catch ex As Exception
                                    SuperDebugPrint(ex.Message)
                                    bytesAvailable = 0
                                    IsDataValid = False
                                    If My.Computer.Ports.SerialPortNames.Contains(AppContext.AppContext.MainForm.SerialPortPot.PortName) = False Then
                                        IsCommunicating = False
                                        HandleKnobLinkState()
                                        MainWindow.MainWindowModule.SetPotCommandOff()

                                    End If

                                    Exit While
                                End Try


                            End While

                            receivedCount = 0
                            Dim received() As Byte = New Byte(255) {}
                            Dim readOk As Boolean = False

                            If bytesAvailable > 0 Then

                                receivedCount = bytesAvailable

                                If receivedCount <= received.Length Then

                                    Try

                                        AppContext.AppContext.MainForm.SerialPortPot.Read(received, 0, receivedCount)
                                        readOk = True
                                    Catch ex As Exception
                                        SuperDebugPrint(ex.Message)
                                        readOk = False
                                        IsDataValid = False
                                        If My.Computer.Ports.SerialPortNames.Contains(AppContext.AppContext.MainForm.SerialPortPot.PortName) = False Then
                                            IsCommunicating = False
                                            HandleKnobLinkState()
                                            MainWindow.MainWindowModule.SetPotCommandOff()
                                        End If
                                    End Try

                                Else

                                    ' A reply longer than the 256-byte buffer is read into a
                                    ' throwaway buffer, which empties the port, and is not parsed.
                                    readOk = False
                                    Dim buffer(receivedCount - 1) As Byte

                                    Try

                                        AppContext.AppContext.MainForm.SerialPortPot.Read(buffer, 0, receivedCount)
                                    Catch ex As Exception
                                        SuperDebugPrint(ex.Message)
                                        IsDataValid = False
                                        If My.Computer.Ports.SerialPortNames.Contains(AppContext.AppContext.MainForm.SerialPortPot.PortName) = False Then
                                            IsCommunicating = False
                                            HandleKnobLinkState()
                                            MainWindow.MainWindowModule.SetPotCommandOff()

                                        End If

                                    End Try
                                End If


                            Else
                                readOk = False

                            End If

                            If readOk Then


                                ' The first byte sets the device type: 33 or 63 give 1, and 64, 65
                                ' or 34 give 2. Any other first byte keeps the previous type. The
                                ' label is refreshed only when the type changes.
                                Select Case received(0)
                                    Case 33, 63
                                        If DeviceType <> 1 Then
                                            DeviceType = 1 ' potenziometro
                                            UpdateConnectionLabel()

                                        End If
                                    Case 64, 65, 34
                                        If DeviceType <> 2 Then
                                            DeviceType = 2
                                            UpdateConnectionLabel()
                                        End If

                                End Select


                                If DeviceType = 1 Then

                                    ' DeviceType 1 replies must be 8 to 20 bytes long. The
                                    ' checksum covers bytes 0 to 6 only and is compared with the
                                    ' last byte, which in an 8-byte reply is byte 7.
                                    If receivedCount < 8 Or receivedCount > 20 Then
                                        IsDataValid = False
                                    Else
                                        Dim checksum As Short = 0
                                        Dim byteIndex As Integer

                                        For byteIndex = 0 To 6
                                            checksum += received(byteIndex)
                                        Next
                                        checksum = (checksum Xor 255S) + 1S And 255S

                                        If received(receivedCount - 1) = checksum Then 'check positivo

                                            ' Slots 1 to 6 take one byte each only after the
                                            ' checksum matches, so a bad reply keeps the previous
                                            ' values.
                                            For byteIndex = 1 To 6
                                                _channelValues(byteIndex) = received(byteIndex)
                                            Next

                                            IsDataValid = True
                                            ' A first byte of 33 in a valid reply triggers
                                            ' SendCalibrationToDevice.
                                            If received(0) = 33 Then PotentiometerCalibration.CalibrationTableTools.SendCalibrationToDevice()

                                        Else
                                            IsDataValid = False

                                        End If
                                    End If

                                Else

                                    If DeviceType = 2 Then

                                        ' A first byte of 65 is answered by resending the
                                        ' configuration, and the reply's values are not read.
                                        If received(0) = 65 Then
                                            SendHandshake()


                                        Else
                                            ' DeviceType 2 replies must be exactly 32 bytes. They
                                            ' hold six UInt32 values at offsets 1, 5, 9, 13, 17
                                            ' and 21 for slots 1 to 6, and a checksum in byte 31
                                            ' that covers bytes 0 to 30; bytes 25 to 30 are not
                                            ' read as values.
                                            If receivedCount <> 32 Then
                                                IsDataValid = False

                                            Else

                                                Dim byteord As Integer = 0
                                                For wordStart As Integer = 1 To 24 Step 4
                                                    'carica matrice potenziometri
                                                    byteord += 1
                                                    ' The values are stored before the checksum is
                                                    ' tested, so a reply that fails it still replaces
                                                    ' the slots.
                                                    _channelValues(byteord) = BitConverter.ToUInt32(received, wordStart)
                                                Next
                                                Dim checksum As Short = 0

                                                For byteIndex As Integer = 0 To receivedCount - 2
                                                    checksum += received(byteIndex)
                                                Next
                                                checksum = (checksum Xor 255S) + 1S And 255S

                                                If received(receivedCount - 1) = checksum Then 'check positivo

                                                    IsDataValid = True
                                                    ' A first byte of 34 in a valid reply triggers
                                                    ' SendCalibrationToDevice.
                                                    If received(0) = 34 Then

                                                        PotentiometerCalibration.CalibrationTableTools.SendCalibrationToDevice()

                                                    End If

                                                Else
                                                    IsDataValid = False

                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If
                Else
                    ' When enabled but not connected, the data counts as valid only if no window
                    ' shows an active knob.
                    If HasActiveKnobs() Then
                        IsDataValid = False
                    Else
                        IsDataValid = True
                    End If
                End If
            Else
                Dim cfgS As AddressS
                cfgS = New AddressS

                ' With the device disabled, the knob values come from the static table
                ' "_PPCI_244_". References "4" to "9" give six addresses, and byte 1 of each read
                ' goes to slots 1 to 6 (i - 3), so each read must return at least two bytes.
                cfgS = AppContext.AppContext.Devices(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(IsGridVisible, "_PPCI_244_", False, True)
                If cfgS.IsOK Then

                    For i As Short = 4 To 9
                        Dim bytestr As String = Trim(CStr(i))
                        Dim cfg As AddressS = New AddressS
                        Dim retrawvalue As Integer
                        Dim tempBuffer(-1) As Byte
                        ' A reference that resolves with a size of 0 or less is skipped without
                        ' touching IsDataValid. Among the others, the flag keeps the outcome of
                        ' the last one that set it, until the check below.
                        If AppContext.AppContext.Devices(0).ECTCommObj.SCO_get_indirizzo_reale_da_Riferimento(IsGridVisible, "_PPCI_244_", bytestr, cfg, retrawvalue) Then


                            If retrawvalue > 0 Then

                                If AppContext.AppContext.Devices(0).ECTCommObj.SCO_ReadNBytesCAN(IsGridVisible, "_PPCI_244_", cfg.ReadOnlyAddressValue, retrawvalue, tempBuffer) Then

                                    _channelValues(i - 3) = tempBuffer(1)

                                    IsDataValid = True
                                Else
                                    CalibrationTimerArmed = False
                                    IsDataValid = False

                                End If
                            End If
                        Else
                            CalibrationTimerArmed = False
                            IsDataValid = False
                        End If
                    Next

                Else
                    CalibrationTimerArmed = False
                    IsDataValid = False

                End If
                ' Slots 5 and 6 both at 0 count as no data, whatever the reads reported.
                If _channelValues(5) = 0 And _channelValues(6) = 0 Then
                    CalibrationTimerArmed = False
                    IsDataValid = False

                Else
                    ' CalibrationTimerArmed and CalibrationTimerStartTick act as a timer. The first poll that meets this
                    ' condition arms it. A later poll more than 500 ms after that sends the
                    ' calibration and immediately re-arms it, so the calibration repeats every 500
                    ' ms or more while the condition holds. A failed read disarms it.
                    If _channelValues(5) < 40 And _channelValues(6) > 40 Then

                        If CalibrationTimerArmed Then
                            If My.Computer.Clock.TickCount - CalibrationTimerStartTick > 500 Then
                                PotentiometerCalibration.CalibrationTableTools.SendCalibrationToDevice()
                                CalibrationTimerArmed = False
                            End If

                        End If

                        If CalibrationTimerArmed = False Then
                            CalibrationTimerArmed = True
                            CalibrationTimerStartTick = My.Computer.Clock.TickCount
                        End If

                    End If

                End If
            End If
        Else
            IsDataValid = False
        End If


    End Sub

    ''' <summary>
    ''' Returns the scaled value of a stored slot. TCP mode and DeviceType 2 scale the full n-byte
    ''' range onto scale: n = 2, word 13107 and scale 500 give 13107 / 65535 * 500 = 100. DeviceType
    ''' 1 maps the byte onto Min to Max: 128 with Min 0 and Max 100 gives 50. Other cases use
    ''' CInt(scale) over 255. The result is rounded on return because the function returns Long.
    ''' </summary>
    Public Function ConvertKnobToRaw(ByVal index As Integer, ByVal scale As Double, ByVal Min As Integer, ByVal Max As Integer, ByVal NumByteLeggiPot As Integer) As Long
        Dim scaleInt As Integer = CInt(scale)
        If IsEnabled Then
            If ConnectionMode = 1 Then
                Return ((_wordValues(index) / (Math.Pow(256, NumByteLeggiPot) - 1)) * scale)
            Else

                Select Case DeviceType
                    Case 1

                        Dim range As Long = Max - Min
                        ' CLng rounds the scaled offset before Min is added, so the result is a
                        ' whole number.
                        Dim value As Double = Min + CLng((_channelValues(index) / 255) * range)
                        Return (value)
                    Case 2
                        'these are individual values

                        Return ((_channelValues(index) / (Math.Pow(256, NumByteLeggiPot) - 1)) * scale)
                    Case Else


                        Return ((_channelValues(index) / 255) * scaleInt)
                End Select
            End If
        Else
            Return ((_channelValues(index) / 255) * scaleInt)
        End If


    End Function
    ''' <summary>
    ''' Works the other way, turning a scaled value into a stored slot value and clamping it. TCP
    ''' mode and DeviceType 2 divide by scale / (256^n - 1) and clamp to 0 to 256^n - 1: n = 1,
    ''' scale 100 and value 50 give 127.5, which is stored as 128. The other cases divide by
    ''' CInt(scale) / 255 and clamp to 0 to 255. Min and Max are not used.
    ''' </summary>
    Public Sub StoreKnobRaw(ByVal index As Integer, ByVal scale As Double, ByVal Min As Integer, ByVal Max As Integer, ByVal knobValue As Double, ByVal NumByteLeggiPot As Integer)

        Dim scaleInt As Integer = CInt(scale)


        Dim rawValue As Long
        If IsEnabled Then
            If ConnectionMode = 1 Then

                rawValue = ((knobValue / (scale / (Math.Pow(256, NumByteLeggiPot) - 1))))


                If rawValue < 0 Then rawValue = 0
                If rawValue > Math.Pow(256, NumByteLeggiPot) - 1 Then rawValue = (Math.Pow(256, NumByteLeggiPot) - 1)
                _wordValues(index) = rawValue
            Else
                Select Case DeviceType
                    Case 1
                        rawValue = ((knobValue / (scaleInt / 255)))
                        If rawValue < 0 Then rawValue = 0
                        If rawValue > 255 Then rawValue = 255
                        _channelValues(index) = rawValue

                    Case 2
                        'these are individual values
                        rawValue = ((knobValue / (scale / (Math.Pow(256, NumByteLeggiPot) - 1))))


                        If rawValue < 0 Then rawValue = 0
                        If rawValue > Math.Pow(256, NumByteLeggiPot) - 1 Then rawValue = (Math.Pow(256, NumByteLeggiPot) - 1)
                        _channelValues(index) = rawValue
                    Case Else

                        rawValue = ((knobValue / (scaleInt / 255)))
                        If rawValue < 0 Then rawValue = 0
                        If rawValue > 255 Then rawValue = 255
                        _channelValues(index) = rawValue

                End Select
            End If

        Else


            rawValue = ((knobValue / (scaleInt / 255)))
            If rawValue < 0 Then rawValue = 0
            If rawValue > 255 Then rawValue = 255
            _channelValues(index) = rawValue
        End If


    End Sub


    ''' <summary>
    ''' Acts only in serial mode with the device enabled. SerialPort throws if PortName is changed
    ''' while the port is open, so a differing name can only be applied while the port is closed.
    ''' </summary>
    Public Sub EnsurePortName()


        If Not IsEnabled Then Exit Sub

        If ConnectionMode = 1 Then
            Exit Sub

        End If

        If AppContext.AppContext.MainForm.SerialPortPot.PortName <> "COM" & Trim(Str(MelriZaCommonModule.ComPort + 1)) Then
            AppContext.AppContext.MainForm.SerialPortPot.PortName = "COM" & Trim(Str(MelriZaCommonModule.ComPort + 1))
        End If

    End Sub

    ''' <summary>
    ''' Builds one record per knob slot 1 to 6 from the loaded windows and joins the records with
    ''' ";", so no knobs at all give ";;;;;". Each record has 13 comma-separated fields:
    ''' CustomScaling G1, O1, G2 and O2, the byte count, a signed flag of 0 or 1, the title, the
    ''' auxiliary text, three empty fields, and the custom minimum and maximum in engineering units.
    ''' A later knob with the same PotSliderID overwrites an earlier one, and a record in slot 0 is
    ''' never emitted.
    ''' </summary>
    Public Sub BuildKnobConfigString(ByRef result As String)
        'trasforma la configurazione dei potenziometri in una stringa seriale
        result = ""
        Dim i As Short
        Dim knob As TalvaLor.CtrlWinClass
        Dim sliderStrings(6) As String
        For i = 0 To UBound(FormStates)

            If FormStates(i).Loaded Then


                For Each knob In ControlCache(i).Values
                    Select Case knob.tipo
                        Case 6 'potenziometro
                            ' Slider 7 is left out of the configuration.
                            If knob.PotSliderID <> 7 Then
                                Dim signedFlag As String = "0"
                                If CalneZa.EvneZa.IsSigned(knob.CustomConversionANDType) Then signedFlag = "1"
                                'il minimo e massimo devono essere interpretati come minimo compreso e massimo compreso

                                Dim NumByteLeggiPot As Integer = AppContext.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(knob, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(knob.DbMisBasePuro_get).ElfOriented)
                                ' The limits are first forced into non-negative binary form and
                                ' then converted with Bintoing_X, the same path
                                ' RecalculateKnobRange uses to clamp them.
                                Dim slaveminimoCorrente_in As Double = knob.CustomScaling.Bintoing_X(CalneZa.EvneZa.ForcePositive(CDbl(knob.PotLimMinCustom_NOT_scaled), NumByteLeggiPot, CalneZa.EvneZa.IsSigned(knob.CustomConversionANDType)), NumByteLeggiPot, CalneZa.EvneZa.IsSigned(knob.CustomConversionANDType))
                                Dim slavemassimoCorrente_in As Double = knob.CustomScaling.Bintoing_X(CalneZa.EvneZa.ForcePositive(CDbl(knob.PotLimMaxCustom_NOT_scaled), NumByteLeggiPot, CalneZa.EvneZa.IsSigned(knob.CustomConversionANDType)), NumByteLeggiPot, CalneZa.EvneZa.IsSigned(knob.CustomConversionANDType))

                                ' Commas and semicolons inside the title and auxiliary text become
                                ' underscores, so they cannot split fields or records. Numbers go
                                ' through NUM_to_STRINGA_decimali_significativi with 10S and ".".
                                sliderStrings(knob.PotSliderID) = CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(knob.CustomScaling.G1, 10S, ".") & _
                                "," & CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(knob.CustomScaling.O1, 10S, ".") & _
                                "," & CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(knob.CustomScaling.G2, 10S, ".") & _
                                "," & CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(knob.CustomScaling.O2, 10S, ".") & _
                                "," & NumByteLeggiPot & _
                                "," & signedFlag & _
                                "," & Replace(Replace(knob.CustomTitle, ",", "_"), ";", "_") & _
                                "," & Replace(Replace(knob.CustomAuxiliaryText, ",", "_"), ";", "_") & _
                                ",,,," & CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(slaveminimoCorrente_in, 10S, ".") & _
                                "," & CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(slavemassimoCorrente_in, 10S, ".")


                            End If
                    End Select
                Next

            End If
        Next

        For k As Integer = 1 To 6
            result &= sliderStrings(k)
            If k < 6 Then result &= ";"
        Next

    End Sub


    ''' <summary>
    ''' Sends the configuration string. In TCP mode it goes to the first client whose id starts with
    ''' "EVK@", as UInt32 1, UInt32 83 and then the ASCII text, trimmed to 8 + text length bytes. In
    ''' serial mode only DeviceType 2 is served: byte 83 is followed by the text, and success needs
    ''' a reply whose first byte is 83. Returns False when no send took place or an exception was
    ''' caught.
    ''' </summary>
    Public Function SendHandshake() As Boolean
        'manda dati realtime
        Dim outfunc As Boolean = False

        Dim sndStrSerial As String = ""
        Call BuildKnobConfigString(sndStrSerial)

        If ConnectionMode = 1 Then
            'invia cambiamenti
            Try

                Dim targetUser As String = ""
                Dim uUser As Integer = KnobHost.Users.Count

                For Each Utente As String In KnobHost.Users
                    If Utente.StartsWith("EVK@") Then

                        targetUser = Utente

                        Exit For
                    End If
                Next

                If targetUser <> "" Then

                    ' The 6145-byte buffer leaves 6137 bytes for the text. A longer string makes
                    ' ConstrainedCopy throw; the Catch logs it and the result stays False.
                    Dim Send(6144) As Byte
                    Dim Risposta As UInteger = 1
                    Dim Manipolato As Byte()
                    Manipolato = System.BitConverter.GetBytes(Risposta)
                    System.Array.ConstrainedCopy(Manipolato, 0, Send, 0, Manipolato.Length)
                    Risposta = 83
                    Manipolato = System.BitConverter.GetBytes(Risposta)
                    System.Array.ConstrainedCopy(Manipolato, 0, Send, 4, Manipolato.Length)

                    Dim RisposTx As Byte() = NetComm.Host.Convert2Ascii(sndStrSerial)

                    System.Array.ConstrainedCopy(RisposTx, 0, Send, 8, RisposTx.Length)

                    ' ReDim Preserve shrinks the buffer to the header plus the text: a 20-byte
                    ' string gives an upper bound of 27, which is 28 bytes.
                    ReDim Preserve Send(7 + RisposTx.Length)

                    KnobHost.SendBufferSize = 400
                    KnobHost.ReceiveBufferSize = 64

                    KnobHost.SendData(targetUser, Send)
                    outfunc = True


                End If
            Catch ex As Exception
                SuperDebugPrint(ex.Message)

            End Try

        ElseIf ConnectionMode = 0 Then
            If DeviceType = 2 Then

                Try

                    Dim Send(6144) As Byte
                    Send(0) = 83
                    Dim RisposTx As Byte() = NetComm.Host.Convert2Ascii(sndStrSerial)

                    System.Array.ConstrainedCopy(RisposTx, 0, Send, 1, RisposTx.Length)
                    ' The upper bound equals the text length, leaving one command byte plus the
                    ' text: 20 characters give 21 bytes.
                    ReDim Preserve Send(RisposTx.Length)

                    Dim InnerRicercaComm As SerialPort = AppContext.AppContext.MainForm.SerialPortPot
                    InnerRicercaComm.Write(Send, 0, Send.Length)

                    Dim startClock As Long = My.Computer.Clock.TickCount
                    Dim lastCount As Integer = 0
                    Dim bytesAvailable As Integer
                    Dim reply() As Byte = New Byte(255) {}

                    ' Unlike the wait in PollSerialPort, this one restarts its 500 ms window on
                    ' every change in BytesToRead. It ends only after 500 ms with no new bytes,
                    ' and busy-waits the calling thread the whole time.
                    While My.Computer.Clock.TickCount - startClock < 500
                        If lastCount <> InnerRicercaComm.BytesToRead Then
                            startClock = My.Computer.Clock.TickCount
                            lastCount = InnerRicercaComm.BytesToRead
                        End If
                    End While
                    bytesAvailable = InnerRicercaComm.BytesToRead

                    If bytesAvailable > 0 Then
                        ' More than 256 waiting bytes make Read throw, because the buffer is too
                        ' small, and the Catch then returns False. If nothing arrived, reply(0)
                        ' stays 0 and the result is False.
                        InnerRicercaComm.Read(reply, 0, bytesAvailable)
                    End If

                    If reply(0) = 83 Then
                        outfunc = True
                    End If

                    InnerRicercaComm = Nothing
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)

                End Try

            End If
        End If

        Return outfunc

    End Function


    ''' <summary>
    ''' Works in TCP mode only. It sends an 8-byte frame, UInt32 1 followed by UInt32 34, to the
    ''' first client whose id starts with "EVK@". Serial mode, no matching client or an exception
    ''' all return False.
    ''' </summary>
    Public Function SendShutdownFrame() As Boolean
        Dim outfunc As Boolean = False

        If ConnectionMode = 1 Then
            'invia cambiamenti
            Try

                Dim targetUser As String = ""
                Dim uUser As Integer = KnobHost.Users.Count

                For Each Utente As String In KnobHost.Users
                    If Utente.StartsWith("EVK@") Then

                        targetUser = Utente

                        Exit For
                    End If
                Next

                If targetUser <> "" Then

                    Dim Send(6144) As Byte
                    Dim Risposta As UInteger = 1
                    Dim Manipolato As Byte()
                    Manipolato = System.BitConverter.GetBytes(Risposta)
                    System.Array.ConstrainedCopy(Manipolato, 0, Send, 0, Manipolato.Length)
                    Risposta = 34
                    Manipolato = System.BitConverter.GetBytes(Risposta)
                    System.Array.ConstrainedCopy(Manipolato, 0, Send, 4, Manipolato.Length)
                    ReDim Preserve Send(7)

                    KnobHost.SendBufferSize = 400
                    KnobHost.ReceiveBufferSize = 64

                    KnobHost.SendData(targetUser, Send)
                    outfunc = True


                End If
            Catch ex As Exception
                SuperDebugPrint(ex.Message)

            End Try

        End If

        Return outfunc

    End Function
    ''' <summary>
    ''' Resends the configuration when a TCP client with the "EVK@" prefix is connected, and clears
    ''' RetryPending on success. It does nothing in serial mode or before OpenPort has created the
    ''' host. SendHandshake repeats the same client search.
    ''' </summary>
    Public Sub RetryHandshake()

        Dim targetUser As String = ""
        Dim uUser As Integer

        If ConnectionMode = 1 Then

            If KnobHost Is Nothing Then Exit Sub

            Try

                targetUser = ""
                uUser = KnobHost.Users.Count

                For Each Utente As String In KnobHost.Users
                    If Utente.StartsWith("EVK@") Then

                        targetUser = Utente

                        Exit For
                    End If
                Next

                If targetUser <> "" Then
                    If SendHandshake() Then
                        RetryPending = False

                    End If
                End If


            Catch ex As Exception
                SuperDebugPrint(ex.Message)


            End Try

        End If

    End Sub

    ''' <summary>
    ''' Acts only in TCP mode. When a matching client is connected, it sends the frame from
    ''' SendShutdownFrame and clears ShutdownRequested on success; in serial mode the request is
    ''' handled by PollSerialPort, which sends "!".
    ''' </summary>
    Public Sub RetrySerialHandshake()

        Dim targetUser As String = ""
        Dim uUser As Integer

        If ConnectionMode = 1 Then

            If KnobHost Is Nothing Then Exit Sub

            Try

                targetUser = ""
                uUser = KnobHost.Users.Count

                For Each Utente As String In KnobHost.Users
                    If Utente.StartsWith("EVK@") Then

                        targetUser = Utente

                        Exit For
                    End If
                Next

                If targetUser <> "" Then
                    If SendShutdownFrame() Then
                        MelriZaCommonModule.ShutdownRequested = False

                    End If
                End If


            Catch ex As Exception
                SuperDebugPrint(ex.Message)


            End Try

        End If

    End Sub

End Module
End Namespace
