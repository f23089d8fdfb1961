' Writes calibration data from a PC file into a device's memory and prepares map and firmware
' files for saving. SendMapFromPCToECU loads the binary into a 1-based buffer and hands it to
' ScritturaMemoriaAPagine, which writes it in page-sized or smaller chunks and reads each chunk
' back to verify it. When a second address is supplied, SendMapFromPCToECU then builds a 32-byte
' block holding an eight-character code masked with random keys plus a checksum, and writes that
' block four bytes at a time with read-back. The shared _progressBar is created, used by both
' write routines and disposed in SendMapFromPCToECU, which also requires SCO_Client_LockForMe to
' return 1 and calls SCO_Client_UnLockForMe at the end. The two save routines convert ASCII or XML
' calibrations to a temporary binary before passing everything to Salva_NK.
Imports CalneZa
Imports CalneZa.FileModule
Imports CalneZa.DataBaseModule
Imports CalneZa.EvneZa
Imports CalneZa.DeviceModule
Imports CalneZa.TimeModule
Imports CalneZa.StringModule
Imports CalneZa.ECTCalibrationMethods

Partial Public Class Programming

    Implements IDisposable

#Region "Private Programming Variable ------------------------------------------------------------------------------------------------------------------"
#End Region

#Region " Programming Messages Indexes"
    ''' <summary>
    ''' Index 10 also serves as the success result code: SendMapFromPCToECU and
    ''' ScritturaMemoriaAPagine treat a result or errore equal to it as success.
    ''' </summary>
    Public Const Messaggio_TrasmissioneOk_Index As Int32 = 10
    Public Const Messaggio_ErroreApplicazione_Index As Int32 = 23
    Public Const Messaggio_AttesaAccensione_Index As Int32 = 31
    ''' <summary>
    ''' Value 32 is also the length of the protection block written by SendMapFromPCToECU, whose
    ''' four-byte write loop stops once WWIndex reaches it.
    ''' </summary>
    Public Const Messaggio_TempoRimastoAlloSpegnimento_Index As Int32 = 32
    Public Const Messaggio_DeviceSpento_Index As Int32 = 33

#End Region

    ''' <summary>
    ''' Returns True only when the static table address is valid and the final result code is 0 or
    ''' Messaggio_TrasmissioneOk_Index; every error path leaves it False after the user dismisses
    ''' the progress form.
    ''' </summary>
    Public Function SendMapFromPCToECU(owner As Form, NomeFileBinario As String, DeviceName As String, IndirizzoAssolutoInizioTabSelezionata As AddressS, LunghezzaMassimaTabella As Long, IndirizzoAssolutoWw As AddressS, Pagesize As Integer, Intervalloms As Double, PausaFLAG As Boolean, CpVersion As Integer, programmer_id As Int32) As Boolean

        Dim I As Int16
        Dim IndirizzoInizioAreaNK As New AddressS

        Dim RisultatoProgramming As Int16

        Dim WWIndex As Int32

        Dim WWid As ULong
        Dim WWStatus As Int16
        Dim WWValue(32) As Int16
        Dim WWKey(8) As Int16

        Dim Ripetizione_Errore As Int32

        Dim attensionestring As String
        Dim risposta() As String

        Dim msec As Double

        Dim showparymsgstss As String = ""

        Dim SBufferToFile() As Byte
        Dim WWBuffer(7) As Byte

        SendMapFromPCToECU = False

        ReDim risposta(-1)
        ' Read-back target for the four-byte protection writes; only elements 1 to 4 are used
        ' after each read.
        ReDim SBufferToFile(ERRORE_Errore_in_ricezione_ENQ - 1)

        ' This early exit returns False before any progress form exists, so no cleanup or unlock
        ' is done on this path.
        If Not IndirizzoAssolutoInizioTabSelezionata.IsOK OrElse _communication.SCO_Client_LockForMe <> 1 Then Exit Function

        _progressBar = New BarForm("")

        _progressBar.Show()
        _progressBar.Refresh()
        ' Without PausaFLAG, msec stays 0, and that zero is what appears as "P:" in the progress
        ' text.
        If PausaFLAG Then msec = Intervalloms

        Dim outpath As String = ""
        Dim outname As String = ""
        Dim outext As String = ""
        dividi_nome_file(NomeFileBinario, outpath, outname, outext)

        Dim sDummy As String
        Dim tmpstring() As String

        ' The result starts as the success code and is overwritten by the write routine through
        ' ByRef, or by the protection loop on failure.
        RisultatoProgramming = Messaggio_TrasmissioneOk_Index

        If Not _communication.SCO_get_indirizzo_inizio_tab_statica(OfflineAddressing, DeviceName, False).IsOK Then

            _communication.MessaggioProblemaComunicazione(DeviceName, MenuDataSet, ErrorCode, "", False)

        Else

            Dim lmax As ULong = LunghezzaMassimaTabella

            ' Rounds the length up to a whole number of pages, then the next line clamps it back
            ' to the requested maximum; e.g. 300 with page 64 becomes 5*64=320, then 300 again.
            If lmax / Pagesize <> lmax \ Pagesize Then lmax = (lmax \ Pagesize + 1) * Pagesize

            If lmax > LunghezzaMassimaTabella Then lmax = LunghezzaMassimaTabella

            Dim IndirizzoFineCalibrazione As Long

            IndirizzoFineCalibrazione = CInt(128 / Pagesize) * Pagesize

            Dim dimfilebinario As Long
            dimfilebinario = FileLen(NomeFileBinario)

            _progressBar.SetMax(lmax, False)

            _progressBar.MyMessageVisibility(True)

            _progressBar.SetMessage(GetMessaggio_frmStato(2, 0, """" & outname & """"))

            System.Windows.Forms.Application.DoEvents()

            Dim Bufferletto() As Byte
            ' The file length does not limit the write; ReDim Preserve truncates a longer file or
            ' pads a shorter one with zeros up to index lmax.
            Bufferletto = System.IO.File.ReadAllBytes(NomeFileBinario)

            ReDim Preserve Bufferletto(lmax)
            Dim I1 As Integer
            ' Shifts every byte up one slot, walking backwards so no byte is overwritten before it
            ' is copied, because ScritturaMemoriaAPagine reads tabletosend from index 1; element 0
            ' keeps a stale copy and is never sent.
            For I1 = lmax - 1 To 0 Step -1

                Bufferletto(I1 + 1) = Bufferletto(I1)

            Next I1

            ' The same address is passed as both calibration start and area start, so the
            ' alignment prefix in the writer is 0 and writing begins with full pages.
            If ScritturaMemoriaAPagine(_progressBar, DeviceName, IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, lmax, Bufferletto, PausaFLAG, msec, Pagesize, outname, Ripetizione_Errore, RisultatoProgramming) Then

                If Not (_progressBar Is Nothing) Then

                    _progressBar.SetMessage(GetMessaggio_frmStato(2, 0, """" & outname & """" & vbCrLf & "P:" & Str(msec) & " Err:" & Str(Ripetizione_Errore)))

                    System.Windows.Forms.Application.DoEvents()

                End If

                msPause(1000)

                ' With no valid second address only the memory write is done, and the result code
                ' from the writer stands.
                If Not (IndirizzoAssolutoWw.IsOK) Then

                    _progressBar.Refresh()
                    msPause(1000)

                Else

                    Ripetizione_Errore = 0
                    ' Programmer 20 skips the prompts and uses the fixed default code.
                    If programmer_id = 20 Then
                        attensionestring = "SME1P3WC"
                    Else

                        ' The progress form is hidden while the input boxes are shown and made
                        ' visible again at salta.
                        _progressBar.Visible = False

Messaggio_Attension:

                        tmpstring = New String() {}

                        Dim EscapeFlag As Boolean

                        sDummy = Trim(Filtered_Gestione_InputBox(owner, MessageDataSet, MenuDataSet, _languageCode, 2, tmpstring, "", "", EscapeFlag, True))

                        ' An empty entry or Escape falls back to the default code and skips the
                        ' confirmation prompt.
                        If sDummy = "" Or EscapeFlag Then

                            attensionestring = "SME1P3WC"
                            GoTo salta

                        End If

                        ' Entries longer than 8 characters are rejected and the user is asked
                        ' again.
                        If Len(sDummy) > 8 Then
                            Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off, Nothing)
                            GoTo Messaggio_Attension
                        End If

                        ' Pads with spaces and uppercases to exactly 8 characters, e.g. "ab1"
                        ' becomes "AB1     ", so each of the eight Mid$ reads below has a
                        ' character.
                        attensionestring = UCase(Left(sDummy & Space(8), 8))

Messaggio_Digitazione:

                        tmpstring = {}

                        showparymsgstss = Trim(Filtered_Gestione_InputBox(owner, MessageDataSet, MenuDataSet, _languageCode, 8, tmpstring, "", "", EscapeFlag, True))

                        If Len(showparymsgstss) > 8 Then
                            Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off, Nothing)
                            GoTo Messaggio_Digitazione
                        End If

                        ' The confirmation gets the same padding and uppercasing so both entries
                        ' compare in the same form.
                        showparymsgstss = UCase(Left(showparymsgstss & Space(8), 8))
                        If showparymsgstss <> attensionestring Then
                            Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 29, Nothing)
                        End If

                        ' On a mismatch, after message 29, the flow restarts from the first
                        ' prompt, not only the confirmation.
                        If showparymsgstss <> attensionestring Then GoTo Messaggio_Attension
salta:

                        _progressBar.Visible = True

                    End If

                    ' Seeding from Timer makes the filler and keys differ on each run.
                    Randomize(Timer)

                    WWStatus = 0
                    ' Fills slots 0 to 31 with random bytes; the assignments below then overwrite
                    ' sixteen of them.
                    For WWIndex = 0 To 31
                        WWValue(WWIndex) = Rnd() * 255
                    Next WWIndex

                    ' Keys live in WWKey(1..8); slot 0 is not used. Their sum starts the checksum.
                    For WWIndex = 1 To 8
                        WWKey(WWIndex) = Rnd() * 255
                        WWStatus = WWStatus + WWKey(WWIndex)
                    Next WWIndex

                    ' Each code character is XORed with its own key and placed at a scattered
                    ' slot; the keys are stored at other fixed slots below, so character n equals
                    ' its slot XOR its key slot.
                    WWValue(27) = Asc(Mid$(attensionestring, 1, 1)) Xor WWKey(1)
                    WWStatus = WWStatus + WWValue(27)

                    WWValue(4) = Asc(Mid$(attensionestring, 2, 1)) Xor WWKey(2)
                    WWStatus = WWStatus + WWValue(4)

                    WWValue(17) = Asc(Mid$(attensionestring, 3, 1)) Xor WWKey(3)
                    WWStatus = WWStatus + WWValue(17)

                    WWValue(23) = Asc(Mid$(attensionestring, 4, 1)) Xor WWKey(4)
                    WWStatus = WWStatus + WWValue(23)

                    WWValue(7) = Asc(Mid$(attensionestring, 5, 1)) Xor WWKey(5)
                    WWStatus = WWStatus + WWValue(7)

                    WWValue(30) = Asc(Mid$(attensionestring, 6, 1)) Xor WWKey(6)
                    WWStatus = WWStatus + WWValue(30)

                    WWValue(18) = Asc(Mid$(attensionestring, 7, 1)) Xor WWKey(7)
                    WWStatus = WWStatus + WWValue(18)

                    WWValue(15) = Asc(Mid$(attensionestring, 8, 1)) Xor WWKey(8)
                    WWStatus = WWStatus + WWValue(15)

                    WWValue(1) = WWKey(1)
                    WWValue(26) = WWKey(2)
                    WWValue(10) = WWKey(3)
                    WWValue(31) = WWKey(4)
                    WWValue(19) = WWKey(5)
                    WWValue(3) = WWKey(6)
                    WWValue(21) = WWKey(7)
                    WWValue(16) = WWKey(8)

                    ' And binds tighter than Xor, so this is the low byte of the sum inverted;
                    ' e.g. sum 1000 gives 1000 And 255 = 232, then 232 Xor 255 = 23.
                    WWValue(ERRORE_Programmazione_interrotta_da_utente) = WWStatus And 255 Xor 255

                    WWid = IndirizzoAssolutoWw.ReadOnlyAddressValue

                    WWIndex = 0
                    Ripetizione_Errore = 0

                    _progressBar.MyNumberVisibility(False)

                    _progressBar.SetMessage(GetMessaggio_frmStato(2, 4, "") & vbCrLf & GetMessaggio_frmStato(2, 3, " ...") & vbCrLf & GetMessaggio_frmStato(2, 2, ""))

                    ' Sends the block four bytes per round, reads them back and compares; WWIndex
                    ' and WWid advance only after a match.
                    Do

                        '   uscita con il tasto ESC
                        If (GetKeyState(&H1B) And &H8000) <> 0 Then
                            ' Escape pressed during the loop ends it with the same code the memory
                            ' writer uses for an abort from the progress form.
                            RisultatoProgramming = ERRORE_Errore_in_ricezione_ENQ
                            Exit Do
                        End If

                        ' WWBuffer is 1-based: elements 1 to 4 carry the bytes and the write call
                        ' is given start 1, count 4.
                        WWBuffer(1) = WWValue(WWIndex)
                        WWBuffer(2) = WWValue(WWIndex + 1)
                        WWBuffer(3) = WWValue(WWIndex + 2)
                        WWBuffer(4) = WWValue(WWIndex + 3)

                        ' The 150 ms pause gives the device time before the same four addresses
                        ' are read back.
                        _communication.SCO_WriteCAN_ArrayBytes_Versioni(DeviceName, WWid, WWBuffer, 1, 4)
                        msPause(150)

                        _communication.SCO_ReadCAN_ArrayBytes_Versioni(OfflineAddressing, DeviceName, WWid, SBufferToFile, 4)
                        Dim sendbuffer(-1) As Byte
                        ReDim sendbuffer(4)

                        For I = 1 To 4

                            sendbuffer(I) = SBufferToFile(I)

                        Next I

                        If (WWValue(WWIndex) <> sendbuffer(1)) Or (WWValue(WWIndex + 1) <> sendbuffer(2)) Or (WWValue(WWIndex + 2) <> sendbuffer(3)) Or (WWValue(WWIndex + 3) <> sendbuffer(4)) Then

                            Ripetizione_Errore = Ripetizione_Errore + 1
                            ' Continue Do goes to the Loop Until test with WWIndex unchanged, so
                            ' the same four bytes are resent; after 21 consecutive mismatches the
                            ' result becomes 15.
                            If Ripetizione_Errore <= 20 Then Continue Do
                            If Len(attensionestring) > 0 Then RisultatoProgramming = 15
                            Exit Do
                        End If

                        ' The retry counter counts consecutive failures only, so it is cleared
                        ' after each verified group.
                        Ripetizione_Errore = 0

                        WWIndex = WWIndex + 4
                        WWid = WWid + 4

                    Loop Until WWIndex >= Messaggio_TempoRimastoAlloSpegnimento_Index
                End If

            End If
            _progressBar.SetMessage(GetMessaggio_frmStato(2, RisultatoProgramming, ""))

            ' Any code other than 0 or success keeps the form open: Abilitazione enables it and
            ' the loop pumps events until the user escapes it.
            If RisultatoProgramming <> 0 And RisultatoProgramming <> Messaggio_TrasmissioneOk_Index Then

                _progressBar.SetMessage(GetMessaggio_frmStato(2, RisultatoProgramming, "") & vbCrLf & GetMessaggio_frmStato(2, 2, ""))

                ' Only a read-back timeout from the writer also shows the communication-problem
                ' dialog.
                If RisultatoProgramming = ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati Then

                    _communication.MessaggioProblemaComunicazione(DeviceName, MenuDataSet, ErrorCode, "", False)

                End If

                _progressBar.Abilitazione(True)

                Do While Not (_progressBar.EscapeInProgressBar)

                    System.Windows.Forms.Application.DoEvents()

                Loop

            Else
                SendMapFromPCToECU = True

            End If

        End If

        ' Runs on every path past the first check, so the form is always disposed and the client
        ' lock released.
        _progressBar.Close()
        _progressBar.Dispose()
        _progressBar = Nothing
        _communication.SCO_Client_UnLockForMe()

    End Function
    ''' <summary>
    ''' Writes Lent bytes from the 1-based tabletosend to device memory starting at
    ''' IndirizzoAssolutoInizioArea, checks each chunk by reading it back and rewrites chunks that
    ''' differ; errore and errcount return the last status and total mismatched bytes.
    ''' </summary>
    Public Function ScritturaMemoriaAPagine(ProgramInterfaceCalibrationObject As BarForm, devicename As String, IndirizzoInizioCalibrazione As ULong, IndirizzoAssolutoInizioArea As ULong, Lent As ULong,
                                                                         tabletosend() As Byte, Pausaflag As Boolean, PausaMilli As Double, PageSize As Int32, MemoryName As String, ByRef errcount As Int32, ByRef errore As Int16, Optional ByRef ChangedBufferInfo() As EvneZa.ModifiedByteInfo = Nothing, Optional ByVal ChangedBufferInfoOffset As Integer = 0) As Boolean

        Dim J1 As Int32

        Dim K2 As Int32

        Dim PacketParams(7) As Byte
        Dim PacketLength As Int32

        Dim k1 As Int32
        Dim TrueIndAA As ULong
        Dim TrueIndAR As Int32

        Dim Pagesize_resto As Int32
        Dim Temp_soft_size As Int32

        Dim BufferLetto() As Byte
        Dim BufferDaVerificare() As Byte

        Dim ComparisonIndex As Int32

        Dim ScritturaFalita As Boolean

        Dim inizio_pty As Int32
        Dim soft_size As Int32

        ' Sized from a constant here, but resized below to each chunk's length plus one before
        ' use.
        ReDim BufferDaVerificare(ERRORE_Errore_in_ricezione_ENQ - 1)

        TrueIndAA = IndirizzoAssolutoInizioArea
        TrueIndAR = 0

        ComparisonIndex = 0

        '   dimensione del frammento dopo il quale si aggiorna la barra di avanzamento
        If Lent >= 640 Then

            soft_size = 128

        ElseIf Lent >= 256 Then

            soft_size = 32

        ElseIf Lent >= 128 Then

            soft_size = 16

        Else

            soft_size = PageSize

        End If

        If soft_size < PageSize Then soft_size = PageSize
        ' Division with / rounds to the nearest page multiple, not down; e.g. Lent 1000 and
        ' PageSize 48 give 128/48=2.67, so 3 pages, soft_size 144.
        soft_size = soft_size / PageSize
        soft_size = soft_size * PageSize


        ' If soft_size comes out zero nothing is written and the function returns its default
        ' False.
        If soft_size <> 0 Then

            errcount = 0

            Temp_soft_size = PageSize

            inizio_pty = 0

            ' Counts the single bytes needed to reach the next page boundary; e.g. an offset of 10
            ' with PageSize 8 gives 8-(10 Mod 8)=6, while an aligned offset gives 8 and is reset
            ' to 0.
            inizio_pty = CInt(IndirizzoAssolutoInizioArea - IndirizzoInizioCalibrazione)

            inizio_pty = PageSize - (inizio_pty Mod PageSize)

            If inizio_pty = PageSize Then

                inizio_pty = 0

            End If

            ReDim BufferLetto(-1)

            Do

                If Not (ProgramInterfaceCalibrationObject Is Nothing) Then

                    ' An escape on the progress form aborts the write with
                    ' ERRORE_Errore_in_ricezione_ENQ and the function returns False.
                    If ProgramInterfaceCalibrationObject.EscapeInProgressBar Then

                        errore = ERRORE_Errore_in_ricezione_ENQ

                        Exit Do
                    End If

                End If

                If (inizio_pty > 0) Then

                    Temp_soft_size = 1
                    inizio_pty = inizio_pty - 1

                Else

                    Temp_soft_size = PageSize

                End If

                ' Near the end, a full page would overrun Lent, so the tail is written 2 bytes at
                ' a time if the remaining count is even, else 1; e.g. Lent 20, PageSize 8, at 16
                ' the remaining 4 bytes go as two 2-byte chunks.
                If (TrueIndAR + Temp_soft_size > Lent) Then

                    If ((Lent - TrueIndAR) Mod 2) = 0 Then

                        Temp_soft_size = 2

                    Else

                        Temp_soft_size = 1

                    End If

                End If

                ' Chunks of up to 4 bytes bypass the packet protocol and go as one direct write
                ' from a 1-based buffer.
                If Temp_soft_size <= 4 Then

                    If (BufferDaVerificare.Length <> Temp_soft_size + 1) Then ReDim BufferDaVerificare(Temp_soft_size)

                    For k1 = 1 To Temp_soft_size

                        BufferDaVerificare(k1) = tabletosend(TrueIndAR + k1)

                    Next k1

                    _communication.SCO_WriteCAN_ArrayBytes_Versioni(devicename, TrueIndAA, BufferDaVerificare, 1, Temp_soft_size)

                    TrueIndAR = TrueIndAR + Temp_soft_size

                Else

                    ' Larger chunks use a header packet, command &HE5, holding the four-byte
                    ' address, most significant byte first, and the chunk length.
                    PacketLength = 5

                    '---------------------scrivo l'indirizzo fisico complessivo.....---------------
                    PacketParams(0) = (TrueIndAA \ 16777216) And 255
                    PacketParams(1) = (TrueIndAA \ 65536) And 255
                    PacketParams(2) = (TrueIndAA \ 256) And 255
                    PacketParams(3) = (TrueIndAA) And 255
                    '---------------------- fine scrittura indirizzo fisico complessivo.....---------------

                    PacketParams(4) = Temp_soft_size

                    ' *************************************************** prima di iniziare.. dillo al dispositivo...
                    _communication.SCO_GenericaScritturaPacchettoCan_app(devicename, &HE5, PacketLength, PacketParams)

                    DoubleMsPause(1)

                    'Se la dimensione del frammento non é un multiplo di 8, si determina il resto, che verrà utilizzato
                    'per creare la coda

                    Pagesize_resto = Temp_soft_size Mod 8

                    ' Full 8-byte data packets go with command &HE8; e.g. PageSize 20 sends two
                    ' packets, J1 = 1 and 9, and leaves a remainder of 4.
                    For J1 = 1 To Temp_soft_size - Pagesize_resto Step 8

                        PacketLength = 8
                        PacketParams(0) = tabletosend(TrueIndAR + 1)
                        PacketParams(1) = tabletosend(TrueIndAR + 2)
                        PacketParams(2) = tabletosend(TrueIndAR + 3)
                        PacketParams(3) = tabletosend(TrueIndAR + 4)
                        PacketParams(4) = tabletosend(TrueIndAR + 5)
                        PacketParams(5) = tabletosend(TrueIndAR + 6)
                        PacketParams(6) = tabletosend(TrueIndAR + 7)
                        PacketParams(7) = tabletosend(TrueIndAR + 8)

                        _communication.SCO_GenericaScritturaPacchettoCan_app(devicename, &HE8, PacketLength, PacketParams)
                        TrueIndAR = TrueIndAR + 8

                    Next J1


                    If Pagesize_resto > 0 Then
                        PacketLength = Pagesize_resto

                        For K2 = 1 To Pagesize_resto

                            PacketParams(K2 - 1) = tabletosend(TrueIndAR + K2)

                        Next K2

                        ' The tail packet's command is 224 (&HE0) ORed with the remainder, so a
                        ' 4-byte tail uses &HE4 and carries that many bytes.
                        _communication.SCO_GenericaScritturaPacchettoCan_app(devicename, 224 Or Pagesize_resto, Pagesize_resto, PacketParams)
                        TrueIndAR = TrueIndAR + Pagesize_resto

                    End If

                End If


                If Pausaflag Then
                    DoubleMsPause(PausaMilli)
                End If

                ' BufferLetto is kept 1-based with Temp_soft_size+1 elements so it lines up with
                ' tabletosend indexing.
                If BufferLetto.Length <> Temp_soft_size + 1 Then ReDim BufferLetto(Temp_soft_size)

                ' A read-back result of 1 means the chunk was read; any other result ends the
                ' write at once with the timeout code and no retry.
                If _communication.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(True, devicename, TrueIndAA, Temp_soft_size, BufferLetto) = 1 Then

                    ' errore is reset to success on every successful read, so a chunk that
                    ' verifies after a retry clears an earlier mismatch code.
                    errore = Messaggio_TrasmissioneOk_Index

                    ScritturaFalita = False
                    For K2 = 1 To Temp_soft_size

                        ' ComparisonIndex marks the start of the current chunk and moves only
                        ' after a verified chunk, while TrueIndAR has already moved past the bytes
                        ' just sent.
                        If BufferLetto(K2) <> tabletosend(ComparisonIndex + K2) Then
                            ScritturaFalita = True
                            errore = ERRORE_OperazioniConDeviceAusiliario

                            errcount = errcount + 1
                            ' errcount accumulates mismatched bytes over the whole call, not per
                            ' chunk; beyond 500 the loop stops with the mismatch code and returns
                            ' False.
                            If errcount > 500 Then Exit Do

                        End If

                        If ChangedBufferInfo IsNot Nothing AndAlso ChangedBufferInfo.Length > 0 Then
                            ' Records the byte actually read; TrueIndAR - Temp_soft_size is the
                            ' chunk's 0-based start, so the entry is ChangedBufferInfoOffset +
                            ' chunk start + K2 - 1.
                            ChangedBufferInfo(ChangedBufferInfoOffset + TrueIndAR - Temp_soft_size + K2 - 1).valueAfter = BufferLetto(K2)
                        End If

                    Next K2

                Else
                    ScritturaFalita = True
                    errore = ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati
                    Exit Do

                End If

                If Not ScritturaFalita Then

                    ComparisonIndex = ComparisonIndex + Temp_soft_size
                    TrueIndAA = TrueIndAA + Temp_soft_size


                    ' Progress is refreshed only when the written count lands on a multiple of
                    ' soft_size.
                    If (TrueIndAR Mod soft_size) = 0 Then

                        If Not (ProgramInterfaceCalibrationObject Is Nothing) Then

                            ProgramInterfaceCalibrationObject.SetMessage(GetMessaggio_frmStato(2, 0, """" & MemoryName & """" & vbCrLf & "P:" & Str(PausaMilli) & " Err:" & Str(errcount)) & vbCrLf & GetMessaggio_frmStato(4, 2, ""))
                            ProgramInterfaceCalibrationObject.UpdateNumber(TrueIndAR, -1)

                        End If
                    End If

                Else

                    '   errore: si ripete il frammento

                    TrueIndAR = TrueIndAR - Temp_soft_size

                    If Not (ProgramInterfaceCalibrationObject Is Nothing) Then

                        ProgramInterfaceCalibrationObject.SetMessage(GetMessaggio_frmStato(2, 0, """" & MemoryName & """" & vbCrLf & "P:" & Str(PausaMilli) & " Err:" & Str(errcount)) & vbCrLf & GetMessaggio_frmStato(4, 2, ""))
                        ProgramInterfaceCalibrationObject.UpdateNumber(TrueIndAR, -1)

                    End If

                End If

                If Not (ProgramInterfaceCalibrationObject Is Nothing) Then
                    System.Windows.Forms.Application.DoEvents()
                End If

            Loop Until TrueIndAR >= Lent


            ' Success needs both all bytes written and the last status equal to
            ' Messaggio_TrasmissioneOk_Index; every Exit Do path leaves one of these unmet.
            If TrueIndAR >= Lent And errore = Messaggio_TrasmissioneOk_Index Then
                If Not (ProgramInterfaceCalibrationObject Is Nothing) Then
                    ProgramInterfaceCalibrationObject.UpdateNumber(Lent, -1)
                    System.Windows.Forms.Application.DoEvents()
                End If
                ScritturaMemoriaAPagine = True

            Else

                ScritturaMemoriaAPagine = False

            End If

        End If


    End Function
    ''' <summary>
    ''' Prepares a firmware binary and passes it to Salva_NK with calibration index 0; returns True
    ''' only if Salva_NK succeeds.
    ''' </summary>
    Public Function Gestione_frmTrasTable_SAVE_FIRMWARE_NK(owner As Form, DaLineaDiComando As Boolean, SerialNumber_DaEsterno As Integer, Tras_database As DataSet, DeviceIsEncrypted As Boolean, NomeCompletoFileDeviceTarget As String, NomeCompletoFileBinario As String, ByRef NomeFinaleImposto As String, ByRef Protetto As Boolean, CRP_output_is_ignored As Integer) As Boolean

        Dim filename As String
        Dim pathname As String

        Dim exten As String
        Dim estensione_nuovo_file As String
        Gestione_frmTrasTable_SAVE_FIRMWARE_NK = False
        filename = ""
        pathname = ""
        exten = ""
        estensione_nuovo_file = ""

        filename = NomeCompletoFileBinario
        ' The output variables get the parts in the same positions as in the map variant, so
        ' Salva_NK receives them in the same order despite the different names.
        Call dividi_nome_file(filename, pathname, exten, estensione_nuovo_file)
        estensione_nuovo_file = UCase(estensione_nuovo_file)


        Dim convertedfilename As String


        ' ASCII or XML calibrations are first converted to a binary in the temporary directory;
        ' other files are used as they are.
        If (CalibrationASCIIFormatOrXML(filename)) Then

            convertedfilename = GetTemporaryDirectory() & "\tmp.bin"
            ' The replacement turns a doubled path separator, which appears if the temporary
            ' directory ends with one, into a single separator.
            SostituisciStringa(convertedfilename, "\\", "\")

            If Not ConvertiTabellaInBinarioBase0(filename, convertedfilename) Then
                ' A failed conversion shows message 219 and returns False without calling
                ' Salva_NK.
                Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 219, Nothing)
                Gestione_frmTrasTable_SAVE_FIRMWARE_NK = False
                Exit Function
            End If


        Else

            convertedfilename = filename

        End If


        ' The serial-number start is reset before each save so Salva_NK starts from zero.
        LastSerialNumberStart = 0

        If Salva_NK(owner, DaLineaDiComando, SerialNumber_DaEsterno, Tras_database, DeviceIsEncrypted, NomeCompletoFileDeviceTarget, convertedfilename, pathname, exten, estensione_nuovo_file, "SAVE_FIRMWARETOFILENK_TITLE", NomeFinaleImposto, Protetto, False, 0, CRP_output_is_ignored, "") Then Gestione_frmTrasTable_SAVE_FIRMWARE_NK = True

    End Function


    ''' <summary>
    ''' Same flow as the firmware variant, but for a calibration map: conversion failure shows
    ''' message 208, and the target calibration index and map title key are passed to Salva_NK.
    ''' </summary>
    Public Function Gestione_frmTrasTable_SAVE_MAP_NK(owner As Form, DaLineaDiComando As Boolean, SerialNumber_DaEsterno As Integer, Tras_Database As DataSet, DeviceIsEncrypted As Boolean, NomeCompletoFileDeviceTarget As String, NomeCompletoFileCalibrazione As String, IndiceCalibrazioneTarget0Based As Integer, ByRef NomeFinaleImposto As String, ByRef Protetto As Boolean, CRP_output_is_ignored As Integer) As Boolean

        Dim nomepath As String
        Dim estensione As String
        Dim estensione_nuovo_file As String
        Gestione_frmTrasTable_SAVE_MAP_NK = False

        nomepath = ""
        estensione = ""
        estensione_nuovo_file = ""


        ' The third and fourth outputs are taken in the same order as the firmware variant and
        ' passed on to Salva_NK in that order.
        dividi_nome_file(NomeCompletoFileCalibrazione, nomepath, estensione_nuovo_file, estensione)


        Dim convertedfilename As String


        If (CalibrationASCIIFormatOrXML(NomeCompletoFileCalibrazione)) Then

            convertedfilename = GetTemporaryDirectory() & "\tmp.bin"
            SostituisciStringa(convertedfilename, "\\", "\")

            If Not ConvertiTabellaInBinarioBase0(NomeCompletoFileCalibrazione, convertedfilename) Then
                Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 208, Nothing)
                Gestione_frmTrasTable_SAVE_MAP_NK = False
                Exit Function

            End If

        Else

            convertedfilename = NomeCompletoFileCalibrazione

        End If

        'Se tutto è andato bene, salvo il file

        LastSerialNumberStart = 0
        ' Returns True only if Salva_NK reports success; otherwise the False set at the start
        ' stands.
        If Salva_NK(owner, DaLineaDiComando, SerialNumber_DaEsterno, Tras_Database, DeviceIsEncrypted, NomeCompletoFileDeviceTarget, convertedfilename, nomepath, estensione_nuovo_file, estensione, "SAVE_MAPTOFILENK_TITLE", NomeFinaleImposto, Protetto, False, IndiceCalibrazioneTarget0Based, CRP_output_is_ignored, "") Then Gestione_frmTrasTable_SAVE_MAP_NK = True

    End Function

End Class
