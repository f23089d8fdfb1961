' Loads a firmware binary, optionally merges a converted calibration table into it, and sends the
' result to an ECU while holding the communication lock. The main function takes its per-file
' settings from the MemoryMap row whose ID matches the binary's extension, and uses defaults when
' optional columns are absent. When that row names a TogetherWith partner, MergeFiles asks
' Leggi_Indirizzi for the start and stop addresses stored in a header inside the binary.
' Leggi_Indirizzi decodes each address as a 4-byte big-endian value with NomeEsaInBuffer, and
' MergeFiles then overwrites the binary's bytes over the table's address range.
' LeggiParametriReset and CallControllaCampiSpegnimento supply reset and shutdown-time settings
' from the same DataSet before transmission. Instructions for the auxiliary device run after the
' programming step.
Imports System.IO
Imports System.Windows.Forms
Imports CalneZa

Partial Public Class Programming
    Implements IDisposable

#Region "Gestione frmTrasTable"





    ''' <summary>
    ''' Returns True only when the lock was taken and Client_SendFirmwareAndMapFromPCToECU
    ''' succeeded. An empty NomeCompletoFileBinario, a failed merge or a refused lock leave the
    ''' result False. TestIdDeviceModificato is only ever set to True here and never cleared, so the
    ''' caller's value is otherwise kept. NuovoValoreTestIddevice is written only together with it.
    ''' </summary>
    Public Function Gestione_frmTrasTable_GO_FIRMWARE_BOTH(ByVal owner As Form, ByVal NomeCompletoFileDeviceTarget As String, ByVal Tras_database As DataSet, ByVal DeviceIsEncrypted As Boolean, ByVal NomeCompletoFileBinario As String, ByVal NomeCompletoFileCalibrazione As String, ByVal CodiceInterfacciaCan As Integer, ByVal PROGRAMMER_ID As Integer, ByVal SerialeECU As String, ByVal Istruzioni() As Instruction, ByVal DeviceNameAux As String, ByRef TestIdDeviceModificato As Boolean, ByRef NuovoValoreTestIddevice As Boolean) As Boolean

        Dim NomeFileCompletoBin As String
        Dim DeviceFullName As String = ""
        Dim tAddress As String = ""
        Dim toAddress As Long = 0
        Dim toAddressLog As ULong
        Dim MaxSize As Integer
        Dim AddressType As Integer
        Dim maxSizeX As Integer
        Dim sendSizeAfterACK As Integer
        Dim sendStartAddressAndSizeAfterACK As Integer
        Dim TestIdDevice As Boolean
        Dim FWSelectorChar As String = ""

        Dim packetPacketuSecInterval As Integer
        Dim mSecPauseAfterACK As Double

        Dim aCpVersion As Integer '0/1/2
        Dim buffone() As Byte = {}

        Dim DescrizioneOperazione_Caricamento As String
        Dim DescrizioneOperazione_ID_FD_Interno As String

        Dim AllowRetry As Boolean

        Dim Err_MsgIndex() As Integer = {}
        Dim Err_MsgDescr() As String = {}
        Dim err_descr() As String = {}

        Dim MaxSecShutDownTime As Double
        Dim TimeLeft As SyneBex.TimeLeftType
        Dim TimeOutToCheckSum As Integer
        Dim ManualOffOn As Boolean
        Dim DeviceResetVar As SyneBex.ResetType
        Dim DeviceFlagNotUsed As Boolean

        Dim TogetherWith As String = ""


        Gestione_frmTrasTable_GO_FIRMWARE_BOTH = False

        ' ReDim to 100 gives 101 slots, indices 0 to 100, so every named message index filled
        ' below must fall in that range. Slots not assigned here stay Nothing.
        ReDim err_descr(100)
        err_descr(0) = GetMessaggio_frmStato(1, 0, "")
        err_descr(1) = GetMessaggio_frmStato(1, 1, "")
        err_descr(2) = GetMessaggio_frmStato(1, 2, "")
        err_descr(3) = GetMessaggio_frmStato(1, 3, "")
        err_descr(4) = GetMessaggio_frmStato(1, 4, "")
        err_descr(5) = GetMessaggio_frmStato(1, 5, "")
        err_descr(6) = GetMessaggio_frmStato(1, 6, "")
        err_descr(7) = GetMessaggio_frmStato(1, 7, "")
        err_descr(8) = GetMessaggio_frmStato(1, 8, "")
        err_descr(9) = GetMessaggio_frmStato(1, 9, "")

        err_descr(Messaggio_TrasmissioneOk_Index) = GetMessaggio_frmStato(1, Messaggio_TrasmissioneOk_Index, " ")

        err_descr(ERRORE_Errore_in_ricezione_ENQ) = GetMessaggio_frmStato(1, ERRORE_Errore_in_ricezione_ENQ, "")
        err_descr(ERRORE_Errore_in_ricezione_ACK) = GetMessaggio_frmStato(1, ERRORE_Errore_in_ricezione_ACK, "")

        err_descr(ERRORE_Programmazione_interrotta_da_utente) = GetMessaggio_frmStato(1, ERRORE_Programmazione_interrotta_da_utente, "")

        err_descr(ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati) = GetMessaggio_frmStato(1, ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati, "")

        err_descr(ERRORE_Indirizzo_di_scrittura_fuori_limiti) = GetMessaggio_frmStato(1, ERRORE_Indirizzo_di_scrittura_fuori_limiti, "")

        err_descr(ERRORE_Scrittura_dati_fallita) = GetMessaggio_frmStato(1, ERRORE_Scrittura_dati_fallita, "")
        err_descr(ERRORE_Time_Out_Nessun_Checksum_ricevuto) = GetMessaggio_frmStato(1, ERRORE_Time_Out_Nessun_Checksum_ricevuto, "")

        err_descr(ERRORE_Errore_di_Checksum) = GetMessaggio_frmStato(1, ERRORE_Errore_di_Checksum, "")

        err_descr(ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri) = GetMessaggio_frmStato(1, ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri, "")


        err_descr(Messaggio_ErroreApplicazione_Index) = GetMessaggio_frmStato(1, Messaggio_ErroreApplicazione_Index, "")
        err_descr(Messaggio_DisabilitazioneWren_Index) = GetMessaggio_frmStato(1, Messaggio_DisabilitazioneWren_Index, "")
        err_descr(Messaggio_ResetCan_Index) = GetMessaggio_frmStato(1, Messaggio_ResetCan_Index, "")

        err_descr(ERRORE_Timeout_Aspettando_key_on) = GetMessaggio_frmStato(1, ERRORE_Timeout_Aspettando_key_on, "")
        err_descr(ERRORE_Timeout_Aspettando_key_off) = GetMessaggio_frmStato(1, ERRORE_Timeout_Aspettando_key_off, "")
        err_descr(ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off) = GetMessaggio_frmStato(1, ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off, "")

        err_descr(Messaggio_AttesaAccensione_Index) = GetMessaggio_frmStato(1, Messaggio_AttesaAccensione_Index, "")

        err_descr(Messaggio_TempoRimastoAlloSpegnimento_Index) = GetMessaggio_frmStato(1, Messaggio_TempoRimastoAlloSpegnimento_Index, "")
        err_descr(Messaggio_DeviceSpento_Index) = GetMessaggio_frmStato(1, Messaggio_DeviceSpento_Index, "")
        err_descr(ERRORE_Trasmissione_Interrotta_per_errore_CAN) = GetMessaggio_frmStato(1, ERRORE_Trasmissione_Interrotta_per_errore_CAN, "")
        err_descr(ERRORE_Errore_Ricevuto_NACK) = GetMessaggio_frmStato(1, ERRORE_Errore_Ricevuto_NACK, "")
        err_descr(ERRORE_Errore_Imprevisto) = GetMessaggio_frmStato(1, ERRORE_Errore_Imprevisto, "")

        ' This 30-second value is kept when no MemoryMap row matches. A matching row replaces it
        ' with its MaxShutDownTime.
        MaxSecShutDownTime = 30

        TimeLeft.FieldContent = ""

        packetPacketuSecInterval = 0
        mSecPauseAfterACK = 0

        If NomeCompletoFileBinario <> "" Then
            ' Runs before the row is read, so the six shutdown columns read without a Contains
            ' check at the end of the loop exist on the table.
            CallControllaCampiSpegnimento(Tras_database, "MemoryMap")

            ' Fills DeviceFullName from the target file name. It is the key for every
            ' _communication.DevIDVAR lookup below.
            DeviceProperties.GetMainDevicePropertiesByDeviceFullName(_sharedData, _communication, _deviceNameList, False, DeviceFlagNotUsed, False, False, Tras_database, DeviceIsEncrypted, DeviceFullName, NomeCompletoFileDeviceTarget)
            aCpVersion = _communication.DevIDVAR(DeviceFullName).CpVersion

            Dim xMemTable As DataTable

            xMemTable = Tras_database.Tables("MemoryMap")
            ' Only rows whose ToDeviceVia is 1 are candidates. Str produces " 1" with a leading
            ' space, which the filter expression still reads as the number 1.
            Dim drArray() As DataRow = xMemTable.Select("ToDeviceVia=" & Str(CByte(1)))
            Dim dr As DataRow = drArray(0)
            ' Picks the first candidate whose ID equals, ignoring case, what GetFileExtWithoutDot
            ' returns for the binary's name. If none matches, every setting keeps its declared
            ' value: toAddress 0, TogetherWith "", TimeOutToCheckSum 0 rather than 5000, and
            ' MaxSecShutDownTime 30.
            For k As Integer = 0 To drArray.Length - 1
                If UCase(CStr(drArray(k)("ID"))) = UCase(GetFileExtWithoutDot(NomeCompletoFileBinario)) Then
                    dr = drArray(k)

                    ' Resolves XA_FlashStartAddress into tAddress, toAddressLog and toAddress.
                    ' toAddress is later passed to MergeFiles as the 1-based offset of the address
                    ' header inside the binary.
                    _communication.GetOffLineAddressFromDbAndField(_communication.DevIDVAR(DeviceFullName).ElfOriented, dr, "XA_FlashStartAddress", tAddress, toAddressLog, toAddress)
                    AddressType = CInt(dr("FileAddressType"))
                    MaxSize = CInt(dr("MaxSize"))
                    maxSizeX = CInt(dr("SendStartAddressAndSize"))
                    sendSizeAfterACK = CInt(dr("SendSizeAfterACK"))
                    ' Each optional column is read only if the table has it; otherwise a fixed
                    ' default is used, so tables lacking these columns still work.
                    If (xMemTable.Columns.Contains("SendStartAddressAndSizeAfterACK") = True) Then
                        sendStartAddressAndSizeAfterACK = CInt(dr("SendStartAddressAndSizeAfterACK"))
                    Else
                        sendStartAddressAndSizeAfterACK = 0
                    End If

                    If (xMemTable.Columns.Contains("FWSelectorChar") = True) Then
                        FWSelectorChar = CStr(dr("FWSelectorChar"))
                    Else
                        FWSelectorChar = ""
                    End If
                    If (xMemTable.Columns.Contains("TestIdDevice") = True) Then
                        TestIdDevice = CBool(dr("TestIdDevice"))
                    Else
                        TestIdDevice = False
                    End If

                    If (xMemTable.Columns.Contains("TogetherWith") = True) Then

                        TogetherWith = Trim(CStr(dr("TogetherWith")))
                    Else
                        TogetherWith = ""
                    End If

                    If (xMemTable.Columns.Contains("PacketPacketuSecInterval") = True) Then
                        packetPacketuSecInterval = CInt(Val(dr("PacketPacketuSecInterval")))
                    Else

                        ' Unlike the other optional columns, this one is added to the open table
                        ' with default "750" and is then read back from the same row.
                        check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, xMemTable.TableName, "PacketPacketuSecInterval", 4, 0, "750")
                        packetPacketuSecInterval = CInt(Val(dr("PacketPacketuSecInterval")))
                    End If

                    If (xMemTable.Columns.Contains("mSecPauseAfterACK") = True) Then
                        mSecPauseAfterACK = Val(dr("mSecPauseAfterACK"))
                    Else
                        mSecPauseAfterACK = 0
                    End If

                    If (xMemTable.Columns.Contains("TimeOutToCheckSum") = True) Then
                        TimeOutToCheckSum = CInt(Val(dr("TimeOutToCheckSum")))
                    Else
                        ' This 5000 default applies only to a matching row whose table lacks the
                        ' column.
                        TimeOutToCheckSum = 5000
                    End If
                    If (xMemTable.Columns.Contains("ManualOffOn") = True) Then
                        ManualOffOn = CBool(dr("ManualOffOn"))
                    Else
                        ManualOffOn = False
                    End If

                    If (xMemTable.Columns.Contains("AllowRetry") = True) Then
                        AllowRetry = CBool(dr("AllowRetry"))
                    Else
                        AllowRetry = False
                    End If

                    ' These six columns were ensured by CallControllaCampiSpegnimento above, which
                    ' is why no Contains check guards them.
                    MaxSecShutDownTime = Val(dr("MaxShutDownTime"))
                    TimeLeft.FieldContent = CStr(dr("XA_ShutDownTimeAddress"))
                    TimeLeft.G1 = CSng(Val(dr("G1ScalingShutDownTime")))
                    TimeLeft.O1 = CSng(Val(dr("O1ScalingShutDownTime")))
                    TimeLeft.G2 = CSng(Val(dr("G2ScalingShutDownTime")))
                    TimeLeft.O2 = CSng(Val(dr("O2ScalingShutDownTime")))

                    ' Stops at the first match, so later rows with the same ID are ignored.
                    Exit For
                End If
            Next

            ' The target file name without its extension goes into the ID description and is
            ' passed to the send routine.
            NomeFileCompletoBin = GetFileWithoutExt(NomeCompletoFileDeviceTarget)
            Dim pathNOTUSED As String = ""
            Dim aFileName As String = ""
            Dim Descrizione_Caricamento_Calibrazione As String = ""
            Dim extNOTUSED As String = ""
            Dim resetAddress As String = ""
            Dim resetAddressLogical As ULong

            '#########################################################
            'MERGE PER MULTI FILE MERGE
            Dim MergeOk As Boolean
            ' With no partner file, the binary is sent exactly as read. The calibration name is
            ' cleared so that the description built below lists only the binary.
            If TogetherWith = "" Then
                buffone = My.Computer.FileSystem.ReadAllBytes(NomeCompletoFileBinario)
                MergeOk = True
                NomeCompletoFileCalibrazione = ""
            Else
                ' buffone comes back ByRef holding the binary with the calibration bytes written
                ' over it.
                MergeOk = MergeFiles(owner, NomeCompletoFileBinario, NomeCompletoFileCalibrazione, toAddress, buffone)
            End If

            ' A failed merge skips transmission entirely. The function then returns False but
            ' still runs the after-programming instructions.
            If MergeOk = True Then
                'I 2 files presenti sono da programmare entrambi
                dividi_nome_file(NomeCompletoFileBinario, pathNOTUSED, aFileName, extNOTUSED)
                dividi_nome_file(NomeCompletoFileCalibrazione, pathNOTUSED, Descrizione_Caricamento_Calibrazione, extNOTUSED)
                DescrizioneOperazione_ID_FD_Interno = GetMessaggio_frmStato(1, 90, " ") & NomeFileCompletoBin

                DescrizioneOperazione_Caricamento = GetMessaggio_frmStato(1, 91, " ")

                ' The description is the loading message followed by the file names. For example,
                ' "app" and "cal" give "…app + cal", "app" alone gives "…app", and otherwise only
                ' the calibration name is appended.
                If aFileName <> "" And Descrizione_Caricamento_Calibrazione <> "" Then
                    DescrizioneOperazione_Caricamento = DescrizioneOperazione_Caricamento & aFileName & " + " & Descrizione_Caricamento_Calibrazione
                ElseIf aFileName <> "" And Descrizione_Caricamento_Calibrazione = "" Then
                    DescrizioneOperazione_Caricamento = DescrizioneOperazione_Caricamento & aFileName
                Else
                    DescrizioneOperazione_Caricamento = DescrizioneOperazione_Caricamento & Descrizione_Caricamento_Calibrazione
                End If
                '#########################################################

                LeggiParametriReset(Tras_database, DeviceResetVar)

                Dim resetAddressAcquired As Boolean

                ' Turns the Reset table's command address into text and logical forms, using the
                ' device's ElfOriented flag.
                _communication.GetOfflineAddressFromContent(_communication.DevIDVAR(DeviceFullName).ElfOriented, DeviceResetVar.Command_Generic_Address_Content, resetAddress, resetAddressLogical, -1)
                ' Reset counts as available only when the resolved address text is non-empty.
                resetAddressAcquired = resetAddress <> "" And CDec(resetAddressLogical) >= 0

                ' Sending happens only when the lock call returns 1. Any other value skips both
                ' the send and the unlock, leaving the result False.
                If _communication.SCO_Client_LockForMe() = 1 Then
                    Dim oldValue As Boolean
                    ' TestIdDevice goes ByRef into the send routine. Keeping the prior value lets
                    ' a change made during a successful send be reported back through the two
                    ' ByRef outputs.
                    oldValue = TestIdDevice

                    Dim ret As Boolean = Client_SendFirmwareAndMapFromPCToECU(owner, buffone, NomeFileCompletoBin, DescrizioneOperazione_ID_FD_Interno, DescrizioneOperazione_Caricamento, resetAddressAcquired, DeviceResetVar, MaxSecShutDownTime, TimeLeft, MaxSize, toAddressLog, toAddress, FWSelectorChar, DeviceFullName, maxSizeX, sendSizeAfterACK, sendStartAddressAndSizeAfterACK, TestIdDevice, aCpVersion, packetPacketuSecInterval, mSecPauseAfterACK, aFileName, Descrizione_Caricamento_Calibrazione, CodiceInterfacciaCan, PROGRAMMER_ID, SerialeECU, Err_MsgIndex, Err_MsgDescr, AllowRetry, err_descr, TimeOutToCheckSum, ManualOffOn, Istruzioni, DeviceNameAux, 0)


                    ' The send routine's result becomes the function's result. A later failure of
                    ' the auxiliary instructions does not change it.
                    Gestione_frmTrasTable_GO_FIRMWARE_BOTH = ret

                    '#################################################
                    If ret Then
                        If TestIdDevice <> oldValue Then
                            ' erano stati effettuati uupdate nel database!
                            TestIdDeviceModificato = True
                            NuovoValoreTestIddevice = TestIdDevice
                        End If
                    End If
                    '#################################################
                    _communication.SCO_Client_UnLockForMe()
                End If
            End If
        End If

        'Esecuzione comandi dopo programmazione
        If Istruzioni.Length > 0 Then
            ' Runs whenever instructions were given, even if no binary was named, the merge failed
            ' or the transfer failed. Its failure is recorded through AssegnaErrore_Auto.
            Dim b1 As Boolean = eseguiIstruzioniSuDispositivoAusiliario(Istruzioni, DeviceFullName, "AFTERPROGRAMMING")
            If b1 = False Then
                'Gestore errori
                AssegnaErrore_Auto(Err_MsgIndex, Err_MsgDescr, ERRORE_OperazioniConDeviceAusiliario, "")
            End If
        End If

    End Function


    ''' <summary>
    ''' Starts from an empty address and zero values, and overwrites them only when a Reset table
    ''' exists and holds exactly one row. A missing table, an empty table or several rows all leave
    ''' these empty defaults in ResetVar.
    ''' </summary>
    Public Sub LeggiParametriReset(ByVal Tras_database As DataSet, ByRef ResetVar As SyneBex.ResetType)

        ResetVar.Command_Generic_Address_Content = ""
        ResetVar.Command_ABS_Bytes = 0
        ResetVar.Command_Value = 0
        If Tras_database.Tables.Contains("Reset") Then
            Dim ResetTable As DataTable
            ResetTable = Tras_database.Tables("Reset")
            If ResetTable.Rows.Count = 1 Then
                ResetVar.Command_Generic_Address_Content = CStr(ResetTable.Rows(0)("XA_CommandAddress"))
                ResetVar.Command_ABS_Bytes = CInt(ResetTable.Rows(0)("Command_ABS_Bytes"))
                ResetVar.Command_Value = CUInt(ResetTable.Rows(0)("Command_Value"))

            End If
        End If

    End Sub

    ''' <summary>
    ''' Makes sure the six shutdown-time columns exist before they are read. The default values
    ''' passed are 30 for MaxShutDownTime, empty for the address, 1 and 0 for G1 and O1, and 0 and 1
    ''' for G2 and O2.
    ''' </summary>
    Public Sub CallControllaCampiSpegnimento(ByVal Tras_database As DataSet, ByVal Nometabella As String)
        check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "MaxShutDownTime", 4, 0, "30")
        check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "XA_ShutDownTimeAddress", 10, 255, "")
        check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "G1ScalingShutDownTime", 7, 0, "1")
        check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "O1ScalingShutDownTime", 7, 0, "0")
        check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "G2ScalingShutDownTime", 7, 0, "0")

        check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "O2ScalingShutDownTime", 7, 0, "1")

    End Sub

    ''' <summary>
    ''' Reads the binary into BuffoneBin and checks its address header. It converts NomeFileTab to a
    ''' base-0 binary in the temp folder and copies that over the binary within the table's address
    ''' range. It returns False for an empty binary name, a rejected header, a negative span or a
    ''' failed conversion. Because BuffoneBin is filled before these checks, the caller still
    ''' receives the unmerged bytes on the later failures.
    ''' </summary>
    Public Function MergeFiles(ByVal owner As Form, ByVal NomeFileBin As String, ByVal NomeFileTab As String, ByVal Indirizzo_interno_a_file As Long, ByRef BuffoneBin() As Byte) As Boolean

        Dim AdrStartBin As Long
        Dim AdrStopBin As Long
        Dim AdrStartTab As Long
        Dim AdrStopTab As Long

        Dim TotalBytesFile As Long

        Dim MergeOK As Boolean


        MergeFiles = False
        MergeOK = False

        If NomeFileBin = "" Then
            MergeOK = False
        Else
            BuffoneBin = My.Computer.FileSystem.ReadAllBytes(NomeFileBin)

            ' The binary image covers addresses AdrStartBin to AdrStartBin + TotalBytesFile - 1.
            TotalBytesFile = UBound(BuffoneBin) + 1

            'Lettura degli indirizzi
            Dim dummy_res As Boolean

            dummy_res = Leggi_Indirizzi(owner, Indirizzo_interno_a_file, AdrStartBin, AdrStopBin, NomeFileTab, AdrStartTab, AdrStopTab, BuffoneBin)

            If dummy_res = True Then
                ' An empty table name leaves the binary untouched and counts as success.
                If Trim(NomeFileTab) = "" Then
                    'Nessuna eprom virtuale
                    MergeOK = True
                Else


                    Dim bytesNumTab As Integer 'Superficie tabella
                    ' The span is inclusive: start 10240 and stop 14335 give 4096 bytes.
                    bytesNumTab = CInt(AdrStopTab - AdrStartTab + 1)
                    If bytesNumTab < 0 Then
                        MergeOK = False
                    Else
                        Dim BuffoneTab(0) As Byte


                        ' The temp file path is fixed, so each merge overwrites the previous
                        ' converted table.
                        If ECTCalibrationMethods.ConvertiTabellaInBinarioBase0(NomeFileTab, System.IO.Path.GetTempPath & "tmpbintab.bin") Then

                            BuffoneTab = File.ReadAllBytes(System.IO.Path.GetTempPath & "tmpbintab.bin")


                            Dim bytesFileTab As Integer
                            bytesFileTab = BuffoneTab.Length 'Materiale effettivamente disponibile


                        Else

                            MergeOK = False
                            ' Jumps past MergeOK = True, so the function returns False.
                            GoTo ErroreChiudiFileEesci
                        End If

                        If NomeFileTab <> "" Then

                            ' Example: AdrStartBin 4096 with 8192 file bytes covers addresses 4096
                            ' to 12287. AdrStartTab 10240 with a span of 4096 gives offset 6144,
                            ' so t1 0 to 2047 fill BuffoneBin(6144..8191). Values of t1 from 2048
                            ' to 4095 point past the binary and are skipped.
                            Dim offset As Integer = CInt(AdrStartTab - AdrStartBin)
                            For t1 As Integer = 0 To bytesNumTab - 1
                                ' The first test keeps writes inside the binary's addresses. The
                                ' second stops once the converted calibration runs out of bytes
                                ' before the table span ends. Binary bytes past that point are
                                ' left unchanged.
                                If t1 + AdrStartTab >= AdrStartBin And t1 + AdrStartTab <= AdrStartBin + TotalBytesFile - 1 Then
                                    'Evita di scrivere nell'immagine fuori dal buffer allocato
                                    If t1 < BuffoneTab.Length Then
                                        BuffoneBin(offset + t1) = BuffoneTab(t1)
                                    End If
                                End If
                            Next
                        End If
                        MergeOK = True
                    End If
                End If
            Else
                MergeOK = False
                'Leggi_Indirizzi non riuscita
            End If
        End If


ErroreChiudiFileEesci:

        MergeFiles = MergeOK

    End Function


    'NomeFileTab può essere un file di mappa o di calibrazione
    Public Function Leggi_Indirizzi(ByVal owner As Form, ByVal Indirizzo_interno_a_file As Long, ByRef AdrStartBin As Long, ByRef AdrStopBin As Long, ByVal NomeFileTab As String, ByRef AdrStartTab As Long, ByRef AdrStopTab As Long, ByVal BuffoneBin() As Byte) As Boolean
        ' Reads up to four consecutive 4-byte big-endian addresses from BuffoneBin at the 1-based
        ' offset Indirizzo_interno_a_file. They are binary start and binary stop, followed by
        ' table start and table stop when a table name is given. It returns True only when the
        ' acceptance test passes; otherwise it shows the decoded addresses and returns False. With
        ' an offset of zero or less, nothing is read.
        Const AddressSize As Short = 4
        Dim Indirizzo_interno_a_BufStartInfo As Integer

        Dim IndirizziFullstring As String

        Leggi_Indirizzi = False
        ' Any runtime error, such as a header reaching past the end of BuffoneBin, goes to the
        ' handler. The function then returns False without showing a message box.
        On Error GoTo ErroreChiudiFileEesci


        ' 1) Test del file programma.bin da scrivere
        '    Dovrebbe essere possibile leggere il file per intero,
        '    i campi header devono essere validi.

        If Indirizzo_interno_a_file > 0 Then
            ' The offset is 1-based: 17 gives index 16, so the four values come from bytes 16–19,
            ' 20–23, 24–27 and 28–31.
            Indirizzo_interno_a_BufStartInfo = CInt(Indirizzo_interno_a_file - 1)
            AdrStartBin = NomeEsaInBuffer(Indirizzo_interno_a_BufStartInfo, BuffoneBin, AddressSize)
            Indirizzo_interno_a_BufStartInfo = Indirizzo_interno_a_BufStartInfo + AddressSize
            AdrStopBin = NomeEsaInBuffer(Indirizzo_interno_a_BufStartInfo, BuffoneBin, AddressSize)


            If Trim(NomeFileTab) <> "" Then
                Indirizzo_interno_a_BufStartInfo = Indirizzo_interno_a_BufStartInfo + AddressSize
                AdrStartTab = NomeEsaInBuffer(Indirizzo_interno_a_BufStartInfo, BuffoneBin, AddressSize)
                Indirizzo_interno_a_BufStartInfo = Indirizzo_interno_a_BufStartInfo + AddressSize
                AdrStopTab = NomeEsaInBuffer(Indirizzo_interno_a_BufStartInfo, BuffoneBin, AddressSize)
            Else
                ' Without a table file the table range is set to zero. The acceptance test below
                ' then checks only the binary range.
                AdrStartTab = 0
                AdrStopTab = 0
            End If
        End If

        ' The header is accepted in two cases. One is when no header offset and no map file are
        ' configured; the ByRef addresses are then left as the caller passed them. The other is
        ' when every range read has stop above start and a span under 1048576 (1 MiB). Start 0
        ' with stop 1048575 still passes.
        If (Indirizzo_interno_a_file <= 0 And Trim(NomeFileTab) = "") Or (Indirizzo_interno_a_file > 0 And Trim(NomeFileTab) <> "" And AdrStopBin > AdrStartBin And AdrStopBin - AdrStartBin < 1024 * 1024 And AdrStopTab > AdrStartTab And AdrStopTab - AdrStartTab < 1024 * 1024) Or (Trim(NomeFileTab) = "" And AdrStopBin > AdrStartBin And AdrStopBin - AdrStartBin < 1024 * 1024) Then
            ' 2) Test del file programma.tab da scrivere
            '    Dovrebbe essere possibile leggere il file per intero,
            '    i campi header devono essere validi.

            Leggi_Indirizzi = True
        Else


            ' On rejection the decoded addresses are shown in decimal, each with Str's leading
            ' space, in the order bin start, map start, map end, bin end. The function then
            ' returns False.
            IndirizziFullstring = "Bin Start:" & Str(AdrStartBin) & vbCrLf

            If NomeFileTab <> "" Then
                IndirizziFullstring = IndirizziFullstring & "Map Start:" & Str(AdrStartTab) & vbCrLf
                IndirizziFullstring = IndirizziFullstring & "Map End:" & Str(AdrStopTab) & vbCrLf
            End If
            IndirizziFullstring = IndirizziFullstring & "Bin End:" & Str(AdrStopBin)

            Filtered_Gestione_MsgBox(owner, IndirizziFullstring, MsgBoxStyle.OkOnly, "?")

        End If

FineFunzione:
        ' Exit Function keeps the normal path from running into the error handler.
        Exit Function

ErroreChiudiFileEesci:
        ' Resume clears the error state and leaves through FineFunzione with the result still
        ' False.
        Resume FineFunzione

    End Function



    ''' <summary>
    ''' Combines numero_bytes bytes starting at Indice into one big-endian unsigned value. For
    ''' example, bytes 00 01 80 00 give ((0*256+1)*256+128)*256+0 = 98304. Four bytes give at most
    ''' 4294967295, which fits in a Long.
    ''' </summary>
    Public Function NomeEsaInBuffer(ByVal Indice As Integer, ByVal Buffone() As Byte, ByVal numero_bytes As Short) As Long
        Dim I As Integer

        NomeEsaInBuffer = 0
        For I = Indice To Indice + numero_bytes - 2
            NomeEsaInBuffer = NomeEsaInBuffer + Buffone(I)
            NomeEsaInBuffer = NomeEsaInBuffer * 256
        Next
        NomeEsaInBuffer = NomeEsaInBuffer + Buffone(I)
    End Function
#End Region

End Class
