' Waits on a device over CAN during programming and records any failure. Four polling loops cover
' the device going off, coming on, acknowledging a flash erase and returning a checksum after the
' firmware is sent. Helpers support them: they read a time-left field, write a reset command, log
' to a file, run staged auxiliary-device instructions and show the progress form. Every loop polls
' and clears _progressForm2.AbortRequested, and calls Application.DoEvents so the form stays
' responsive. Failures go into the caller's StatoCorrente_Code/StatoCorrente_Text arrays through
' AssegnaErrore_Auto, and Logga writes only while extern_logFlag is set.
Option Strict Off
Option Explicit On

Imports TalvaLor.SyneBex

Partial Public Class Programming
    Implements IDisposable

    ''' <summary>
    ''' Error codes passed to AssegnaErrore_Auto, which records them in
    ''' StatoCorrente_Code/StatoCorrente_Text.
    ''' </summary>
    Public Const ERRORE_OperazioniConDeviceAusiliario As Integer = 14

    'checksum
    Public Const ERRORE_Time_Out_Nessun_Checksum_ricevuto As Integer = 20
    ''' <summary>
    ''' This value is also compared against the first received data byte in the flash-erase ACK loop
    ''' and the checksum loop, so it serves both as an error code and as a response value.
    ''' </summary>
    Public Const ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri As Integer = 22

    ''' <summary>
    ''' Index into MSG_Array of the remaining-time label shown during the key-off wait.
    ''' </summary>
    Public Const Messaggio_TempoRimastoAlloSpegnimento_Index As Integer = 32

    Public Const ERRORE_Timeout_Aspettando_key_on As Integer = 26
    Public Const ERRORE_Timeout_Aspettando_key_off As Integer = 27
    Public Const ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off As Integer = 28


    'MESSAGCAN.BAS()

    Public extern_ErroreCanUsb As Boolean
    'GESTIONE_ECT2() 
    Public extern_logFlag As Boolean


    ''' <summary>
    ''' Waits until the device is seen as off, which is when reading its static table start address
    ''' stops returning IsOK. While it waits, it shows the device's time-left field and a countdown.
    ''' It ends with an error if nothing changes within the initial timeout, if the countdown runs
    ''' past TempodiSpegnimentoIpotizzatoInSec, or if the user aborts.
    ''' </summary>
    Public Sub LoopDiAttesaCommutazioneSuOff_Auto(owner As Form, ByRef DetectedDeviceCount As Integer, DeviceName As String, CpVersion As Integer, ByVal TimeLeft As TimeLeftType, ByRef OKDevice As Boolean, ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, NomeOggettoLocale As String, ResetEsplicito As Boolean, TempodiSpegnimentoIpotizzatoInSec As Double, MSG_Array() As String)
        ' Any runtime error shows a message box and then resumes at the next statement, so the
        ' loop carries on after the error.
        On Error GoTo error_Renamed

        Dim TimeOutInizio_int As Integer

        Dim TimeOutInizio_long As Long
        Dim OraCorrente As Long
        Dim TMPLeft As Long
        Dim valore_letto As UInteger
        Dim NumeroBytesLetto As Integer
        Dim s_moltiplicatore As String
        Dim TimeTotal As Long


        ' The initial timeout is at least 10 s and is raised to the expected shutdown time when
        ' that is longer; for example, 25.5 s gives 25500 ms.
        TimeOutInizio_int = 10000
        If TempodiSpegnimentoIpotizzatoInSec * 1000 > TimeOutInizio_int Then
            TimeOutInizio_int = TempodiSpegnimentoIpotizzatoInSec * 1000
        End If

        ' Zero means the countdown has not started yet. Once the time-left value changes, this
        ' holds the tick when it did, and the initial timeout below no longer applies.
        TimeOutInizio_long = 0

        s_moltiplicatore = ""

        GESTIONE_frmStato_PROGRAMMAZIONE("SINGLE", MSG_Array(0) & """" & NomeOggettoLocale & """")
        If Not ResetEsplicito Then GESTIONE_frmStato_PROGRAMMAZIONE("APPEND", MSG_Array(1))

        DetectedDeviceCount = 0

        ' Baseline time-left value. TimeLeftCal returns "-1" when the field is missing or
        ' unreadable, which keeps the countdown block below from running.
        TimeTotal = Val(TimeLeftCal(TimeLeft, DeviceName))

        Dim TimeReset As Long = My.Computer.Clock.TickCount


        Dim AddressTimeLeft As New CalneZa.AddressS
        While True
            PrintBitRateLabel(DeviceName, OffBitRate)

            ' Applies only before the countdown starts. After that, only the expected-time check
            ' and the device detection end the loop.
            If TimeOutInizio_long = 0 Then
                If My.Computer.Clock.TickCount - TimeReset > TimeOutInizio_int Then
                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Timeout_Aspettando_key_off, Str(TimeOutInizio_int / 1000))
                    Exit While
                End If

            End If
            If _progressForm2.AbortRequested Then
                _progressForm2.AbortRequested = False
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Programmazione_interrotta_da_utente, "")
                Exit While
            End If

            ' OraCorrente starts at zero, so the first pass normally refreshes at once. After
            ' that, the status refreshes at most every 500 ms.
            If My.Computer.Clock.TickCount - OraCorrente > 500 Then
                If ResetEsplicito = False And TimeTotal > 0 Then
                    GESTIONE_frmStato_PROGRAMMAZIONE("SINGLE", MSG_Array(0) & """" & NomeOggettoLocale & """")

                    TMPLeft = Val(TimeLeftCal(TimeLeft, DeviceName))
                    If TimeOutInizio_long = 0 Then
                        ' The first read that differs from the baseline marks the start of the
                        ' countdown and adds " -> " to the displayed value.
                        If TMPLeft <> TimeTotal Then
                            TimeOutInizio_long = My.Computer.Clock.TickCount
                            s_moltiplicatore = " -> "
                        End If
                    Else
                        ' While more than 5 remain, the value 5 is converted through the field's
                        ' scaling and written to the field's resolved address.
                        If TMPLeft > 5 Then
                            valore_letto = TimeLeft.Scaling.Ingtobin_X(5, NumeroBytesLetto, False, False)
                            AddressTimeLeft = _communication.IndirizzoSToAssolutoDaContenuto(StaticTableMode, DeviceName, "", "", TimeLeft.FieldContent, NumeroBytesLetto)
                            If AddressTimeLeft.IsOK Then
                                CType(_communication, SyneBex).WriteCAN_numero_versioni(DeviceName, AddressTimeLeft.ReadOnlyAddressValue, valore_letto, NumeroBytesLetto, _communication.DevIDVAR(DeviceName).LSBMSB)
                            End If
                        End If
                        If TempodiSpegnimentoIpotizzatoInSec > 0 Then
                            ' Elapsed countdown time in seconds. For example, an expected time of
                            ' 20 s, a start at tick 1000 and a current tick of 22000 give 21 s >
                            ' 20, which is an error.
                            If (My.Computer.Clock.TickCount - TimeOutInizio_long) / 1000 > TempodiSpegnimentoIpotizzatoInSec Then
                                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off, "")
                                Exit While
                            End If
                        End If

                    End If
                    GESTIONE_frmStato_PROGRAMMAZIONE("APPEND", MSG_Array(1))
                    GESTIONE_frmStato_PROGRAMMAZIONE("APPEND", MSG_Array(Messaggio_TempoRimastoAlloSpegnimento_Index) & Trim(Str(TMPLeft) & s_moltiplicatore))
                End If

                OraCorrente = My.Computer.Clock.TickCount
            End If

            ' A failed read of the static table start address is taken as the device being off.
            If OKDevice = False Then
                If _communication.SCO_get_indirizzo_inizio_tab_statica(StaticTableMode, DeviceName, True, True).IsOK = False Then
                    OKDevice = True
                    DetectedDeviceCount = 1
                End If
            End If

            If DetectedDeviceCount = 1 Then
                ' Pauses one second before reporting the device as off and leaving the loop.
                System.Threading.Thread.Sleep(1000)
                GESTIONE_frmStato_PROGRAMMAZIONE("SINGLE", MSG_Array(0) & """" & NomeOggettoLocale & """")
                GESTIONE_frmStato_PROGRAMMAZIONE("APPEND", MSG_Array(Messaggio_DeviceSpento_Index))

                Logga("Off", True)
                Exit While
            End If
            Application.DoEvents()
        End While

        Exit Sub
error_Renamed:
        ' Because of Resume Next, the error is reported and execution continues at the statement
        ' after the one that failed.
        Filtered_Gestione_MsgBox(owner, "Error: " & Err.Number & " - " & Err.Description, MsgBoxStyle.OKOnly Or MsgBoxStyle.Exclamation, "Warning!")
        Resume Next

    End Sub
    ''' <summary>
    ''' Runs the "KEYON" auxiliary instructions, then reads one CAN packet per pass for up to 50 s,
    ''' looking for a first data byte of 5. TestIdDevice is toggled by the packet length: a 2-byte
    ''' reply of 5 sets it and a 1-byte reply of 5 clears it. When it is set, the second byte must
    ''' also equal the expected kernel ID. A detection exits at once, and reaching the time limit
    ''' records a key-on timeout.
    ''' </summary>
    Public Sub LoopDiAttesaCommutazioneSuOn_Auto(owner As Form, ByRef DetectedDeviceCount As Integer, devicename As String, ByRef OKDevice As Boolean, ByRef TestIdDevice As Boolean, ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, istruzioni() As Instruction, DeviceNameAux As String)
        On Error GoTo error_Renamed

        ' Payload byte k is stored at index k (1-based), so index 0 is unused and eight bytes fit.
        Dim RCV_Buffer(10) As Integer

        extern_ErroreCanUsb = True

        Dim Record_indietro As Integer
        Dim i As Integer

        Dim TimeStart As Long


        Dim Pacchetto() As TipoPacchettoCan
        Dim b As Integer
        Dim ricevuti As Integer
        Dim ec As Integer
        Dim PacchettoR0 As TipoPacchettoCan

        b = 1
        ' Only element 1 is filled and read; element 0 stays empty.
        ReDim Pacchetto(b)

        If istruzioni.Length > 0 Then


            ' A failure in the auxiliary instructions is recorded, but the wait for key-on still
            ' runs.
            If EseguiIstruzioniSuDispositivoAusiliario(istruzioni, DeviceNameAux, "KEYON") = False Then
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_OperazioniConDeviceAusiliario, "")
            End If

        End If


        DetectedDeviceCount = 0
        TimeStart = My.Computer.Clock.TickCount
        ricevuti = 1

        While True


            PrintBitRateLabel(devicename, OnBitRate)
            If _progressForm2.AbortRequested Then
                _progressForm2.AbortRequested = False
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Programmazione_interrotta_da_utente, "")
                ' Abort leaves the Sub directly, so the timeout error after the loop is not added.
                Exit Sub
            End If

            Pacchetto(1) = _communication.SCO_GenericaLetturaPacchettoCan_ker(devicename)


            ' Each pass handles exactly the one packet read above.
            ricevuti = 1
            Logga("Numero pacchetti richiesti: " & Str(b) & " ..ricevuti: " & Str(ricevuti), True)
            For ec = 1 To ricevuti
                Logga("Pacchetto: " & Str(ec), True)
                PacchettoR0 = Pacchetto(ec)
                Record_indietro = Record_indietro + 1


                ' A negative Idr0 is treated as no valid packet and is only logged.
                If PacchettoR0.Idr0 >= 0 Then

                    Logga("Idr0 >= 0", True)
                    ' Copies at most eight payload bytes.
                    For i = 1 To MinOf_Auto(8, PacchettoR0.Nbytes)
                        RCV_Buffer(i) = PacchettoR0.AByte(i - 1)

                        Logga("RB[" & Trim(Str(i)) & "] = " & Hex(RCV_Buffer(i)), False)
                    Next

                    If TestIdDevice = False Then
                        If PacchettoR0.Nbytes = 2 And RCV_Buffer(1) = 5 Then
                            TestIdDevice = True
                        End If
                    Else
                        If PacchettoR0.Nbytes = 1 And RCV_Buffer(1) = 5 Then
                            TestIdDevice = False
                        End If

                    End If

                    If TestIdDevice Then


                    Else
                        ' Without the ID test, a first byte of 5 is enough. Any other packet skips
                        ' the ID comparison below.
                        If OKDevice = False And RCV_Buffer(1) = 5 Then

                            DetectedDeviceCount = 1
                            OKDevice = True
                            Exit For
                        Else
                            GoTo elementoP0

                        End If

                    End If


                    ' Reached only when TestIdDevice is True: the second payload byte must match
                    ' the device's expected kernel ID.
                    If _communication.DevIDVAR(devicename).AskBaseCANId_Kernel_IDEFI = RCV_Buffer(2) Then
                        If OKDevice = False And RCV_Buffer(1) = 5 Then '5 = after power ON, answer to get Offline base CAN Address Message
                            DetectedDeviceCount = 1
                            OKDevice = True
                            Exit For
                        End If
                    End If

elementoP0:
                    ' Detection exits the Sub, skipping the timeout error after the loop.
                    If DetectedDeviceCount = 1 Then
                        Exit Sub
                    End If
                Else
                    Logga("Error. Idr0 =" & Str(PacchettoR0.Idr0), True)

                End If

            Next
            System.Windows.Forms.Application.DoEvents()

            ' The 50000 ms limit is checked after each read, so the real wait can run past it by
            ' one read's duration.
            If My.Computer.Clock.TickCount - TimeStart > 50000 Then Exit While

        End While
        ' Reached only when the time limit ends the loop.
        AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Timeout_Aspettando_key_on, "")
        Exit Sub
error_Renamed:
        Filtered_Gestione_MsgBox(owner, "Error: " & Err.Number & " - " & Err.Description, MsgBoxStyle.OKOnly Or MsgBoxStyle.Exclamation, "Warning!")
        Resume Next

    End Sub
    ''' <summary>
    ''' Waits for the device's reply after a flash erase. It has no time limit: the loop ends only
    ''' on abort, on detection, or on a first byte other than 5. A first byte of 6 (logged as ACK)
    ''' or of the value of ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri (logged
    ''' as HC08 ACK) counts as detection. The latter also sets Reload for the caller.
    ''' </summary>
    Public Sub LoopDiAttesaACKDopoCancellazioneFlash_Auto(ByRef DetectedDeviceCount As Integer, devicename As String, ByRef OKDevice As Boolean, TestIdDevice As Boolean, ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, ByRef Reload As Boolean)

        Dim Pacchetto As TipoPacchettoCan
        Dim RCV_Buffer(10) As Integer
        Dim i As Integer



        ' Reload is cleared on entry, so only an HC08 reply in this call can set it.
        Reload = False

        While True
            If _progressForm2.AbortRequested Then
                _progressForm2.AbortRequested = False
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Programmazione_interrotta_da_utente, "")
                Exit While
            End If
            Pacchetto = _communication.SCO_GenericaLetturaPacchettoCan_ker(devicename)

            Logga("idr0=" & Str(Pacchetto.Idr0) & " idr1=" & Str(Pacchetto.Idr1) & " idr2=" & Str(Pacchetto.Idr2), True)


            If Pacchetto.Idr0 >= 0 Then


                Logga("len=" & Str(Pacchetto.Nbytes), True)
                For i = 1 To MinOf_Auto(8, Pacchetto.Nbytes)
                    RCV_Buffer(i) = Pacchetto.AByte(i - 1)
                    Logga("[" & Trim(Str(i - 1)) & "] 0x" & Hex(RCV_Buffer(i)), True)
                Next
                ' The reply is considered only while no device has been detected, and only when no
                ' ID test is asked for or the second byte equals the expected kernel ID.
                If OKDevice = False AndAlso (TestIdDevice = False Or _communication.DevIDVAR(devicename).AskBaseCANId_Kernel_IDEFI = RCV_Buffer(2)) Then
                    If RCV_Buffer(1) = 6 Then
                        DetectedDeviceCount = 1
                        OKDevice = True
                        Logga("Ricevuto ACK", True)
                    ElseIf RCV_Buffer(1) = ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri Then
                        DetectedDeviceCount = 1
                        OKDevice = True
                        Logga("RICEVUTO ACK HC08", True)
                        Reload = True
                    Else
                        ' A first byte equal to ERRORE_Errore_di_Checksum is logged as NACK. Any
                        ' first byte other than 5 then ends the loop without a detection, while 5
                        ' keeps it waiting.
                        If RCV_Buffer(1) = ERRORE_Errore_di_Checksum Then
                            Logga("Ricevuto NACK", True)
                        End If
                        If RCV_Buffer(1) <> 5 Then
                            Exit While
                        End If
                    End If
                End If

                If DetectedDeviceCount = 1 Then Exit While
            End If


            System.Windows.Forms.Application.DoEvents()


        End While

    End Sub

    ''' <summary>
    ''' Waits up to TimeOutLimit_mSec for the device to return a checksum and compares it with
    ''' CheckSum. All outcomes jump to elementoEND: a match, a NACK, an HC08 reply, a timeout or an
    ''' abort. If there was neither a match nor a reload request, elementoEND adds a timeout error
    ''' when StatoCorrente_Code's upper bound is still 0.
    ''' </summary>
    Public Sub LoopDiAttesaCheckSumDopoSendFirmware(CheckSum As Integer, devicename As String, ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, TimeOutLimit_mSec As Integer, AllowRetry As Boolean, ByRef ReLoadDaCheckSum As Boolean)


        Dim Pacchetto() As TipoPacchettoCan
        Dim RCV_Buffer(10) As Integer
        Dim i As Integer
        Dim valore_check As Long
        Dim Volte_vecchio As Integer
        Dim tempo_log As Integer
        Dim trovato_checksum As Boolean

        Dim tmpdbl As Double

        ReLoadDaCheckSum = False

        trovato_checksum = False

        ReDim Pacchetto(1)

        Logga("CheckSum calcolata=" & Str(CheckSum), True)
        ' Start tick for every timeout comparison and for the countdown display.
        tmpdbl = My.Computer.Clock.TickCount

        Dim pktNum As Integer
        Dim tmpint As Integer

        While True
            PrintBitRateLabel(devicename, OnBitRate)

            If _progressForm2.AbortRequested Then
                _progressForm2.AbortRequested = False
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Programmazione_interrotta_da_utente, "")
                GoTo elementoEND
            End If


            Pacchetto(1) = _communication.SCO_GenericaLetturaPacchettoCan_ker(devicename)

            pktNum = 1
            Logga("Numero pacchetti ricevuti: " & Str(pktNum), True)
            For tmpint = 1 To pktNum
                Logga("Pacchetto: " & Str(tmpint), True)
                Logga(" idr0=" & Str(Pacchetto(tmpint).Idr0) & " idr1=" & Str(Pacchetto(tmpint).Idr1) & " idr2=" & Str(Pacchetto(tmpint).Idr2), True)
                If Pacchetto(tmpint).Idr0 >= 0 Then


                    Logga(" len=" & Str(Pacchetto(tmpint).Nbytes), True)
                    For i = 1 To Pacchetto(tmpint).Nbytes
                        RCV_Buffer(i) = Pacchetto(tmpint).AByte(i - 1)
                        Logga(" [" & Trim(Str(i - 1)) & "] 0x" & Hex(RCV_Buffer(i)), True)
                    Next

                    ' A 1-byte reply equal to the HC08 value asks for a reload only when
                    ' AllowRetry is set. Without it the loop ends with ReLoadDaCheckSum False,
                    ' which leaves the decision to the final block at elementoEND.
                    If Pacchetto(tmpint).Nbytes = 1 And RCV_Buffer(1) = ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri Then
                        If AllowRetry = False Then GoTo elementoEND

                        Logga("Ricevuto ACK HC08", True)
                        ReLoadDaCheckSum = True
                        GoTo elementoEND
                    End If
                    ' A 1-byte reply equal to ERRORE_Errore_di_Checksum is recorded as a NACK
                    ' error.
                    If Pacchetto(tmpint).Nbytes = 1 And RCV_Buffer(1) = ERRORE_Errore_di_Checksum Then
                        AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_Ricevuto_NACK, "")
                        Logga("Ricevuto NACK", True)

                        GoTo elementoEND
                    End If
                    ' The first two bytes form a big-endian 16-bit value; for example, 0x12 and
                    ' 0x34 give 0x12*256+0x34 = 4660.
                    valore_check = RCV_Buffer(1)
                    valore_check = valore_check * 256
                    valore_check = valore_check + RCV_Buffer(2)
                    Logga("CheckSum ricevuta=" & Str(valore_check), True)


                    ' A wrong length or value does not fail at once. The error is raised only when
                    ' it arrives after the time limit, so a later packet can still match.
                    Select Case Pacchetto(tmpint).Nbytes
                        Case 0
                            If My.Computer.Clock.TickCount - tmpdbl > TimeOutLimit_mSec Then
                                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Time_Out_Nessun_Checksum_ricevuto, "")
                                GoTo elementoEND
                            End If
                        Case 2
                            If valore_check = CheckSum Then
                                trovato_checksum = True

                                GoTo elementoEND
                            Else
                                If My.Computer.Clock.TickCount - tmpdbl > TimeOutLimit_mSec Then
                                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_di_Checksum, "")
                                    GoTo elementoEND
                                End If
                            End If
                        ' A 3-byte reply also needs its third byte to equal the expected kernel
                        ' ID. A matching checksum with a different ID keeps the loop waiting.
                        Case 3
                            If valore_check = CheckSum Then
                                If _communication.DevIDVAR(devicename).AskBaseCANId_Kernel_IDEFI = RCV_Buffer(3) Then
                                    trovato_checksum = True

                                    GoTo elementoEND
                                End If
                            Else
                                If My.Computer.Clock.TickCount - tmpdbl > TimeOutLimit_mSec Then
                                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_di_Checksum, "")
                                    GoTo elementoEND
                                End If
                            End If

                        Case Else
                            If My.Computer.Clock.TickCount - tmpdbl > TimeOutLimit_mSec Then
                                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri, " (" & Trim(Str(Pacchetto(tmpint).Nbytes)) & ")")
                                GoTo elementoEND
                            End If

                    End Select


                Else
                    If My.Computer.Clock.TickCount - tmpdbl > TimeOutLimit_mSec Then
                        AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Time_Out_Nessun_Checksum_ricevuto, "")
                        GoTo elementoEND
                    End If
                End If
            Next
            ' Whole seconds remaining, for example (10000 - 3400) / 1000 = 6.6, which is stored as
            ' 7. The status is rewritten only when this number changes.
            tempo_log = (TimeOutLimit_mSec - (My.Computer.Clock.TickCount - tmpdbl)) / 1000
            If tempo_log <> Volte_vecchio Then
                GESTIONE_frmStato_PROGRAMMAZIONE("SINGLE", Trim(Str(tempo_log)))

            End If
            Volte_vecchio = tempo_log
            ' When time runs out this way, no error is recorded here. The final block decides it.
            If My.Computer.Clock.TickCount - tmpdbl >= TimeOutLimit_mSec Then Exit While


        End While

elementoEND:
        ' When there was neither a match nor a reload request, the timeout error is added only if
        ' StatoCorrente_Code's upper bound is still 0.
        If trovato_checksum = False Then
            If ReLoadDaCheckSum = False Then
                If UBound(StatoCorrente_Code) = 0 Then
                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Time_Out_Nessun_Checksum_ricevuto, "")

                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Returns the smaller of the two values, or b when they are equal. The wait loops use it to
    ''' cap copied payload bytes at eight.
    ''' </summary>
    Function MinOf_Auto(ByRef A As Byte, ByRef b As Byte) As Byte
        If A < b Then
            MinOf_Auto = A
        Else
            MinOf_Auto = b
        End If
    End Function
    ''' <summary>
    ''' Returns the time-left field's value as a string, or "-1" when the field content is empty or
    ''' its address cannot be resolved. The raw value at the resolved address goes through the
    ''' field's scaling and is formatted with 1 as the decimals argument, and callers convert the
    ''' string back with Val.
    ''' </summary>
    Public Function TimeLeftCal(ByRef TimeLeft As TimeLeftType, DeviceName As String) As String

        Dim TimeLEFT_str As String
        Dim AddressTimeLeft As CalneZa.AddressS
        Dim NumeroBytesLetto As Integer


        If TimeLeft.FieldContent = "" Then
            TimeLEFT_str = "-1"
        Else
            AddressTimeLeft = _communication.IndirizzoSToAssolutoDaContenuto(StaticTableMode, DeviceName, "", "", TimeLeft.FieldContent, NumeroBytesLetto)
            If AddressTimeLeft.IsOK Then
                TimeLEFT_str = CalneZa.StringModule.NUM_to_STRINGA_decimali(TimeLeft.Scaling.Bintoing_X(AddressTimeLeft.ReadOnlyAddressValue, NumeroBytesLetto, False), 1)
            Else
                TimeLEFT_str = "-1"
            End If
        End If

        Return TimeLEFT_str

    End Function

    ''' <summary>
    ''' Left-pads VALORE with zeros and keeps its rightmost zeri characters. For example, 7 with 3
    ''' gives "007", and 12345 with 3 gives "345".
    ''' </summary>
    Function StriZeri(ByVal VALORE As Long, ByVal zeri As Short) As String

        Return Right(New String("0"c, zeri) & Trim(Str(VALORE)), zeri)

    End Function
    ''' <summary>
    ''' Fills indices 1 to 12 with English month abbreviations and leaves index 0 untouched.
    ''' </summary>
    Public Sub InizializzaMesiInglesi()

        MeseInglese(12) = "Dec"
        MeseInglese(11) = "Nov"
        MeseInglese(10) = "Oct"
        MeseInglese(9) = "Sep"
        MeseInglese(8) = "Aug"
        MeseInglese(7) = "Jul"
        MeseInglese(6) = "Jun"
        MeseInglese(5) = "May"
        MeseInglese(4) = "Apr"
        MeseInglese(3) = "Mar"
        MeseInglese(2) = "Feb"
        MeseInglese(1) = "Jan"
    End Sub

    ''' <summary>
    ''' Sends the reset command. Its address content is resolved to an offline address through the
    ''' device's ElfOriented setting. A non-empty TmpErrorDescr is passed as the target of a
    ''' string-addressed write of Command_Value. Otherwise Command_Value is written as a number at
    ''' Kindir, using Command_ABS_Bytes and the device's byte order.
    ''' </summary>
    Public Sub Resetta(DeviceName As String, ResetVar As ResetType)

        Dim TmpErrorDescr As String
        Dim resystem As Boolean

        Dim Kindir As ULong
        Dim KindirAux As Long

        TmpErrorDescr = ""

        resystem = _communication.DevIDVAR(DeviceName).ElfOriented

        KindirAux = -1
        DorroLio.ZenbeDor.GetOfflineAddressFromContent(resystem, ResetVar.Command_Generic_Address_Content, TmpErrorDescr, Kindir, KindirAux)


        If TmpErrorDescr <> "" Then
            CType(_communication, SyneBex).SCO_WriteCAN_St_Versioni(StaticTableMode, DeviceName, TmpErrorDescr, ResetVar.Command_Value)
        Else

            If Kindir >= 0 Then
                CType(_communication, SyneBex).WriteCAN_numero_versioni(DeviceName, Kindir, ResetVar.Command_Value, ResetVar.Command_ABS_Bytes, _communication.DevIDVAR(DeviceName).LSBMSB)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Win32 call that fills a SYSTEMTIME with the local time, used for log timestamps.
    ''' </summary>
    Private Declare Sub GetLocalTime Lib "kernel32" (ByRef p0 As SYSTEMTIME)

    ''' <summary>
    ''' When extern_logFlag is set, appends one line to EC.log in the log directory. With timeflag
    ''' set, the line starts with minutes.seconds.milliseconds, for example "07.05.042 ". File
    ''' number 5 is opened and closed on every call, so no other code may hold that number open at
    ''' the same time.
    ''' </summary>
    Public Sub Logga(stringa As String, timeflag As Boolean)

        Dim st As SYSTEMTIME

        Dim t1 As String

        t1 = ""

        If extern_logFlag Then
            If timeflag Then
                GetLocalTime(st)
                t1 = st.wMinute.ToString("00") & "." & st.wSecond.ToString("00") & "." & st.wMilliseconds.ToString("000") & " "
            End If

            FileOpen(5, CalneZa.EvneZa.Directory_Log_File_ECT() & "\EC.log", OpenMode.Append)

            PrintLine(5, t1 & stringa)
            FileClose(5)
        End If

    End Sub

    ''' <summary>
    ''' Runs, in order, the instructions whose Stage matches Stage, ignoring case. "write" puts the
    ''' byte in Parameters(2) at the address given by Parameters(1) on the auxiliary device. "pause"
    ''' waits Parameters(0) ms. "readInLoop" polls one byte until it equals Parameters(2) or
    ''' Parameters(3) ms pass. Other command IDs are ignored. The result is False on abort or on a
    ''' readInLoop timeout, and True otherwise.
    ''' </summary>
    Public Function EseguiIstruzioniSuDispositivoAusiliario(ByVal istruzioni() As Instruction, AuxDeviceName As String, Stage As String) As Boolean
        Dim active_stage As String
        Dim INDIRIZZO_Assoluto As CalneZa.AddressS
        Dim Byte_Scrivi() As Byte
        Dim KindirAbs As Integer
        Dim KindirAbsLettura As Integer
        Dim valore As ULong


        Dim Record_indietro As Integer

        ReDim Byte_Scrivi(-1)

        Dim timeoutword As Long

        ' Stays True unless an abort or a readInLoop timeout changes the result.
        EseguiIstruzioniSuDispositivoAusiliario = True

        For Record_indietro = 0 To UBound(istruzioni)

            active_stage = LCase(istruzioni(Record_indietro).Stage)

            If active_stage = LCase(Stage) Then
                Select Case istruzioni(Record_indietro).CommandID.ToLower

                    Case "write".ToLower
                        If UCase(istruzioni(Record_indietro).Parameters(0)) = "AUXILIARYDEVICE" Then
                            INDIRIZZO_Assoluto = _communication.IndirizzoSToAssolutoDaContenuto(True, AuxDeviceName, "", "", CStr(istruzioni(Record_indietro).Parameters(1)), KindirAbs)
                            ' The byte goes in element 1, and the write call is given 1 for both
                            ' of its last two arguments.
                            ReDim Byte_Scrivi(1)
                            Byte_Scrivi(1) = istruzioni(Record_indietro).Parameters(2)
                            _communication.SCO_WriteCAN_ArrayBytes_Versioni(AuxDeviceName, INDIRIZZO_Assoluto.ReadOnlyAddressValue, Byte_Scrivi, 1, 1)
                        End If
                    Case "pause".ToLower
                        CalneZa.TimeModule.msPause(CInt(istruzioni(Record_indietro).Parameters(0)))

                    Case "readInLoop".ToLower
                        If UCase(istruzioni(Record_indietro).Parameters(0)) = "AUXILIARYDEVICE" Then
                            Dim IndirizzoLettura As New CalneZa.AddressS
                            IndirizzoLettura = _communication.IndirizzoSToAssolutoDaContenuto(True, AuxDeviceName, "", "", CStr(istruzioni(Record_indietro).Parameters(1)), KindirAbsLettura)
                            Dim valuetofind As Byte = CByte(istruzioni(Record_indietro).Parameters(2))
                            Dim timeoutword1 As Long = CLng(istruzioni(Record_indietro).Parameters(3))
                            timeoutword = My.Computer.Clock.TickCount
                            While True
                                ' Abort returns False at once and skips the remaining
                                ' instructions.
                                If _progressForm2.AbortRequested = True Then
                                    _progressForm2.AbortRequested = False
                                    Return False
                                End If

                                If _communication.SCO_get_valore_da_indirizzo_assoluto(True, AuxDeviceName, IndirizzoLettura.ReadOnlyAddressValue, 1, valore) Then
                                    If valore = valuetofind Then Exit While
                                End If
                                System.Windows.Forms.Application.DoEvents()

                                If My.Computer.Clock.TickCount - timeoutword > timeoutword1 Then
                                    EseguiIstruzioniSuDispositivoAusiliario = False
                                    ' A timeout leaves both the polling loop and the instruction
                                    ' loop, so later instructions are not run.
                                    Exit For
                                End If

                            End While

                        End If

                End Select
            End If
        Next Record_indietro

    End Function
    ''' <summary>
    ''' Sets the progress form's two titles and clears its status text. DoEvents lets the form
    ''' repaint before it is brought to the front.
    ''' </summary>
    Public Sub MostraProgresso(Title1 As String, Title2 As String)

        _progressForm2.Title1.Text = Title1
        _progressForm2.Title2.Text = Title2
        _progressForm2.TestoStato.Text = ""
        Application.DoEvents()

        _progressForm2.BringToFront()

    End Sub

End Class
