' Builds a device programming output file for CAN transfer and launches the external programming
' tool. Salva_NK gets the output name from the user or the caller, then reads bit rates, header
' values and one MemoryMap flash region from the passed DataSet. It also collects a serial number
' range and hands everything to ChiamaBinGen, which fills an integer parameter array for the
' generator DLL and interprets its return code. ValidazioneCounterMemoryMap renumbers MemoryMap
' rows before the region is picked. LanciaPseudoProgrammerOAltro starts either the
' registry-configured pseudo-programmer or a configured external application, and
' PseudoProgrammerIsRunning looks for that program's window.
Option Strict Off
Option Explicit On

Imports CalneZa

Partial Public Class Programming
    Implements IDisposable

#Region "CAN programming features"

    ''' <summary>
    ''' Returns True only when the generator succeeds; every dialog cancel or missing table returns
    ''' False early. On success NomeFinaleImposto receives the written file name, and Protetto
    ''' receives the generator's protection flag.
    ''' </summary>
    Public Function Salva_NK(ByVal ownerform As Form, ByVal DaLineaDiComando As Boolean, ByVal SerialNumber_DaEsterno As Integer, ByVal Tras_database As DataSet, _
    ByVal DeviceIsEncrypted As Boolean, ByVal NomeCompletoFileDeviceTarget As String, ByVal Nomefile_bin_Dati As String, _
    ByVal Percorso_Originale As String, ByVal File_Originale As String, _
    ByVal Estensione_Originale As String, ByVal ChiaveTitolo As String, ByRef NomeFinaleImposto As String, _
    ByRef Protetto As Boolean, ByVal SerialRequest As Boolean, _
    ByVal indice_selezionato_da_lista_DestTab As Integer, ByVal CRP_output_is_ignored As Integer, _
    Optional ByVal ForcedIP As String = "") As Boolean

        Dim VisualizePath As String

        Dim DialogRes As MsgBoxResult

        Dim FinalFilename As String = ""
        Dim versione_binario As Boolean
        Dim ProseguiSalvataggio As Boolean

        Salva_NK = False

        ' Everything is upper-cased so the extension and ID comparisons below are
        ' case-insensitive. NomeFinaleImposto is ByRef, so the caller's value comes back
        ' upper-cased too.
        Nomefile_bin_Dati = UCase(Nomefile_bin_Dati)
        Percorso_Originale = UCase(Percorso_Originale)
        File_Originale = UCase(File_Originale)
        Estensione_Originale = UCase(Estensione_Originale)
        ChiaveTitolo = UCase(ChiaveTitolo)
        NomeFinaleImposto = UCase(NomeFinaleImposto)

        'SALVATAGGIO FILE USCITA

        Select Case ("." & Estensione_Originale)
            ' The X variants map onto their base extension, so TABX is looked up in MemoryMap as
            ' TAB.
            Case ".TABX" : Estensione_Originale = Replace(".TAB", ".", "")
            Case ".LRNX" : Estensione_Originale = Replace(".LRN", ".", "")
            Case ".ECFX" : Estensione_Originale = Replace(".ECF", ".", "")
        End Select

        'Determino se posso usare il GEN dll_avanzata per la generazione del binario
        'in caso di programmazione via linea seriale
        Dim MyRicercaGenV_con_dllsAvanzate As Boolean
        ' Checks the generator DLL in the system directory for the two dongle entry points.
        ' Without them, dongleContainKeys is never called and only IsGoodInterface can select the
        ' CPT view.
        MyRicercaGenV_con_dllsAvanzate = False
        If IO.File.Exists(GetSystemDirectoryVB() & "\bingen.dll") Then
            MyRicercaGenV_con_dllsAvanzate = FunctionExists_in_DLL("bingen.dll", "dongleIsConnected") And _
                                             FunctionExists_in_DLL("bingen.dll", "dongleContainKeys")

        End If
        'Richiedi il nome del file di uscita se non è deciso dalla procedura di gestione db rules
        If NomeFinaleImposto = "" Then
            ' Only runs when the caller did not impose a name. Answering No to the overwrite
            ' prompt shows the save dialog again, Yes keeps the chosen name, and Cancel or closing
            ' the dialog aborts the save.
            ProseguiSalvataggio = False

            Do 'Loop
                ' The CPT view is used when an interface or a keyed dongle is present and CRP
                ' output is not ignored. In every other case the HDR view is used.
                If ((IsGoodInterface() = 1 Or (MyRicercaGenV_con_dllsAvanzate AndAlso dongleContainKeys() = 1)) And CRP_output_is_ignored = 0) Then
                    VisualizePath = "CPT"
                Else
                    VisualizePath = "HDR"
                End If
                'Visualizzazione filedialog personalizzato completo
                If SalvaFile(ownerform, FinalFilename, determina_titolo_filedialog(ChiaveTitolo, "STANDARD_SAVE"), File_Originale, VisualizePath, "", Percorso_Originale, False) = False Then
                    ProseguiSalvataggio = False
                    Exit Do
                End If
                If IO.File.Exists(FinalFilename) Then
                    Dim messaggiox(0) As String
                    messaggiox(0) = vbLf & FinalFilename

                    DialogRes = Filtered_Gestione_MsgBox(ownerform, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.DefaultButton2, Messaggio_ResetCan_Index, messaggiox)

                    If DialogRes = MsgBoxResult.Yes Then
                        'Overwrite
                        ProseguiSalvataggio = True
                        Exit Do
                    ElseIf DialogRes = MsgBoxResult.Cancel Then
                        ProseguiSalvataggio = False
                        Exit Do
                    End If
                Else
                    'File inesistente: non bisogna chiedere di overwrite
                    ProseguiSalvataggio = True
                    Exit Do
                End If
                'loop again
            Loop

        Else
            ProseguiSalvataggio = True
            FinalFilename = NomeFinaleImposto
        End If

        ' From here on FinalFilename holds either the user's choice or the imposed name.
        If Not ProseguiSalvataggio Then Exit Function

        ' NOME PERCORSO USCITA GENERATORE NK
        '--------------------------------------
        Dim NomeDevice As String = "" 'AUTO_DETERMINED_TARGET_DEVICE --> nome programmatore prefisso
        ' Fills NomeDevice, which is then used as the key into _communication.DevIDVAR for the CAN
        ' IDs read below and in ChiamaBinGen.
        DeviceProperties.GetMainDevicePropertiesByDeviceFullName(_sharedData, _communication, _deviceNameList, False, versione_binario, False, False, Tras_database, DeviceIsEncrypted, NomeDevice, NomeCompletoFileDeviceTarget)

        '----------ricerca variabili interessate
        Dim CommunicationLineSettings_rw As DataTable
        CommunicationLineSettings_rw = Tras_database.Tables("CommunicationLineSettings")
        ' An empty settings table shows message 191 with the table name and returns False. The
        ' same pattern guards PrgProgrammerHeader and MemoryMap.
        If CommunicationLineSettings_rw.Rows.Count = 0 Then
            Dim Messaggi(0) As String
            Messaggi(0) = " (CommunicationLineSettings)"
            DialogRes = Filtered_Gestione_MsgBox(ownerform, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 191, Messaggi)
            Exit Function
        End If

        Dim bitrate_kernel As Integer
        Dim bitrate_App As Integer

        bitrate_App = CType(CommunicationLineSettings_rw.Rows(0)("BitRate"), Integer)
        ' The kernel bit rate defaults to the application bit rate and is only overridden when the
        ' optional BitRate_Kernel column exists. Only row 0 of the table is read.
        bitrate_kernel = bitrate_App
        If CommunicationLineSettings_rw.Columns.Contains("BitRate_Kernel") Then
            bitrate_kernel = CType(CommunicationLineSettings_rw.Rows(0)("BitRate_Kernel"), Integer)
        End If

        '----------ricerca variabili interessate
        Dim PrgProgrammerHeader_rw As DataTable = Tras_database.Tables("PrgProgrammerHeader")

        If PrgProgrammerHeader_rw.Rows.Count = 0 Then
            Dim Messaggi(0) As String
            Messaggi(0) = " (PrgProgrammerHeader)"
            DialogRes = Filtered_Gestione_MsgBox(ownerform, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 191, Messaggi)
            Exit Function
        End If

        '--------------dichiarazioni variabili lette

        With PrgProgrammerHeader_rw.Rows(0)

            Dim App_ID As Integer
            Dim ProtocolType As Byte
            Dim KernelID As Integer
            Dim frameDELAY As Integer
            Dim ecuinfo As String

            ' The application ID comes from the device's communication settings, not from the
            ' header row. The other values come from the header row.
            App_ID = _communication.DevIDVAR(NomeDevice).AskBaseCANId_Application_IDEFI
            ProtocolType = CByte(Val(.Item("PhysicalLayer")))
            KernelID = CInt(Val(.Item("KernelID")))
            frameDELAY = CInt(.Item("FrameDelay"))
            ecuinfo = .Item("EcuInfo")

            Dim MemoryMap_rw As DataTable = Tras_database.Tables("MemoryMap")
            ' At least one MemoryMap row must have ToDeviceVia 2, whatever the extension.
            If MemoryMap_rw.Select("ToDeviceVia=" & Str(CByte(2))).Length = 0 Then
                Dim Messaggi(0) As String
                Messaggi(0) = " (MemoryMap)"
                DialogRes = Filtered_Gestione_MsgBox(ownerform, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 191, Messaggi)
                Exit Function
            End If

            Dim internal_counter As Integer
            ' For TAB files the list index picks which matching row to use. An index of 0 gives
            ' counter 1, the first row. An index of -1 (nothing selected) gives 0, which is
            ' clamped to 1. Other extensions always use the first match.
            If UCase(Estensione_Originale) = Replace(".TAB", ".", "") Then
                internal_counter = indice_selezionato_da_lista_DestTab + 1
                If internal_counter < 1 Then
                    internal_counter = 1
                End If

            Else
                internal_counter = 1
            End If

            ' Counters are normalised before the Select, so rows come back in table order with
            ' consistent numbering.
            ValidazioneCounterMemoryMap(Tras_database)

            Dim rows_da_selezionare() As DataRow = {}
            ' TAB rows are matched by ID only. Other extensions also require ToDeviceVia 2.
            If UCase(Estensione_Originale) = Replace(".TAB", ".", "") Then
                'recupero start e size da
                rows_da_selezionare = MemoryMap_rw.Select("ID='" & Estensione_Originale & "'")
            Else
                rows_da_selezionare = MemoryMap_rw.Select("ID='" & Estensione_Originale & "' AND ToDeviceVia=" & Str(CByte(2)))
            End If
            ' Too few matching rows shows message 192 with the ID. For example, an index of 2
            ' needs at least three TAB rows.
            If rows_da_selezionare.Length < internal_counter Then
                Dim Messaggi(0) As String
                Messaggi(0) = " ID=" & Estensione_Originale
                DialogRes = Filtered_Gestione_MsgBox(ownerform, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 192, Messaggi)
                Exit Function
            End If

            ' internal_counter is 1-based, so the row at internal_counter - 1 supplies the flash
            ' start and size.
            Dim FlashCodeStart As Integer = CInt(rows_da_selezionare(internal_counter - 1).Item("FlashCodeStart"))
            Dim FlashCodeSize As Integer = CInt(rows_da_selezionare(internal_counter - 1).Item("FlashCodeSize"))

            Dim SerialNumberStart As Integer
            Dim SerialNumberEnd As Integer
            ' From the command line, a single serial number is used as both start and end.
            If DaLineaDiComando Then
                SerialNumberStart = SerialNumber_DaEsterno
                SerialNumberEnd = SerialNumber_DaEsterno
            Else

                ' Serials are asked for when no name was imposed, when the caller requests them,
                ' or when the data file is empty. Otherwise both start and end stay 0.
                If ((NomeFinaleImposto = "") Or SerialRequest Or (FileLen(Nomefile_bin_Dati) = 0)) Then

                    Dim messaggiox() As String = {}
                    Dim InputSn As String
                    Dim Annullamento As Boolean

                    ' With data present, one prompt is shown, prefilled with the last start used.
                    If FileLen(Nomefile_bin_Dati) > 0 Then
                        InputSn = Filtered_Gestione_InputBox(ownerform, MessageDataSet, MenuDataSet, _languageCode, ERRORE_Indirizzo_di_scrittura_fuori_limiti, messaggiox, Trim(Str(LastSerialNumberStart)), "0123456789", Annullamento, False)
                    Else
                        ' With an empty data file, the prompt starts at 1 and repeats until a
                        ' whole number of at least 1 is entered. Non-numeric input counts as 0.
                        LastSerialNumberStart = 1
                        Dim ValoreSn As Integer = 0
                        Do
                            InputSn = Filtered_Gestione_InputBox(ownerform, MessageDataSet, MenuDataSet, _languageCode, ERRORE_Time_Out_Nessun_Checksum_ricevuto, messaggiox, Trim(Str(LastSerialNumberStart)), "0123456789", Annullamento, False)
                            If Annullamento Then
                                Exit Function
                            End If
                            If Not Integer.TryParse(InputSn, ValoreSn) Then
                                ' is not integer
                                ValoreSn = 0
                            End If
                        Loop While ValoreSn < 1
                    End If

                    If Annullamento Then Exit Function

                    SerialNumberStart = CInt(Val(InputSn))
                    ' Kept in a field so the next save proposes the same start.
                    LastSerialNumberStart = SerialNumberStart

                    ' The end prompt repeats until the end is at least the start. For example,
                    ' start 5 with 3 entered asks again, and 8 gives the range 5 to 8. An empty
                    ' entry is read as 0, so it also asks again. With an empty data file the range
                    ' is a single serial.
                    If FileLen(Nomefile_bin_Dati) > 0 And SerialNumberStart > 0 Then

                        Do 'Loop
                            Dim messaggiFine() As String = {}
                            InputSn = Filtered_Gestione_InputBox(ownerform, MessageDataSet, MenuDataSet, _languageCode, ERRORE_Scrittura_dati_fallita, messaggiFine, Trim(Str(SerialNumberStart)), "0123456789", Annullamento, False)
                            If Annullamento Then Exit Function
                        Loop While Val(InputSn) < SerialNumberStart
                        SerialNumberEnd = CInt(Val(InputSn))
                    Else
                        SerialNumberEnd = SerialNumberStart
                    End If

                Else
                    ' nessun serial number in scrittura
                    SerialNumberStart = 0
                    SerialNumberEnd = 0
                End If
            End If

            ' FinalFilename goes in ByRef. Only on success is it copied back to the caller.
            If ChiamaBinGen(ownerform, NomeDevice, App_ID, ProtocolType, KernelID, bitrate_kernel, bitrate_App, frameDELAY, ecuinfo, FlashCodeStart, FlashCodeSize, Nomefile_bin_Dati, FinalFilename, SerialNumberStart, SerialNumberEnd, Protetto, CRP_output_is_ignored, "") Then
                NomeFinaleImposto = FinalFilename
                Salva_NK = True
            End If
        End With

    End Function

    ''' <summary>
    ''' Packs the arguments into an integer array in a fixed slot order and calls the generator.
    ''' Returns True only when the generator returns 0. On any failure the output name is cleared
    ''' and Protetto is set to False.
    ''' </summary>
    Function ChiamaBinGen(ByVal owner As Form, _
                          ByVal devicename As String, _
                          ByVal appid As Integer, _
                          ByVal ProtocolType As Byte, _
                          ByVal KernelID As Integer, _
                          ByVal BitRate_Kernel As Integer, _
                          ByVal BitRate_App As Integer, _
                          ByVal FrameDelay As Integer, _
                          ByVal EcuInfo As String, _
                          ByVal FlashCodeStart As Integer, _
                          ByVal FlashCodeSize As Integer, _
                          ByVal Nomefile_bin_Dati As String, _
                          ByRef FilenameOutput As String, _
                          ByVal SerialNumberStart As Integer, _
                          ByVal SerialNumberEnd As Integer, _
                          ByRef Protetto As Boolean, _
                          ByVal CRP_output_is_ignored As Integer, _
                          Optional ByVal ForcedIP As String = "") As Boolean

        Dim esito As Short
        ' Starts at 128. Protetto becomes True only if the generator sets this byte to exactly 1.
        Dim genv_out_byte As Byte = 128
        Dim BinGen_Parameters(ERRORE_OperazioniConDeviceAusiliario - 1) As Integer

        BinGen_Parameters(0) = appid
        BinGen_Parameters(1) = ProtocolType
        BinGen_Parameters(2) = KernelID
        BinGen_Parameters(3) = BitRate_Kernel
        BinGen_Parameters(4) = FrameDelay
        BinGen_Parameters(5) = FlashCodeSize
        BinGen_Parameters(6) = FlashCodeStart
        BinGen_Parameters(7) = SerialNumberStart
        BinGen_Parameters(8) = SerialNumberEnd
        ' The CAN request and answer IDs for application and kernel come from the device's
        ' settings entry, keyed by devicename.
        BinGen_Parameters(9) = _communication.DevIDVAR(devicename).DB_AskBaseCANId_Application
        BinGen_Parameters(Messaggio_TrasmissioneOk_Index) = _communication.DevIDVAR(devicename).DB_AnswerBaseCANId_Application
        BinGen_Parameters(ERRORE_Errore_in_ricezione_ENQ) = _communication.DevIDVAR(devicename).DB_AskBaseCANId_Kernel
        BinGen_Parameters(ERRORE_Errore_in_ricezione_ACK) = _communication.DevIDVAR(devicename).DB_AnswerBaseCANId_Kernel

        ' This slot is filled for both generator entry points.
        BinGen_Parameters(ERRORE_Programmazione_interrotta_da_utente) = CRP_output_is_ignored


        Dim EcuInfo_String As String
        Dim Nomefile_bin_Dati_String As String
        Dim FilenameOutput_String As String


        EcuInfo_String = EcuInfo
        Nomefile_bin_Dati_String = Nomefile_bin_Dati
        ' Copies of the strings are passed, and on success the caller gets whatever the output
        ' copy holds after the call.
        FilenameOutput_String = FilenameOutput

        'la chiamata differenziata è necessaria per permettere il funzionamento corretto
        'anche con versioni vecchie del gen senza la funzione binaryGeneratorV2
        If FunctionExists_in_DLL("bingen.dll", "binaryGeneratorV2") Then
            ' The newer entry point takes a longer array, so it is grown with Preserve. The two
            ' slots just past the original length carry the extended-ID flags, 1 or 0, for
            ' application and kernel.
            ReDim Preserve BinGen_Parameters(ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati - 1)
            If _communication.DevIDVAR(devicename).App_Extended_CAN_Id_Flag Then
                BinGen_Parameters(ERRORE_OperazioniConDeviceAusiliario) = 1
            Else
                BinGen_Parameters(ERRORE_OperazioniConDeviceAusiliario) = 0
            End If
            If _communication.DevIDVAR(devicename).Kernel_Extended_CAN_Id_Flag Then
                BinGen_Parameters(ERRORE_OperazioniConDeviceAusiliario + 1) = 1
            Else
                BinGen_Parameters(ERRORE_OperazioniConDeviceAusiliario + 1) = 0
            End If
            Try
                ' The array length is passed together with its first element. Any exception is
                ' turned into the -1 code.
                esito = binaryGeneratorV2(BinGen_Parameters.Length, BinGen_Parameters(0), EcuInfo_String, Nomefile_bin_Dati_String, FilenameOutput_String, genv_out_byte)
            Catch ex As Exception
                esito = -1
            End Try
        Else
            Try
                esito = BinaryGenerator(BinGen_Parameters(0), EcuInfo_String, Nomefile_bin_Dati_String, FilenameOutput_String, genv_out_byte)
            Catch ex As Exception
                esito = -1
            End Try
        End If

        If esito = -1 Then

            FilenameOutput = ""
            Protetto = False
            ChiamaBinGen = False

            ' Here esito is -1, so message index 200 + -1 = 199 is shown from the message table.
            Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, CShort(200 + esito), Nothing)

        ElseIf esito = 0 Then

            FilenameOutput = FilenameOutput_String
            Protetto = CBool(genv_out_byte = 1)
            ChiamaBinGen = True

        Else
            FilenameOutput = ""
            Protetto = False
            ChiamaBinGen = False
            ' A 256-space buffer is handed to the generator, which fills it with the text for this
            ' error code. That text is then shown as-is.
            Dim msgbuffer As String = Space(256)
            BinaryGeneratorGetErrorMsg(esito, msgbuffer, 256)
            Filtered_Gestione_MsgBox(owner, msgbuffer, MsgBoxStyle.Exclamation, My.Application.Info.Title)

        End If

    End Function

#End Region


    ''' <summary>
    ''' True only when both registry values exist and a window with that class and name is found.
    ''' </summary>
    Function PseudoProgrammerIsRunning() As Boolean
        PseudoProgrammerIsRunning = False


        Dim winclass As String
        Dim winname As String
        winclass = GetPseudoProgrammerRegistryValue("Class")
        winname = GetPseudoProgrammerRegistryValue("WinName")
        If winclass IsNot Nothing And winname IsNot Nothing Then
            If IsWindow(FindProcessByWindowName(winclass, winname, True)) = 1 Then
                PseudoProgrammerIsRunning = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Ensures MemoryMap has a Counter column, then makes the counters run 1..n in their existing
    ''' sort order. Null counters first get their row position + 1. For example, counters 3, null, 7
    ''' become 3, 2, 7, then sort to 2, 3, 7 and are renumbered 1, 2, 3. Duplicates are split: 1, 1
    ''' becomes 1, 2.
    ''' </summary>
    Sub ValidazioneCounterMemoryMap(ByVal Tras_database As DataSet)
        check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, "MemoryMap", "Counter", MyOLeDbTypeColumnSchema.OleDbType_Integer, 0, Nothing)
        Dim ind As Integer
        Dim s_rows() As DataRow
        For ind = 0 To Tras_database.Tables("MemoryMap").Rows.Count - 1
            With Tras_database.Tables("MemoryMap").Rows(ind)
                If IsDBNull(.Item("Counter")) Then
                    .Item("Counter") = ind + 1
                End If
            End With
        Next
        ' RIORDINA
        s_rows = Tras_database.Tables("MemoryMap").Select("", "Counter ASC")
        For ind = 0 To s_rows.Length - 1
            If CInt(s_rows(ind).Item("Counter")) <> ind + 1 Then
                s_rows(ind).Item("Counter") = ind + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns 1 unless a process is actually started, in which case it returns
    ''' ProgramExecProcess's result. If the pseudo-programmer's window is already open, or its
    ''' executable file is missing, nothing is launched.
    ''' </summary>
    Function LanciaPseudoProgrammerOAltro(owner As Form, FileFinale As String, FileFinaleBinario As String, enviro() As CommonModuleAC.KeyValue, Programmer_id As Integer, ProtocolType As Integer, ForcedIP As String) As Integer
        Dim clientIP As String = ""
        Dim parameters_extra_app_command As String = ""
        LanciaPseudoProgrammerOAltro = 1
        If ExternalApplicationIsPseudoprogrammer Then

            Dim winclass As String = GetPseudoProgrammerRegistryValue("Class")
            Dim winname As String = GetPseudoProgrammerRegistryValue("WinName")
            Dim winEfile As String = GetPseudoProgrammerRegistryValue("FileName")

            Dim ecm_version_str As String = GetPseudoProgrammerRegistryValue("Version")
            Dim ecm_version As New VersionModule.MyVersion
            Dim bad_ecm_version As Boolean = False
            ' The registry version must have exactly four whole-number parts, such as 1.2.3.4. A
            ' value like 1.2.3 is rejected, as is a part like 2.5, whose CInt conversion differs
            ' from Val. A bad version only blocks the launch path that checks it.
            If ecm_version_str = "" Then
                bad_ecm_version = True
            Else
                Dim v_split() As String = Split(ecm_version_str, ".")
                If v_split.Length <> 4 Then
                    bad_ecm_version = True
                Else
                    For i As Integer = 0 To 3
                        If Not IsNumeric(v_split(i)) Then
                            bad_ecm_version = True
                            Exit For
                        End If
                        If CInt(v_split(i)) <> Val(v_split(i)) Then
                            bad_ecm_version = True
                            Exit For
                        End If
                        Select Case i
                            Case 0 : ecm_version.Major = CInt(v_split(i))
                            Case 1 : ecm_version.Minor = CInt(v_split(i))
                            Case 2 : ecm_version.Build = CInt(v_split(i))
                            Case 3 : ecm_version.Revision = CInt(v_split(i))
                        End Select
                    Next
                End If
            End If

            ' No executable name in the registry shows message 195 and launches nothing.
            If winEfile = "" Then
                Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 195, Nothing)
            Else
                If IsWindow(FindProcessByWindowName(winclass, winname, True)) <> 1 Then
                    'Redirezioni su Pseudoprogrammer
                    If IO.File.Exists(winEfile) Then

                        ' The loopback address adds no argument. Any other address is appended to
                        ' the plain launch command.
                        clientIP = CaricaIPClientDaRegistro(ForcedIP)

                        If clientIP <> "127.0.0.1" Then
                            parameters_extra_app_command = " " & clientIP
                        End If

                        If enviro.Length = 0 Then
                            ' With no environment entries and protocol 1, only the quoted file
                            ' name and the optional IP are passed.
                            If ProtocolType = 1 Then

                                Dim args As String
                                args = """" & FileFinale & """" & parameters_extra_app_command ' al pseudogen fare comunque sempre crp in ingresso
                                LanciaPseudoProgrammerOAltro = ProgramExecProcess(winEfile, args)


                            Else
                                ' Other protocols need a valid version of at least 0.5.12.0. A bad
                                ' version shows message 193, and a lower one shows 197.
                                If bad_ecm_version Then
                                    Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 193, Nothing)
                                Else
                                    Dim ecm_minimum_version As VersionModule.MyVersion
                                    ecm_minimum_version.Major = 0
                                    ecm_minimum_version.Minor = 5
                                    ecm_minimum_version.Build = 12
                                    ecm_minimum_version.Revision = 0

                                    If VersioneMaggioreOUguale_COMPLETA(ecm_version, ecm_minimum_version) Then
                                        Dim args As String

                                        ' Builds switch-style arguments: the file with -f, the
                                        ' client IP with -ip, the protocol with -t, and the
                                        ' language code with -l.
                                        args = "-f""" & FileFinale & """" & _
                                                      " -ip" & clientIP & _
                                                      " -t" & Trim(CStr(ProtocolType)) & _
                                                      " -i""ELVENO Technology Communication Server TCP/IP""" & _
                                                      " -u" & _
                                                      " -l" & lingua_abbreviata(ErrorCode)

                                        LanciaPseudoProgrammerOAltro = ProgramExecProcess(winEfile, args)
                                    Else
                                        Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 197, Nothing)
                                    End If
                                End If
                            End If
                        Else
                            'esecuz da parametri
                            ReDim Preserve enviro(UBound(enviro) + 1)
                            ' The output file is added as one more key before the entries are
                            ' written out.
                            enviro(UBound(enviro)).Key = "BINFILENAME"
                            enviro(UBound(enviro)).Value = FileFinale

                            ' Doubled backslashes are collapsed in case the temp directory already
                            ' ends with a separator.
                            Dim Envfile As String = Replace(CalneZa.FileModule.GetTemporaryDirectory() & "\psenv.ini", "\\", "\")

                            Dim FNum As Integer = FreeFile()
                            FileOpen(FNum, Envfile, OpenMode.Output)
                            Dim programmer_name As String = ""
                            ' The INI section name depends on the programmer ID. IDs other than 1
                            ' and 20 get UNKNOWN.
                            Select Case Programmer_id
                                Case 1
                                    programmer_name = "ECT"
                                Case 20
                                    programmer_name = "EFINET"
                                Case Else
                                    programmer_name = "UNKNOWN"
                            End Select
                            ' Writes one section followed by Key=Value lines for every entry, then
                            ' closes the file before the path is passed with -e.
                            PrintLine(FNum, "[" & programmer_name & "]")
                            For Each kv As CalneZa.CommonModuleAC.KeyValue In enviro
                                Dim line As String
                                line = kv.Key & "=" & kv.Value
                                PrintLine(FNum, line)
                            Next
                            FileClose(FNum) 'chiude

                            Dim args As String
                            args = "-e""" & Envfile & """"

                            LanciaPseudoProgrammerOAltro = ProgramExecProcess(winEfile, args)
                        End If
                    End If
                End If
            End If
        Else
            ' non e' la pseudoprogrammazione

            Dim parametri_app As String = ""
            ' Placeholders are substituted in order: {l} with the language code, {s} with the
            ' output file and {sb} with the binary file.
            If ExternalApplication_Parameters IsNot Nothing Then
                ' The replaced text goes into a local copy, so the public field keeps its
                ' placeholders for later calls.
                parametri_app = Replace(ExternalApplication_Parameters, "{l}", lingua_abbreviata(ErrorCode))
                parametri_app = Replace(parametri_app, "{s}", FileFinale)
                parametri_app = Replace(parametri_app, "{sb}", FileFinaleBinario)
            Else
                ' When the field is Nothing it is set to "", and the application is launched with
                ' no parameters.
                ExternalApplication_Parameters = ""
            End If

            ' No configured application leaves the return value at 1.
            If ExternalApplication IsNot Nothing Then
                LanciaPseudoProgrammerOAltro = ProgramExecProcess(ExternalApplication, parametri_app)
            End If

        End If
    End Function

End Class
