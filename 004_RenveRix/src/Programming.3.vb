' Sends a firmware image to a device over CAN and shows the progress of the transfer on
' ProgressForm. RicavaInidirizziELunghezzaDaBuffone reads the image length, start address and
' optional identification-area bounds from a header inside the image buffer. Those values match
' the parameters that MacroLoopsAuto and SpedizioneDati take. MacroLoopsAuto brings the device
' into a receiving state through an optional reset, off, on and acknowledgement waits, a preamble
' frame and a start/length frame. SpedizioneDati stamps an identification block into the buffer,
' sums its bytes and sends it in chunks. Failures are appended to the caller's paired code/text
' arrays through AssegnaErrore_Auto, and status text reaches the form through
' Gestione_frmStato_Programmazione.
Imports CalneZa.EvneZa
Imports CalneZa.StringModule

Partial Public Class Programming
    Implements IDisposable

    ''' <summary>
    ''' Returns True only when every byte up to LenBin has been written. A user interruption or a
    ''' failed CAN write records an error in the StatoCorrente arrays and returns False.
    ''' BytesTrasmessi and CheckSum are outputs. BuffoneBin is the caller's array object, so the
    ''' identification stamp written into it stays there after the call.
    ''' </summary>
    Public Function SpedizioneDati(ByVal BuffoneBin() As Byte, ByVal AdrStartBin As ULong, ByVal LenBin As Integer, ByVal DeviceName As String,
                                   ByVal PacketPacketuSecInterval As Integer, ByRef BytesTrasmessi As Integer, ByRef CheckSum As Integer,
                                   ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String,
                                   ByVal AdrStartIDArea As ULong, ByVal AdrStopIDArea As ULong,
                                   ByVal NomeFirmware As String, ByVal Nometabella As String,
                                   ByVal CodiceInterfacciaCan As Integer,
                                   ByVal CodiceDelSofwareProgrammatore As Integer, ByVal SerialeECU As String) As Boolean

        Dim i1 As Integer
        Dim parte_daSpedire As Integer
        Dim MAX_PROGRAM_WRITE_SIZE_BYTES As Integer
        Dim BufToWrite() As Byte
        Dim Devo_leggere_indice As Boolean
        Dim IndiceIniziale As Byte
        Dim Buffer_Check() As Byte = New Byte() {}
        Dim perc As Long
        Dim CodiceInterfacciaStringa As String = ""
        Dim AnnoStringa As String = ""
        Dim MeseStringa As String = ""
        Dim giornostringa As String = ""
        Dim Clock_Loop_interno As Long
        Dim clock_new As Long
        Dim Tempo_Trascorso_Msec As Double
        Dim Tempo_rimanente_Msec As Double
        Dim Tempo_Corrente_Trasmissione_Msec As Double
        Dim Conteggio_Velocita_Effettiva As Double
        Dim Label_Velocita As String = ""
        Dim Label_Tempo_Trascorso As String = ""
        Dim Label_Tempo_Rimanente As String = ""
        Dim Label_Velocita_Effettiva As String = ""
        Dim Numero_Pulsazioni_Update As Short

        ' Progress is refreshed only when the sent total is a multiple of this value. Every full
        ' chunk is a multiple of 1024 bytes, so this happens after each full chunk, and after the
        ' last partial one only when LenBin is itself a multiple of 1024.
        Numero_Pulsazioni_Update = 1024
        ' The inter-packet interval is handed to the communication layer before any packet is
        ' sent.
        Call _communication.SCO_Tempo_Scrittura_Flash_uSec(PacketPacketuSecInterval)

        ' A nonzero ID-area start means a 33-element block (indices 0 to 32) is built here and
        ' later copied into the image. With zero, the image is sent exactly as given.
        If (AdrStartIDArea > 0) Then
            Devo_leggere_indice = True
            ReDim Buffer_Check(32)

            ' Right-justifies to exactly eight characters: "FW12" becomes four spaces followed by
            ' "FW12", and a longer name keeps only its last eight characters.
            NomeFirmware = Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Space(8) & NomeFirmware, 8)
            Nometabella = Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Space(8) & Nometabella, 8)

            Call InizializzaMesiInglesi()

            ' Characters 1 to 5 of this string become bytes 0 to 4 of the block.
            CodiceInterfacciaStringa = StriZeri(CodiceInterfacciaCan, 5)

            ' Bytes 5 to 8 take the four year digits, bytes 9 to 11 the first three characters
            ' MeseInglese returns for the current month, and bytes 12 and 13 the two characters
            ' StriZeri builds from the day. All three come from the local clock at send time.
            AnnoStringa = Trim(Year(Now))
            MeseStringa = MeseInglese(Month(Now))
            giornostringa = StriZeri(Val(Day(Now)), 2)

            ' IndiceIniziale is a Byte cursor that is incremented before each write after the
            ' first, so inside this block it points at the last byte filled.
            IndiceIniziale = 0
            Buffer_Check(IndiceIniziale) = Asc(Mid(CodiceInterfacciaStringa, 1, 1))
            IndiceIniziale = IndiceIniziale + 1
            Buffer_Check(IndiceIniziale) = Asc(Mid(CodiceInterfacciaStringa, 2, 1))
            IndiceIniziale = IndiceIniziale + 1
            Buffer_Check(IndiceIniziale) = Asc(Mid(CodiceInterfacciaStringa, 3, 1))
            IndiceIniziale = IndiceIniziale + 1
            Buffer_Check(IndiceIniziale) = Asc(Mid(CodiceInterfacciaStringa, 4, 1))
            IndiceIniziale = IndiceIniziale + 1
            Buffer_Check(IndiceIniziale) = Asc(Mid(CodiceInterfacciaStringa, 5, 1))
            IndiceIniziale = IndiceIniziale + 1
            Buffer_Check(IndiceIniziale) = Asc(Mid(AnnoStringa, 1, 1))
            IndiceIniziale = IndiceIniziale + 1
            Buffer_Check(IndiceIniziale) = Asc(Mid(AnnoStringa, 2, 1))
            IndiceIniziale = IndiceIniziale + 1
            Buffer_Check(IndiceIniziale) = Asc(Mid(AnnoStringa, 3, 1))
            IndiceIniziale = IndiceIniziale + 1
            Buffer_Check(IndiceIniziale) = Asc(Mid(AnnoStringa, 4, 1))
            IndiceIniziale = IndiceIniziale + 1
            Buffer_Check(IndiceIniziale) = Asc(Mid(MeseStringa, 1, 1))
            IndiceIniziale = IndiceIniziale + 1
            Buffer_Check(IndiceIniziale) = Asc(Mid(MeseStringa, 2, 1))
            IndiceIniziale = IndiceIniziale + 1
            Buffer_Check(IndiceIniziale) = Asc(Mid(MeseStringa, 3, 1))
            IndiceIniziale = IndiceIniziale + 1
            Buffer_Check(IndiceIniziale) = Asc(Mid(giornostringa, 1, 1))
            IndiceIniziale = IndiceIniziale + 1
            Buffer_Check(IndiceIniziale) = Asc(Mid(giornostringa, 2, 1))

            ' The length test uses the trimmed serial, but the bytes are taken from the untrimmed
            ' string. A serial of 13 or more non-blank characters replaces the 16 name/table bytes
            ' (indices 14 to 29) with 13 serial characters plus three zero bytes, so both branches
            ' end at index 29.
            If (Len(Trim(SerialeECU)) < 13) Then
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(NomeFirmware, 1, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(NomeFirmware, 2, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(NomeFirmware, 3, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(NomeFirmware, 4, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(NomeFirmware, 5, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(NomeFirmware, 6, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(NomeFirmware, 7, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(NomeFirmware, 8, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(Nometabella, 1, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(Nometabella, 2, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(Nometabella, 3, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(Nometabella, 4, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(Nometabella, 5, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(Nometabella, 6, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(Nometabella, 7, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(Nometabella, 8, 1))
            Else
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(SerialeECU, 1, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(SerialeECU, 2, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(SerialeECU, 3, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(SerialeECU, 4, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(SerialeECU, 5, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(SerialeECU, 6, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(SerialeECU, 7, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(SerialeECU, 8, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(SerialeECU, 9, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(SerialeECU, 10, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(SerialeECU, 11, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(SerialeECU, 12, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = Asc(Mid(SerialeECU, 13, 1))
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = 0
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = 0
                IndiceIniziale = IndiceIniziale + 1
                Buffer_Check(IndiceIniziale) = 0
            End If
            IndiceIniziale = IndiceIniziale + 1
            ' Index 30 holds the programmer code, and the conversion to Byte accepts only 0 to
            ' 255. Indices 31 and 32 stay zero.
            Buffer_Check(IndiceIniziale) = CodiceDelSofwareProgrammatore

        Else
            Devo_leggere_indice = False
        End If

        ' The block lands at the ID area's offset from the image start: with AdrStartBin 0x8000
        ' and AdrStartIDArea 0x8100 it is written from BuffoneBin(256). The count copied is the ID
        ' area's span, which is 32 when the bounds came from RicavaInidirizziELunghezzaDaBuffone,
        ' so indices 0 to 31 are copied.
        If (Devo_leggere_indice) Then
            Dim soffialateLunghe As Integer
            soffialateLunghe = AdrStopIDArea - AdrStartIDArea
            Dim FirstSyncZeroOnWrite1024 As Integer
            FirstSyncZeroOnWrite1024 = AdrStartIDArea - AdrStartBin

            Array.ConstrainedCopy(Buffer_Check, 0, BuffoneBin, FirstSyncZeroOnWrite1024, soffialateLunghe)
        End If

        ' Summed after the identification block is stamped, so the checksum covers it. Bytes add
        ' as unsigned values: 0x01, 0x02 and 0xFF give 258.
        CheckSum = 0

        For i1 = 0 To LenBin - 1
            CheckSum = CheckSum + BuffoneBin(i1)
        Next

        ' Starts as False so that each GoTo EXIT1 returns failure.
        SpedizioneDati = False

        BytesTrasmessi = 0

        ' Chunk size starts at 16 KiB and drops by 1 KiB while it exceeds a tenth of the image,
        ' stopping at 1 KiB. LenBin 100000 gives a limit of 10000, so 16384 steps down to 9216.
        ' Images of 163840 bytes or more keep 16384, and small ones stop at 1024.
        MAX_PROGRAM_WRITE_SIZE_BYTES = &H400 * 16
        Do While (MAX_PROGRAM_WRITE_SIZE_BYTES > LenBin / 10)
            MAX_PROGRAM_WRITE_SIZE_BYTES = MAX_PROGRAM_WRITE_SIZE_BYTES - &H400
            If (MAX_PROGRAM_WRITE_SIZE_BYTES = &H400) Then
                Exit Do
            End If
        Loop
        ReDim BufToWrite(MAX_PROGRAM_WRITE_SIZE_BYTES - 1)

        ' Start time for the whole transfer, while clock_new is re-read at the top of each pass to
        ' time that chunk alone.
        Clock_Loop_interno = MyServices2.MyProvider.Computer.Clock.TickCount
        ' The loop is tested at the bottom, so with LenBin of zero the body still runs once and
        ' issues a zero-length write.
        Do
            clock_new = MyServices2.MyProvider.Computer.Clock.TickCount
            ' The stop request is checked once per chunk, before its write, and the flag is
            ' cleared so that a later run starts without it.
            If (ProgressForm.InterruzioneRichiesta) Then

                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Programmazione_interrotta_da_utente)

                ProgressForm.InterruzioneRichiesta = False
                GoTo EXIT1
            End If

            ' Full chunks are sent until the remainder fits. A last partial chunk reuses
            ' BufToWrite, whose bytes past parte_daSpedire still hold the previous chunk, and only
            ' parte_daSpedire is given as the length.
            If (LenBin - BytesTrasmessi) > MAX_PROGRAM_WRITE_SIZE_BYTES Then
                parte_daSpedire = MAX_PROGRAM_WRITE_SIZE_BYTES
            Else
                parte_daSpedire = LenBin - BytesTrasmessi
            End If

            Array.ConstrainedCopy(BuffoneBin, BytesTrasmessi, BufToWrite, 0, parte_daSpedire)
            ' A return of zero from the CAN write counts as failure and ends the transfer with an
            ' error.
            If (_communication.SCO_GenericaScritturaPacchettiCan(DeviceName, parte_daSpedire, BufToWrite) = 0) Then
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Trasmissione_Interrotta_per_errore_CAN)

                GoTo EXIT1
            End If

            BytesTrasmessi = BytesTrasmessi + parte_daSpedire

            If (BytesTrasmessi Mod Numero_Pulsazioni_Update = 0) Then
                ' The percentage is rounded to a whole number and capped at 100 before it reaches
                ' the progress bar.
                perc = (BytesTrasmessi / LenBin) * 100
                If perc > 100 Then
                    perc = 100
                End If
                ProgressForm.TProgressBar.Value = perc

                ' Despite the Msec names, Tempo_Trascorso_Msec and Conteggio_Velocita_Effettiva
                ' hold seconds. They are the ticks since the transfer began and since this chunk
                ' began, each divided by 1000.
                Tempo_Corrente_Trasmissione_Msec = MyServices2.MyProvider.Computer.Clock.TickCount - Clock_Loop_interno

                Tempo_Trascorso_Msec = (Tempo_Corrente_Trasmissione_Msec) / 1000

                Conteggio_Velocita_Effettiva = MyServices2.MyProvider.Computer.Clock.TickCount - clock_new
                Conteggio_Velocita_Effettiva = (Conteggio_Velocita_Effettiva) / 1000
                If (Tempo_Trascorso_Msec > 0) Then
                    Label_Velocita = NUM_to_STRINGA_decimali(BytesTrasmessi / 1024 / Tempo_Trascorso_Msec, 2) & " Kb/s"
                End If

                If (Conteggio_Velocita_Effettiva > 0) Then
                    ' The displayed rate is that of the latest chunk only, in KiB per second. A
                    ' zero duration shows a dash instead of dividing by zero.
                    Label_Velocita_Effettiva = NUM_to_STRINGA_decimali(parte_daSpedire / 1024 / Conteggio_Velocita_Effettiva, 2) & " Kb/s"
                Else
                    Label_Velocita_Effettiva = "- Kb/s"
                End If

                Label_Tempo_Trascorso = Tempo_Trascorso_Msec.ToString("#0.0") & " s"

                ' Remaining time scales the latest chunk's per-byte time to the bytes still
                ' unsent: 9216 bytes in 0.5 s with 46080 bytes left gives 2.5 s.
                If (BytesTrasmessi > 0) Then
                    If (LenBin <= BytesTrasmessi) Then
                        Tempo_rimanente_Msec = 0
                    Else
                        If (parte_daSpedire > 0) Then
                            Tempo_rimanente_Msec = (Conteggio_Velocita_Effettiva / parte_daSpedire) * (LenBin - BytesTrasmessi)
                        Else
                            Tempo_rimanente_Msec = 0
                        End If
                    End If
                    Label_Tempo_Rimanente = Tempo_rimanente_Msec.ToString("#0.0") & " s"
                Else
                    Label_Tempo_Rimanente = "- s"
                End If

                ' SINGLE replaces the status text rather than appending to it, so this one line
                ' updates in place.
                Gestione_frmStato_Programmazione("SINGLE", BytesTrasmessi.ToString("#0") & " / " & LenBin.ToString("#0") & " bytes" & "   " & Label_Velocita_Effettiva & "   " & Label_Tempo_Trascorso & "  " & Label_Tempo_Rimanente)
            End If

        Loop Until BytesTrasmessi >= LenBin

        ' Forced to Maximum because the last partial chunk may not trigger a progress update.
        ProgressForm.TProgressBar.Value = ProgressForm.TProgressBar.Maximum

        Gestione_frmStato_Programmazione("SINGLE", BytesTrasmessi.ToString("#0") & " / " & LenBin.ToString("#0") & " bytes" & "   " & Label_Velocita_Effettiva & "   " & Label_Tempo_Trascorso & "  0")

        SpedizioneDati = True

' Reached on success and on both failure paths, so the log records how many bytes went out in each
' case.
EXIT1:
        Logga("Trasmessi:" & Str(BytesTrasmessi) & "  Lunghezza:" & Str(LenBin), True)

    End Function

    ''' <summary>
    ''' Returns True when the fields are read without a runtime error. Any error, such as reading
    ''' past the buffer end or an ID stop address below the start (an unsigned subtraction
    ''' overflow), jumps to ERR1. The function then returns False with the ByRef outputs only partly
    ''' set.
    ''' </summary>
    Public Function RicavaInidirizziELunghezzaDaBuffone(ByVal Buffone() As Byte, ByVal Invia_inizio_e_lunghezza As Integer,
                                                        ByVal Indirizzo_assoluto As ULong, ByVal Indirizzo_interno_a_file As Long,
                                                        ByRef LenBin As Integer, ByVal Lunghezza_massima_bin As Integer,
                                                        ByRef AdrStartBin As ULong, ByRef AdrStopBin As ULong,
                                                        ByRef AdrStartIDArea As ULong, ByRef AdrStopIDArea As ULong) As Boolean
        Dim IndiceFile As Integer
        Dim ReadTemp As Double

        RicavaInidirizziELunghezzaDaBuffone = False

        On Error GoTo ERR1

        ' LenBin is the whole buffer unless a positive maximum is given and is smaller.
        LenBin = UBound(Buffone) + 1
        If (Lunghezza_massima_bin > 0 And LenBin > Lunghezza_massima_bin) Then
            LenBin = Lunghezza_massima_bin
        End If
        ' When the flag is zero only AdrStartBin is set, and the stop and ID-area outputs keep the
        ' caller's values.
        If Invia_inizio_e_lunghezza Then
            ' Indirizzo_interno_a_file is 1-based, so a value of 1 reads the header from buffer
            ' offset 0. Each field is a 4-byte big-endian number: start at offset 0, stop at 4,
            ' eight skipped bytes, then a marker at 16, ID start at 20 and ID stop at 24.
            If Indirizzo_interno_a_file > 0 Then
                IndiceFile = Indirizzo_interno_a_file - 1
                AdrStartBin = NumeroEsaInBuffer(IndiceFile, Buffone, 4)
                IndiceFile = IndiceFile + 4

                AdrStopBin = NumeroEsaInBuffer(IndiceFile, Buffone, 4)
                IndiceFile = IndiceFile + 4
                IndiceFile = IndiceFile + 4
                IndiceFile = IndiceFile + 4

                ReadTemp = NumeroEsaInBuffer(IndiceFile, Buffone, 4)

                ' ID-area bounds are kept only when the marker matches and they span exactly 0x20
                ' bytes. Otherwise both are zeroed, which makes SpedizioneDati skip the
                ' identification stamp.
                If (ReadTemp = &HF1CACAF1L) Then
                    IndiceFile = IndiceFile + 4
                    AdrStartIDArea = NumeroEsaInBuffer(IndiceFile, Buffone, 4)
                    IndiceFile = IndiceFile + 4
                    AdrStopIDArea = NumeroEsaInBuffer(IndiceFile, Buffone, 4)
                    If (AdrStopIDArea - AdrStartIDArea <> &H20) Then
                        AdrStartIDArea = 0
                        AdrStopIDArea = 0
                    End If
                Else
                    AdrStartIDArea = 0
                    AdrStopIDArea = 0
                End If
            Else
                ' Without a header position the absolute address is used and the stop is zeroed,
                ' while the ID-area outputs are left untouched.
                AdrStartBin = Indirizzo_assoluto
                AdrStopBin = 0
            End If
        Else
            AdrStartBin = Indirizzo_assoluto
        End If

        Return True
EXIT1:
        Exit Function
ERR1:
        ' Resume clears the error state and leaves through EXIT1 with the False set at the start.
        Resume EXIT1

    End Function

    ''' <summary>
    ''' Grows both arrays by one slot and stores the code and text at the new end, keeping the two
    ''' arrays index-aligned. The arrays must already exist. MacroLoopsAuto tests UBound &gt; 0 to
    ''' detect a recorded error, which works when the arrays start with a single slot.
    ''' </summary>
    Public Sub AssegnaErrore_Auto(ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, ByRef CodiceErrore As Integer, Optional ByRef stringa As String = "")

        ReDim Preserve StatoCorrente_Code(UBound(StatoCorrente_Code) + 1)
        ReDim Preserve StatoCorrente_Text(UBound(StatoCorrente_Text) + 1)
        StatoCorrente_Code(UBound(StatoCorrente_Code)) = CodiceErrore
        StatoCorrente_Text(UBound(StatoCorrente_Text)) = stringa

    End Sub

    ''' <summary>
    ''' Reads numero_bytes bytes from the open file number at its current position into indices 1 to
    ''' n, leaving index 0 unused. A flag of 0 treats the first byte as most significant and any
    ''' other value the last, so bytes 0x12 0x34 give 0x1234 or 0x3412.
    ''' </summary>
    Public Function NumeroEsaInFile(ByVal numero_file As Short, ByVal numero_bytes As Short, ByVal Indirizzo_interno_a_file_MSBLSB_LSBMSB As Short) As Long
        Dim TotBytes(numero_bytes) As Byte
        Dim i1 As Short
        For i1 = 1 To numero_bytes
            FileGet(numero_file, TotBytes(i1))
        Next
        NumeroEsaInFile = 0
        If Indirizzo_interno_a_file_MSBLSB_LSBMSB = 0 Then
            For i1 = 1 To numero_bytes - 1
                NumeroEsaInFile = NumeroEsaInFile + TotBytes(i1)
                NumeroEsaInFile = NumeroEsaInFile * &H100
            Next
            NumeroEsaInFile = NumeroEsaInFile + TotBytes(numero_bytes)
        Else
            For i1 = numero_bytes To 2 Step -1
                NumeroEsaInFile = NumeroEsaInFile + TotBytes(i1)
                NumeroEsaInFile = NumeroEsaInFile * &H100
            Next
            NumeroEsaInFile = NumeroEsaInFile + TotBytes(1)
        End If
    End Function

    ''' <summary>
    ''' Reads numero_bytes bytes big-endian starting at Indice, so 00 00 80 00 gives 0x8000. After
    ''' the loop i1 equals the last index, which supplies the final byte without a shift. For a
    ''' single byte the loop body never runs and i1 is Indice.
    ''' </summary>
    Public Function NumeroEsaInBuffer(ByVal Indice As Integer, ByVal Buffone() As Byte, ByVal numero_bytes As Short) As Long
        Dim i1 As Integer
        NumeroEsaInBuffer = 0
        For i1 = Indice To Indice + numero_bytes - 2
            NumeroEsaInBuffer = NumeroEsaInBuffer + Buffone(i1)
            NumeroEsaInBuffer = NumeroEsaInBuffer * 256
        Next
        NumeroEsaInBuffer = NumeroEsaInBuffer + Buffone(i1)
    End Function

    Public Sub PrintBitRateLabel(ByVal devicename As String, ByVal appkerindex As Byte)

        ' appkerindex chooses between the application and kernel bit rate. The text is black when
        ' that rate's state flag is set and red otherwise, and any other index leaves the label
        ' unchanged.
        Select Case (appkerindex)
            Case (BitRateCode)
                ProgressForm.BitRateLabel.Text = Str(_communication.DevIDVAR(devicename).BitRate_Application) & " Kb/s"
                If (_communication.DevIDVAR(devicename).BitRateState_Application) Then
                    ProgressForm.BitRateLabel.ForeColor = Color.Black
                Else
                    ProgressForm.BitRateLabel.ForeColor = Color.Red
                End If
            Case (DefaultBitRate)
                ProgressForm.BitRateLabel.Text = Str(_communication.DevIDVAR(devicename).BitRate_Kernel) & " Kb/s"
                If (_communication.DevIDVAR(devicename).BitRateState_Kernel) Then
                    ProgressForm.BitRateLabel.ForeColor = Color.Black
                Else
                    ProgressForm.BitRateLabel.ForeColor = Color.Red
                End If
        End Select

    End Sub

    Public Sub Gestione_frmStato_Programmazione(ByVal Modo As String, ByVal [Testoin] As String)

        Dim Testo As String

        Testo = Testoin
        ' APPEND adds the text on a new line under the existing status, and any other mode, such
        ' as SINGLE, replaces it.
        If Modo = "APPEND" Then
            Testo = ProgressForm.TestoStato.Text & vbCrLf & Testo
        End If
        ProgressForm.TestoStato.Text = Testo
        ' DoEvents processes pending window messages, so the form repaints and user input is
        ' handled during the long loops that call this.
        Application.DoEvents()

    End Sub

    Public Sub InizializzaProgrammazione()

        ' Logging is initialised before the form is shown, and the form's texts are loaded for the
        ' current language after Show.
        Call InizializzaLog()

        ProgressForm.Show()
        Call Carico_lingua_form(MessageDataSet, _languageCode, ProgressForm, ProgressForm.Name, True)

    End Sub

    ''' <summary>
    ''' Returns 1 once the acknowledgement wait succeeds and the loop ends, or 0 after recording an
    ''' error. DurataLoopAckInmSec stays -1 unless the acknowledgement wait fails, and then it holds
    ''' that wait's duration in clock ticks.
    ''' </summary>
    Public Function MacroLoopsAuto(
            ByVal owner As Form,
            Programmer_id As Integer,
            ByVal devicename As String,
            ByRef TestIdDevice As Boolean,
            ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String,
            ByVal CarattereFirmware As String,
            ByVal Invia_inizio_e_lunghezza As Integer,
            ByVal AdrStartBin As ULong,
            ByVal LenBin As Integer,
            ByVal GeneralCpVersion As Integer,
            ByVal CpVersion As Integer,
            ByVal ResetEsplicito As Boolean,
            ByVal ResetVar As SyneBex.ResetType,
            TimeLeft As SyneBex.TimeLeftType,
            ByVal NomeOggettoLocale As String,
            ByVal TempodiSpegnimentoIpotizzatoInSec As Double,
            ByVal MSG_Array() As String,
            ByVal LetturaInizioTSProibita As Boolean,
            ByRef DurataLoopAckInmSec As Double,
            ByVal Istruzioni() As Instruction, DeviceNameAux As String) As Integer

        Dim AddressDefaultConnA As CalneZa.AddressS
        Dim Stato_Connessione As Integer
        Dim Stato_devicename As Boolean
        Dim AckrecevutoDaBootloaderDopoErase As Boolean
        Dim buffer_output() As Byte = New Byte(7) {}
        Dim buffer_output_length As Integer
        Dim r1 As Integer
        Dim ClockLoopACK_begins As Double
        Dim ClockLoopACK_ends As Double

        AckrecevutoDaBootloaderDopoErase = False
        DurataLoopAckInmSec = -1
        r1 = 0
        ' The loop repeats while the acknowledgement wait sets AckrecevutoDaBootloaderDopoErase.
        ' On such a repeat the device is not reset again and goes through the switch-off wait and
        ' write-enable path instead.
        Do
            ' Explicit reset is dropped for this pass when the static table start address cannot
            ' be read.
            If ResetEsplicito Then
                AddressDefaultConnA = New CalneZa.AddressS
                If _communication.SCO_get_indirizzo_inizio_tab_statica(OfflineAddressing, devicename, True).IsOK() = False Then
                    ResetEsplicito = False
                End If
            End If

            If ResetEsplicito And AckrecevutoDaBootloaderDopoErase = False Then
                Logga("Auto", True)
                Gestione_frmStato_Programmazione("APPEND", MSG_Array(8))
                Logga("Wren", True)
                _communication.SCO_EnWren()
                Gestione_frmStato_Programmazione("APPEND", MSG_Array(9))
                Gestione_frmStato_Programmazione("APPEND", MSG_Array(Messaggio_AttesaAccensione_Index))

                Logga("Reset centralina forzato", True)

                Call Resetta(devicename, GeneralCpVersion, ResetVar)

            Else
                ' Unless the flag forbids it, waits for the device to switch off. An error
                ' recorded by that wait, or a connection state other than 1, ends with 0.
                If LetturaInizioTSProibita = False Then
                    Stato_devicename = False
                    Logga("Loop->Off", True)
                    Call LoopDiAttesaCommutazioneSuOff_Auto(owner, Stato_Connessione, devicename, GeneralCpVersion, TimeLeft, Stato_devicename, StatoCorrente_Code, StatoCorrente_Text, NomeOggettoLocale, ResetEsplicito, TempodiSpegnimentoIpotizzatoInSec, MSG_Array)

                    If UBound(StatoCorrente_Code) > 0 Then
                        Return 0
                    End If

                    If Stato_Connessione <> 1 Then
                        AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_in_ricezione_ENQ)
                        Return 0
                    End If
                End If
                Gestione_frmStato_Programmazione("APPEND", MSG_Array(8))
                Logga("Wren", True)
                _communication.SCO_EnWren()
            End If
            ' Without explicit reset the interface buffer is cleared before the on wait, and the
            ' message shown depends on LetturaInizioTSProibita.
            If ResetEsplicito = False Then
                _communication.SCO_ResetBufferInterface()
                If (LetturaInizioTSProibita) Then
                    Gestione_frmStato_Programmazione("APPEND", MSG_Array(7))
                Else
                    Gestione_frmStato_Programmazione("APPEND", MSG_Array(2))
                End If
            End If


            Stato_devicename = False
            Logga("Loop->On", True)
            Call LoopDiAttesaCommutazioneSuOn_Auto(owner, Stato_Connessione, devicename, Stato_devicename, TestIdDevice, StatoCorrente_Code, StatoCorrente_Text, Istruzioni, devicename)

            ' As with the off wait, a recorded error or a connection state other than 1 returns 0.
            If UBound(StatoCorrente_Code) > 0 Then
                Return 0
            End If

            If Stato_Connessione <> 1 Then
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_in_ricezione_ENQ)
                Return 0
            End If
            Gestione_frmStato_Programmazione("APPEND", MSG_Array(3))


            ' The first frame is a fixed six-byte sequence, extended to seven bytes with the
            ' firmware character when one is given. Only the first character of CarattereFirmware
            ' is sent.
            If CarattereFirmware <> "" Then
                Logga("Sending pre7", True)
                buffer_output_length = &H7
                buffer_output(0) = &HFF
                buffer_output(1) = &HAA
                buffer_output(2) = &H2A
                buffer_output(3) = &H55
                buffer_output(4) = &HAA
                buffer_output(5) = &H5A
                buffer_output(6) = Asc(CarattereFirmware)
                _communication.SCO_GenericaScritturaPacchettoCan_ker(devicename, &H7, buffer_output_length, buffer_output)
            Else
                Logga("Sending pre6", True)
                buffer_output_length = &H6
                buffer_output(0) = &HFF
                buffer_output(1) = &HAA
                buffer_output(2) = &H2A
                buffer_output(3) = &H55
                buffer_output(4) = &HAA
                buffer_output(5) = &H5A
                _communication.SCO_GenericaScritturaPacchettoCan_ker(devicename, &H6, buffer_output_length, buffer_output)
            End If

            ' Start address and length go out big-endian in one 8-byte frame with a zero at byte
            ' 4. AdrStartBin 0x12345 and LenBin 131072 give 00 01 23 45 00 02 00 00, and only the
            ' low 24 bits of LenBin fit.
            If (Invia_inizio_e_lunghezza) Then
                buffer_output_length = &H8
                buffer_output(0) = CByte((CLng(AdrStartBin) \ &H1000000) And &HFF)
                buffer_output(1) = CByte((CLng(AdrStartBin) \ &H10000) And &HFF)
                buffer_output(2) = CByte((CLng(AdrStartBin) \ &H100) And &HFF)
                buffer_output(3) = CByte(CLng(AdrStartBin) And &HFF)
                buffer_output(4) = 0
                buffer_output(5) = CByte((LenBin \ &H10000) And &HFF)
                buffer_output(6) = CByte((LenBin \ &H100) And &HFF)
                buffer_output(7) = CByte(LenBin And &HFF)
                _communication.SCO_GenericaScritturaPacchettoCan_ker(devicename, &H8, buffer_output_length, buffer_output)
                Logga("Sending Beg." & Str(AdrStartBin) & " Size" & Str(LenBin), True)
            End If

            ' Stato_Connessione becomes 0 here, so only the acknowledgement wait can set it back
            ' to 1.
            Stato_Connessione = False
            Stato_devicename = False

            ClockLoopACK_begins = MyServices2.MyProvider.Computer.Clock.TickCount
            Logga("Loop->ACK", True)
            Call LoopDiAttesaACKDopoCancellazioneFlash_Auto(Stato_Connessione, devicename, Stato_devicename, TestIdDevice, StatoCorrente_Code, StatoCorrente_Text, AckrecevutoDaBootloaderDopoErase)
            ClockLoopACK_ends = MyServices2.MyProvider.Computer.Clock.TickCount

            ' Unlike the earlier waits, no UBound check follows this one; only the connection
            ' state decides failure.
            If Stato_Connessione <> 1 Then
                Logga("Loop->ACK: No", True)
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_in_ricezione_ACK)
                DurataLoopAckInmSec = ClockLoopACK_ends - ClockLoopACK_begins
                Return 0
            End If

            Logga("Loop->ACK: Ok", True)

        Loop While AckrecevutoDaBootloaderDopoErase
        r1 = 1
        Return r1
    End Function
End Class
