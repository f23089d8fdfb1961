' Holds localized status-message lookup, status-label updates, log start-up, modal dialog wrappers
' and the main calibration transfer of the Programming class. TrasmissioneCalibrazionePrincipale
' first fills a table of status messages through GetMessaggio_frmStato. It then reads the
' MemoryMap rows of the device database and picks the destination calibration row. Based on that
' row's ToDeviceVia value, it either resolves map addresses and calls SendMapFromPCToECU, or loads
' a binary file and calls Client_SendFirmwareAndMapFromPCToECU while holding the client lock. The
' dialog wrappers share the _isBusy flag: each one saves it, raises it for the duration of the
' dialog and then puts back the saved value.
Option Explicit On
Imports System.IO
Imports System.Data
Imports GallaNor
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.EvneZa
Imports GallaNor.GeneralUtilsModule
Imports GallaNor.PasswordModule
Imports CalneZa.FileModule
Imports DorroLio.ECTDVConfModule
Imports DorroLio.ECTDVConf_DatabaseVersionModule
Imports DorroLio.ZenbeDor
Imports DorroLio.EFIDbModule
Imports CalneZa.FormAndControlModule
Partial Public Class Programming
    Implements IDisposable

    ''' <summary>
    ''' Set to True while any Filtered_ dialog wrapper is open; because each wrapper restores the
    ''' value it found, nested wrappers keep it True until the outermost one returns.
    ''' </summary>
    Private _isBusy As Boolean

    '*****************************************
    '*****************************************
    '*****************************************
    '******  STATIC FUNCTION SECTION  ********
    '*****************************************
    '*****************************************
    '*****************************************
#Region "Static Functions"


#Region "Funzioni generiche per la gestione dei messaggi nel form di stato"

    ''' <summary>
    ''' Funzione che ritorna un messaggio in lingua richiesta 
    ''' </summary>
    ''' <param name="IDTit">ID del titolo della voce relativa</param>
    ''' <param name="IDMsg">ID della voce di menu  relativa</param>
    ''' <param name="TestoAggiuntivo">Testo eventualmente da aggiungere in coda alla stringa letta</param>
    ''' <returns>Ritorna la stringa richiesta</returns>
    ''' <remarks></remarks>
    Public Function GetMessaggio_frmStato(ByVal IDTit As Int16, ByVal IDMsg As Int16, ByVal TestoAggiuntivo As String) As String
        ' The lookup key is "MSG" followed by both IDs with no separator, so IDTit 1 and IDMsg 23
        ' read the entry "MSG123" from the "MsgStato" section of the application menu.
        Dim Rit, Letto, temp As String
        Dim Testsargerr As Boolean = False

        'Leggo la stringa dal database
        Letto = GetMenuItem(_applicationMenu, "MsgStato", DialogTitle, "MSG" & IDTit.ToString("#0") & IDMsg.ToString("#0"), "", Nothing, Testsargerr)

        ' An empty lookup becomes "-", so the caller gets a visible placeholder instead of a blank
        ' status line.
        If Letto <> "" Then
            temp = Letto
        Else
            temp = "-"
        End If

        ' The extra text is appended with no separator; callers that pass " " get "text " and can
        ' concatenate a name after it.
        If TestoAggiuntivo <> "" Then
            temp = temp & TestoAggiuntivo
        End If
        Rit = temp

        'Restituisco il valore
        Return Rit
    End Function


    ''' <summary>
    ''' Any Modo other than exactly "APPEND" (case-sensitive) replaces the label text; "APPEND" puts
    ''' the new text on a new line under the existing one. Neither ByRef argument is written back.
    ''' </summary>
    Public Sub Gestione_frmStato(ByVal TestoStato As Label, ByRef Modo As String, ByRef Testoin As String)
        Dim tmpo As String
        tmpo = Testoin

        If Modo = "APPEND" Then
            tmpo = TestoStato.Text & vbCrLf & tmpo
        End If
        TestoStato.Text = tmpo

        ' Refresh repaints the label at once, so the status shows even while the calling thread
        ' stays busy with a long transfer.
        TestoStato.Refresh()
    End Sub

#End Region

#End Region

    '*****************************************
    '*****************************************
    '*****************************************
    '******  PRIVATE MEMBERS SECTION    ******
    '*****************************************
    '*****************************************
    '*****************************************
#Region "Private Members"

#End Region


    '*****************************************
    '*****************************************
    '*****************************************
    '******  PUBLIC MEMBERS SECTION    ******
    '*****************************************
    '*****************************************
    '*****************************************
#Region "Public Members"
    ' le costanti sono qua perche devono essere visibili a tutti nel caso di azioni asincrone

    Public Const ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati As Integer = 16
    ''' <summary>
    ''' These values index both the Messaggi array in TrasmissioneCalibrazionePrincipale and the
    ''' IDMsg of the lookup, so 19 reads the entry "MSG119".
    ''' </summary>
    Public Const ERRORE_Scrittura_dati_fallita As Integer = 19
    Public Const Messaggio_ErroreApplicazione_Index As Integer = 23
    Public Const Messaggio_ResetCan_Index As Integer = 25

    ''' <summary>
    ''' Logging is switched on when a Log.ask marker file exists in the log directory; in that case
    ''' EC.log is opened for Output and closed at once, which creates it or empties it. Without the
    ''' marker, the flag follows CheckDev().
    ''' </summary>
    Public Sub InizializzaLog()
        If Dir(Directory_Log_File_ECT() & "\Log.ask") <> "" Then

            extern_logFlag = True
            FileOpen(5, Directory_Log_File_ECT() & "\EC.log", OpenMode.Output)
            FileClose(5)

        Else
            If CheckDev() Then
                extern_logFlag = True
            Else
                extern_logFlag = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' This overload shows a message box with the given title and no icon. The result of
    ''' Gestione_MsgBox is returned unchanged, and _isBusy is held True only while the box is open.
    ''' </summary>
    Function Filtered_Gestione_MsgBox(ByVal owner As Form, ByVal Prompt As String, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal Title As String = "") As MsgBoxResult

        Dim oldshowMsgBox As Boolean = _isBusy
        _isBusy = True

        Dim tmp_icona As MessageBoxIcon
        tmp_icona = MessageBoxIcon.None
        Filtered_Gestione_MsgBox = Gestione_MsgBox(owner, Title, Prompt, Buttons, tmp_icona)

        _isBusy = oldshowMsgBox
    End Function

    ''' <summary>
    ''' This overload takes its text from the menu datasets by ID, with Arg supplying any
    ''' substitutions, and uses the application title as the caption.
    ''' </summary>
    Function Filtered_Gestione_MsgBox(ByVal owner As Form, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal tipo As MsgBoxStyle, ByVal ID As Int16, Optional ByVal Arg() As String = Nothing) As MsgBoxResult

        Dim oldshowMsgBox As Boolean = _isBusy
        _isBusy = True

        Filtered_Gestione_MsgBox = Gestione_MsgBox(owner, My.Application.Info.Title, ApplicationMenu, CommonMenu, LinguaSel, tipo, ID, Arg)

        _isBusy = oldshowMsgBox
    End Function


    ''' <summary>
    ''' The answer is trimmed before it is returned. cancelinout is passed straight through by
    ''' reference, so the caller sees whether the input was cancelled.
    ''' </summary>
    Function Filtered_Gestione_InputBox(ByVal owner As Form, ByVal ApplicationMenu As System.Data.DataSet, ByVal CommonMenu As System.Data.DataSet, ByVal LinguaSel As String, ByVal ID As Short, ByVal Arg3() As String, ByVal defo As String, ByVal goodkey As String, Optional ByRef cancelinout As Boolean = False, Optional ByVal Parolamode As Boolean = False) As String
        Dim oldshowMsgBox As Boolean = _isBusy
        _isBusy = True

        Filtered_Gestione_InputBox = Trim(Gestione_InputBox(owner, My.Application.Info.Title, ApplicationMenu, CommonMenu, LinguaSel, ID, Arg3, defo, goodkey, cancelinout, Parolamode))

        _isBusy = oldshowMsgBox
    End Function

    ''' <summary>
    ''' Returns True only when the selected transfer path reports success. The two ByRef flags are
    ''' written only on the ToDeviceVia = 1 path, and only when the client send ends with a
    ''' TestIdDevice value different from the one read from the database.
    ''' </summary>
    Public Function TrasmissioneCalibrazionePrincipale(ByVal owner As Form, ByVal FileBinario As String, ByVal NomeFileCalibrazioneOriginale As String, ByVal NomeCompletoFileDeviceTarget As String, ByVal Tras_database As DataSet, ByVal DeviceIsEncrypted As Boolean, ByVal indice_tabella_dest As Integer, ByVal CodiceInterfacciaCan As Integer, ByVal PROGRAMMER_ID As Integer, ByVal SerialeECU As String, ByVal istruzioni() As Instruction, ByVal DeviceNameAux As String, ByVal suffissoflash As String, ByRef TestIdDeviceModificato As Boolean, ByRef NuovoValoreTestIddevice As Boolean) As Boolean
        Dim Offset As Long
        Dim LunghezzaTabella As Integer
        Dim InfoIndirizzo As Integer
        Dim IndirizzoOffline As ULong
        Dim FlagDevice As Boolean
        Dim Rit As Boolean = False
        Dim TabellaMappa As DataTable
        Dim IndirizzoInizioMappa As New AddressS
        Dim IndirizzoFlag As New AddressS
        Dim IndirizzoRelativo As New AddressS
        Dim PageSize As Integer
        Dim ParolaFlagPresente As Boolean
        Dim Indice2, Indice1, SendStartAddressAndSize, SendSizeAfterACK, SendStartAddressAndSizeAfterACK As Integer
        Dim TestIdDevice As Boolean
        Dim FWSelectorChar As String
        Dim CpVersion, PacketPacketuSecInterval As Integer
        Dim mSecPauseAfterACK As Double
        Dim PaginaValida As Boolean = True
        Dim DatiFile As Byte() = New Byte() {}
        Dim TestoDevice As String = ""
        Dim TestoCalibrazione As String = ""
        Dim TempoRimasto As New SyneBex.TimeLeftType
        Dim CodiciRisposta As Integer() = New Integer() {}
        Dim DettagliRisposta As String() = New String() {}
        ' The array has 101 slots, addressed directly by message ID, so every message or error
        ' constant used below must be between 0 and 100. Slots that are never filled stay Nothing.
        Dim Messaggi(100) As String
        Dim ParametriReset As SyneBex.ResetType
        Dim ResetDisponibile, AllowRetry As Boolean
        Dim TimeOutToCheckSum As Integer
        Dim ManualOffOn As Boolean
        Dim CampoCsi As String = ""
        Dim Password As String = ""

        ' Slot i holds the status-section entry for IDTit 1 and IDMsg i, so slot 0 is "MSG10" and
        ' slot 9 is "MSG19".
        Messaggi(0) = GetMessaggio_frmStato(1, 0, "")
        Messaggi(1) = GetMessaggio_frmStato(1, 1, "")
        Messaggi(2) = GetMessaggio_frmStato(1, 2, "")
        Messaggi(3) = GetMessaggio_frmStato(1, 3, "")
        Messaggi(4) = GetMessaggio_frmStato(1, 4, "")
        Messaggi(5) = GetMessaggio_frmStato(1, 5, "")
        Messaggi(6) = GetMessaggio_frmStato(1, 6, "")
        Messaggi(7) = GetMessaggio_frmStato(1, 7, "")
        Messaggi(8) = GetMessaggio_frmStato(1, 8, "")
        Messaggi(9) = GetMessaggio_frmStato(1, 9, "")
        Messaggi(Messaggio_TrasmissioneOk_Index) = GetMessaggio_frmStato(1, Messaggio_TrasmissioneOk_Index, " ")
        Messaggi(ERRORE_Errore_in_ricezione_ENQ) = GetMessaggio_frmStato(1, ERRORE_Errore_in_ricezione_ENQ, "")
        Messaggi(ERRORE_Errore_in_ricezione_ACK) = GetMessaggio_frmStato(1, ERRORE_Errore_in_ricezione_ACK, "")
        Messaggi(ERRORE_Programmazione_interrotta_da_utente) = GetMessaggio_frmStato(1, ERRORE_Programmazione_interrotta_da_utente, "")
        Messaggi(ERRORE_OperazioniConDeviceAusiliario) = GetMessaggio_frmStato(1, ERRORE_OperazioniConDeviceAusiliario, "")
        Messaggi(ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati) = GetMessaggio_frmStato(1, ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati, "")
        Messaggi(ERRORE_Indirizzo_di_scrittura_fuori_limiti) = GetMessaggio_frmStato(1, ERRORE_Indirizzo_di_scrittura_fuori_limiti, "")
        Messaggi(ERRORE_Scrittura_dati_fallita) = GetMessaggio_frmStato(1, ERRORE_Scrittura_dati_fallita, "")
        Messaggi(ERRORE_Time_Out_Nessun_Checksum_ricevuto) = GetMessaggio_frmStato(1, ERRORE_Time_Out_Nessun_Checksum_ricevuto, "")
        Messaggi(ERRORE_Errore_di_Checksum) = GetMessaggio_frmStato(1, ERRORE_Errore_di_Checksum, "")
        Messaggi(ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri) = GetMessaggio_frmStato(1, ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri, "")
        Messaggi(Messaggio_ErroreApplicazione_Index) = GetMessaggio_frmStato(1, Messaggio_ErroreApplicazione_Index, "")
        Messaggi(Messaggio_DisabilitazioneWren_Index) = GetMessaggio_frmStato(1, Messaggio_DisabilitazioneWren_Index, "")
        Messaggi(Messaggio_ResetCan_Index) = GetMessaggio_frmStato(1, Messaggio_ResetCan_Index, "")
        Messaggi(ERRORE_Timeout_Aspettando_key_on) = GetMessaggio_frmStato(1, ERRORE_Timeout_Aspettando_key_on, "")
        Messaggi(ERRORE_Timeout_Aspettando_key_off) = GetMessaggio_frmStato(1, ERRORE_Timeout_Aspettando_key_off, "")
        Messaggi(ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off) = GetMessaggio_frmStato(1, ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off, "")
        Messaggi(Messaggio_AttesaAccensione_Index) = GetMessaggio_frmStato(1, Messaggio_AttesaAccensione_Index, "")
        Messaggi(Messaggio_TempoRimastoAlloSpegnimento_Index) = GetMessaggio_frmStato(1, Messaggio_TempoRimastoAlloSpegnimento_Index, "")
        Messaggi(Messaggio_DeviceSpento_Index) = GetMessaggio_frmStato(1, Messaggio_DeviceSpento_Index, "")
        Messaggi(ERRORE_Trasmissione_Interrotta_per_errore_CAN) = GetMessaggio_frmStato(1, ERRORE_Trasmissione_Interrotta_per_errore_CAN, "")
        Messaggi(ERRORE_Errore_Ricevuto_NACK) = GetMessaggio_frmStato(1, ERRORE_Errore_Ricevuto_NACK, "")
        Messaggi(ERRORE_Errore_Imprevisto) = GetMessaggio_frmStato(1, ERRORE_Errore_Imprevisto, "")

        ' This starts out empty and is filled only on the firmware path, from
        ' XA_ShutDownTimeAddress.
        TempoRimasto.FieldContent = ""
        Dim NomeIndirizzoOffline As String = ""
        ' The calibration file name keeps its extension and the device name loses it; both are
        ' used only in the status texts built later.
        Dim NomeFileCalibrazione As String = GetFileAndExt(NomeFileCalibrazioneOriginale)
        Dim NomeDevice As String = GetFileWithoutExt(NomeCompletoFileDeviceTarget)

        CallControllaCampiSpegnimento(Tras_database, "MemoryMap")

        Dim DeviceName As String = ""
        ' DeviceName starts empty here; afterwards it is the key for every DevIDVAR lookup and
        ' communication call below.
        DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_sharedData, _communication, _deviceNames, False, FlagDevice, False, False, Tras_database, DeviceIsEncrypted, NomeCompletoFileDeviceTarget, DeviceName)

        Password = _communication.ContenutoCampoGetPassSt(Tras_database)
        CpVersion = _communication.DevIDVAR(DeviceName).CpVersion
        CampoCsi = _communication.ContenutoCampoCsiFromOpenedDatabase(Tras_database)

        TabellaMappa = Tras_database.Tables("MemoryMap")
        ' Str(CByte(1)) yields " 1" with a leading space, so the filter reads "CalibrationType=
        ' 1". Rows are ordered by Counter so that upload indexes follow the table order.
        Dim RigheMappa As DataRow() = Tras_database.Tables("MemoryMap").Select("CalibrationType=" & Str(CByte(1)), "Counter ASC")
        Dim InsiemeDownload As DataRow() = New DataRow() {}
        Dim InsiemeUpload As DataRow() = New DataRow() {}
        Dim InsiemeEditabili As DataRow() = New DataRow() {}
        Dim InsiemeEsportabili As DataRow() = New DataRow() {}
        ' Splits the type-1 rows into download, upload, editable and exportable sets. Only the
        ' upload set is used below.
        _sharedData.RicavaInsiemi_download_upload_editable_exportable(RigheMappa, 1, InsiemeDownload, InsiemeUpload, InsiemeEditabili, InsiemeEsportabili)

        ' The upload set must be non-empty, and indice_tabella_dest must index into it; otherwise
        ' these array reads throw.
        Dim PrimaTabella As DataRow = InsiemeUpload(0)
        Dim TabellaDest As DataRow = InsiemeUpload(indice_tabella_dest)

        ' ToDeviceVia 0 sends a calibration map and 1 sends a binary image through the client. Any
        ' other value skips both paths, and the method returns False.
        If CInt(TabellaDest("ToDeviceVia")) = 0 Then
            Dim IndirizzoTabStatica As New AddressS
            ' Polls for the static-table start address for up to 2000 ms, measured with
            ' Environment.TickCount. The Do…Loop While form makes at least one attempt even when
            ' no time is left.
            Dim TempoInizio As Long = Environment.TickCount
            Do
                IndirizzoTabStatica = _communication.SCO_get_indirizzo_inizio_tab_statica(StaticTableMode, DeviceName, False, True)
            Loop While Not IndirizzoTabStatica.IsOK() AndAlso Environment.TickCount - TempoInizio < 2000

            If Not IndirizzoTabStatica.IsOK() Then
                _communication.MessaggioProblemaComunicazione(DeviceName, _commonMenu, LanguageCode, "", False)
            Else
                ' The field name carries suffissoflash, so each flash variant reads its own
                ' start-address column.
                Dim IndirizzoPrimaCalibrazione As AddressS = _communication.Get_XA_AMMStartAddress(StaticTableMode, DeviceName, PrimaTabella, "XA_AMMStartAddress" & suffissoflash)
                If Not IndirizzoPrimaCalibrazione.IsOK() Then
                    _communication.MessaggioProblemaComunicazione(DeviceName, _commonMenu, LanguageCode, VoceDiDatabaseMenu(_commonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_FirstCalibration_Address", DialogTitle, Nothing), False)
                Else
                    ' Only a non-empty password is signalled here, as a Boolean. When a flag word
                    ' is found, its absolute address is returned in IndirizzoFlag.
                    ParolaFlagPresente = _communication.GetParolaFlagDaIndirizzoAssolutoInizioTab1(TabellaDest, DeviceName, ContenutoCampoStpp(CampoCsi), Password <> "", IndirizzoFlag)
                    If ParolaFlagPresente Then
                        If Not IndirizzoFlag.IsOK() Then
                            _communication.MessaggioProblemaComunicazione(DeviceName, _commonMenu, LanguageCode, "", False)
                            Return Rit
                        End If
                        ' Offset is the distance from the flag word to the first calibration; for
                        ' example, a first calibration at &H8000 and a flag at &H7F00 give an
                        ' Offset of &H100.
                        Offset = CLng(IndirizzoPrimaCalibrazione.ReadOnlyAddressValue()) - CLng(IndirizzoFlag.ReadOnlyAddressValue())
                    End If

                    ' If the binary file is missing, nothing is sent and no message is shown; the
                    ' method returns False.
                    If File.Exists(FileBinario) Then
                        ' Table 0 is the first calibration, so its already resolved address is
                        ' reused instead of being queried again.
                        If indice_tabella_dest = 0 Then
                            IndirizzoInizioMappa = IndirizzoPrimaCalibrazione
                        Else
                            IndirizzoInizioMappa = _communication.Get_XA_AMMStartAddress(StaticTableMode, DeviceName, TabellaDest, "XA_AMMStartAddress" & suffissoflash)
                            If Not IndirizzoInizioMappa.IsOK() Then
                                _communication.MessaggioProblemaComunicazione(DeviceName, _commonMenu, LanguageCode, VoceDiDatabaseMenu(_commonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_SelectedCalibration_Address", DialogTitle, Nothing), False)
                                Return Rit
                            End If
                        End If

                        If ParolaFlagPresente Then
                            ' Shifting the map start by the same Offset gives the relative
                            ' address; with Offset &H100, a map at &H9000 becomes &H8F00. The >=
                            ' check keeps the subtraction from going negative, which CULng would
                            ' reject with an overflow.
                            If IndirizzoInizioMappa.ReadOnlyAddressValue() >= Offset Then
                                IndirizzoRelativo.SetAddress(CULng(IndirizzoInizioMappa.ReadOnlyAddressValue() - Offset))
                            Else
                                IndirizzoRelativo.Initialize()
                            End If
                        Else
                            IndirizzoRelativo.Initialize()
                        End If

                        ' The length comes from the start, stop and size fields of the destination
                        ' row. A failed read ends the transfer with a calibration-size error.
                        If Not _communication.GetLunghezzaTabella(StaticTableMode, TabellaDest, DeviceName, "XA_AMMStartAddress" & suffissoflash, "XA_AMMStopAddress" & suffissoflash, "XAV_SizeValue" & suffissoflash, LunghezzaTabella) Then
                            _communication.MessaggioProblemaComunicazione(DeviceName, _commonMenu, LanguageCode, VoceDiDatabaseMenu(_commonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_CalibrationSize", DialogTitle, Nothing), False)
                        Else
                            Dim ByteUpdateDelay As Double
                            ' A zero or negative length shows message 89 with that length as its
                            ' argument (Str gives " 0" for zero) and sends nothing.
                            If LunghezzaTabella <= 0 Then
                                Dim ArgMsg() As String = {Str(LunghezzaTabella)}
                                Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 89, ArgMsg)
                            Else
                                PageSize = PageSizeFromOpenedDatabase(TabellaDest, suffissoflash, PaginaValida)
                                ' Map numbers here are 1-based, so upload index 0 opens map 1.
                                If Not _communication.ApriMappa(DeviceName, Password, indice_tabella_dest + 1, StaticTableMode) Then
                                    _communication.MessaggioProblemaComunicazione(DeviceName, _commonMenu, LanguageCode, VoceDiDatabaseMenu(_commonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_ReadableCalibration", DialogTitle, Nothing), False)
                                Else
                                    ByteUpdateDelay = ByteUpdateDelayFromOpenedDatabase(TabellaDest, suffissoflash)
                                    ' The map transfer result is the method result on this path.
                                    Rit = SendMapFromPCToECU(owner, FileBinario, NomeFileCalibrazioneOriginale, DeviceName, IndirizzoInizioMappa, LunghezzaTabella, IndirizzoRelativo, PageSize, ByteUpdateDelay, PaginaValida, PROGRAMMER_ID)
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        ElseIf Val(TabellaDest("ToDeviceVia")) = 1 Then

            ' Each optional setting is read from the destination row only when the MemoryMap
            ' schema has that column; otherwise a neutral default of 0, "" or False is used.
            If TabellaMappa.Columns.Contains("SendStartAddressAndSize") Then
                SendStartAddressAndSize = CInt(TabellaDest("SendStartAddressAndSize"))
            Else
                SendStartAddressAndSize = 0
            End If

            If TabellaMappa.Columns.Contains("SendSizeAfterACK") Then
                SendSizeAfterACK = CInt(TabellaDest("SendSizeAfterACK"))
            Else
                SendSizeAfterACK = 0
            End If

            If TabellaMappa.Columns.Contains("SendStartAddressAndSizeAfterACK") Then
                SendStartAddressAndSizeAfterACK = CInt(TabellaDest("SendStartAddressAndSizeAfterACK"))
            Else
                SendStartAddressAndSizeAfterACK = 0
            End If

            If TabellaMappa.Columns.Contains("FWSelectorChar") Then
                FWSelectorChar = CStr(TabellaDest("FWSelectorChar"))
            Else
                FWSelectorChar = ""
            End If

            If TabellaMappa.Columns.Contains("TestIdDevice") Then
                TestIdDevice = CBool(TabellaDest("TestIdDevice"))
            Else
                TestIdDevice = False
            End If

            If TabellaMappa.Columns.Contains("PacketPacketuSecInterval") Then
                PacketPacketuSecInterval = CInt(Val(TabellaDest("PacketPacketuSecInterval")))
            Else
                ' The missing column is added to the open MemoryMap table with a default of "750".
                ' The value is then read back from TabellaDest, which is a row of that same table.
                Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, TabellaMappa.TableName, "PacketPacketuSecInterval", 4, 0, "750")
                PacketPacketuSecInterval = CInt(Val(TabellaDest("PacketPacketuSecInterval")))
            End If

            ' The flash start address is resolved from XA_FlashStartAddress; if it cannot be
            ' resolved, a selected-calibration address error is shown and nothing is sent.
            Dim IndirizzoFlash As AddressS = _communication.IndirizzoSToAssoluto(StaticTableMode, DeviceName, "", "", TabellaDest, "XA_FlashStartAddress", InfoIndirizzo)
            If Not IndirizzoFlash.IsOK() Then
                _communication.MessaggioProblemaComunicazione(DeviceName, _commonMenu, LanguageCode, VoceDiDatabaseMenu(_commonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_SelectedCalibration_Address", DialogTitle, Nothing), False)
            Else
                Dim MaxShutDownTime As Double = Val(TabellaDest("MaxShutDownTime"))
                TempoRimasto.FieldContent = CStr(TabellaDest("XA_ShutDownTimeAddress"))
                ' The shutdown-time readout is scaled with the two gain/offset column pairs of the
                ' destination row; the remaining constructor arguments are fixed.
                TempoRimasto.Scaling = New ScaleConverter(CSng(Val(TabellaDest("G1ScalingShutDownTime"))), CSng(Val(TabellaDest("O1ScalingShutDownTime"))), CSng(Val(TabellaDest("G2ScalingShutDownTime"))), CSng(Val(TabellaDest("O2ScalingShutDownTime"))), 1, 0, 1, 0, 0, 0, 0)

                If TabellaMappa.Columns.Contains("mSecPauseAfterACK") Then
                    mSecPauseAfterACK = Val(TabellaDest("mSecPauseAfterACK"))
                Else
                    mSecPauseAfterACK = 0
                End If

                If TabellaMappa.Columns.Contains("TimeOutToCheckSum") Then
                    TimeOutToCheckSum = CInt(Val(TabellaDest("TimeOutToCheckSum")))
                Else
                    ' Without a TimeOutToCheckSum column, the checksum wait defaults to 5000.
                    TimeOutToCheckSum = 5000
                End If

                If TabellaMappa.Columns.Contains("ManualOffOn") Then
                    ManualOffOn = CBool(TabellaDest("ManualOffOn"))
                Else
                    ManualOffOn = False
                End If

                If TabellaMappa.Columns.Contains("AllowRetry") Then
                    AllowRetry = CBool(TabellaDest("AllowRetry"))
                Else
                    AllowRetry = False
                End If

                ' Both indexes start at -1 before they are handed to the client send.
                Indice2 = -1
                Indice1 = -1

                If Not File.Exists(FileBinario) Then Return Rit
                DatiFile = File.ReadAllBytes(FileBinario)
                Dim LunghezzaFile As Integer = DatiFile.Length
                ' An odd-length image is padded with one zero byte so it holds whole 16-bit words;
                ' for example, 1001 bytes become 1002, with the last byte set to 0.
                If LunghezzaFile Mod 2 = 1 Then
                    ReDim Preserve DatiFile(LunghezzaFile)
                    DatiFile(LunghezzaFile) = 0
                End If

                ' Each status caption is the localized label plus a space, followed by the device
                ' name or the calibration file name.
                TestoDevice = GetMessaggio_frmStato(1, 90, " ") & NomeDevice
                TestoCalibrazione = GetMessaggio_frmStato(1, 91, " ") & NomeFileCalibrazione

                ResetDisponibile = False
                LeggiParametriReset(Tras_database, ParametriReset)
                GetOfflineAddressFromContent(_communication.DevIDVAR(DeviceName).ElfOriented, ParametriReset.Command_Generic_Address_Content, NomeIndirizzoOffline, IndirizzoOffline, -1)
                ' A reset is offered only when the offline-address lookup, driven by the reset
                ' command address content, produced an address name.
                ResetDisponibile = NomeIndirizzoOffline <> "" And IndirizzoOffline >= 0

                ' The transfer runs only if the client lock is granted (return value 1). Otherwise
                ' the method returns False without sending. The lock is released after the send,
                ' whether the send succeeds or fails.
                If _communication.SCO_Client_LockForMe() = 1 Then
                    ' The database value is kept so that a change made during the send can be
                    ' reported to the caller through the ByRef flags.
                    Dim VecchioTestIdDevice As Boolean = TestIdDevice
                    If Client_SendFirmwareAndMapFromPCToECU(owner, DatiFile, NomeDevice, TestoDevice, TestoCalibrazione, ResetDisponibile, ParametriReset, MaxShutDownTime, TempoRimasto, Indice1, IndirizzoFlash.ReadOnlyAddressValue(), Indice2, FWSelectorChar, DeviceName, SendStartAddressAndSize, SendSizeAfterACK, SendStartAddressAndSizeAfterACK, TestIdDevice, CpVersion, PacketPacketuSecInterval, mSecPauseAfterACK, GetFileWithoutExt(FileBinario), "", CodiceInterfacciaCan, PROGRAMMER_ID, SerialeECU, CodiciRisposta, DettagliRisposta, AllowRetry, Messaggi, TimeOutToCheckSum, ManualOffOn, istruzioni, DeviceNameAux, 0) Then
                        If VecchioTestIdDevice <> TestIdDevice Then
                            TestIdDeviceModificato = True
                            NuovoValoreTestIddevice = TestIdDevice
                        End If
                        ' Success on this path means the client send returned True. A failed send
                        ' leaves Rit False, and the ByRef flags are not touched.
                        Rit = True
                    End If
                    _communication.SCO_Client_UnLockForMe()
                End If
            End If
        End If

        ' All failure branches above end here or at an earlier Return with Rit still False.
        Return Rit
    End Function

#End Region

End Class
