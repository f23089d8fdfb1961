' Waiting loops and helpers for a device-programming sequence that talks to a device over CAN
' through the shared _communication object. The wait-for-off loop reads a time-left parameter and
' can rewrite it, while the wait-for-on, ACK-after-flash-erase and checksum-after-firmware loops
' read single CAN packets and decode their first bytes. Each loop checks
' ProgressForm.AbortRequested on every pass, clears it and records the abort as an error. All
' errors go into the StatoCorrente_Code and StatoCorrente_Text arrays through AssegnaErrore_Auto.
' The loops block the caller but keep the UI responsive with Application.DoEvents, and they log
' through Logga.
Imports CalneZa.EvneZa
Imports CalneZa.FileModule
Imports CalneZa.StringModule
Imports CalneZa.TimeModule

Imports RemotableInterfaceLib.XUsbCan
Imports CalneZa
Imports CalneZa.UsbCan

Partial Public Class Programming

    '1 = gennaio
    '2 = febbraio
    '3 = marzo
    '4 = aprile
    '5 = maggio
    '---------------------------------------------------------------------
    ' Nome della variabile: Enumerati per la gestione del mappaggio 
    '			dell'array degli errori e messaggi di programmazione
    '			
    ' Descrizione: L'array e' costituito da sequenze di indici ed errore. 
    '			Per ogni gruppo di azioni viei esiste un intervallo di indici 
    '			contiguo.
    '---------------------------------------------------------------------
    '		Messaggi
    '		Errori
    '		Messaggi
    '
    '
    '
    '
    '---------------------------------------------------------------------
    ' Nome della funzione: Programming.AttendiCommutazioneSuOff
    ' Descrizione: Attende che il device venga commutato su off
    '---------------------------------------------------------------------
    Public Sub LoopDiAttesaCommutazioneSuOff_Auto(ByVal owner As Form, ByRef DetectedDeviceCount As Integer, ByVal DeviceName As String, ByVal CpVersion As Integer, ByVal TimeLeft As SyneBex.TimeLeftType, ByRef OKDevice As Boolean, ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, ByVal NomeOggettoLocale As String, ByVal ResetEsplicito As Boolean, ByVal TempodiSpegnimentoIpotizzatoInSec As Double, ByVal MSG_Array() As String)

        ' t0 starts at 0, so the first pass finds more than 500 ms elapsed once TickCount exceeds
        ' 500, and the status window is written at once.
        Dim t0 As Long
        Dim startTime As Long = 0 ' istante iniziale di osservazione della riduzione del tempo residuo
        Dim FlagsLenEnd As Integer
        Dim numVers As UInt32
        Dim timeLeftValue As Long = 0 ' tempo residuo allo spegnimento dell'energia
        Dim TimeOutInizio As Long
        Dim Msg2Title As String = ""
        Dim indirizzo As New AddressS()
        ' Any runtime error jumps to GestioneErrore, shows a message box and leaves through Uscita
        ' without setting an error code.
        On Error GoTo GestioneErrore

        ' in questa routine si vuole definire un timeout e il default e' 10 sec.
        Dim Timeout As Integer = 10000
        ' The timeout is the larger of 10 s and the estimated switch-off time, for example an
        ' estimate of 25 s gives 25000 ms. It only applies until the time-left value is first seen
        ' to change.
        If (TempodiSpegnimentoIpotizzatoInSec * 1000 > Timeout) Then
            Timeout = TempodiSpegnimentoIpotizzatoInSec * 1000
        End If

        Msg2Title = ""

        ' The first line of the status window holds the first message followed by the object name
        ' in double quotes.
        Gestione_frmStato_Programmazione("SINGLE", MSG_Array(0) & """" & NomeOggettoLocale & """")
        If ResetEsplicito = False Then
            ' se il reset non e' esplicitato dal chiamante posso,informare che ne sono richiesta di spegnimento avvenuta
            Gestione_frmStato_Programmazione("APPEND", MSG_Array(1)) 'STR_RichiestaSpegnimento"Request of power off sent")
        End If
        ' The caller's count is reset here, so it ends at 1 only if the device is detected as off
        ' during this wait.
        DetectedDeviceCount = 0
        ' This baseline is used to notice when the device starts counting down. TimeLeftCal
        ' returns "-1" when no field is configured, so Val gives -1 and the countdown branch below
        ' never runs.
        timeLeftValue = Val(TimeLeftCal(TimeLeft, DeviceName))
        ' The moment the loop begins, used for the overall timeout while no countdown has been
        ' seen yet.
        TimeOutInizio = My.Computer.Clock.TickCount
        Dim tmpIndirizzo As New AddressS()
        Do

            PrintBitRateLabel(DeviceName, BitRateCode)

            ' Once startTime is set the general timeout is no longer checked, and the estimated
            ' switch-off time limit below takes over.
            If startTime = 0 Then
                ' non si e' ancora scritto il time left
                If My.Computer.Clock.TickCount - TimeOutInizio > Timeout Then
                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Timeout_Aspettando_key_off, Str(Timeout / 1000))
                    Exit Sub
                End If
            End If

            ' The flag is cleared before returning so that the next wait does not see a stale
            ' abort request.
            If ProgressForm.AbortRequested = True Then
                ProgressForm.AbortRequested = False
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Programmazione_interrotta_da_utente, "")
                Exit Sub
            End If

            '
            ' ogni 500 mSec aggiorna i messaggi nella finestra
            '
            If My.Computer.Clock.TickCount - t0 > 500 Then
                ' The countdown is shown only when the caller sent no explicit reset and a
                ' positive time-left value was read at the start.
                If ResetEsplicito = False And timeLeftValue > 0 Then

                    Gestione_frmStato_Programmazione("SINGLE", MSG_Array(0) & """" & NomeOggettoLocale & """")
                    ' The value is read again on every refresh and compared with the starting
                    ' baseline.
                    Dim ConRes As Long = Val(TimeLeftCal(TimeLeft, DeviceName))
                    ' The first change from the baseline marks the start of the countdown, and
                    ' from then on the " -> " marker is shown after the value.
                    If startTime = 0 Then
                        If ConRes <> timeLeftValue Then
                            startTime = My.Computer.Clock.TickCount
                            Msg2Title = " -> "
                        End If
                    Else

                        If ConRes > 5 Then
                            ' se il tempo residuo e' minore di 5 non agisco per evitare page/protection fault
                            ' Devo modificare il valore del parameter 27 per allungare il tempo rimanente allo 
                            ' spegnimento dell'energia prima dello spegnimento stesso.
                            numVers = Ingtobin_X(5, TimeLeft.G1, TimeLeft.O1, TimeLeft.G2, TimeLeft.O2, FlagsLenEnd, False, False)
                            ' Ingtobin_X is given 5 with the same G1, O1, G2 and O2 fields that
                            ' TimeLeftCal passes to Bintoing_X. The result is written to the
                            ' address resolved from FieldContent, using FlagsLenEnd as the length
                            ' and the device's LSBMSB byte order. Nothing is written if the
                            ' address does not resolve.
                            tmpIndirizzo = _communication.IndirizzoSToAssolutoDaContenuto(OfflineAddressing, DeviceName, "", "", TimeLeft.FieldContent, FlagsLenEnd)
                            If tmpIndirizzo.IsOK Then
                                _communication.WriteCAN_numero_versioni(DeviceName, tmpIndirizzo.ReadOnlyAddressValue(), numVers, FlagsLenEnd, _communication.DevIDVAR(DeviceName).LSBMSB)
                            End If

                        End If
                        ' This is measured from startTime, so it counts the seconds since the
                        ' countdown began, not since the loop started.
                        If TempodiSpegnimentoIpotizzatoInSec > 0 Then
                            ' se esiste una stima di tempo di spegnimento dei relays, controlla il superamento
                            If (My.Computer.Clock.TickCount - startTime) / 1000 > TempodiSpegnimentoIpotizzatoInSec Then
                                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off, "")
                                Exit Sub
                            End If

                        End If
                    End If
                    Gestione_frmStato_Programmazione("APPEND", MSG_Array(1)) 'STR_RichiestaSpegnimento
                    Gestione_frmStato_Programmazione("APPEND", MSG_Array(Messaggio_TempoRimastoAlloSpegnimento_Index) & Trim(Str(ConRes) & Msg2Title)) 'STR_RichiestaSpegnimento

                End If
                t0 = My.Computer.Clock.TickCount
            End If
            ' A failed read of the static table start address is taken as the device having gone
            ' off, which sets OKDevice and the detected count.
            If OKDevice = False Then
                indirizzo = _communication.SCO_get_indirizzo_inizio_tab_statica(OfflineAddressing, DeviceName, True)
                If Not indirizzo.IsOK Then
                    ' presenza del device
                    OKDevice = True
                    DetectedDeviceCount = 1
                End If
            End If

            ' The 1 s sleep comes before the final "off" message is shown and logged.
            If DetectedDeviceCount = 1 Then
                Threading.Thread.Sleep(1000)
                Gestione_frmStato_Programmazione("SINGLE", MSG_Array(0) & """" & NomeOggettoLocale & """")
                Gestione_frmStato_Programmazione("APPEND", MSG_Array(Messaggio_DeviceSpento_Index)) 'STR_Spento 
                Logga("Off", True)
                Exit Sub
            End If

            Application.DoEvents()

        Loop
' The loop only leaves through Exit Sub, so this label is reached only from On Error.
GestioneErrore:
        Filtered_Gestione_MsgBox(owner, "Error: " & Err.Number & " - " & Err.Description, MsgBoxStyle.Exclamation, "Warning!")
        Resume Uscita
        Resume Next
Uscita:
    End Sub

    '---------------------------------------------------------------------
    ' Nome della funzione: Programming.AttendiCommutazioneSuOn
    ' Descrizione: Attende che il device venga commutato su on
    '---------------------------------------------------------------------
    Public Sub LoopDiAttesaCommutazioneSuOn_Auto(ByVal owner As Form, ByRef DetectedDeviceCount As Integer, ByVal devicename As String, ByRef OKDevice As Boolean, ByRef TestIdDevice As Boolean, ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, ByVal istruzioni() As Instruction, ByVal DeviceNameAux As String)
        ' Waits up to 50 s for the device to send a reply packet whose first byte is 5, after
        ' optionally running the auxiliary-device instructions for the KEYON stage. TestIdDevice
        ' can switch between plain detection and detection that also needs the second byte to
        ' match the device's kernel ID. An abort or the timeout records an error. Success leaves
        ' DetectedDeviceCount at 1 and OKDevice True.
        Dim NoPacchetti As Integer
        Dim EcArray() As SyneBex.TipoPacchettoCan
        Dim temp As SyneBex.TipoPacchettoCan
        Dim RB(10) As Integer ' RX buffer (puntatore al pacchetto di ritorno dell'ECD
        On Error GoTo GestioneErrore

        ' Sets the shared flag extern_ErroreCanUsb before any packet traffic in this wait.
        extern_ErroreCanUsb = True
        Dim LenTb As Integer
        Dim t0 As Long
        Dim NumPacchettiAttesi As Integer = 1
        ' The array has indexes 0 and 1, and only index 1 is used.
        ReDim EcArray(NumPacchettiAttesi)
        Dim i As Integer

        ' A failed auxiliary sequence records an error, but the wait for the device still goes
        ' ahead.
        If istruzioni.Length > 0 Then
            If eseguiIstruzioniSuDispositivoAusiliario(istruzioni, DeviceNameAux, "KEYON") = False Then
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_OperazioniConDeviceAusiliario, "")
            End If
        End If

        DetectedDeviceCount = 0
        t0 = My.Computer.Clock.TickCount
        Dim NumPacchetti As Integer = 1

        Do

            PrintBitRateLabel(devicename, DefaultBitRate)

            If ProgressForm.AbortRequested = True Then
                ProgressForm.AbortRequested = False
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Programmazione_interrotta_da_utente, "")
                Exit Sub
            End If

            ' Ricezione pacchetto di risposta
            EcArray(1) = _communication.SCO_GenericaLetturaPacchettoCan_ker(devicename)
            ' Only one packet is read per pass, so the For loop runs once.
            NumPacchetti = 1
            Logga("Numero pacchetti richiesti: " & Str(NumPacchettiAttesi) & " ..ricevuti: " & Str(NumPacchetti), True)
            For i = 1 To NumPacchetti
                Logga("Pacchetto: " & Str(i), True)
                temp = EcArray(i)

                NoPacchetti += 1
                If (temp.Idr0 >= 0) Then
                    Logga("Idr0 >= 0", True)
                    ' MinOf_Auto caps the copy at 8 bytes. RB is 1-based, so RB(1) holds AByte(0).
                    For LenTb = 1 To MinOf_Auto(8, temp.Nbytes)
                        RB(LenTb) = temp.AByte(LenTb - 1)
                        Logga("RB[" & Trim(Str(LenTb)) & "] = " & Hex(RB(LenTb)), False)
                    Next LenTb
                    ' When ID checking is off, a 2-byte reply starting with 5 turns it on. When it
                    ' is on, a 1-byte reply starting with 5 turns it off. The updated TestIdDevice
                    ' is returned to the caller.
                    If TestIdDevice = False Then 'NON VERIFICO L'ID PER TUTTI I KERNEL
                        If temp.Nbytes = 2 And RB(1) = 5 Then  'Ricevuto valore COb
                            TestIdDevice = True
                        End If
                    Else
                        If temp.Nbytes = 1 And RB(1) = 5 Then  'Ricevuto valore COb
                            TestIdDevice = False
                        End If
                    End If
                    ' Without ID checking, a first byte of 5 is enough. With ID checking, RB(2)
                    ' must also equal the device's AskBaseCANId_Kernel_IDEFI.
                    If TestIdDevice = False Then 'NON VERIFICO L'ID PER TUTTI I KERNEL
                        If OKDevice = False And RB(1) = 5 Then  'Ricevuto valore COb
                            ' presenza del device
                            DetectedDeviceCount = 1
                            OKDevice = True
                            Exit For
                        End If
                    Else
                        If _communication.DevIDVAR(devicename).AskBaseCANId_Kernel_IDEFI = RB(2) Then
                            If OKDevice = False And RB(1) = 5 Then  'Ricevuto valore COb
                                ' presenza del device
                                DetectedDeviceCount = 1
                                OKDevice = True
                                Exit For
                            End If
                        End If
                    End If
                    ' This is reached for packets with a non-negative Idr0. Once
                    ' DetectedDeviceCount is 1, the sub returns without recording the timeout
                    ' error.
                    If DetectedDeviceCount = 1 Then
                        Exit Sub
                    End If

                Else
                    Logga("Error. Idr0 =" & Str(temp.Idr0), True)
                End If

            Next i

            Application.DoEvents()
        Loop While My.Computer.Clock.TickCount - t0 <= 50000

        ' This is reached only when 50000 ms pass without a return.
        AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Timeout_Aspettando_key_on, "")
Uscita:
        Exit Sub
GestioneErrore:
        Filtered_Gestione_MsgBox(owner, "Error: " & Err.Number & " - " & Err.Description, MsgBoxStyle.Exclamation, "Warning!")
        Resume Uscita
        Resume Next
    End Sub


    '---------------------------------------------------------------------
    ' Nome della funzione: Programming.AttesaAckDopoCancellazioneFlash
    ' Descrizione: Attende una risposta al comando di cancellazione Flash.
    ' Valori restituiti: DetectedDeviceCount calcolato con o senza timeout, 
    '			TestIdDevice se il device e' rimasto in modalita' test
    '---------------------------------------------------------------------
    '
    Public Sub LoopDiAttesaACKDopoCancellazioneFlash_Auto(ByRef DetectedDeviceCount As Integer, ByVal devicename As String, ByRef OKDevice As Boolean, ByVal TestIdDevice As Boolean, ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, ByRef Reload As Boolean)
        ' Loops with no timeout until a reply decides the outcome or the user aborts. A first byte
        ' of 6 is an ACK. The constant
        ' ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri is also accepted and
        ' sets Reload. Any other first byte except 5 ends the wait without detection.
        Dim temp As SyneBex.TipoPacchettoCan
        Dim LenTb As Integer
        Dim RB(10) As Integer ' RX buffer (puntatore al pacchetto di ritorno dell'ECD

        ' Reload is cleared first, so it is True only when this call received the HC08-style
        ' reply.
        Reload = False
        Do

            If (ProgressForm.AbortRequested = True) Then
                ProgressForm.AbortRequested = False
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Programmazione_interrotta_da_utente, "")
                Exit Sub
            End If

            temp = _communication.SCO_GenericaLetturaPacchettoCan_ker(devicename)
            Logga("idr0=" & Str(temp.Idr0) & " idr1=" & Str(temp.Idr1) & " idr2=" & Str(temp.Idr2), True)
            ' A negative Idr0 means no packet was read, and the loop polls again.
            If temp.Idr0 >= 0 Then
                Logga("len=" & Str(temp.Nbytes), True)
                ' The bytes are copied into 1-based RB, and the log shows their 0-based positions
                ' in hex.
                For LenTb = 1 To MinOf_Auto(8, temp.Nbytes)
                    RB(LenTb) = temp.AByte(LenTb - 1)
                    Logga("[" & Trim(Str(LenTb - 1)) & "] 0x" & Hex(RB(LenTb)), True)
                Next LenTb

                ' Replies are only checked until the device has been accepted. With TestIdDevice
                ' set, the second byte must match the kernel ID, otherwise the packet is ignored.
                If OKDevice = False AndAlso (TestIdDevice = False Or _communication.DevIDVAR(devicename).AskBaseCANId_Kernel_IDEFI = RB(2)) Then
                    If RB(1) = 6 Then
                        DetectedDeviceCount = 1
                        OKDevice = True
                        Logga("Ricevuto ACK", True)
                    ElseIf RB(1) = ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri Then
                        DetectedDeviceCount = 1
                        OKDevice = True
                        Logga("RICEVUTO ACK HC08", True)
                        Reload = True
                    Else
                        If RB(1) = ERRORE_Errore_di_Checksum Then
                            Logga("Ricevuto NACK", True)
                        End If
                        ' A first byte of 5 keeps the loop waiting. Any other unrecognised byte,
                        ' including the NACK, ends the wait with DetectedDeviceCount unchanged.
                        If RB(1) <> 5 Then
                            Exit Do
                        End If
                    End If
                End If

                ' per kernel V57 +
                If DetectedDeviceCount = 1 Then
                    Exit Do
                End If

            End If
            ' This runs on every pass, so the UI and the Abort button stay live while polling.
            Application.DoEvents()
        Loop
    End Sub


    '---------------------------------------------------------------------
    ' Nome della funzione: Programming.AttesaCheckSumDopoSendFirmware
    ' Descrizione: Confronta il valore trasmesso con l'eventuale 
    '	valore ricevuto per verificare la validita' della trasmissione.
    '	Nel caso la trasmissione non fosse valida e' previsto un numero
    '	specificato di retry.
    '---------------------------------------------------------------------
    '
    Public Sub LoopDiAttesaCheckSumDopoSendFirmware(ByVal CheckSum As Integer, ByVal devicename As String, ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, ByVal TimeOutLimit_mSec As Integer, ByVal AllowRetry As Boolean, ByRef ReLoadDaCheckSum As Boolean)

        Dim RX16bit As Long
        Dim RB(10) As Integer

        ' Waits up to TimeOutLimit_mSec for the device to send back the checksum of the firmware
        ' just sent and compares it with CheckSum. A match sets reply and stops the wait. A NACK
        ' or a timeout records an error, and the special 1-byte reply sets ReLoadDaCheckSum when
        ' AllowRetry is True.
        ReLoadDaCheckSum = False
        Dim t0 As Double
        Dim reply As Boolean = False

        Dim Readed As Integer
        Dim NumPacchetti As Integer

        Const NumPacchettiAttesi As Integer = 1
        ' The array is declared as 0 to 1, and only index 1 is used.
        Dim EcArray(NumPacchettiAttesi) As SyneBex.TipoPacchettoCan '(1) *** Parte da uno...
        Dim i As Integer
        Dim PrevSec As Integer
        Dim RemainingSec As Integer

        Logga("CheckSum calcolata=" & Str(CheckSum), True)
        t0 = My.Computer.Clock.TickCount

        ' Each pass reads one packet, decodes it and updates the remaining-seconds display. The
        ' loop ends when the time is used up or an Exit Do fires.
        Do
            PrintBitRateLabel(devicename, DefaultBitRate)
            If ProgressForm.AbortRequested = True Then
                ProgressForm.AbortRequested = False
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Programmazione_interrotta_da_utente, "")
                Exit Do
            End If

            EcArray(1) = _communication.SCO_GenericaLetturaPacchettoCan_ker(devicename)
            NumPacchetti = 1
            Logga("Numero pacchetti ricevuti: " & Str(NumPacchetti), True)
            For i = 1 To NumPacchetti
                Logga("Pacchetto: " & Str(i), True)
                Logga(" idr0=" & Str(EcArray(i).Idr0) & " idr1=" & Str(EcArray(i).Idr1) & " idr2=" & Str(EcArray(i).Idr2), True)
                If (EcArray(i).Idr0 >= 0) Then
                    ' c'e' un pacchetto da leggere
                    Logga(" len=" & Str(EcArray(i).Nbytes), True)
                    For Readed = 1 To EcArray(i).Nbytes
                        RB(Readed) = EcArray(i).AByte(Readed - 1)
                        Logga(" [" & Trim(Str(Readed - 1)) & "] 0x" & Hex(RB(Readed)), True)
                    Next Readed
                    ' With AllowRetry False this 1-byte reply just ends the wait, so reply stays
                    ' False and the timeout error is added below when StatoCorrente_Code still has
                    ' upper bound 0.
                    If EcArray(i).Nbytes = 1 And RB(1) = ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri Then
                        If AllowRetry = False Then Exit Do
                        'se non sono al primo giro il device ritorna <NUL> al posto del checksum
                        Logga("Ricevuto ACK HC08", True)
                        ReLoadDaCheckSum = True
                        Exit Do
                    ElseIf EcArray(i).Nbytes = 1 And RB(1) = ERRORE_Errore_di_Checksum Then
                        AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_Ricevuto_NACK, "")
                        Logga("Ricevuto NACK", True)
                        Exit Do
                    Else
                        ' The first two bytes are joined high byte first, for example RB(1)=0x12
                        ' and RB(2)=0x34 give 4660 (0x1234).
                        RX16bit = RB(1)
                        RX16bit = RX16bit * 256
                        RX16bit = RX16bit + RB(2)
                        Logga("CheckSum ricevuta=" & Str(RX16bit), True)
                        ' The reply length chooses the case. A wrong or unexpected reply does not
                        ' fail at once: the loop keeps reading until TimeOutLimit_mSec has passed.
                        Select Case EcArray(i).Nbytes
                            ' A zero-length packet still ran the checksum assembly above with RB
                            ' bytes left from an earlier packet, but only the timeout is checked
                            ' here.
                            Case 0
                                If My.Computer.Clock.TickCount - t0 > TimeOutLimit_mSec Then
                                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Time_Out_Nessun_Checksum_ricevuto, "")
                                    Exit Do
                                End If
                            Case 2
                                If RX16bit = CheckSum Then
                                    reply = True
                                    Exit Do
                                Else
                                    If My.Computer.Clock.TickCount - t0 > TimeOutLimit_mSec Then
                                        AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_di_Checksum, "")
                                        Exit Do
                                    End If
                                End If
                            ' A 3-byte reply also carries an ID in its third byte. A checksum
                            ' match is accepted only when that ID equals the device's kernel ID,
                            ' otherwise the loop keeps polling.
                            Case 3
                                If RX16bit = CheckSum Then
                                    If _communication.DevIDVAR(devicename).AskBaseCANId_Kernel_IDEFI = RB(3) Then
                                        reply = True
                                        Exit Do
                                    End If
                                Else
                                    If My.Computer.Clock.TickCount - t0 > TimeOutLimit_mSec Then
                                        AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_di_Checksum, "")
                                        Exit Do
                                    End If
                                End If
                            ' The error text gets the received byte count in brackets, for example
                            ' " (4)".
                            Case Else
                                If My.Computer.Clock.TickCount - t0 > TimeOutLimit_mSec Then
                                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri, " (" & Trim(Str(EcArray(i).Nbytes)) & ")")
                                    Exit Do
                                End If
                        End Select
                    End If
                ElseIf My.Computer.Clock.TickCount - t0 > TimeOutLimit_mSec Then
                    ' When no packet is read, the timeout is the only way out before the loop
                    ' condition.
                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Time_Out_Nessun_Checksum_ricevuto, "")
                    Exit Do
                End If
            Next i

            ' gestione visualizzazione secondi rimanenti
            RemainingSec = (TimeOutLimit_mSec - (My.Computer.Clock.TickCount - t0)) / 1000
            ' Converting the Double to Integer rounds, for example a 5000 ms limit with 1200 ms
            ' elapsed gives 3.8, shown as 4. The window is rewritten only when this number
            ' changes.
            If RemainingSec <> PrevSec Then
                Gestione_frmStato_Programmazione("SINGLE", Trim(Str(RemainingSec)))
            End If
            PrevSec = RemainingSec

        Loop While My.Computer.Clock.TickCount - t0 < TimeOutLimit_mSec

        ' This error is added only when UBound of StatoCorrente_Code is 0.
        If reply = False And ReLoadDaCheckSum = False Then
            If UBound(StatoCorrente_Code) = 0 Then   'se e' la prima volta che entro in questo errore setto solo il messagio
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Time_Out_Nessun_Checksum_ricevuto, "")
            End If
        End If
    End Sub

    '---------------------------------------------------------------------
    ' Nome della funzione: Programming.MinOf_Auto
    ' Descrizione: Calcola il minore di due numeri
    '---------------------------------------------------------------------
    '
    Public Function MinOf_Auto(ByRef A As Byte, ByRef b As Byte) As Byte
        ' Returns b when the two values are equal. The parameters are Byte, so callers' arguments
        ' are converted to Byte.
        If A < b Then
            Return A
        Else
            Return b
        End If
    End Function

    ''' <summary>
    ''' Reads the raw value at the address resolved from FieldContent, converts it with Bintoing_X
    ''' using the G1, O1, G2 and O2 fields, and formats it with NUM_to_STRINGA_decimali using 1 as
    ''' the second argument. Callers apply Val to the result.
    ''' </summary>
    Public Function TimeLeftCal(ByRef TimeLeft As SyneBex.TimeLeftType, ByVal DeviceName As String) As String
        Dim lenRequest As Integer
        Dim indirizzo As AddressS

        ' "-1" is the not-available result for a missing field, and Val turns it into a negative
        ' number that the countdown logic treats as absent.
        If TimeLeft.FieldContent = "" Then
            Return "-1"
        End If
        indirizzo = _communication.IndirizzoSToAssolutoDaContenuto(OfflineAddressing, DeviceName, "", "", TimeLeft.FieldContent, lenRequest)
        If indirizzo.IsOK Then
            ' lenRequest is filled by the address lookup and then passed as the length to the
            ' conversion.
            Return NUM_to_STRINGA_decimali(Bintoing_X(indirizzo.ReadOnlyAddressValue(), TimeLeft.G1, TimeLeft.O1, TimeLeft.G2, TimeLeft.O2, lenRequest, False), 1)
        Else
            Return "-1"
        End If
    End Function

    ''' <summary>
    ''' Pads with leading zeros and keeps the rightmost zeri characters. For example, 7 with zeri 2
    ''' gives "007" and then "07", while 123 with zeri 2 gives "23".
    ''' </summary>
    Public Function StriZeri(ByVal VALORE As Long, ByVal zeri As Short) As String
        ' questa funzione insere uno zero in testa al valore numerico se 
        ' questo e' composto da una cifra anziche' da due
        Return Right(New String("0", zeri) & Trim(Str(VALORE)), zeri)
    End Function

    ''' <summary>
    ''' Fills indexes 1 to 12 of MeseInglese with three-letter English month names, so month numbers
    ''' index the array directly. Index 0 is not touched.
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
    ''' Sends the reset command value to the device, addressed either by a symbolic string or by a
    ''' numeric absolute address, depending on what the content lookup returns.
    ''' </summary>
    Public Sub Resetta(ByVal DeviceName As String, ByVal CpVersion As Integer, ByVal ResetVar As SyneBex.ResetType)
        Dim indirizzo As String = ""
        Dim address As UInt64 = Nothing
        ' The lookup fills indirizzo, or address, or both, from Command_Generic_Address_Content
        ' and the device's ElfOriented setting.
        _communication.GetOfflineAddressFromContent(_communication.DevIDVAR(DeviceName).ElfOriented, ResetVar.Command_Generic_Address_Content, indirizzo, address, -1)
        ' A non-empty string address takes priority. Because address is unsigned, the numeric
        ' branch runs whenever the string is empty.
        If indirizzo <> "" Then
            _communication.SCO_WriteCAN_St_Versioni(OfflineAddressing, DeviceName, indirizzo, ResetVar.Command_Value)
        ElseIf address >= 0 Then
            ' The numeric write uses Command_ABS_Bytes as its length and the device's LSBMSB byte
            ' order.
            _communication.WriteCAN_numero_versioni(DeviceName, address, ResetVar.Command_Value, ResetVar.Command_ABS_Bytes, _communication.DevIDVAR(DeviceName).LSBMSB)
        End If
    End Sub

    ''' <summary>
    ''' Appends one line to EC.log in the log directory, and only while extern_logFlag is set.
    ''' </summary>
    Public Sub Logga(ByVal stringa As String, ByVal timeflag As Boolean)
        If extern_logFlag = False Then Exit Sub
        Dim s As SYSTEMTIME
        Dim ora As String = ""
        ' The timestamp has minutes, seconds and milliseconds but no hour, for example "07.42.015
        ' ".
        If timeflag = True Then
            Call GetLocalTime(s)
            ora = s.wMinute.ToString("00") & "." & s.wSecond.ToString("00") & "." & s.wMilliseconds.ToString("000") & " "
        End If
        ' File number 5 is opened, written and closed on every call, so each line reaches the file
        ' before the next one is written.
        FileOpen(5, Directory_Log_File_ECT() & "\EC.log", OpenMode.Append)
        PrintLine(5, ora & stringa)
        FileClose(5)
    End Sub

    ''' <summary>
    ''' Runs, in array order, the instructions whose Stage matches the given stage ignoring case. It
    ''' returns False if a readInLoop poll times out or the user aborts, and True otherwise.
    ''' Commands that are not recognised are skipped.
    ''' </summary>
    Public Function eseguiIstruzioniSuDispositivoAusiliario(ByVal istruzioni() As Instruction, ByVal AuxDeviceName As String, ByVal Stage As String) As Boolean
        Dim valoreCorrente As UInt64
        Dim valore() As Byte = {}
        Dim i As Integer

        ' The result stays True unless a readInLoop fails or an abort is seen.
        eseguiIstruzioniSuDispositivoAusiliario = True
        ' UBound on an empty array gives -1, so no instruction runs. The caller only calls this
        ' when the array has elements.
        For i = 0 To UBound(istruzioni)
            If (LCase(istruzioni(i).Stage) = LCase(Stage)) Then
                Select Case istruzioni(i).CommandID.ToLower
                    Case "write".ToLower
                        ' Parameters(1) holds the address content, resolved with offline
                        ' addressing set. Parameters(2) holds the byte value to write.
                        If UCase(istruzioni(i).Parameters(0)) = "AUXILIARYDEVICE" Then
                            Dim LenFifi As Integer
                            Dim indirizzo As AddressS = _communication.IndirizzoSToAssolutoDaContenuto(True, AuxDeviceName, "", "", istruzioni(i).Parameters(1), LenFifi)
                            ' The array is 0 to 1, and the value goes in index 1, while the call
                            ' passes 1 and 1 as its last two arguments.
                            ReDim valore(1)
                            valore(1) = istruzioni(i).Parameters(2)
                            _communication.SCO_WriteCAN_ArrayBytes_Versioni(AuxDeviceName, indirizzo.ReadOnlyAddressValue(), valore, 1, 1)
                        End If
                    Case "pause".ToLower
                        ' Parameters(0) is the pause length, passed to msPause as an Integer.
                        msPause(CInt(istruzioni(i).Parameters(0)))
                    Case "readInLoop".ToLower
                        If UCase(istruzioni(i).Parameters(0)) = "AUXILIARYDEVICE" Then
                            Dim LenFifi As Integer
                            Dim indirizzo As New AddressS
                            indirizzo = _communication.IndirizzoSToAssolutoDaContenuto(True, AuxDeviceName, "", "", istruzioni(i).Parameters(1), LenFifi)
                            ' Parameters(2) is the expected byte and Parameters(3) the maximum
                            ' wait in milliseconds.
                            Dim attesoValue As Byte = CByte(istruzioni(i).Parameters(2))
                            Dim maxMsec As Long = CLng(istruzioni(i).Parameters(3))
                            Dim T0 As Long = My.Computer.Clock.TickCount
                            Dim letto As Boolean = False
                            ' Polls the 1-byte value at the resolved address until it equals the
                            ' expected byte or maxMsec passes. A read that fails just keeps the
                            ' loop polling.
                            Do
                                If ProgressForm.AbortRequested = True Then
                                    ProgressForm.AbortRequested = False
                                    eseguiIstruzioniSuDispositivoAusiliario = False
                                    Exit Function
                                End If
                                If (_communication.SCO_get_valore_da_indirizzo_assoluto(True, AuxDeviceName, indirizzo.ReadOnlyAddressValue(), 1, valoreCorrente)) Then
                                    If (valoreCorrente = attesoValue) Then
                                        letto = True
                                        Exit Do
                                    End If
                                End If
                                Application.DoEvents()
                            Loop While My.Computer.Clock.TickCount - T0 <= maxMsec
                            ' A timed-out poll returns False and skips all remaining instructions.
                            If Not letto Then
                                eseguiIstruzioniSuDispositivoAusiliario = False
                                Exit For
                            End If
                        End If
                End Select
            End If
        Next i
    End Function

    ''' <summary>
    ''' Resets the progress window for a new phase: both titles set, status text cleared.
    ''' </summary>
    Public Sub MostraProgresso(ByVal Title1 As String, ByVal Title2 As String)
        ProgressForm.Title1.Text = Title1
        ProgressForm.Title2.Text = Title2
        ProgressForm.TestoStato.Text = ""
        ' DoEvents lets the window repaint before it is brought to the front.
        Application.DoEvents()
        ProgressForm.BringToFront()
    End Sub

End Class
