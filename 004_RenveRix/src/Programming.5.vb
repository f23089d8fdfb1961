' Sets up logging, shows message and input boxes while _isInitialized is held at True, and drives
' the transfer of a calibration binary to an ECU. TrasmissioneCalibrazionePrincipale reads the
' MemoryMap table of an already opened database and picks the destination calibration row. When
' that row's ToDeviceVia is 0 it resolves addresses, size and page length, then calls
' SendMapFromPCToECU. When ToDeviceVia is 1 it reads optional per-row settings and the file bytes,
' then calls Client_SendFirmwareAndMapFromPCToECU while holding the client lock. Status texts come
' from the MsgStato entries through GetMessaggio_frmStato, and Gestione_frmStato writes status
' text to a label.
Imports RenveRix.BaseCommunicationClass
Imports CalneZa
Imports CalneZa.FileModule
Imports ELVENODbModule
Imports RenveRix.SyneBex

Partial Public Class Programming
    Implements IDisposable

    '------------------------------------------------------------------ 
    'Parametri di Trasmissioni
    '------------------------------------------------------------------ 
    'ATTENZIONE QUESTI VALORI HANNO DELLE RELAZIONI CON I VALORI INCLUSI NEL MENU DBPCM




#Region "Log"

    ''' <summary>
    ''' Logging is switched on when a Log.ask file is in the log directory, and EC.log is then
    ''' emptied. Without that file, logging follows the CheckDev result.
    ''' </summary>
    Public Sub InizializzaLog()

        ' Dir returns an empty string when nothing matches, so a non-empty result means Log.ask
        ' exists.
        If Dir(Directory_Log_File_ECT() + "\Log.ask", FileAttribute.Normal) <> "" Then

            extern_logFlag = True

            ' Opening in Output mode creates or truncates EC.log, and closing it at once leaves an
            ' empty file for the new session. File number 5 is fixed.
            FileOpen(5, Directory_Log_File_ECT() & "\EC.log", OpenMode.Output)
            FileClose(5)

        Else
            If CalneZa.CommonModuleAC.CheckDev() Then
                extern_logFlag = True
            Else
                extern_logFlag = False
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' The current _isInitialized value is saved and forced to True while the modal box is open, so
    ''' code that reads the flag during the dialog sees True. The saved value is put back once the
    ''' box returns, and the button pressed is passed on as the result.
    ''' </summary>
    Public Function Filtered_Gestione_MsgBox(ByVal owner As System.Windows.Forms.Form, ByVal Prompt As String, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal Title As String = "") As MsgBoxResult
        Dim ant As Boolean = _isInitialized
        _isInitialized = True
        ' This overload always shows the box without an icon.
        Dim icona As MessageBoxIcon = MessageBoxIcon.None
        Filtered_Gestione_MsgBox = CalneZa.FormAndControlModule.Gestione_MsgBox(owner, Title, Prompt, Buttons, icona)
        _isInitialized = ant
    End Function

    ''' <summary>
    ''' In this overload the text comes from message ID in the given menu datasets and language,
    ''' with Arg filling any placeholders. The title is always the application title, and
    ''' _isInitialized is saved, forced to True and restored as in the overload above.
    ''' </summary>
    Public Function Filtered_Gestione_MsgBox(ByVal owner As System.Windows.Forms.Form, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal tipo As MsgBoxStyle, ByVal ID As Short, Optional ByVal Arg() As String = Nothing) As MsgBoxResult
        Dim ant As Boolean = _isInitialized
        _isInitialized = True
        Filtered_Gestione_MsgBox = CalneZa.FormAndControlModule.Gestione_MsgBox(owner, MyServices2.MyProvider.Application.Info.Title _
                                                                            , ApplicationMenu, CommonMenu, LinguaSel, tipo, ID, Arg)
        _isInitialized = ant
    End Function

    ''' <summary>
    ''' The input-box result is trimmed before it is returned. cancelinout is passed ByRef so the
    ''' caller can tell a cancel from an empty answer, and _isInitialized is handled as in the
    ''' message-box wrappers.
    ''' </summary>
    Public Function Filtered_Gestione_InputBox(ByVal owner As System.Windows.Forms.Form, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal ID As Short, ByVal Arg3() As String, ByVal defo As String, ByVal goodkey As String, Optional ByRef cancelinout As Boolean = False, Optional ByVal Parolamode As Boolean = False) As String
        Dim ant As Boolean = _isInitialized
        _isInitialized = True
        Filtered_Gestione_InputBox = Trim(CalneZa.FormAndControlModule.Gestione_InputBox(owner, MyServices2.MyProvider.Application.Info.Title _
                                                                       , ApplicationMenu, CommonMenu, LinguaSel, ID, Arg3, defo, goodkey, cancelinout, Parolamode))
        _isInitialized = ant
    End Function

    ''' <summary>
    ''' Returns True only when the chosen send routine reports success. Every validation failure
    ''' shows a message and jumps to Labelstop1 with False. TestIdDeviceModificato and
    ''' NuovoValoreTestIddevice are written only on the auxiliary-device path, after a successful
    ''' send that changed TestIdDevice.
    ''' </summary>
    Public Function TrasmissioneCalibrazionePrincipale(ByVal owner As System.Windows.Forms.Form, ByVal FileBinario As String, ByVal NomeCompletoFileDeviceTarget As String, ByVal Tras_database As DataSet, ByVal DeviceIsEncrypted As Boolean, _
                                                      ByVal indice_tabella_dest As Integer, _
                                                      ByVal CodiceInterfacciaCan As Integer, _
                                                      ByVal PROGRAMMER_ID As Integer, ByVal SerialeECU As String, _
                                                      ByVal istruzioni() As Programming.Instruction, _
                                                      ByVal DeviceNameAux As String, ByVal suffissoflash As String, ByRef TestIdDeviceModificato As Boolean, ByRef NuovoValoreTestIddevice As Boolean) As Boolean
        Dim ris As Boolean = False
        Dim address_inizio_tabella_dest As New AddressS
        Dim address_inizio_tabella_base As New AddressS
        Dim address_inizio_tabella_base_letta As New AddressS


        Dim Fase1_Address_Inizio_memorizzazione_inRam As New AddressS
        Dim numero_di_bytes_effettivamente_inviati_lungo_tutto_il_file As Long
        Dim Fase1_Lunghezza_tabelle_da_programmare As Integer
        Dim mytab0 As DataTable
        Dim Fase1_qui1 As Boolean

        Dim address_parola_Start_Tabelle_selezionata As New AddressS

        Dim SendS_Address_size As Integer
        Dim SendS_Size_after_ACK As Integer
        Dim SendS_Address_size_after_ACK As Integer
        Dim FWSelector_char As String
        Dim TestIdDevice As Boolean
        Dim MSLunghezzaPacchettiScrittura As Integer

        Dim useMemoryLimits As Boolean = True
        Dim MemoryBytes() As Byte = New Byte() {}
        Dim mSecPause_after_ACK As Double
        Dim Not_RollCallDevice_ID() As Integer = New Integer() {}
        Dim Not_RollCallDevice_Message As String() = New String() {}
        Dim PWD3 As String = ""

        ' Holds 101 slots (indices 0 to 100), so every status-message index constant used below
        ' must stay within 100.
        Dim Messagio_In_Stato(100) As String
        Dim ResetParams As New ResetType

        ' With IDTit 1, slot n is looked up under the key "MSG1" followed by n. For example, slot
        ' 3 reads "MSG13", and a missing entry yields "-".
        Messagio_In_Stato(0) = GetMessaggio_frmStato(1, 0, "")
        Messagio_In_Stato(1) = GetMessaggio_frmStato(1, 1, "")
        Messagio_In_Stato(2) = GetMessaggio_frmStato(1, 2, "")
        Messagio_In_Stato(3) = GetMessaggio_frmStato(1, 3, "")
        Messagio_In_Stato(4) = GetMessaggio_frmStato(1, 4, "")
        Messagio_In_Stato(5) = GetMessaggio_frmStato(1, 5, "")
        Messagio_In_Stato(6) = GetMessaggio_frmStato(1, 6, "")
        Messagio_In_Stato(7) = GetMessaggio_frmStato(1, 7, "")
        Messagio_In_Stato(8) = GetMessaggio_frmStato(1, 8, "")
        Messagio_In_Stato(9) = GetMessaggio_frmStato(1, 9, "")
        ' Only the success message gets a trailing space appended.
        Messagio_In_Stato(Messaggio_TrasmissioneOk_Index) = GetMessaggio_frmStato(1, Messaggio_TrasmissioneOk_Index, " ")
        Messagio_In_Stato(ERRORE_Errore_in_ricezione_ENQ) = GetMessaggio_frmStato(1, ERRORE_Errore_in_ricezione_ENQ, "")
        Messagio_In_Stato(ERRORE_Errore_in_ricezione_ACK) = GetMessaggio_frmStato(1, ERRORE_Errore_in_ricezione_ACK, "")
        Messagio_In_Stato(ERRORE_Programmazione_interrotta_da_utente) = GetMessaggio_frmStato(1, ERRORE_Programmazione_interrotta_da_utente, "")
        Messagio_In_Stato(ERRORE_OperazioniConDeviceAusiliario) = GetMessaggio_frmStato(1, ERRORE_OperazioniConDeviceAusiliario, "")

        Messagio_In_Stato(ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati) = GetMessaggio_frmStato(1, ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati, "")
        Messagio_In_Stato(ERRORE_Indirizzo_di_scrittura_fuori_limiti) = GetMessaggio_frmStato(1, ERRORE_Indirizzo_di_scrittura_fuori_limiti, "")
        Messagio_In_Stato(ERRORE_Scrittura_dati_fallita) = GetMessaggio_frmStato(1, ERRORE_Scrittura_dati_fallita, "")
        Messagio_In_Stato(ERRORE_Time_Out_Nessun_Checksum_ricevuto) = GetMessaggio_frmStato(1, ERRORE_Time_Out_Nessun_Checksum_ricevuto, "")

        Messagio_In_Stato(ERRORE_Errore_di_Checksum) = GetMessaggio_frmStato(1, ERRORE_Errore_di_Checksum, "")
        Messagio_In_Stato(ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri) = GetMessaggio_frmStato(1, ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri, "")
        Messagio_In_Stato(Messaggio_ErroreApplicazione_Index) = GetMessaggio_frmStato(1, Messaggio_ErroreApplicazione_Index, "")
        Messagio_In_Stato(Messaggio_DisabilitazioneWren_Index) = GetMessaggio_frmStato(1, Messaggio_DisabilitazioneWren_Index, "")
        Messagio_In_Stato(Messaggio_ResetCan_Index) = GetMessaggio_frmStato(1, Messaggio_ResetCan_Index, "")
        Messagio_In_Stato(ERRORE_Timeout_Aspettando_key_on) = GetMessaggio_frmStato(1, ERRORE_Timeout_Aspettando_key_on, "")

        Messagio_In_Stato(ERRORE_Timeout_Aspettando_key_off) = GetMessaggio_frmStato(1, ERRORE_Timeout_Aspettando_key_off, "")
        Messagio_In_Stato(ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off) = GetMessaggio_frmStato(1, ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off, "")
        Messagio_In_Stato(Messaggio_AttesaAccensione_Index) = GetMessaggio_frmStato(1, Messaggio_AttesaAccensione_Index, "")
        Messagio_In_Stato(Messaggio_TempoRimastoAlloSpegnimento_Index) = GetMessaggio_frmStato(1, Messaggio_TempoRimastoAlloSpegnimento_Index, "")
        Messagio_In_Stato(Messaggio_DeviceSpento_Index) = GetMessaggio_frmStato(1, Messaggio_DeviceSpento_Index, "")
        Messagio_In_Stato(ERRORE_Trasmissione_Interrotta_per_errore_CAN) = GetMessaggio_frmStato(1, ERRORE_Trasmissione_Interrotta_per_errore_CAN, "")
        Messagio_In_Stato(ERRORE_Errore_Ricevuto_NACK) = GetMessaggio_frmStato(1, ERRORE_Errore_Ricevuto_NACK, "")
        Messagio_In_Stato(ERRORE_Errore_Imprevisto) = GetMessaggio_frmStato(1, ERRORE_Errore_Imprevisto, "")

        ' Stays at 30 on the direct path. The auxiliary path replaces it with the row's
        ' MaxShutDownTime.
        Dim DefaultMaxShutDownTime As Double = 30
        Dim TempoRimasto As TimeLeftType
        TempoRimasto.FieldContent = ""

        Dim FileBinarioNoExt As String = GetFileWithoutExt(FileBinario)
        Dim NomeCompletoFileDeviceTargetNoExt As String = GetFileWithoutExt(NomeCompletoFileDeviceTarget)


        ' Runs on the MemoryMap table before any of its rows are read below.
        CallControllaCampiSpegnimento(Tras_database, "MemoryMap")

        Dim singleDevicePropertiesName As String = ""
        Dim RollCallDevice As Boolean
        DeviceProperties.GetMainDevicePropertiesByDeviceFullName(_sharedData, _communication, _deviceNameList, _
                                                False, RollCallDevice, False, False, _
                                                Tras_database, DeviceIsEncrypted, _
                                                singleDevicePropertiesName, NomeCompletoFileDeviceTarget)

        ' A non-empty PWD3 is later passed as a Boolean to the word-address check and given to
        ' ApriMappa.
        PWD3 = _communication.ContenutoCampoGetPassSt(Tras_database)

        ' singleDevicePropertiesName, filled by the lookup above, is the key for DevIDVAR and for
        ' every _communication call in this method.
        Dim Protocol As Integer = _communication.DevIDVAR(singleDevicePropertiesName).CpVersion
        Dim CpstringStIPP As String = _communication.ContenutoCampoCsiFromOpenedDatabase(Tras_database)

        mytab0 = Tras_database.Tables("MemoryMap")

        ' Str(1) yields " 1", and the filter "CalibrationType= 1" is still valid. Rows come back
        ' sorted by Counter, so array positions follow the Counter order.
        Dim SelectedRecords() As DataRow = Tras_database.Tables("MemoryMap").Select("CalibrationType=" + Str(1), "Counter ASC")

        Dim Tabelle_programmabili_via_CAN() As DataRow = New DataRow() {}
        Dim Tabelle_programmabili_via_device_ausiliario() As DataRow = New DataRow() {}
        Dim Tabelle_esportabili() As DataRow = New DataRow() {}
        Dim Tabelle_editabili() As DataRow = New DataRow() {}

        ' Sorts the selected rows into four sets. Only the auxiliary-device set is used here.
        _sharedData.ricavaInsiemi_download_upload_editable_exportable(SelectedRecords, 1, _
                                                                    Tabelle_programmabili_via_CAN, _
                                                                    Tabelle_programmabili_via_device_ausiliario, _
                                                                    Tabelle_esportabili, _
                                                                    Tabelle_editabili)


        Dim LaVoceScelta As DataRow
        Dim LaVoceScelta2 As DataRow

        ' Row 0 always supplies the base address, and indice_tabella_dest picks the destination.
        ' An empty array or an index past its end raises IndexOutOfRangeException, and nothing in
        ' this method catches it.
        LaVoceScelta = Tabelle_programmabili_via_device_ausiliario(0)
        LaVoceScelta2 = Tabelle_programmabili_via_device_ausiliario(indice_tabella_dest)

        Dim StartTick As Long
        Dim UsaIndirizzoParola As Boolean

        ' ToDeviceVia 0 takes the direct path and 1 takes the auxiliary-device path. Any other
        ' value sends nothing and leaves ris False.
        If CInt(LaVoceScelta2("ToDeviceVia")) = 0 Then
            StartTick = System.Environment.TickCount()
            ' Retries the static-table start address for about 2000 ms of TickCount. At least one
            ' attempt is always made.
            Do
                address_inizio_tabella_base_letta = _communication.SCO_get_indirizzo_inizio_tab_statica(OfflineAddressing, singleDevicePropertiesName, False)
            Loop While Not address_inizio_tabella_base_letta.IsOK AndAlso ((System.Environment.TickCount() - StartTick) < 2000)
            If Not address_inizio_tabella_base_letta.IsOK Then
                _communication.MessaggioProblemaComunicazione(singleDevicePropertiesName, MenuDataSet, ErrorCode, "", False)
                GoTo Labelstop1
            End If


            ' The base address always comes from the first table row, whatever the destination.
            address_inizio_tabella_base = _communication.Get_XA_AMMStartAddress(OfflineAddressing, singleDevicePropertiesName, LaVoceScelta, "XA_AMMStartAddress" + suffissoflash)
            If Not address_inizio_tabella_base.IsOK Then
                _communication.MessaggioProblemaComunicazione(singleDevicePropertiesName, MenuDataSet, ErrorCode, _
                        EvneZa.VoceDiDatabaseMenu(MenuDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_FirstCalibration_Address", _languageCode, Nothing), False)
                GoTo Labelstop1
            End If

            ' Also fills address_parola_Start_Tabelle_selezionata. Its value matters only when the
            ' returned flag is True.
            UsaIndirizzoParola = _communication.GetParolaFlagDaIndirizzoAssolutoInizioTab1(LaVoceScelta2, _
                         singleDevicePropertiesName, EvneZa.ContenutoCampoStpp(CpstringStIPP), PWD3 <> "", address_parola_Start_Tabelle_selezionata)
            If UsaIndirizzoParola Then
                'dimensione massima di tutto il file !!!!!!!!!!!!!!!!

                If Not address_parola_Start_Tabelle_selezionata.IsOK Then
                    _communication.MessaggioProblemaComunicazione(singleDevicePropertiesName, MenuDataSet, ErrorCode, "", False)
                    GoTo Labelstop1
                End If


                ' This is the distance between the base table and the word start address. For
                ' example, base &H8000 and word start &H2000 give an offset of &H6000.
                numero_di_bytes_effettivamente_inviati_lungo_tutto_il_file = CLng(address_inizio_tabella_base.ReadOnlyAddressValue) - CLng(address_parola_Start_Tabelle_selezionata.ReadOnlyAddressValue)
            End If

            ' The file check comes after the address lookups, so a missing file is reported only
            ' once communication has succeeded.
            If IO.File.Exists(FileBinario) = False Then
                Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 200, New String() {" '" + FileBinario + "' "})
                GoTo Labelstop1
            End If

            ' For the first table, the base address already fetched is reused instead of being
            ' read again.
            If indice_tabella_dest = 0 Then       'la prima 
                address_inizio_tabella_dest = address_inizio_tabella_base
            Else
                address_inizio_tabella_dest = _communication.Get_XA_AMMStartAddress(OfflineAddressing, singleDevicePropertiesName, LaVoceScelta2, "XA_AMMStartAddress" + suffissoflash)
                If Not address_inizio_tabella_dest.IsOK Then
                    _communication.MessaggioProblemaComunicazione(singleDevicePropertiesName, MenuDataSet, ErrorCode, _
                      EvneZa.VoceDiDatabaseMenu(MenuDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_SelectedCalibration_Address", _languageCode, Nothing), False)
                    GoTo Labelstop1
                End If
            End If


            ' With word addressing, the RAM start is the destination minus the offset. For
            ' example, destination &H9000 minus &H6000 gives &H3000. When the destination lies
            ' below the offset, or word addressing is off, the RAM address is reset through
            ' Initialize.
            If UsaIndirizzoParola Then
                If address_inizio_tabella_dest.ReadOnlyAddressValue >= numero_di_bytes_effettivamente_inviati_lungo_tutto_il_file Then
                    Fase1_Address_Inizio_memorizzazione_inRam.SetAddress(address_inizio_tabella_dest.ReadOnlyAddressValue - numero_di_bytes_effettivamente_inviati_lungo_tutto_il_file)

                Else
                    Fase1_Address_Inizio_memorizzazione_inRam.Initialize()

                End If
            Else
                Fase1_Address_Inizio_memorizzazione_inRam.Initialize()
            End If

            ' The length is resolved from the start, stop and size fields of the destination row,
            ' all carrying the flash suffix.
            If _communication.GetLunghezzaTabella(OfflineAddressing, LaVoceScelta2, singleDevicePropertiesName, "XA_AMMStartAddress" + suffissoflash, "XA_AMMStopAddress" + suffissoflash, "XAV_SizeValue" + suffissoflash, Fase1_Lunghezza_tabelle_da_programmare) = False Then
                _communication.MessaggioProblemaComunicazione(singleDevicePropertiesName, MenuDataSet, ErrorCode, _
                    EvneZa.VoceDiDatabaseMenu(MenuDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_CalibrationSize", _languageCode, Nothing), False)
                GoTo Labelstop1
            End If

            ' A zero or negative length is shown to the user through message 89, with the value as
            ' its argument.
            If Fase1_Lunghezza_tabelle_da_programmare <= 0 Then
                Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 89, New String() {Str(Fase1_Lunghezza_tabelle_da_programmare)})
                GoTo Labelstop1
            End If

            ' Gives the write page length for SendMapFromPCToECU. useMemoryLimits is passed along
            ' with it.
            MSLunghezzaPacchettiScrittura = _communication.PageSizeFromOpenedDatabase(LaVoceScelta2, suffissoflash, useMemoryLimits)

            ' ApriMappa takes a one-based table number, so destination index 0 opens map 1.
            If _communication.ApriMappa(singleDevicePropertiesName, PWD3, indice_tabella_dest + 1, OfflineAddressing) = False Then
                _communication.MessaggioProblemaComunicazione(singleDevicePropertiesName, MenuDataSet, ErrorCode, _
                   EvneZa.VoceDiDatabaseMenu(MenuDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_ReadableCalibration", _languageCode, Nothing), False)
                GoTo Labelstop1
            End If

            ' The pause after each ACK is read from the same destination row just before the send.
            mSecPause_after_ACK = _communication.ByteUpdateDelayFromOpenedDatabase(LaVoceScelta2, suffissoflash)
            ris = SendMapFromPCToECU(owner, FileBinario, singleDevicePropertiesName, _
                                       address_inizio_tabella_dest, Fase1_Lunghezza_tabelle_da_programmare, _
                                       Fase1_Address_Inizio_memorizzazione_inRam, MSLunghezzaPacchettiScrittura, _
                                       mSecPause_after_ACK, useMemoryLimits, Protocol, PROGRAMMER_ID)
        Else
            'ToDeviceVia Device ausiliario
            If Val(LaVoceScelta2("ToDeviceVia")) = 1 Then

                ' Each optional column is read only if the MemoryMap table has it, and a neutral
                ' default is used otherwise. This lets databases without these columns still reach
                ' the send.
                If mytab0.Columns.Contains("SendStartAddressAndSize") Then
                    SendS_Address_size = CInt(LaVoceScelta2("SendStartAddressAndSize"))
                Else
                    SendS_Address_size = 0
                End If
                If mytab0.Columns.Contains("SendSizeAfterACK") Then
                    SendS_Size_after_ACK = CInt(LaVoceScelta2("SendSizeAfterACK"))
                Else
                    SendS_Size_after_ACK = 0
                End If
                If mytab0.Columns.Contains("SendStartAddressAndSizeAfterACK") Then
                    SendS_Address_size_after_ACK = CInt(LaVoceScelta2("SendStartAddressAndSizeAfterACK"))
                Else
                    SendS_Address_size_after_ACK = 0
                End If
                If mytab0.Columns.Contains("FWSelectorChar") Then
                    FWSelector_char = LaVoceScelta2("FWSelectorChar")
                Else
                    FWSelector_char = ""
                End If
                If mytab0.Columns.Contains("TestIdDevice") Then
                    TestIdDevice = LaVoceScelta2("TestIdDevice")
                Else
                    TestIdDevice = False
                End If
                ' The packet interval value goes into the same variable used as the page length on
                ' the direct path. If the column is missing it is first added to the database with
                ' default "750" and then read back from the row.
                If mytab0.Columns.Contains("PacketPacketuSecInterval") Then
                    MSLunghezzaPacchettiScrittura = Val(LaVoceScelta2("PacketPacketuSecInterval"))
                Else
                    ELVENODbModule.check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, mytab0.TableName _
                                                       , "PacketPacketuSecInterval", 4, 0, "750")
                    MSLunghezzaPacchettiScrittura = Val(LaVoceScelta2("PacketPacketuSecInterval"))
                End If

                Dim Aux As New AddressS
                Dim LunghezzaAux As Integer
                ' Converts the row's flash start field into an absolute address. That address
                ' becomes the base passed to the client send.
                Aux = _communication.IndirizzoSToAssoluto(OfflineAddressing, singleDevicePropertiesName, "", "", LaVoceScelta2 _
                                                      , "XA_FlashStartAddress", LunghezzaAux)
                If Aux.IsOK = False Then
                    _communication.MessaggioProblemaComunicazione(singleDevicePropertiesName, MenuDataSet, ErrorCode, _
                      EvneZa.VoceDiDatabaseMenu(MenuDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_SelectedCalibration_Address", _languageCode, Nothing), False)
                    GoTo Labelstop1
                Else

                    ' Loads the shutdown limit and the field plus two gain/offset pairs that the
                    ' client send uses for its remaining-time display.
                    DefaultMaxShutDownTime = Val(LaVoceScelta2("MaxShutDownTime"))
                    TempoRimasto.FieldContent = LaVoceScelta2("XA_ShutDownTimeAddress")
                    TempoRimasto.G1 = Val(LaVoceScelta2("G1ScalingShutDownTime"))
                    TempoRimasto.O1 = Val(LaVoceScelta2("O1ScalingShutDownTime"))
                    TempoRimasto.G2 = Val(LaVoceScelta2("G2ScalingShutDownTime"))
                    TempoRimasto.O2 = Val(LaVoceScelta2("O2ScalingShutDownTime"))

                    If mytab0.Columns.Contains("mSecPauseAfterACK") Then
                        mSecPause_after_ACK = Val(LaVoceScelta2("mSecPauseAfterACK"))
                    Else
                        mSecPause_after_ACK = 0
                    End If

                    Dim TimeOutToCheckSum As Integer
                    If mytab0.Columns.Contains("TimeOutToCheckSum") Then
                        TimeOutToCheckSum = Val(LaVoceScelta2("TimeOutToCheckSum"))
                    Else
                        ' With no TimeOutToCheckSum column, the checksum wait defaults to 5000.
                        TimeOutToCheckSum = 5000
                    End If
                    Dim ManualOffOn As Boolean

                    If mytab0.Columns.Contains("ManualOffOn") Then
                        ManualOffOn = LaVoceScelta2("ManualOffOn")
                    Else
                        ManualOffOn = False
                    End If
                    Dim UserComment As String = ""

                    Dim FirstBurned As Integer
                    Dim LastBurned As Integer

                    Dim AllowRetry As Boolean

                    Dim files_name As String = ""

                    If mytab0.Columns.Contains("AllowRetry") Then
                        AllowRetry = LaVoceScelta2("AllowRetry")
                    Else
                        AllowRetry = False
                    End If

                    ' -1 is the starting value for FirstBurned and LastBurned, both passed into
                    ' the client send.
                    FirstBurned = -1
                    LastBurned = -1

                    Dim length As Integer

                    If IO.File.Exists(FileBinario) = False Then
                        Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 200, New String() {" '" + FileBinario + "' "})
                        GoTo Labelstop1
                    End If
                    MemoryBytes = IO.File.ReadAllBytes(FileBinario)
                    length = MemoryBytes.Length
                    ' An odd-length file is padded with one zero byte to an even length. ReDim
                    ' Preserve with upper bound length adds exactly one element, so 1001 bytes
                    ' become 1002 with the last byte 0. An empty file stays empty.
                    If (length Mod 2) = 1 Then
                        ReDim Preserve MemoryBytes(length)
                        MemoryBytes(length) = 0
                    End If


                    ' Both texts start with the MsgStato entries MSG190 and MSG191, followed by a
                    ' space and the file name without extension.
                    files_name = GetMessaggio_frmStato(1, 90, " ") + NomeCompletoFileDeviceTargetNoExt
                    UserComment = GetMessaggio_frmStato(1, 91, " ") + FileBinarioNoExt

                    Dim offline_reset_address_M_index_field As String = ""
                    Dim offline_reset_address_content_D_ As ULong


                    Fase1_qui1 = False

                    LeggiParametriReset(Tras_database, ResetParams)
                    _communication.GetOfflineAddressFromContent(_communication.DevIDVAR(singleDevicePropertiesName).ElfOriented _
                                                            , ResetParams.Command_Generic_Address_Content _
                                                            , offline_reset_address_M_index_field _
                                                            , offline_reset_address_content_D_ _
                                                            , -1)

                    ' The flag is True when the reset content maps to a non-empty offline field
                    ' name.
                    Fase1_qui1 = offline_reset_address_M_index_field <> "" And offline_reset_address_content_D_ >= 0


                    ' A return value of 1 means the client lock was taken. Any other value skips
                    ' the send and leaves ris False.
                    If _communication.SCO_Client_LockForMe() = 1 Then

                        ' Saves the value before the call so a change made through the
                        ' TestIdDevice argument can be detected afterwards.
                        Dim TestIdDeviceIniziale As Boolean = TestIdDevice

                        ris = Client_SendFirmwareAndMapFromPCToECU(owner, MemoryBytes, NomeCompletoFileDeviceTargetNoExt, files_name, UserComment, _
                                                         Fase1_qui1, ResetParams, DefaultMaxShutDownTime, TempoRimasto, LastBurned, _
                                                         Aux.ReadOnlyAddressValue, _
                                             FirstBurned, FWSelector_char, singleDevicePropertiesName, SendS_Address_size, SendS_Size_after_ACK, SendS_Address_size_after_ACK, TestIdDevice, Protocol, MSLunghezzaPacchettiScrittura, mSecPause_after_ACK, FileModule.GetFileWithoutExt(FileBinario), "", CodiceInterfacciaCan, PROGRAMMER_ID, SerialeECU, Not_RollCallDevice_ID, Not_RollCallDevice_Message, AllowRetry, _
                                             Messagio_In_Stato, TimeOutToCheckSum, ManualOffOn, istruzioni, DeviceNameAux, 0)

                        If ris Then
                            ' The new value is reported to the caller only when the send succeeded
                            ' and the flag actually changed.
                            If TestIdDeviceIniziale <> TestIdDevice Then
                                TestIdDeviceModificato = True
                                NuovoValoreTestIddevice = TestIdDevice
                            End If
                            ris = True
                        End If

                        ' The lock is released only inside the branch that acquired it.
                        _communication.SCO_Client_UnLockForMe()
                    End If
                End If
            End If
        End If


        ' Temporary files ending in .TMP, in any letter case, are deleted after an attempt that
        ' reached this point. Paths that jump straight to Labelstop1 skip this deletion.
        If UCase(FileBinario).EndsWith(".TMP") Then
            If IO.File.Exists(FileBinario) Then
                Kill(FileBinario)
            End If
        End If


Labelstop1:
        Return ris

    End Function

    ''' <summary>
    ''' Builds the key "MSG" + IDTit + IDMsg and looks it up in the MsgStato section for the current
    ''' language. For example, (1, 24) gives "MSG124". A missing entry gives "-", and any extra text
    ''' is appended after it.
    ''' </summary>
    Public Function GetMessaggio_frmStato(ByVal IDTit As Short, ByVal IDMsg As Short, ByVal TestoAggiuntivo As String) As String
        Dim Dummy As String
        Dim sME As String = ""

        Dim Menustring As String
        Dummy = GetMenuItem(MessageDataSet _
                 , "MsgStato", _languageCode, "MSG" + (IDTit).ToString("#0") + IDMsg.ToString("#0") _
                 , "", Nothing, False)

        If Dummy <> "" Then
            Menustring = Dummy
        Else
            Menustring = "-"
        End If

        If TestoAggiuntivo <> "" Then Menustring += TestoAggiuntivo
        GetMessaggio_frmStato = Menustring
    End Function


    ''' <summary>
    ''' In APPEND mode the new text goes after the existing text on a new line. Any other mode
    ''' replaces the label text. Refresh repaints the label at once, so the status shows during long
    ''' work on the UI thread.
    ''' </summary>
    Public Sub Gestione_frmStato(ByVal TestoStato As Label, ByRef Modo As String, ByRef Testoin As String)
        Dim testosend As String = Testoin
        If Modo = "APPEND" Then
            testosend = TestoStato.Text & vbCrLf & testosend
        End If

        TestoStato.Text = testosend
        TestoStato.Refresh()
    End Sub

End Class
