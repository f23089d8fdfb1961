' Sends a firmware image to an ECU over the device link, optionally with calibration map bytes
' overlaid onto it. The main routine picks the MemoryMap row whose ID equals the binary file's
' extension and reads the transfer parameters from it, falling back to defaults for optional
' columns. It then builds the buffer, either by reading the binary directly or through MergeFiles.
' MergeFiles uses Leggi_Indirizzi and NomeEsaInBuffer to read a big-endian address table stored
' inside the binary. The send runs only while the client lock is held, and any AFTERPROGRAMMING
' instructions run afterwards.
Imports DorroLio
Imports ECTSCLibrary2
Imports GallaNor
Imports CalneZa
Imports System.IO
Imports System.Windows.Forms

Partial Public Class Programming
    Implements IDisposable


    ''' <summary>
    ''' Returns True only when the client lock was obtained and Client_SendFirmwareAndMapFromPCToECU
    ''' succeeded. It returns False when NomeCompletoFileBinario is empty, when the merge or address
    ''' check fails, or when the lock call does not return 1. If the send changes TestIdDevice, the
    ''' new value is reported through the two ByRef outputs, which are otherwise left untouched.
    ''' </summary>
    Public Function Gestione_frmTrasTable_GO_FIRMWARE_BOTH(ByVal owner As Form, ByVal NomeCompletoFileDeviceTarget As String, ByVal Tras_database As DataSet, ByVal DeviceIsEncrypted As Boolean, ByVal NomeCompletoFileBinario As String, ByVal NomeCompletoFileCalibrazioneInBinario As String, ByVal NomeCompletoFileCalibrazioneOriginale As String, ByVal CodiceInterfacciaCan As Integer, ByVal PROGRAMMER_ID As Integer, ByVal SerialeECU As String, ByVal Istruzioni() As Programming.Instruction, ByVal DeviceNameAux As String, ByRef TestIdDeviceModificato As Boolean, ByRef NuovoValoreTestIddevice As Boolean) As Boolean

        Dim NomeDeviceTarget As String = ""
        Dim NomeFileBinario As String
        Dim RVTOk As Boolean
        Dim RetryAttivo As Boolean
        Dim UsareFileBinarioSenzaMerge As Boolean
        Dim TableRowSelez As System.Data.DataRow

        Dim PacketPacketuSecInterval As Integer = 0
        Dim mSecPauseAfterACK As Double = 0
        Dim FWSelectorChar As String = ""
        Dim TestIdDevice As Boolean = False
        Dim TimeOutToCheckSum As Integer = 0
        Dim TogetherWith As String = ""
        Dim TempoRimastoAlloSpegnimento As New SyneBex.TimeLeftType
        Dim TempoSpegnimento_msec_Tot As Double = 30
        Dim FlashStartAddress As ULong
        Dim FlashEndoffsetAddress As Long
        Dim MaxLen As Integer
        Dim SendStartAddressAndSize As Integer
        Dim SendSizeAfterACK As Integer
        Dim SendStartAddressAndSizeAfterACK As Integer
        Dim TipoFileBinario As Integer
        Dim CPVersion As Integer
        Dim FlashOffsetContent As String = ""
        Dim nomemappa As String
        Dim nomefileBin As String
        Dim nomeFileCalibOf As String
        Dim estensioneNonUsata As String
        Dim BufferFileBinDaMandare() As Byte = {}
        Dim MessaggioDaMostrare_InizioTrasmissione As String
        Dim MessaggioDaMostrare_ConfermaTrasmissione As String
        Dim ResetVar As New SyneBex.ResetType
        Dim OffLine_Address_String As String = ""
        Dim OffLine_Address_ULong As ULong
        Dim reset_Possibile As Boolean
        Dim ArrayCodiciErrori As Integer() = {}
        Dim ListaMessaggiErrori As String() = {}
        Dim ManualeOffOn As Boolean
        ' The array has 101 slots, indices 0 to 100. Each index constant used below must lie in
        ' that range, or the assignment throws. The array is passed to the send routine, which
        ' looks up its status texts by these indices.
        Dim MessaggiStatoProgrammazione(100) As String
        Gestione_frmTrasTable_GO_FIRMWARE_BOTH = False
        MessaggiStatoProgrammazione(0) = GetMessaggio_frmStato(1, 0, "")
        MessaggiStatoProgrammazione(1) = GetMessaggio_frmStato(1, 1, "")
        MessaggiStatoProgrammazione(2) = GetMessaggio_frmStato(1, 2, "")
        MessaggiStatoProgrammazione(3) = GetMessaggio_frmStato(1, 3, "")
        MessaggiStatoProgrammazione(4) = GetMessaggio_frmStato(1, 4, "")
        MessaggiStatoProgrammazione(5) = GetMessaggio_frmStato(1, 5, "")
        MessaggiStatoProgrammazione(6) = GetMessaggio_frmStato(1, 6, "")
        MessaggiStatoProgrammazione(7) = GetMessaggio_frmStato(1, 7, "")
        MessaggiStatoProgrammazione(8) = GetMessaggio_frmStato(1, 8, "")
        MessaggiStatoProgrammazione(9) = GetMessaggio_frmStato(1, 9, "")
        MessaggiStatoProgrammazione(Messaggio_TrasmissioneOk_Index) = GetMessaggio_frmStato(1, Messaggio_TrasmissioneOk_Index, " ")
        MessaggiStatoProgrammazione(ERRORE_Errore_in_ricezione_ENQ) = GetMessaggio_frmStato(1, ERRORE_Errore_in_ricezione_ENQ, "")
        MessaggiStatoProgrammazione(ERRORE_Errore_in_ricezione_ACK) = GetMessaggio_frmStato(1, ERRORE_Errore_in_ricezione_ACK, "")
        MessaggiStatoProgrammazione(ERRORE_Programmazione_interrotta_da_utente) = GetMessaggio_frmStato(1, ERRORE_Programmazione_interrotta_da_utente, "")
        MessaggiStatoProgrammazione(ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati) = GetMessaggio_frmStato(1, ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati, "")
        MessaggiStatoProgrammazione(ERRORE_Indirizzo_di_scrittura_fuori_limiti) = GetMessaggio_frmStato(1, ERRORE_Indirizzo_di_scrittura_fuori_limiti, "")
        MessaggiStatoProgrammazione(ERRORE_Scrittura_dati_fallita) = GetMessaggio_frmStato(1, ERRORE_Scrittura_dati_fallita, "")
        MessaggiStatoProgrammazione(ERRORE_Time_Out_Nessun_Checksum_ricevuto) = GetMessaggio_frmStato(1, ERRORE_Time_Out_Nessun_Checksum_ricevuto, "")
        MessaggiStatoProgrammazione(ERRORE_Errore_di_Checksum) = GetMessaggio_frmStato(1, ERRORE_Errore_di_Checksum, "")
        MessaggiStatoProgrammazione(ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri) = GetMessaggio_frmStato(1, ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri, "")
        MessaggiStatoProgrammazione(Messaggio_ErroreApplicazione_Index) = GetMessaggio_frmStato(1, Messaggio_ErroreApplicazione_Index, "")
        MessaggiStatoProgrammazione(Messaggio_DisabilitazioneWren_Index) = GetMessaggio_frmStato(1, Messaggio_DisabilitazioneWren_Index, "")
        MessaggiStatoProgrammazione(Messaggio_ResetCan_Index) = GetMessaggio_frmStato(1, Messaggio_ResetCan_Index, "")
        MessaggiStatoProgrammazione(ERRORE_Timeout_Aspettando_key_on) = GetMessaggio_frmStato(1, ERRORE_Timeout_Aspettando_key_on, "")
        MessaggiStatoProgrammazione(ERRORE_Timeout_Aspettando_key_off) = GetMessaggio_frmStato(1, ERRORE_Timeout_Aspettando_key_off, "")
        MessaggiStatoProgrammazione(ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off) = GetMessaggio_frmStato(1, ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off, "")

        MessaggiStatoProgrammazione(Messaggio_AttesaAccensione_Index) = GetMessaggio_frmStato(1, Messaggio_AttesaAccensione_Index, "")
        MessaggiStatoProgrammazione(Messaggio_TempoRimastoAlloSpegnimento_Index) = GetMessaggio_frmStato(1, Messaggio_TempoRimastoAlloSpegnimento_Index, "")
        MessaggiStatoProgrammazione(Messaggio_DeviceSpento_Index) = GetMessaggio_frmStato(1, Messaggio_DeviceSpento_Index, "")
        MessaggiStatoProgrammazione(ERRORE_Trasmissione_Interrotta_per_errore_CAN) = GetMessaggio_frmStato(1, ERRORE_Trasmissione_Interrotta_per_errore_CAN, "")
        MessaggiStatoProgrammazione(ERRORE_Errore_Ricevuto_NACK) = GetMessaggio_frmStato(1, ERRORE_Errore_Ricevuto_NACK, "")
        MessaggiStatoProgrammazione(ERRORE_Errore_Imprevisto) = GetMessaggio_frmStato(1, ERRORE_Errore_Imprevisto, "")

        ' These reassignments repeat the declared starting values. Any parameter not read from a
        ' matching row keeps them.
        TempoSpegnimento_msec_Tot = 30
        TempoRimastoAlloSpegnimento.FieldContent = ""
        PacketPacketuSecInterval = 0
        mSecPauseAfterACK = 0
        If NomeCompletoFileBinario <> "" Then
            ' This must run before the row loop. MaxShutDownTime, XA_ShutDownTimeAddress and the
            ' four scaling columns are read there without a Columns.Contains check, so they have
            ' to exist already.
            CallControllaCampiSpegnimento(Tras_database, "MemoryMap")
            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_sharedData, _communication, _deviceNames, False, RVTOk, False, False, Tras_database, DeviceIsEncrypted, NomeCompletoFileDeviceTarget, NomeDeviceTarget)
            CPVersion = _communication.DevIDVAR(NomeDeviceTarget).CpVersion
            With Tras_database.Tables("MemoryMap")
                ' Only rows with ToDeviceVia equal to 1 are candidates. The first of them is kept
                ' as the selected row until a row with a matching ID is found.
                Dim FilaSelez() As System.Data.DataRow = .Select("ToDeviceVia=" & Str(1))
                TableRowSelez = FilaSelez(0)
                For i% = 0 To FilaSelez.Length - 1
                    ' Matching ignores case. For example, a binary named with extension FW2
                    ' selects the row whose ID is "fw2". If no row matches, every transfer
                    ' parameter keeps its initial value, and TogetherWith stays empty, so the
                    ' binary is sent without a merge.
                    If UCase(CStr(FilaSelez(i)!ID)) = UCase(CalneZa.FileModule.GetFileExtWithoutDot(NomeCompletoFileBinario)) Then
                        'lo uso sempre o c'è merge o no 
                        TableRowSelez = FilaSelez(i)
                        ' Fills FlashStartAddress and FlashEndoffsetAddress from the
                        ' XA_FlashStartAddress field. FlashEndoffsetAddress is later handed to
                        ' MergeFiles as the 1-based position of the address table inside the
                        ' binary.
                        Call _communication.GetOffLineAddressFromDbAndField(_communication.DevIDVAR(NomeDeviceTarget).ElfOriented, TableRowSelez, "XA_FlashStartAddress", FlashOffsetContent, FlashStartAddress, FlashEndoffsetAddress)
                        TipoFileBinario = TableRowSelez("FileAddressType")
                        MaxLen = TableRowSelez("MaxSize")
                        SendStartAddressAndSize = TableRowSelez("SendStartAddressAndSize")
                        SendSizeAfterACK = TableRowSelez("SendSizeAfterACK")
                        If .Columns.Contains("SendStartAddressAndSizeAfterACK") Then
                            SendStartAddressAndSizeAfterACK = TableRowSelez("SendStartAddressAndSizeAfterACK")
                        Else
                            SendStartAddressAndSizeAfterACK = 0
                        End If
                        If .Columns.Contains("FWSelectorChar") Then
                            FWSelectorChar = TableRowSelez("FWSelectorChar")
                        Else
                            FWSelectorChar = ""
                        End If
                        If .Columns.Contains("TestIdDevice") Then
                            TestIdDevice = TableRowSelez("TestIdDevice")
                        Else
                            TestIdDevice = False
                        End If

                        If .Columns.Contains("TogetherWith") Then
                            TogetherWith = Trim(TableRowSelez("TogetherWith"))
                        Else
                            TogetherWith = ""
                        End If

                        If .Columns.Contains("PacketPacketuSecInterval") Then
                            PacketPacketuSecInterval = Val(TableRowSelez("PacketPacketuSecInterval"))
                        Else
                            ' The missing column is added to the open table with default "750" and
                            ' then read back. This way the row supplies the interval just as it
                            ' would if the column had existed.
                            Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, .TableName, "PacketPacketuSecInterval", 4, 0, "750")
                            PacketPacketuSecInterval = Val(TableRowSelez("PacketPacketuSecInterval"))
                        End If
                        If .Columns.Contains("mSecPauseAfterACK") Then
                            mSecPauseAfterACK = Val(TableRowSelez("mSecPauseAfterACK"))
                        Else
                            mSecPauseAfterACK = 0
                        End If
                        If .Columns.Contains("TimeOutToCheckSum") Then
                            TimeOutToCheckSum = Val(TableRowSelez("TimeOutToCheckSum"))
                        Else
                            ' When the column is missing, the checksum wait defaults to 5000,
                            ' whereas the packet interval column is created instead.
                            TimeOutToCheckSum = 5000
                        End If
                        If .Columns.Contains("ManualOffOn") Then
                            ManualeOffOn = TableRowSelez("ManualOffOn")
                        Else
                            ManualeOffOn = False
                        End If
                        If .Columns.Contains("AllowRetry") Then
                            RetryAttivo = TableRowSelez("AllowRetry")
                        Else
                            RetryAttivo = False
                        End If
                        ' These reads rely on the columns that CallControllaCampiSpegnimento
                        ' guaranteed earlier.
                        TempoSpegnimento_msec_Tot = Val(TableRowSelez("MaxShutDownTime"))
                        TempoRimastoAlloSpegnimento.FieldContent = TableRowSelez("XA_ShutDownTimeAddress")
                        ' Only the four gain and offset values come from the row. The remaining
                        ' constructor arguments are fixed.
                        TempoRimastoAlloSpegnimento.Scaling = New ScaleConverter(CSng(Val(TableRowSelez("G1ScalingShutDownTime"))), CSng(Val(TableRowSelez("O1ScalingShutDownTime"))), CSng(Val(TableRowSelez("G2ScalingShutDownTime"))), CSng(Val(TableRowSelez("O2ScalingShutDownTime"))), 1, 0, 1, 0, 0, 0, 0)
                        Exit For
                    End If
                Next i%
                nomemappa = GetFileWithoutExt(NomeCompletoFileDeviceTarget)
                NomeFileBinario = ""
                nomefileBin = ""
                nomeFileCalibOf = ""
                estensioneNonUsata = ""
                OffLine_Address_String = ""

                ' An empty TogetherWith means the binary is sent as it is. Any other value
                ' triggers the merge with the calibration file.
                If TogetherWith = "" Then
                    'prendo gli indirizzi dal file binario
                    BufferFileBinDaMandare = My.Computer.FileSystem.ReadAllBytes(NomeCompletoFileBinario)
                    UsareFileBinarioSenzaMerge = True
                    NomeCompletoFileCalibrazioneInBinario = ""
                Else
                    ' The flag receives the merge result. Nothing below runs when the merge or its
                    ' address check returns False, so the function returns False.
                    UsareFileBinarioSenzaMerge = MergeFiles(owner, NomeCompletoFileBinario, NomeCompletoFileCalibrazioneInBinario, FlashEndoffsetAddress, BufferFileBinDaMandare)
                End If

                If UsareFileBinarioSenzaMerge Then
                    'per sicurezza metto (poi ci asconderà) anche il file secondo
                    CalneZa.FileModule.dividi_nome_file(NomeCompletoFileBinario, NomeFileBinario, nomefileBin, estensioneNonUsata)
                    ' Only the name part returned in the third argument is kept. The second output
                    ' overwrites NomeFileBinario, which is not used afterwards.
                    CalneZa.FileModule.dividi_nome_file(NomeCompletoFileCalibrazioneOriginale, NomeFileBinario, nomeFileCalibOf, estensioneNonUsata)

                    MessaggioDaMostrare_InizioTrasmissione = GetMessaggio_frmStato(1, 90, " ") & nomemappa
                    MessaggioDaMostrare_ConfermaTrasmissione = GetMessaggio_frmStato(1, 91, " ")

                    ' With both names present, the confirmation text lists them as "bin + calib".
                    ' With only the binary it lists that name. Otherwise it appends the
                    ' calibration name, which may be empty.
                    If nomefileBin <> "" And nomeFileCalibOf <> "" Then
                        MessaggioDaMostrare_ConfermaTrasmissione = MessaggioDaMostrare_ConfermaTrasmissione & nomefileBin & " + " & nomeFileCalibOf
                    ElseIf nomefileBin <> "" And nomeFileCalibOf = "" Then
                        MessaggioDaMostrare_ConfermaTrasmissione = MessaggioDaMostrare_ConfermaTrasmissione & nomefileBin
                    Else
                        MessaggioDaMostrare_ConfermaTrasmissione = MessaggioDaMostrare_ConfermaTrasmissione & nomeFileCalibOf
                    End If

                    LeggiParametriReset(Tras_database, ResetVar)

                    GetOfflineAddressFromContent(_communication.DevIDVAR(NomeDeviceTarget).ElfOriented, ResetVar.Command_Generic_Address_Content, OffLine_Address_String, OffLine_Address_ULong, -1)
                    ' Reset is considered possible when GetOfflineAddressFromContent produced a
                    ' non-empty address string. If the Reset table gave no usable row, the content
                    ' passed in is empty.
                    reset_Possibile = OffLine_Address_String <> "" And OffLine_Address_ULong >= 0

                    ' The send happens only when the lock call returns 1. The unlock follows the
                    ' send whether it succeeded or failed.
                    If _communication.SCO_Client_LockForMe() = 1 Then
                        Dim valoreTestIddeviceOri As Boolean

                        ' The original value is saved because the send may alter TestIdDevice.
                        ' Only a real change is reported back to the caller.
                        valoreTestIddeviceOri = TestIdDevice
                        If Client_SendFirmwareAndMapFromPCToECU(owner, BufferFileBinDaMandare,
                                                               nomemappa, MessaggioDaMostrare_InizioTrasmissione,
                                                               MessaggioDaMostrare_ConfermaTrasmissione,
                                                               reset_Possibile, ResetVar, TempoSpegnimento_msec_Tot, TempoRimastoAlloSpegnimento,
                                                               MaxLen, FlashStartAddress, FlashEndoffsetAddress,
                                                               FWSelectorChar, NomeDeviceTarget, SendStartAddressAndSize,
                                                               SendSizeAfterACK, SendStartAddressAndSizeAfterACK, TestIdDevice, CPVersion,
                                                               PacketPacketuSecInterval, mSecPauseAfterACK, nomefileBin,
                                                               nomeFileCalibOf, CodiceInterfacciaCan, PROGRAMMER_ID, SerialeECU, ArrayCodiciErrori, ListaMessaggiErrori,
                                                               RetryAttivo, MessaggiStatoProgrammazione, TimeOutToCheckSum, ManualeOffOn,
                                                               Istruzioni, DeviceNameAux, 0) Then
                            If valoreTestIddeviceOri <> TestIdDevice Then
                                TestIdDeviceModificato = True
                                NuovoValoreTestIddevice = TestIdDevice
                            End If

                            Gestione_frmTrasTable_GO_FIRMWARE_BOTH = True

                        End If
                        _communication.SCO_Client_UnLockForMe()
                    End If

                End If
            End With
        End If
        'se ho una istruzione post programmazione la eseguo
        If Istruzioni.Length > 0 Then
            If EseguiIstruzioniSuDispositivoAusiliario(Istruzioni, NomeDeviceTarget, "AFTERPROGRAMMING") = False Then
                AssegnaErrore_Auto(ArrayCodiciErrori, ListaMessaggiErrori, ERRORE_OperazioniConDeviceAusiliario, "")

            End If
        End If
    End Function


    ''' <summary>
    ''' Reads the reset command address, byte count and value. The table must hold exactly one row
    ''' for the values to be used. With no Reset table, zero rows or several rows, the address
    ''' content stays empty and both numbers stay 0.
    ''' </summary>
    Public Sub LeggiParametriReset(ByVal Tras_database As DataSet, ByRef ResetVar As SyneBex.ResetType)
        ' cerca l'indirizzo e valore di reset (se nn li trova setta tutto a stringa vuota)

        ResetVar.Command_Generic_Address_Content = ""
        ResetVar.Command_ABS_Bytes = 0
        ResetVar.Command_Value = 0
        If Tras_database.Tables.Contains("Reset") Then
            Dim RR As System.Data.DataTable = Tras_database.Tables("Reset")
            If RR.Rows.Count = 1 Then
                ResetVar.Command_Generic_Address_Content = CStr(RR.Rows(0)("XA_CommandAddress"))
                ResetVar.Command_ABS_Bytes = CInt(RR.Rows(0)("Command_ABS_Bytes"))
                ResetVar.Command_Value = CUInt(RR.Rows(0)("Command_Value"))
            End If
        End If
    End Sub


    ''' <summary>
    ''' Makes sure the six shutdown columns exist in the named table, adding any missing one with
    ''' its default. The defaults are MaxShutDownTime "30", an empty shutdown address, gains G1 "1"
    ''' and G2 "0", and offsets O1 "0" and O2 "1".
    ''' </summary>
    Sub CallControllaCampiSpegnimento(ByVal Tras_database As DataSet, ByVal Nometabella As String)
        Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "MaxShutDownTime", 4, 0, "30")
        Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "XA_ShutDownTimeAddress", 10, 255, "")
        Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "G1ScalingShutDownTime", 7, 0, "1")
        Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "O1ScalingShutDownTime", 7, 0, "0")
        Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "G2ScalingShutDownTime", 7, 0, "0")
        Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "O2ScalingShutDownTime", 7, 0, "1")
    End Sub
    '******************************************************
    '*                                                    *
    '*                 NAME:  Merge_Files()               *
    '*                                                    *
    '******************************************************
    Function MergeFiles(ByVal owner As Form, ByVal NomeFileBin As String, ByVal NomeFileTab As String, ByVal Indirizzo_interno_a_file As Long, ByRef BuffoneBin() As Byte) As Boolean
        ' Returns True with BuffoneBin holding the binary, overlaid with the map bytes when a map
        ' file is given. BuffoneBin is ByRef, so after a failed address check it still holds the
        ' unmerged binary. Worked example: bin start 0x1000, binary length 0x800, map range 0x1400
        ' to 0x14FF. That gives NumBytesMap 256 and OFFSET_1 0x400, so map bytes 0 to 255 replace
        ' BuffoneBin(0x400) to BuffoneBin(0x4FF).
        Dim PROCERRORE As Boolean
        Dim lenBin As Long
        Dim NumBytes As Integer
        Dim BuffoneTab() As Byte
        Dim OFFSET_1 As Integer
        Dim AdrStartBin As Long
        Dim AdrStopBin As Long
        Dim AdrStartTab As Long
        Dim AdrStopTab As Long
        Dim NumBytesMap As Integer

        MergeFiles = False
        '**********************************************************
        '                METODO 2 FUSIONE DEI FILE
        'Uso i due buffer temporanei BuffoneBin() è originariamente riempito col file binario
        'BuffoneTab() è riempito col file mappa
        '**********************************************************
        If NomeFileBin = "" Then
            MergeFiles = False
            Exit Function
        End If

        'Leggo file binario
        BuffoneBin = My.Computer.FileSystem.ReadAllBytes(NomeFileBin)
        ' lenBin is the byte count of the binary. It sets the highest address that can be written,
        ' AdrStartBin + lenBin - 1.
        lenBin = UBound(BuffoneBin) + 1

        'Leggo file mappa
        PROCERRORE = Leggi_Indirizzi(owner, Indirizzo_interno_a_file, AdrStartBin, AdrStopBin, NomeFileTab, AdrStartTab, AdrStopTab, BuffoneBin)
        If PROCERRORE = False Then
            MergeFiles = False
            Exit Function
        End If

        ' With no map file, the binary read above is the whole result.
        If Trim(NomeFileTab) = "" Then
            MergeFiles = True
            Exit Function
        End If

        ' The stop address is inclusive, so 0x1400 to 0x14FF gives 256 bytes.
        NumBytesMap = AdrStopTab - AdrStartTab + 1

        If NumBytesMap < 0 Then
            MergeFiles = False
            Exit Function
        End If
        ReDim BuffoneTab(0)
        BuffoneTab = File.ReadAllBytes(NomeFileTab)
        NumBytes = BuffoneTab.Length

        If NomeFileTab <> "" Then
            ' Converts a map address into a buffer index. Map byte J lands at index (AdrStartTab +
            ' J) - AdrStartBin, and the address check below keeps that index within 0 to lenBin -
            ' 1.
            OFFSET_1 = AdrStartTab - AdrStartBin
            For J = 0 To NumBytesMap - 1
                ' Three limits are checked for every byte. Bytes whose address lies outside the
                ' addresses covered by the binary file are dropped. The map file may also be shorter
                ' than the declared range.
                If J + AdrStartTab >= AdrStartBin And J + AdrStartTab <= AdrStartBin + lenBin - 1 Then
                    If J < BuffoneTab.Length Then BuffoneBin(OFFSET_1 + J) = BuffoneTab(J)
                End If
            Next
        End If
        MergeFiles = True

    End Function


    '  questa funzione cerca sul database il record in cui fileid è uguale a quello specificato come parametro
    '    e riempie i parametri whrstart e whrstop coi valori trovati sul database
    'ora questa funzione devono essere restituiti nel record del database i relativi indirizzi di inizio e di fine del file tabella e binario
    'fatti in modo che nel map il binario sia il primo record il .tab il secondo
    Function Leggi_Indirizzi(ByVal owner As Form, ByVal Indirizzo_interno_a_file As Long, ByRef AdrStartBin As Long, ByRef AdrStopBin As Long, ByVal NomeFileTab As String, ByRef AdrStartTab As Long, ByRef AdrStopTab As Long, ByVal BuffoneBin() As Byte) As Boolean
        ' Returns True when the addresses pass the range checks; otherwise it shows them in a
        ' message box and returns False. Any runtime error, such as reading past the end of the
        ' buffer, goes to the handler and returns False without the message. When
        ' Indirizzo_interno_a_file is 0 or less, nothing is read and the ByRef addresses keep the
        ' caller's values.
        Dim indice As Integer
        On Error GoTo ERRORE_LETTURA_INDIRIZZI

        Dim StrErr As String

        '  il primo valore deve essere l'indirizzo iniziale e non la lunghezza del file...
        '  questo valore lo cerco infatti all'interno del buffer pieno col contenuto del file SGM
        If Indirizzo_interno_a_file > 0 Then
            ' The stored position is 1-based and converted here to a 0-based index. For a position
            ' of 17, bin start comes from bytes 16 to 19 and bin stop from bytes 20 to 23. Map
            ' start and map stop follow at bytes 24 to 27 and 28 to 31.
            indice = Indirizzo_interno_a_file - 1
            AdrStartBin = NomeEsaInBuffer(indice, BuffoneBin, 4)
            indice = indice + 4
            AdrStopBin = NomeEsaInBuffer(indice, BuffoneBin, 4)
            If Trim(NomeFileTab) <> "" Then
                indice = indice + 4
                AdrStartTab = NomeEsaInBuffer(indice, BuffoneBin, 4)
                indice = indice + 4
                AdrStopTab = NomeEsaInBuffer(indice, BuffoneBin, 4)
            Else
                AdrStartTab = 0
                AdrStopTab = 0
            End If
        End If
        '     AdrStopBin-AdrStartBin < 1 MB E' UN CONTROLLO PER VEDERE CHE NON SIA ANNUS : 11111111
        If (Indirizzo_interno_a_file <= 0 And Trim(NomeFileTab) = "") Or (Indirizzo_interno_a_file > 0 And Trim(NomeFileTab) <> "" And (AdrStopBin > AdrStartBin And (AdrStopBin - AdrStartBin < 1024 * 1024)) And (AdrStopTab > AdrStartTab And (AdrStopTab - AdrStartTab < 1024 * 1024))) Or (Trim(NomeFileTab) = "" And AdrStopBin > AdrStartBin And AdrStopBin - AdrStartBin < 1024 * 1024) Then
            Leggi_Indirizzi = True
            Exit Function
        End If

        StrErr = "Bin Start:" & Str(AdrStartBin) & vbCrLf
        If NomeFileTab <> "" Then
            StrErr = StrErr & "Map Start:" & Str(AdrStartTab) & vbCrLf
            StrErr = StrErr & "Map End:" & Str(AdrStopTab) & vbCrLf
        End If
        StrErr = StrErr & "Bin End:" & Str(AdrStopBin)

        Filtered_Gestione_MsgBox(owner, StrErr, MsgBoxStyle.OkOnly, "?")
FINE_LETTURA_INDIRIZZI:
        Leggi_Indirizzi = False
        Exit Function
ERRORE_LETTURA_INDIRIZZI:
        ' Resume clears the error and continues at the label, so the function still returns False.
        Resume FINE_LETTURA_INDIRIZZI

    End Function


    '  equivalente della Nomeint in buffer per i numeri unsigned...
    Function NomeEsaInBuffer(ByVal Indice As Integer, ByVal Buffone() As Byte, ByVal numero_bytes As Short) As Long
        ' Reads numero_bytes bytes starting at Indice as an unsigned big-endian number. It adds
        ' each byte and shifts by 256 before the next one. For bytes 12 34 56 78 (hex) the result
        ' is 0x12345678. Four bytes give at most 0xFFFFFFFF, which fits in a Long.
        Dim temp_long As Long
        Dim I As Integer
        temp_long = 0
        For I = Indice To Indice + numero_bytes - 2
            temp_long = temp_long + CLng(Buffone(I))
            temp_long = temp_long * 256
        Next
        temp_long = temp_long + CLng(Buffone(I))
        NomeEsaInBuffer = temp_long
    End Function

End Class
