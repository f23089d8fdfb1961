' Sends a binary image to a device over CAN and drives the device through the handshakes that come
' before the transfer, reporting progress on _progressForm2. RicavaInidirizziELunghezzaDaBuffone
' reads the start address, the length and an optional 32-byte identification area out of the
' image. MacroLoopsAuto runs the off/on/acknowledge loops and can announce the start address and
' size. SpedizioneDati stamps the identification area into the image, computes a byte checksum and
' sends the data in blocks. Every failure is appended to the paired StatoCorrente_Code and
' StatoCorrente_Text arrays through AssegnaErrore_Auto, and callers test the upper bound of those
' arrays to detect it.
Imports System.IO.File
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Math
Imports CalneZa
Imports CalneZa.EvneZa
Imports CalneZa.StringModule
Imports System.IO
Imports CalneZa.AddressS
Partial Public Class Programming
    Implements IDisposable


    ''' <summary>
    ''' Error codes and message indexes are appended to StatoCorrente_Code or used to pick MSG_Array
    ''' entries. The values 12 and 13 are also used as character positions when SpedizioneDati
    ''' copies the ECU serial.
    ''' </summary>
    Public Const ERRORE_Errore_in_ricezione_ACK As Integer = 12
    Public Const ERRORE_Programmazione_interrotta_da_utente As Integer = 13
    Public Const Messaggio_AttesaAccensione_Index As Integer = 31
    Public Const Messaggio_DeviceSpento_Index As Integer = 33
    Public Const ERRORE_Trasmissione_Interrotta_per_errore_CAN As Integer = 34




    ''' <summary>
    ''' SpedizioneDati reads this array with Month(Now), after InizializzaMesiInglesi has filled it,
    ''' and takes the first three characters of the entry.
    ''' </summary>
    Public MeseInglese() As String

    ''' <summary>
    ''' Returns True only when every byte up to LenBin has been sent. On user interruption or a CAN
    ''' write failure it appends an error and returns False. In both cases it logs the transmitted
    ''' and total byte counts. BuffoneBin is modified in place when an identification area exists,
    ''' and CheckSum and BytesTrasmessi are passed back ByRef.
    ''' </summary>
    Public Function SpedizioneDati(ByVal BuffoneBin() As Byte, ByVal AdrStartBin As UInt64, ByVal LenBin As Integer, ByVal DeviceName As String, ByVal PacketPacketuSecInterval As Integer, ByRef BytesTrasmessi As Integer, ByRef CheckSum As Integer, ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, ByVal AdrStartIDArea As UInt64, ByVal AdrStopIDArea As UInt64, ByVal NomeFirmware As String, ByVal Nometabella As String, ByVal CodiceInterfacciaCan As Integer, ByVal CodiceDelSofwareProgrammatore As Integer, ByVal SerialeECU As String) As Boolean
        Dim i As Integer
        Dim Pacchetto(-1) As Byte
        Dim X As Integer
        Dim ProgrammateBinario As Boolean
        Dim DimensionePacchettoMacis6 As Short

        Dim PointerToPacchetto As Byte

        Dim Percentuale_completamento As Long


        Dim Stringa_Canale_Interfaccia_CAN As String = ""
        Dim Stringa_Anno As String = ""
        Dim Stringa_Mese As String = ""
        Dim Stringa_Giorno As String = ""

        ' Array per la trasmissione di grandi quantitativi
        Dim PacketToTX() As Byte
        Dim BufferedProgrammingPhysicalPacketLength As Integer

        Dim Delta_Invio_Bytes_sec As Double

        Dim Stringa_Formattata As String = ""
        Dim Delta_Invio_Bytes_sec_text As String = ""
        Dim Tempo_Rimanente_StringFormattedText As String = ""
        Dim Kb_Sec_Text As String = ""

        ' Progress and speed are refreshed only when the running byte count is a multiple of this
        ' value.
        DimensionePacchettoMacis6 = 1024


        ' The packet interval is handed to the communication layer before any block is written.
        _communication.SCO_Tempo_Scrittura_Flash_uSec(PacketPacketuSecInterval)


        ' A nonzero ID-area start means RicavaInidirizziELunghezzaDaBuffone found a valid 32-byte
        ' area, so a 33-byte record is built here and later copied over that area of the image.
        If AdrStartIDArea > 0 Then
            ProgrammateBinario = True
            ReDim Pacchetto(32)
            ' Left-pads both names with spaces, or keeps only their last 8 characters, so each is
            ' exactly 8 characters. The 8 fixed Mid reads below depend on this.
            NomeFirmware = Right(Space(8) & NomeFirmware, 8)
            Nometabella = Right(Space(8) & Nometabella, 8)

            InizializzaMesiInglesi()
            Stringa_Canale_Interfaccia_CAN = StriZeri(CodiceInterfacciaCan, 5)
            Stringa_Anno = Trim(Year(Now))
            Stringa_Mese = MeseInglese(Month(Now))
            Stringa_Giorno = StriZeri(Val(DateAndTime.Day(Now)), 2)
            ' Record layout: indexes 0–4 hold the first five characters of the StriZeri result,
            ' 5–8 the year, 9–11 the month text and 12–13 the day.
            PointerToPacchetto = 0
            Pacchetto(PointerToPacchetto) = Asc(Mid(Stringa_Canale_Interfaccia_CAN, 1, 1))
            PointerToPacchetto = PointerToPacchetto + 1
            Pacchetto(PointerToPacchetto) = Asc(Mid(Stringa_Canale_Interfaccia_CAN, 2, 1))
            PointerToPacchetto = PointerToPacchetto + 1
            Pacchetto(PointerToPacchetto) = Asc(Mid(Stringa_Canale_Interfaccia_CAN, 3, 1))
            PointerToPacchetto = PointerToPacchetto + 1
            Pacchetto(PointerToPacchetto) = Asc(Mid(Stringa_Canale_Interfaccia_CAN, 4, 1))
            PointerToPacchetto = PointerToPacchetto + 1
            Pacchetto(PointerToPacchetto) = Asc(Mid(Stringa_Canale_Interfaccia_CAN, 5, 1))
            PointerToPacchetto = PointerToPacchetto + 1
            Pacchetto(PointerToPacchetto) = Asc(Mid(Stringa_Anno, 1, 1))
            PointerToPacchetto = PointerToPacchetto + 1
            Pacchetto(PointerToPacchetto) = Asc(Mid(Stringa_Anno, 2, 1))
            PointerToPacchetto = PointerToPacchetto + 1
            Pacchetto(PointerToPacchetto) = Asc(Mid(Stringa_Anno, 3, 1))
            PointerToPacchetto = PointerToPacchetto + 1
            Pacchetto(PointerToPacchetto) = Asc(Mid(Stringa_Anno, 4, 1))
            PointerToPacchetto = PointerToPacchetto + 1
            Pacchetto(PointerToPacchetto) = Asc(Mid(Stringa_Mese, 1, 1))
            PointerToPacchetto = PointerToPacchetto + 1
            Pacchetto(PointerToPacchetto) = Asc(Mid(Stringa_Mese, 2, 1))
            PointerToPacchetto = PointerToPacchetto + 1
            Pacchetto(PointerToPacchetto) = Asc(Mid(Stringa_Mese, 3, 1))
            PointerToPacchetto = PointerToPacchetto + 1
            Pacchetto(PointerToPacchetto) = Asc(Mid(Stringa_Giorno, 1, 1))
            PointerToPacchetto = PointerToPacchetto + 1
            Pacchetto(PointerToPacchetto) = Asc(Mid(Stringa_Giorno, 2, 1))
            ' A trimmed serial shorter than 13 characters selects the firmware-name and table-name
            ' layout; otherwise the serial layout is used. Either way indexes 14–29 are filled.
            If Len(Trim(SerialeECU)) < 13 Then
                PointerToPacchetto = PointerToPacchetto + 1
                ' Indexes 14–21 hold the padded firmware name and indexes 22–29 hold the padded
                ' table name.
                Pacchetto(PointerToPacchetto) = Asc(Mid(NomeFirmware, 1, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(NomeFirmware, 2, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(NomeFirmware, 3, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(NomeFirmware, 4, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(NomeFirmware, 5, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(NomeFirmware, 6, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(NomeFirmware, 7, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(NomeFirmware, 8, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(Nometabella, 1, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(Nometabella, 2, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(Nometabella, 3, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(Nometabella, 4, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(Nometabella, 5, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(Nometabella, 6, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(Nometabella, 7, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(Nometabella, 8, 1))
            Else
                PointerToPacchetto = PointerToPacchetto + 1
                ' Indexes 14–26 take thirteen serial characters, and three zero bytes fill indexes
                ' 27–29 so this branch is as long as the name branch.
                Pacchetto(PointerToPacchetto) = Asc(Mid(SerialeECU, 1, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(SerialeECU, 2, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(SerialeECU, 3, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(SerialeECU, 4, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(SerialeECU, 5, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(SerialeECU, 6, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(SerialeECU, 7, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(SerialeECU, 8, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(SerialeECU, 9, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(SerialeECU, Messaggio_TrasmissioneOk_Index, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(SerialeECU, ERRORE_Errore_in_ricezione_ENQ, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(SerialeECU, ERRORE_Errore_in_ricezione_ACK, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = Asc(Mid(SerialeECU, ERRORE_Programmazione_interrotta_da_utente, 1))
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = &H0
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = &H0
                PointerToPacchetto = PointerToPacchetto + 1
                Pacchetto(PointerToPacchetto) = &H0
            End If
            ' Index 30 receives the programmer code as a byte. Indexes 31 and 32 stay zero.
            PointerToPacchetto = PointerToPacchetto + 1
            Pacchetto(PointerToPacchetto) = CodiceDelSofwareProgrammatore
        Else
            ProgrammateBinario = False
        End If


        If ProgrammateBinario Then
            Dim LenBinAUX As Integer

            ' Deltaaux is 32 here because the ID area is only kept when its span is 32, so record
            ' bytes 0–31 are copied. The offset is relative to the image start. Example:
            ' AdrStartBin &H8000 and AdrStartIDArea &H8100 put the record at buffer index 256.
            Dim Deltaaux As Integer = AdrStopIDArea - AdrStartIDArea
            LenBinAUX = AdrStartIDArea - AdrStartBin
            Array.ConstrainedCopy(Pacchetto, 0, BuffoneBin, LenBinAUX, Deltaaux)
        End If


        ' costruisce il checksum
        CheckSum = 0
        ' The checksum is the plain sum of the first LenBin bytes, taken after the record is
        ' stamped, so it covers the bytes actually sent.
        For i = 0 To LenBin - 1
            CheckSum = CheckSum + BuffoneBin(i)
        Next
        SpedizioneDati = False
        BytesTrasmessi = 0


        ' Block size starts at 16384 and drops by 1024 while it is still larger than a tenth of
        ' the image, with 1024 as the floor. Example: LenBin 65536 gives a threshold of 6553.6, so
        ' X goes 16384, 15360 … 7168, 6144 and stops at 6144. Images of 163840 bytes or more keep
        ' 16384, and small images end at 1024.
        X = 16384
        Do While X > LenBin / 10
            X = X - 1024
            If X = 1024 Then
                Exit Do
            End If
        Loop
        ' This buffer is reused for every block. Only its first
        ' BufferedProgrammingPhysicalPacketLength bytes are meaningful on the last, shorter block.
        ReDim PacketToTX(X - 1)

        ' TickCount is in milliseconds, so the differences below are divided by 1000 to get
        ' seconds.
        Dim Tempo_Trascorso_sec_inizio_Trasmissione As Long = My.Computer.Clock.TickCount
        Do
            Dim Tempo_Trascorso_sec_inizio_Pacchetto As Long = My.Computer.Clock.TickCount
            ' Checked once per block, so an interruption takes effect only between blocks. The
            ' flag is cleared so the next programming run does not stop immediately.
            If _progressForm2.InterruzioneDaUtente Then
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Programmazione_interrotta_da_utente)
                _progressForm2.InterruzioneDaUtente = False 'flag di interruzione
                GoTo L0
            End If
            '
            ' Blocchi da x byte
            '
            If LenBin - BytesTrasmessi > X Then
                BufferedProgrammingPhysicalPacketLength = X
            Else
                BufferedProgrammingPhysicalPacketLength = LenBin - BytesTrasmessi
            End If
            Array.ConstrainedCopy(BuffoneBin, BytesTrasmessi, PacketToTX, 0, BufferedProgrammingPhysicalPacketLength) 'copia cella per cella ogni pezzo che si vuole copiare di un array    per trasmissione
            ' A zero return from the CAN write is treated as failure and ends the transfer without
            ' advancing BytesTrasmessi.
            If _communication.SCO_GenericaScritturaPacchettiCan(DeviceName, BufferedProgrammingPhysicalPacketLength, PacketToTX) = 0 Then
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Trasmissione_Interrotta_per_errore_CAN)
                GoTo L0
            End If

            BytesTrasmessi = BytesTrasmessi + BufferedProgrammingPhysicalPacketLength
            ' Since X is a multiple of 1024, every full block passes this test. A final partial
            ' block passes only when LenBin itself is a multiple of 1024, which is why the bar and
            ' status are set again after the loop.
            If BytesTrasmessi Mod DimensionePacchettoMacis6 = 0 Then ' multipli di DimensionePacchetto
                ' Example: 6144 of 65536 bytes gives 9.375, which is stored as 9 in the Long. The
                ' cap keeps the progress bar value within 100.
                Percentuale_completamento = (BytesTrasmessi / LenBin) * 100
                If Percentuale_completamento > 100 Then Percentuale_completamento = 100
                _progressForm2.TProgressBar.Value = Percentuale_completamento
                '
                ' visualizza la velocita` media e la velocita` dell'ultimo pezzo
                '
                Dim Delta_Tempo_Trascorso_sec_inizio_Trasmissione As Double = (My.Computer.Clock.TickCount - Tempo_Trascorso_sec_inizio_Trasmissione) / 1000
                ' This time covers the copy and the CAN write of the current block only, giving
                ' the speed of the last block. The total elapsed time is used for the average.
                Dim Delta_Tempo_Trascorso_sec_inizio_Pacchetto As Double = (My.Computer.Clock.TickCount - Tempo_Trascorso_sec_inizio_Pacchetto) / 1000

                ' The average speed is computed but never displayed, because the status line below
                ' uses Kb_Sec_Text, which is the last-block speed.
                If Delta_Tempo_Trascorso_sec_inizio_Trasmissione > 0 Then
                    Dim Bytes_to_Kbytes_conversion_factor As Double = 1024

                    Dim Kb_Sec As Double = (BytesTrasmessi / Bytes_to_Kbytes_conversion_factor) / Delta_Tempo_Trascorso_sec_inizio_Trasmissione
                    Stringa_Formattata = NUM_to_STRINGA_decimali(Kb_Sec, 2) & " Kb/s"

                End If

                If Delta_Tempo_Trascorso_sec_inizio_Pacchetto > 0 Then
                    Dim Bytes_to_Kbytes_conversion_factor As Double = 1024
                    Dim Kb_Sec As Double = (BufferedProgrammingPhysicalPacketLength / Bytes_to_Kbytes_conversion_factor) / Delta_Tempo_Trascorso_sec_inizio_Pacchetto
                    Kb_Sec_Text = NUM_to_STRINGA_decimali(Kb_Sec, 2) & " Kb/s"
                Else
                    Kb_Sec_Text = "- Kb/s"
                End If


                Delta_Invio_Bytes_sec_text = Delta_Tempo_Trascorso_sec_inizio_Trasmissione.ToString("#0.0") & " s"

                If BytesTrasmessi > 0 Then

                    If LenBin <= BytesTrasmessi Then
                        Delta_Invio_Bytes_sec = 0
                    ElseIf BufferedProgrammingPhysicalPacketLength > 0 Then
                        ' The remaining time extrapolates the last block's per-byte time over the
                        ' bytes still to send. Example: 6144 bytes in 0.5 s with 40960 bytes left
                        ' gives about 3.3 s.
                        Delta_Invio_Bytes_sec = (Delta_Tempo_Trascorso_sec_inizio_Pacchetto / BufferedProgrammingPhysicalPacketLength) * (LenBin - BytesTrasmessi)
                    Else
                        Delta_Invio_Bytes_sec = 0
                    End If

                    Tempo_Rimanente_StringFormattedText = Delta_Invio_Bytes_sec.ToString("#0.0") & " s"
                Else
                    Tempo_Rimanente_StringFormattedText = "- s"

                End If

                ' SINGLE replaces the status text instead of appending to it, so the line is
                ' rewritten on each update.
                Gestione_frmStato_Programmazione("SINGLE", BytesTrasmessi.ToString("#0") & " / " & LenBin.ToString("#0") & " bytes" & "   " & Kb_Sec_Text & "   " & Delta_Invio_Bytes_sec_text & "  " & Tempo_Rimanente_StringFormattedText)

            End If
        Loop Until BytesTrasmessi >= LenBin
        ' Forces a full bar whatever the last percentage was, because a final partial block may
        ' not have triggered an update.
        _progressForm2.TProgressBar.Value = _progressForm2.TProgressBar.Maximum

        Gestione_frmStato_Programmazione("SINGLE", BytesTrasmessi.ToString("#0") & " / " & LenBin.ToString("#0") & " bytes" & "   " & Kb_Sec_Text & "   " & Delta_Invio_Bytes_sec_text & "  0")

        SpedizioneDati = True
L0:
        Logga("Trasmessi:" & Str(BytesTrasmessi) & "  Lunghezza:" & Str(LenBin), True)

    End Function

    ''' <summary>
    ''' Fills LenBin and the address outputs from the image and returns True. If an exception
    ''' occurs, for example an index past the end of the buffer, it returns False, and any outputs
    ''' already assigned keep their new values.
    ''' </summary>
    Public Function RicavaInidirizziELunghezzaDaBuffone(ByVal Buffone() As Byte, ByVal Invia_inizio_e_lunghezza As Integer, ByVal Indirizzo_assoluto As UInt64, ByVal Indirizzo_interno_a_file As Long, ByRef LenBin As Integer, ByVal Lunghezza_massima_bin As Integer, ByRef AdrStartBin As UInt64, ByRef AdrStopBin As UInt64, ByRef AdrStartIDArea As UInt64, ByRef AdrStopIDArea As UInt64) As Boolean
        Dim I2 As Integer


        On Error GoTo L1
        '
        ' Lunghezza
        '
        LenBin = UBound(Buffone) + 1

        ' A positive maximum caps the length, while zero or a negative value means no cap.
        If Lunghezza_massima_bin > 0 And LenBin > Lunghezza_massima_bin Then
            LenBin = Lunghezza_massima_bin
        End If

        ' A nonzero value means the address comes from the file or the text box; otherwise only
        ' the absolute address is used. AdrStartIDArea and AdrStopIDArea are assigned only in the
        ' in-file branch and keep the caller's values elsewhere.
        If Invia_inizio_e_lunghezza Then

            '
            ' Indirizzi all'interno del file
            '
            If Indirizzo_interno_a_file > 0 Then
                ' The file offset is 1-based. With an offset of 1 the start address is read from
                ' bytes 0–3, the stop address from 4–7, the marker from 16–19 and the ID-area
                ' start and stop from 20–23 and 24–27, all big-endian.
                I2 = Indirizzo_interno_a_file - 1
                AdrStartBin = NumeroEsaInBuffer(I2, Buffone, 4)
                I2 = I2 + 4
                AdrStopBin = NumeroEsaInBuffer(I2, Buffone, 4)
                I2 = I2 + 4
                I2 = I2 + 4
                I2 = I2 + 4
                ' Only this exact 4-byte marker value enables the identification area. Any other
                ' value clears both ID addresses, so SpedizioneDati skips the stamping.
                If NumeroEsaInBuffer(I2, Buffone, 4) = 4056599281.0# Then
                    I2 = I2 + 4
                    AdrStartIDArea = NumeroEsaInBuffer(I2, Buffone, 4)
                    I2 = I2 + 4
                    AdrStopIDArea = NumeroEsaInBuffer(I2, Buffone, 4)
                    '
                    ' Se la struttura non è di 32 bytes allora non ci si riferisce al macis-4
                    '
                    If AdrStopIDArea - AdrStartIDArea <> 32 Then
                        AdrStartIDArea = 0
                        AdrStopIDArea = 0
                    End If
                Else
                    AdrStartIDArea = 0
                    AdrStopIDArea = 0
                End If
            Else
                '
                ' Indirizziassoluti
                '
                AdrStartBin = Indirizzo_assoluto ' l'indirizzo di inizio e` proprio quello scritto nella casella
                ' A stop address of 0 means no end address is known in this mode.
                AdrStopBin = 0
            End If
        Else
            '
            ' Indirizzoassoluto
            '
            AdrStartBin = Indirizzo_assoluto
        End If

        RicavaInidirizziELunghezzaDaBuffone = True
        Exit Function
' Reached through Resume after an error. Exiting here leaves the return value at its default of
' False.
L0:
        Exit Function
L1:
        '
        ' Gestione degli errori
        '
        Resume L0
    End Function


    ''' <summary>
    ''' Grows both arrays by one slot and stores the code and text at the new last index. Callers in
    ''' this file treat an upper bound above 0 as meaning an error was recorded, which holds when
    ''' the arrays start with a single element.
    ''' </summary>
    Public Sub AssegnaErrore_Auto(ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, ByRef CodiceErrore As Integer, Optional ByRef stringa As String = "")
        ReDim Preserve StatoCorrente_Code(UBound(StatoCorrente_Code) + 1)
        ReDim Preserve StatoCorrente_Text(UBound(StatoCorrente_Text) + 1)
        StatoCorrente_Code(UBound(StatoCorrente_Code)) = CodiceErrore
        StatoCorrente_Text(UBound(StatoCorrente_Text)) = stringa
    End Sub

    ''' <summary>
    ''' Reads numero_bytes bytes from the open file at its current position and returns them as one
    ''' number, advancing the file position. A flag of 0 selects big-endian and any other value
    ''' little-endian. Example: bytes 01 02 give 258 big-endian or 513 little-endian.
    ''' </summary>
    Public Function NumeroEsaInFile(ByVal numero_file As Short, ByVal numero_bytes As Short, ByVal Indirizzo_interno_a_file_MSBLSB_LSBMSB As Short) As Long
        '
        ' Converte in numero le sequenze esa inserite nel file
        '
        ' Le prime tre lettere stanno ad indicare NumeroEsaInFile
        ' La quarta sta ad indicare se la stringa e` a 1 o a due bytes 1=1 byte, 2=2bytes
        ' Por ricavare quindi un numero a 4 bytes avro` NumeroEsaInFile4
        ' La quinta sta ad indicare l'ordine del numero esa all'interno del file
        ' La sesta sta ad indicare il chip di destinazione
        '
        Dim i As Short
        ' The array is sized with one spare slot so the bytes sit at indexes 1 to numero_bytes.
        ' Index 0 is never read.
        Dim NumeroEsaInFileArray(-1) As Byte
        '
        ' Array di lunghezza pari al numero di bytes da trasformare
        '
        ReDim NumeroEsaInFileArray(numero_bytes)
        '
        ' Ciclo di lettura bytes
        '
        For i = 1 To numero_bytes
            FileGet(numero_file, NumeroEsaInFileArray(i))
        Next
        NumeroEsaInFile = 0
        If Indirizzo_interno_a_file_MSBLSB_LSBMSB = 0 Then
            '
            '  Lettura del file dal piu significativo al meno significativo
            '
            For i = 1 To numero_bytes - 1
                NumeroEsaInFile = NumeroEsaInFile + NumeroEsaInFileArray(i)
                NumeroEsaInFile = NumeroEsaInFile * 256
            Next
            NumeroEsaInFile = NumeroEsaInFile + NumeroEsaInFileArray(numero_bytes)
        Else
            '
            '  Lettura del file dal meno significativo al piu significativo
            '
            For i = numero_bytes To 2 Step -1
                NumeroEsaInFile = NumeroEsaInFile + NumeroEsaInFileArray(i)
                NumeroEsaInFile = NumeroEsaInFile * 256
            Next
            NumeroEsaInFile = NumeroEsaInFile + NumeroEsaInFileArray(1)
        End If

    End Function

    ''' <summary>
    ''' Reads numero_bytes bytes starting at Indice as a big-endian number. Example: 00 01 02 03
    ''' gives ((1·256)+2)·256+3 = 66051. After the For loop, i is one past its last value, which is
    ''' Indice+numero_bytes−1, so the final byte is added unshifted. With a single byte the loop
    ''' does not run and i stays at Indice.
    ''' </summary>
    Public Function NumeroEsaInBuffer(ByVal Indice As Integer, ByVal Buffone() As Byte, ByVal numero_bytes As Short) As Long
        Dim i As Integer
        NumeroEsaInBuffer = 0
        For i = Indice To Indice + (numero_bytes - 2)
            NumeroEsaInBuffer = NumeroEsaInBuffer + Buffone(i)
            NumeroEsaInBuffer = NumeroEsaInBuffer * 256
        Next
        NumeroEsaInBuffer = NumeroEsaInBuffer + Buffone(i)
    End Function

    ''' <summary>
    ''' Shows the application bit rate for OffBitRate and the kernel bit rate for OnBitRate, in
    ''' black when the matching state flag is set and in red otherwise. Any other index leaves the
    ''' label unchanged.
    ''' </summary>
    Public Sub PrintBitRateLabel(ByVal devicename As String, ByVal appkerindex As Byte)
        Select Case appkerindex
            Case Is = OffBitRate
                _progressForm2.BitRateLabel.Text = Str(_communication.DevIDVAR(devicename).BitRate_Application) & " Kb/s"
                If _communication.DevIDVAR(devicename).BitRateState_Application Then
                    _progressForm2.BitRateLabel.ForeColor = Color.Black
                Else
                    _progressForm2.BitRateLabel.ForeColor = Color.Red
                End If
            Case Is = OnBitRate
                _progressForm2.BitRateLabel.Text = Str(_communication.DevIDVAR(devicename).BitRate_Kernel) & " Kb/s"
                If _communication.DevIDVAR(devicename).BitRateState_Kernel Then
                    _progressForm2.BitRateLabel.ForeColor = Color.Black
                Else
                    _progressForm2.BitRateLabel.ForeColor = Color.Red
                End If
        End Select
    End Sub
    ' Scrive lo stato sul form della programmazione durante la preparazione della programmazione.
    Public Sub Gestione_frmStato_Programmazione(ByVal Modo As String, ByVal Testoin As String)
        Dim testo As String
        testo = Testoin
        ' APPEND adds the text on a new line below the existing status. Any other mode, such as
        ' SINGLE, replaces the status text.
        If Modo = "APPEND" Then
            testo = _progressForm2.TestoStato.Text & vbCrLf & testo
        End If
        _progressForm2.TestoStato.Text = testo
        ' Lets pending window messages, such as repaints and clicks, run while the caller's long
        ' loops keep the UI thread busy.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The log is started before the form is shown, and the language texts are loaded onto the form
    ''' once it is visible.
    ''' </summary>
    Public Sub InizializzaProgrammazione()
        InizializzaLog()
        _progressForm2.Show()
        Carico_lingua_form(_applicationMenu, DialogTitle, _progressForm2, _progressForm2.Name, True)
    End Sub
    '*************************************************************************************************************
    '                                    MACRO LOOP AUTOMATICI
    '*************************************************************************************************************
    Public Function MacroLoopsAuto(ByVal owner As System.Windows.Forms.Form, ByVal Programmer_id As Integer, ByVal devicename As String, ByRef TestIdDevice As Boolean, ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, ByVal CarattereFirmware As String, ByVal Invia_inizio_e_lunghezza As Integer, ByVal AdrStartBin As UInt64, ByVal LenBin As Integer, ByVal GeneralCpVersion As Integer, ByVal CpVersion As Integer, ByVal ResetEsplicito As Boolean, ByVal ResetVar As SyneBex.ResetType, ByVal TimeLeft As SyneBex.TimeLeftType, ByVal NomeOggettoLocale As String, ByVal TempodiSpegnimentoIpotizzatoInSec As Double, ByVal MSG_Array() As String, ByVal LetturaInizioTSProibita As Boolean, ByRef DurataLoopAckInmSec As Double, ByVal Istruzioni() As Instruction, ByVal DeviceNameAux As String) As Integer
        Dim Tempo_Trascorso_sec As Double

        Dim Loop_On As Integer
        Dim Loop_End As Boolean
        Dim temp(7) As Byte
        Dim PacchettoLength As Integer

        Dim RipetiCancellazioneTotale As Boolean = False

        ' This value is assigned again only on the failed-ACK path below.
        DurataLoopAckInmSec = -1 ' se rimane -1 significa che non e` mai stato eseguito


        MacroLoopsAuto = 0
        Do
            '
            ' Riconnessione a seguito di apertura a chiave
            '
            If ResetEsplicito Then
                Dim AddressS1 As New AddressS
                ' If the static table start cannot be read, the explicit reset is abandoned and
                ' this pass and later passes take the off/on path instead.
                If Not _communication.SCO_get_indirizzo_inizio_tab_statica(StaticTableMode, devicename, True, True).IsOK() Then
                    ResetEsplicito = False
                End If
            End If
            '
            ' Inizio del loop di accensione device e attesa valore di timeleft favorevole
            '
            If ResetEsplicito And Not (RipetiCancellazioneTotale) Then ' modifica v. 99 Super caricamento V-4
                'RESET
                Logga("Auto", True)
                Gestione_frmStato_Programmazione("APPEND", MSG_Array(8))
                '
                ' Unico modo per cancellare completamente una Bandiera quando e` stato invertito il verso il Wren
                ' e` quello di eseguire un Wren prima di procedere con il reset
                '
                Logga("Wren", True)
                _communication.SCO_EnWren()

                Gestione_frmStato_Programmazione("APPEND", MSG_Array(9))
                Gestione_frmStato_Programmazione("APPEND", MSG_Array(Messaggio_AttesaAccensione_Index))
                '
                ' Reset forzato quello che esce fuori se io premo il [Reset Voluto]
                '
                Logga("Reset centralina forzato", True)
                Resetta(devicename, ResetVar)
            Else
                ' The wait for the switch-off is skipped when LetturaInizioTSProibita is set.
                If Not (LetturaInizioTSProibita) Then
                    Dim On_OK1 As Boolean = False
                    Logga("Loop->Off", True)
                    LoopDiAttesaCommutazioneSuOff_Auto(owner, Loop_On, devicename, GeneralCpVersion, TimeLeft, On_OK1, StatoCorrente_Code, StatoCorrente_Text, NomeOggettoLocale, ResetEsplicito, TempodiSpegnimentoIpotizzatoInSec, MSG_Array)
                    ' Errors recorded inside the wait loop stop the sequence at once. A Loop_On
                    ' value other than 1 without a recorded error is reported as an ENQ error.
                    If UBound(StatoCorrente_Code) > 0 Then
                        GoTo L0
                    End If
                    If Not (Loop_On = 1) Then
                        AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_in_ricezione_ENQ)
                        GoTo L0
                    End If
                End If
                Gestione_frmStato_Programmazione("APPEND", MSG_Array(8))
                'il loop e` on
                Logga("Wren", True)
                _communication.SCO_EnWren()

            End If
            ' The interface buffer is cleared only on the non-reset path, before waiting for the
            ' device to come on.
            If Not (ResetEsplicito) Then
                _communication.SCO_ResetBufferInterface()
                If LetturaInizioTSProibita Then
                    Gestione_frmStato_Programmazione("APPEND", MSG_Array(7))
                Else
                    Gestione_frmStato_Programmazione("APPEND", MSG_Array(2))
                End If
            End If

            Dim On_OK2 As Boolean = False
            Logga("Loop->On", True)
            LoopDiAttesaCommutazioneSuOn_Auto(owner, Loop_On, devicename, On_OK2, TestIdDevice, StatoCorrente_Code, StatoCorrente_Text, Istruzioni, devicename)

            If UBound(StatoCorrente_Code) > 0 Then
                GoTo L0
            End If
            If Not (Loop_On = 1) Then
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_in_ricezione_ENQ)
                GoTo L0
            End If
            'il loop e` on
            Gestione_frmStato_Programmazione("APPEND", MSG_Array(3))

            ' The firmware character is appended as a seventh byte. Without it the same first six
            ' bytes are sent as a 6-byte packet.
            If CarattereFirmware <> "" Then
                'Metto una KermitKarta in risposta a pre7
                Logga("Sending pre7", True)
                PacchettoLength = 7
                temp(0) = &HFF
                temp(1) = &HAA
                temp(2) = &H2A
                temp(3) = &H55
                temp(4) = &HAA
                temp(5) = &H5A
                temp(6) = Asc(CarattereFirmware)
                _communication.SCO_GenericaScritturaPacchettoCan_ker(devicename, 7, PacchettoLength, temp)
            Else
                Logga("Sending pre6", True)
                PacchettoLength = 6
                temp(0) = &HFF
                temp(1) = &HAA
                temp(2) = &H2A
                temp(3) = &H55
                temp(4) = &HAA
                temp(5) = &H5A
                _communication.SCO_GenericaScritturaPacchettoCan_ker(devicename, 6, PacchettoLength, temp)
            End If
            ' Sends an 8-byte packet: four bytes of the start address, most significant first,
            ' then 0, then three length bytes. Example: address &H08004000 and length 131072 give
            ' 08 00 40 00 00 02 00 00. Only the low 24 bits of the length are carried.
            If Invia_inizio_e_lunghezza Then
                PacchettoLength = 8
                '
                ' Adress high
                '
                temp(0) = (AdrStartBin \ &H1000000) And &HFF
                temp(1) = (AdrStartBin \ &H10000) And &HFF
                temp(2) = (AdrStartBin \ &H100) And &HFF
                temp(3) = (AdrStartBin) And &HFF
                '
                ' size
                '
                temp(4) = 0
                temp(5) = (LenBin \ &H10000) And &HFF
                temp(6) = (LenBin \ &H100) And &HFF
                temp(7) = (LenBin) And &HFF

                _communication.SCO_GenericaScritturaPacchettoCan_ker(devicename, 8, PacchettoLength, temp)
                Logga("Sending Beg." & Str(AdrStartBin) & " Size" & Str(LenBin), True)
            End If
            'Attesa di KermitKarta come risposta a pre7
            Loop_On = 0
            Loop_End = False
            Tempo_Trascorso_sec = My.Computer.Clock.TickCount
            Logga("Loop->ACK", True)
            LoopDiAttesaACKDopoCancellazioneFlash_Auto(Loop_On, devicename, Loop_End, TestIdDevice, StatoCorrente_Code, StatoCorrente_Text, RipetiCancellazioneTotale)
            Dim Tempo_Trascorso_sec_2 As Double = My.Computer.Clock.TickCount
            If Not (Loop_On = 1) Then

                Logga("Loop->ACK: No", True)
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_in_ricezione_ACK)

                ' The recorded duration is the ACK wait in milliseconds from TickCount.
                DurataLoopAckInmSec = (Tempo_Trascorso_sec_2 - Tempo_Trascorso_sec) ' per l'ACK appena dato
                GoTo L0
            End If
            'il loop e` on
            Logga("Loop->ACK: Ok", True)

        Loop While RipetiCancellazioneTotale

        ' Reached only after a pass whose ACK succeeded without a repeat being requested. Every
        ' failure jumps past this line with the return value still 0.
        MacroLoopsAuto = 1
L0:

    End Function

End Class
