' Writes calibration maps and firmware from the PC to an ECU. OmniCalibration loads the target
' device file, and an optional auxiliary one, into DataSets and picks the requested calibration
' row from the MemoryMap table. Depending on that row's ToDeviceVia value, it either saves the map
' and hands it to a pseudo-programmer or another external program, or transmits it directly
' through _communication, and most paths then broadcast a WM_COPYDATA notice through
' NotifySomethingAboutCalibration. Client_SendFirmwareAndMapFromPCToECU runs a transfer shown on a
' progress form: handshake loops, optional length headers, data sending and a checksum wait, with
' every path ending in one cleanup block that disables write enable and reports the collected
' errors. The public ExternalApplication fields, _sharedData, _communication and the menu DataSets
' are instance state that outlives each call.
Option Explicit On
Option Infer Off

Imports System.IO
Imports CalneZa
Imports DorroLio.EvmeLor
Imports GallaNor.ConversionModule
Imports GallaNor.CRCModule
Imports CalneZa.CommonModuleAC
Imports CalneZa.EvneZa
Imports CalneZa.BriraLix
Imports CalneZa.FileModule
Imports CalneZa.MessageModule
Imports CalneZa.ProcessAndWindowModule
Imports CalneZa.RegistryUtilityModule
Imports GallaNor.RomModule
Imports CalneZa.StringModule
Imports CalneZa.TimeModule
Imports GallaNor.ECTMainModule

Imports DorroLio.ZenbeDor


Partial Public Class Programming
    Implements IDisposable

    ''' <summary>
    ''' Device name list handed to the DeviceProperties lookups for both the target and the
    ''' auxiliary device files.
    ''' </summary>
    Private _deviceNames As System.Collections.Generic.List(Of String)
    ''' <summary>
    ''' True when the pseudo-EEPROM route has no ExtApp_FileName of its own and must use the
    ''' registered pseudo-programmer; set by OmniCalibration and kept after it returns.
    ''' </summary>
    Public ExternalApplicationIsPseudoprogrammer As Boolean
    ''' <summary>
    ''' Path of the external program last read from a MemoryMap row; it is not cleared between
    ''' calls, so a row without ExtApp_FileName leaves the previous value in place.
    ''' </summary>
    Public ExternalApplication As String
    ''' <summary>
    ''' Command-line arguments for ExternalApplication, with every {d} replaced by the full path of
    ''' the target device file.
    ''' </summary>
    Public ExternalApplication_Parameters As String

    ''' <summary>
    ''' Values handed to PrintBitRateLabel: OnBitRate while data is being sent, OffBitRate in the
    ''' cleanup block.
    ''' </summary>
    Private ReadOnly OffBitRate As Byte
    Private ReadOnly OnBitRate As Byte
    ''' <summary>
    ''' Passed to the address and size lookups on _communication; starts True and is not changed in
    ''' this class part.
    ''' </summary>
    Private StaticTableMode As Boolean = True
    ''' <summary>
    ''' Indices into the MSG_Array given to Client_SendFirmwareAndMapFromPCToECU; the ERRORE_ values
    ''' are stored in StatoCorrente_Code and later pick the message text shown for each error.
    ''' </summary>
    Public Const Messaggio_TrasmissioneOk_Index As Integer = 10
    Public Const ERRORE_Errore_in_ricezione_ENQ As Integer = 11
    Public Const ERRORE_Indirizzo_di_scrittura_fuori_limiti As Integer = 18
    Public Const ERRORE_Errore_di_Checksum As Integer = 21
    Public Const Messaggio_DisabilitazioneWren_Index As Integer = 24
    Public Const ERRORE_Errore_Ricevuto_NACK As Integer = 50
    Public Const ERRORE_Errore_Imprevisto As Integer = 51
    Private _sharedData As DorroLio.EvmeLor
    ''' <summary>
    ''' Created at the start of each firmware transfer and released at its end; its status text
    ''' becomes the body of the final warning box.
    ''' </summary>
    Private _progressForm2 As ProgressForm
    Private _applicationMenu As DataSet
    Private _commonMenu As DataSet
    Private DialogTitle As String
    Private LanguageCode As Integer

    Private _communication As SyneBex

    ''' <summary>
    ''' Writes one calibration of category 1, 2 or 3 to the device described by
    ''' NomeCompletoFileDeviceTarget. The zero-based index selects from the second row set returned
    ''' by RicavaInsiemi_download_upload_editable_exportable. Returns 0 after a completed direct
    ''' transfer, the value of LanciaPseudoProgrammerOAltro when an external program is launched,
    ''' and 1 otherwise.
    ''' </summary>
    Function OmniCalibration(owner As Form, MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface,
                             ByVal AlterParameter As AlterDeviceEnum, ByVal DaLineaDiComando As Boolean,
                             ByVal NomeCompletoFileCalibrazioneInBinario As String, ByVal NomeCompletoFileCalibrazioneOriginale As String, ByVal CategoriaCalibrazione As Integer, ByVal IndiceCalibrazioneTarget0Based As Integer,
                         ByVal NomeCompletoFileDeviceTarget As String, ByVal NomeCompletoFileDeviceAux As String,
                         ByVal CodiceInterfacciaCan As Integer,
                         ByVal PROGRAMMER_ID As Integer,
                         ByVal ForcedIP As String,
                         ByVal SerialeECU As String,
                         ByVal CRP_output_is_ignored As Integer,
                         ByVal istruzioni() As Instruction,
                         ByVal enviro() As KeyValue,
                         ByRef TestIdDeviceModificato As Boolean, ByRef NuovoValoreTestIddevice As Boolean) As Integer

        ' Result code: starts at 1 and is overwritten only on a successful path, so every early
        ' Return reports 1.
        Dim ApplicazioneEsterna_index As Integer = 1

        Dim DS As New DataSet
        Dim DSAux As New DataSet
        Dim ErrorMessage As String = ""

        ' The auxiliary device file is optional; it is read before the target and its main-device
        ' properties are loaded, while a failed read is ignored.
        If NomeCompletoFileDeviceAux <> "" Then
            Dim deviceaux_multidevice As Boolean
            Dim auxfile_istemplate As Boolean


            If _sharedData.MyReadXML_general(MyRemotableInterface, AlterParameter, DSAux, NomeCompletoFileDeviceAux, deviceaux_multidevice, auxfile_istemplate) Then
                Dim XX As Boolean
                Dim aux_tmp As String = ""
                DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_sharedData, _communication, _deviceNames, False, XX, False, False, DSAux, auxfile_istemplate, NomeCompletoFileDeviceAux, aux_tmp)
            End If
        End If

        Dim device_multidevice As Boolean
        Dim device_istemplate As Boolean
        Dim NoGraph As Boolean
        Dim MainDeviceNameAux As String

        ' If the target file cannot be read, nothing is sent, but the calibration notice at the
        ' end is still broadcast and 1 is returned.
        If _sharedData.MyReadXML_general(MyRemotableInterface, AlterParameter, DS, NomeCompletoFileDeviceTarget, device_multidevice, device_istemplate) Then
            MessageModule.SendDebugMessage(5, "Mem tab readxml")

            MainDeviceNameAux = ""

            ' Fills MainDeviceNameAux, which keys every later lookup in _communication.DevIDVAR
            ' and in the address and size helpers.
            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_sharedData, _communication, _deviceNames, False, NoGraph, False, False, DS, device_istemplate, NomeCompletoFileDeviceTarget, MainDeviceNameAux)

            Dim GeneralCpVersion As Integer = _communication.DevIDVAR(MainDeviceNameAux).CpVersion

            Dim MM_table As DataTable = DS.Tables("MemoryMap")


            Dim Riga_Mappa_ECU_selezionata As DataRow
            Dim Calibration_type_ext As String


            ' Categories other than 1, 2 and 3 end the call at once with result 1, before any
            ' notice is sent.
            Select Case CategoriaCalibrazione
                Case 1
                    Calibration_type_ext = Replace(".TAB", ".", "")
                Case 2
                    Calibration_type_ext = Replace(".LRN", ".", "")
                Case 3
                    Calibration_type_ext = Replace(".ECF", ".", "")


                Case Else

                    Return ApplicazioneEsterna_index

            End Select

            ' Str puts a leading space before non-negative numbers, giving a filter such as
            ' "CalibrationType= 2", which the DataTable expression parser accepts; rows come back
            ' ordered by Counter, so the index used below follows that order.
            Dim KK() As DataRow = DS.Tables("MemoryMap").Select("CalibrationType=" & Str(CategoriaCalibrazione), "Counter ASC")

            Dim KK1() As DataRow = {}
            Dim KK2() As DataRow = {}
            Dim KK3() As DataRow = {}
            Dim KK4() As DataRow = {}
            ' Splits the category rows into four arrays; only KK2 is used here, and
            ' IndiceCalibrazioneTarget0Based indexes into it.
            _sharedData.RicavaInsiemi_download_upload_editable_exportable(KK, CategoriaCalibrazione, KK1, KK2, KK3, KK4)


            ' An index past the end of KK2 skips all transfer work and returns 1 after the notice;
            ' for example, 3 rows accept indices 0 to 2 only.
            If KK2.Length > IndiceCalibrazioneTarget0Based Then

                Riga_Mappa_ECU_selezionata = KK2(IndiceCalibrazioneTarget0Based)

                Dim auto_is_permanent_write As String 'questo e' un trucco per gestire i paramtro verso le ecu
                'that need the permanent_write switch.
                'Although this has nothing to do with permanent_write, still it is important to
                'force the choice with "_PermanentWrite" string (whether or not it belongs to _PermanentWrite)
                'to impose the translation between the two applications without in the xml files
                'if in the database there data only under the _permanentwrite address (e.g. MITSUBISHI_INVERTER_2)
                If Riga_Mappa_ECU_selezionata.Table.Columns.Contains("XA_AMMStartAddress_PermanentWrite") Then
                    ' The suffix is appended below to the XA_AMMStartAddress and XAV_SizeValue
                    ' column names and passed to the page-size and delay helpers, so every lookup
                    ' reads the same column family.
                    auto_is_permanent_write = "_PermanentWrite"
                Else
                    auto_is_permanent_write = ""
                End If

                MessageModule.SendDebugMessage(5, "Mem tab beftdvs")
                ' ToDeviceVia chooses the route: 2 goes through a saved temporary map and a
                ' pseudo-programmer or external program, 4 hands the binary file straight to an
                ' external program, and any other value transmits directly.
                Select Case CInt(Riga_Mappa_ECU_selezionata("ToDeviceVia"))

                    Case 2 'pseudoEEPROM
                        ' Without a PrgProgrammerHeader table this route does nothing and the
                        ' result stays 1.
                        If DS.Tables.Contains("PrgProgrammerHeader") = True Then

                            ExternalApplicationIsPseudoprogrammer = True

                            ' A non-empty ExtApp_FileName in the selected row replaces the
                            ' pseudo-programmer with that program; the stored name passes through
                            ' TranslatedFileName before use.
                            If MM_table.Columns.Contains("ExtApp_FileName") Then

                                If StringaNonNull(Riga_Mappa_ECU_selezionata, "ExtApp_FileName") <> "" Then
                                    ExternalApplication = TranslatedFileName(Riga_Mappa_ECU_selezionata("ExtApp_FileName"))
                                    ExternalApplication_Parameters = StringaNonNull(Riga_Mappa_ECU_selezionata, "ExtApp_Parameters")
                                    ExternalApplication_Parameters = Replace(ExternalApplication_Parameters, "{d}", NomeCompletoFileDeviceTarget)

                                    ExternalApplicationIsPseudoprogrammer = False
                                End If
                            End If

                            'lanciare direttamente la exe da pseudoprogrammer, senza previo salvataggio
                            Dim to_be_saved_via_pseudo As Boolean = False

                            ' The pseudo-programmer is used only when it is registered and not
                            ' already running; either failure shows a message and leaves
                            ' to_be_saved_via_pseudo False, so nothing is saved or launched.
                            If ExternalApplicationIsPseudoprogrammer Then
                                'controllo che il pseudoprogrammer sia associato
                                If GetPseudoProgrammerRegistryValue("FileName") = "" Then
                                    'se no lo associo
                                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 195, Nothing)

                                ElseIf PseudoProgrammerIsRunning() Then

                                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 194, Nothing)

                                Else
                                    to_be_saved_via_pseudo = True

                                End If

                            Else
                                'controllo che l'application esista
                                If Not File.Exists(ExternalApplication) Then
                                    'se e' cosi fallisco e esco senza salvare nulla
                                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 196, New String() {ExternalApplication})
                                Else
                                    to_be_saved_via_pseudo = True
                                End If


                            End If

                            If to_be_saved_via_pseudo Then
                                Dim AppoggioDalaunchare As String
                                ' Temporary map file; if GetTemporaryDirectory already ends in a
                                ' separator, the join gives a doubled backslash (C:\Temp\ becomes
                                ' C:\Temp\\tmp.xxx), which the next call is given to replace with
                                ' a single one.
                                AppoggioDalaunchare = GetTemporaryDirectory() & "\tmp.xxx"

                                SostituisciStringa(AppoggioDalaunchare, "\\", "\")

                                Dim tutoriali_lancio As New List(Of String)


                                ' The map is first written to the temporary file; only when that
                                ' save returns True is the program launched, with the same path
                                ' passed as both file arguments.
                                If Gestione_frmTrasTable_SAVE_MAP_NK(owner, DaLineaDiComando, StringToInt32(SerialeECU), DS, device_istemplate, NomeCompletoFileDeviceTarget, NomeCompletoFileCalibrazioneInBinario, CategoriaCalibrazione, IndiceCalibrazioneTarget0Based, AppoggioDalaunchare, NoGraph, tutoriali_lancio, CRP_output_is_ignored, False) = True Then


                                    ApplicazioneEsterna_index = LanciaPseudoProgrammerOAltro(owner, AppoggioDalaunchare, AppoggioDalaunchare, enviro, PROGRAMMER_ID, _communication.DevIDVAR(MainDeviceNameAux).ProtocolType, ForcedIP)
                                End If
                            End If
                        End If

                    ' Unlike route 2, there is no pseudo-programmer fallback here: the program
                    ' named by ExternalApplication must exist on disk.
                    Case 4 'external application
                        ExternalApplicationIsPseudoprogrammer = False

                        If MM_table.Columns.Contains("ExtApp_FileName") Then

                            If StringaNonNull(Riga_Mappa_ECU_selezionata, "ExtApp_FileName") <> "" Then
                                ExternalApplication = TranslatedFileName(Riga_Mappa_ECU_selezionata("ExtApp_FileName"))
                                ExternalApplication_Parameters = StringaNonNull(Riga_Mappa_ECU_selezionata, "ExtApp_Parameters")
                                ExternalApplication_Parameters = Replace(ExternalApplication_Parameters, "{d}", NomeCompletoFileDeviceTarget)

                            End If
                        End If

                        Dim ok As Boolean = False
                        'controllo che l'application esista
                        If Not File.Exists(ExternalApplication) Then
                            'se e' cosi fallisco e esco senza lanciare nulla
                            Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 196, New String() {ExternalApplication})
                        Else
                            ok = True
                        End If

                        If ok Then
                            Dim AppoggioDalaunchare As String
                            'allow the external application to delete it
                            AppoggioDalaunchare = NomeCompletoFileCalibrazioneInBinario

                            ' The caller's binary calibration file is passed directly, with no
                            ' temporary copy, as both file arguments.
                            ApplicazioneEsterna_index = LanciaPseudoProgrammerOAltro(owner, NomeCompletoFileCalibrazioneInBinario, AppoggioDalaunchare, enviro, PROGRAMMER_ID, _communication.DevIDVAR(MainDeviceNameAux).ProtocolType, ForcedIP)

                        End If


                    Case Else

                        MessageModule.SendDebugMessage(5, "Mem tab app 0")

                        ' Category 1 (whole map) goes through TrasmissioneCalibrazionePrincipale;
                        ' categories 2 and 3 are written as a raw block at an address and size
                        ' read from the selected row.
                        Select Case CategoriaCalibrazione

                            Case 1 'mappa Intera
                                If TrasmissioneCalibrazionePrincipale(owner, NomeCompletoFileCalibrazioneInBinario, NomeCompletoFileCalibrazioneOriginale, NomeCompletoFileDeviceTarget, DS, device_istemplate, IndiceCalibrazioneTarget0Based, CodiceInterfacciaCan, PROGRAMMER_ID, SerialeECU, istruzioni, ErrorMessage, auto_is_permanent_write, TestIdDeviceModificato, NuovoValoreTestIddevice) Then
                                    ApplicazioneEsterna_index = 0
                                End If

                            Case Else
                                Dim AddressSAutoApplication As New AddressS
                                Dim dummysizeauto As Integer
                                AddressSAutoApplication.Initialize()

                                ' The start address comes from XA_AMMStartAddress plus the suffix
                                ' chosen above; an invalid address reports a communication problem
                                ' and returns 1 without the final notice.
                                AddressSAutoApplication = _communication.Get_XA_AMMStartAddress(StaticTableMode, MainDeviceNameAux, Riga_Mappa_ECU_selezionata, "XA_AMMStartAddress" & auto_is_permanent_write)

                                If Not AddressSAutoApplication.IsOK() Then
                                    _communication.MessaggioProblemaComunicazione(MainDeviceNameAux, _commonMenu, LanguageCode, VoceDiDatabaseMenu(_commonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_SelectedCalibration_Address", DialogTitle, Nothing), False)
                                    DS.Dispose()
                                    Return ApplicazioneEsterna_index
                                End If

                                ' dummysizeauto receives the calibration length; a failed lookup
                                ' returns 1, and a length of zero or less is rejected in the next
                                ' step with the value shown in the message.
                                If Not _communication.GetLunghezzaTabella(StaticTableMode, Riga_Mappa_ECU_selezionata, MainDeviceNameAux, "", "", "XAV_SizeValue" & auto_is_permanent_write, dummysizeauto) Then
                                    _communication.MessaggioProblemaComunicazione(MainDeviceNameAux, _commonMenu, LanguageCode, VoceDiDatabaseMenu(_commonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_CalibrationSize", DialogTitle, Nothing), False)
                                    DS.Dispose()
                                    Return ApplicazioneEsterna_index
                                End If


                                If dummysizeauto <= 0 Then
                                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 89, New String() {Str(dummysizeauto)})
                                    DS.Dispose()
                                    Return ApplicazioneEsterna_index
                                End If

                                'probabilmente puo' essere dopo ma presto non bisogna uscire con ds.dispose()

                                Dim indirizzo_programma_pseudo_car_autoapp As New AddressS
                                indirizzo_programma_pseudo_car_autoapp.Initialize()

                                ' is_large starts True and, together with the page size and byte
                                ' delay read from the same row and suffix, is forwarded to
                                ' SendMapFromPCToECU.
                                Dim is_large As Boolean = True
                                Dim PageSizeDisp As Integer = PageSizeFromOpenedDatabase(Riga_Mappa_ECU_selezionata, auto_is_permanent_write, is_large)
                                Dim ByteUpdateDelayDisp As Double = ByteUpdateDelayFromOpenedDatabase(Riga_Mappa_ECU_selezionata, auto_is_permanent_write)

                                MessageModule.SendDebugMessage(5, "Mem tab app ecf/lrn 0")

                                If SendMapFromPCToECU(owner, NomeCompletoFileCalibrazioneInBinario, NomeCompletoFileCalibrazioneOriginale, MainDeviceNameAux, AddressSAutoApplication, dummysizeauto, indirizzo_programma_pseudo_car_autoapp, PageSizeDisp, ByteUpdateDelayDisp, is_large, PROGRAMMER_ID) Then
                                    MessageModule.SendDebugMessage(5, "Mem tab app ecf/lrn 1")


                                    ' Only ECF calibrations (category 3) trigger an ECU reset
                                    ' after a successful send; the result becomes 0 whatever the
                                    ' reset call does.
                                    If CategoriaCalibrazione = 3 Then 'ECF
                                        MessageModule.SendDebugMessage(5, "Mem tab app ecf reset  0")
                                        Reset_ECU_euro12_type(owner, DaLineaDiComando, NomeCompletoFileDeviceTarget, DS, device_istemplate)
                                        MessageModule.SendDebugMessage(5, "Mem tab app ecf reset  1")
                                    End If

                                    ApplicazioneEsterna_index = 0
                                End If

                        End Select

                End Select
            Else
                Return ApplicazioneEsterna_index
            End If

            ' Reached after every route that did not return early; the DataSet is released before
            ' the notice is sent.
            DS.Dispose()
        End If

        ' A fresh GUID tags each notice; the index is converted to 1-based, and CustomBase 1200
        ' makes the message parameter 1205.
        Dim myguid As String = System.Guid.NewGuid.ToString()
        NotifySomethingAboutCalibration(NomeCompletoFileDeviceTarget, CategoriaCalibrazione, IndiceCalibrazioneTarget0Based + 1, myguid, 1200)

        Return ApplicazioneEsterna_index

    End Function


    ''' <summary>
    ''' Broadcasts that a calibration was handled. It fills a PassaggioDatiEditazioneCalibrazione
    ''' with the device file name, category and 1-based index, leaves addresses and sizes at zero,
    ''' and sends it by WM_COPYDATA to a window found by name. Any failure, including a missing
    ''' window, is silent and the caller is not told.
    ''' </summary>
    Sub NotifySomethingAboutCalibration(NomeCompletoFileDeviceTarget As String, CategoriaCalibrazione As Integer, IndiceCalibrazioneTarget1Based As Integer, myguid As String, CustomBase As Integer)

        Dim myDispalyRequest As PassaggioDatiEditazioneCalibrazione
        myDispalyRequest = New PassaggioDatiEditazioneCalibrazione

        ' Strings are stored as Char arrays; the device field gets the file name without folder or
        ' extension, so C:\dev\X.xml gives X.
        myDispalyRequest.FullDeviceNameWithMultiIDAndElf = CType(Path.GetFileNameWithoutExtension(NomeCompletoFileDeviceTarget), Char())
        myDispalyRequest.CalibrationType = CategoriaCalibrazione
        myDispalyRequest.Descriptor = CType("", Char())
        myDispalyRequest.CalibrationIndex1based = IndiceCalibrazioneTarget1Based
        myDispalyRequest.CalibrationStartAddress = 0
        myDispalyRequest.CalibrationSize = 0
        myDispalyRequest.DD_ByteUpdateDelay = 0
        myDispalyRequest.DD_PageSize = 1
        myDispalyRequest.ChangedMemoryAreaStartAddress = 0
        myDispalyRequest.ChangedMemoryAreaSize = 0
        myDispalyRequest.ECTModifierClientID = 5
        myDispalyRequest.ECTObjectGUID = CType(myguid, Char())
        myDispalyRequest.StartTick = 0
        myDispalyRequest.Index = 0

        Try


            ' The lookup is by window name only; a zero handle means no such window exists, and
            ' nothing is sent.
            Dim hwnd1s As IntPtr = GetWindowHandleFromWindowName(vbNullString, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER")
            Dim ff1s As Int32 = hwnd1s.ToInt32


            If ff1s <> 0 Then

                Dim DebugEbr(myDispalyRequest.StructureSize) As Byte
                Dim antaniEbr As Byte() = myDispalyRequest.ToByteArray
                ' The struct bytes are copied into COM task memory, because WM_COPYDATA carries a
                ' pointer and a byte count rather than a managed array.
                Dim pnt As IntPtr = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(myDispalyRequest.StructureSize())
                System.Runtime.InteropServices.Marshal.Copy(antaniEbr, 0, pnt, myDispalyRequest.StructureSize())

                Dim yy As COPYDATASTRUCT
                yy = New COPYDATASTRUCT

                ' cbData and lpData describe the copied block; dwData stays zero, and the message
                ' kind travels in the third argument as CustomBase + 5.
                yy.cbData = myDispalyRequest.StructureSize()
                yy.dwData = IntPtr.Zero
                yy.lpData = pnt


                Try
                    SuperSendMessageCopy(hwnd1s, WM_COPYDATA, CustomBase + 5, yy)
                Finally
                    ' Freed in Finally, so the unmanaged block is released even if sending throws;
                    ' the outer Catch then discards the exception.
                    System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pnt)
                End Try

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sends the image held in Buffone to devicename and returns True only when no error entry was
    ''' recorded. StatoCorrente_Code and StatoCorrente_Text are rebuilt as error lists that start at
    ''' index 1, leaving element 0 unused, and are shown through MSG_Array at the end.
    ''' </summary>
    Function Client_SendFirmwareAndMapFromPCToECU(owner As Form, Buffone() As Byte, NomeOggettoLocale As String, Title1 As String, Title2 As String,
                                         ResetEsplicito As Boolean, ResetVar As SyneBex.ResetType, TempodiSpegnimentoIpotizzatoInSec As Double, TimeLeft As SyneBex.TimeLeftType,
                                         Lunghezza_massima_bin As Integer,
                                         Indirizzo_assoluto As UInt64, Indirizzo_interno_a_file As Int64,
                                         CarattereFirmware As String, devicename As String,
                                         Invia_inizio_e_lunghezza As Integer, Invia_lunghezza_word_dopo_ACK As Integer, Invia_lunghezza_e_lunghezza_Dword_dopo_ACK As Integer, ByRef TestIdDevice As Boolean, GeneralCpVersion As Integer,
                                         PacketPacketuSecInterval As Integer,
                                         PausaMillesimiDopoAcknowledgeCancellazioneFlash As Double,
                                         NomeFirmwareOriginale As String, NomeTabellaOriginale As String,
                                         CodiceInterfacciaCan As Integer, CodiceDelSofwareProgrammatore As Integer, SerialeECU As String,
                                         ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String,
                                         AllowRetry As Boolean, MSG_Array() As String,
                                         CheckSum_TimeOutLimit_mSec As Integer,
                                         LetturaInizioTSProibita As Boolean,
                                         istruzioni() As Instruction, DeviceNameAux As String, Optional ByRef DurataLoopAckInmSec As Double = 0) As Boolean

        Dim Rnack_errore_Code2(10) As Integer
        Dim stringa_errore_ack As String
        Dim StatoBeforeLoops As Integer
        Dim indice_ended As Integer

        Dim Buffone_addendo_counter_dword As Integer
        Dim invio_addendo_counter_dword As Integer
        Dim esci As Boolean

        Dim header_lenWD As Integer
        Dim header_lenDWD As Integer


        Dim immaginepacchetto() As Byte
        Dim Lunghezza_effettiva_Firmware As Integer
        Dim RITARDO_indirizzi_pseudo_car_DWD As UInt64
        Dim lunghezza_entraDentro1ECU As UInt64
        Dim Ritardo_indirizzi_pseudo_car_per_scriverli_nella_ECU As UInt64
        Dim RITARDO_indirizzi_pseudo_car_del_programmatore As UInt64

        immaginepacchetto = New Byte(7) {}

        ' A checksum timeout of zero means 5000 ms.
        If CheckSum_TimeOutLimit_mSec = 0 Then
            CheckSum_TimeOutLimit_mSec = 5000
        End If



        Dim PROGRAMMER_ID As Integer 'vedi calibrazioni

        ' The local PROGRAMMER_ID given to MacroLoopsAuto is fixed at 1, independent of
        ' CodiceDelSofwareProgrammatore.
        PROGRAMMER_ID = 1
        ' Shrinking both arrays to a single element makes UBound 0, the no-error state every later
        ' check relies on.
        ReDim StatoCorrente_Code(0)
        ReDim StatoCorrente_Text(0)
        Client_SendFirmwareAndMapFromPCToECU = False

        ' Each call creates a new progress form, which InizializzaProgrammazione and
        ' MostraProgresso prepare before its bar is reset to 0 and shown.
        _progressForm2 = New ProgressForm

        InizializzaProgrammazione()
        MostraProgresso(Title1, Title2)

        _progressForm2.TProgressBar.Value = 0
        _progressForm2.TProgressBar.Visible = True

        Dim k As Integer


        ' Derives the effective length and the address offsets from Buffone; on failure an
        ' out-of-range write-address error is recorded and control jumps straight to cleanup.
        If Not RicavaInidirizziELunghezzaDaBuffone(Buffone, Invia_inizio_e_lunghezza, Indirizzo_assoluto, Indirizzo_interno_a_file,
                                          Lunghezza_effettiva_Firmware, Lunghezza_massima_bin, RITARDO_indirizzi_pseudo_car_DWD, lunghezza_entraDentro1ECU, Ritardo_indirizzi_pseudo_car_per_scriverli_nella_ECU, RITARDO_indirizzi_pseudo_car_del_programmatore) Then
            AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Indirizzo_di_scrittura_fuori_limiti, "")
            GoTo output
        End If

        ' One pass runs the handshake, the optional length headers, the data and then the checksum
        ' wait; a pass repeats only when the checksum wait sets esci True.
        Do

            Gestione_frmStato_Programmazione("SINGLE", MSG_Array(0) & Chr(34) & NomeOggettoLocale & Chr(34))

            Logga("Inizio loops", True)

            ' The handshake must return 1 and add no error entries; anything else jumps to cleanup
            ' with whatever errors it recorded.
            If MacroLoopsAuto(owner, CodiceDelSofwareProgrammatore, devicename, TestIdDevice, StatoCorrente_Code, StatoCorrente_Text,
                              CarattereFirmware,
                              Invia_inizio_e_lunghezza, RITARDO_indirizzi_pseudo_car_DWD, Lunghezza_effettiva_Firmware,
                              GeneralCpVersion,
                              PROGRAMMER_ID, ResetEsplicito, ResetVar, TimeLeft, NomeOggettoLocale, TempodiSpegnimentoIpotizzatoInSec, MSG_Array, LetturaInizioTSProibita, DurataLoopAckInmSec, istruzioni, DeviceNameAux) <> 1 Then
                Logga("Errore nei loops", True)
                GoTo output
            Else
                If UBound(StatoCorrente_Code) > 0 Then
                    Logga("Errore nei loops (trovati errori)", True)
                    GoTo output
                End If
            End If

            Gestione_frmStato_Programmazione("APPEND", MSG_Array(4))


            ' The word header is the low 16 bits of the length, high byte first: a length of
            ' 0x012345 sends 23 45. The optional pause after the flash-erase acknowledgement comes
            ' before it.
            If Invia_lunghezza_word_dopo_ACK Then

                If PausaMillesimiDopoAcknowledgeCancellazioneFlash > 0 Then
                    CalneZa.TimeModule.DoubleMsPause(PausaMillesimiDopoAcknowledgeCancellazioneFlash)
                End If
                header_lenWD = 2

                'dw protetta solo con word
                immaginepacchetto(0) = CByte((Lunghezza_effettiva_Firmware \ &H100) And &HFF)
                immaginepacchetto(1) = CByte(Lunghezza_effettiva_Firmware And &HFF)
                _communication.SCO_GenericaScritturaPacchettoCan_ker(devicename, 2, header_lenWD, immaginepacchetto)

                PrintBitRateLabel(devicename, OnBitRate)

            End If

            ' The dword header is three address bytes followed by three length bytes, high byte
            ' first: address 0x081234 and length 0x00A000 give 08 12 34 00 A0 00. Bits above 24
            ' are dropped.
            If Invia_lunghezza_e_lunghezza_Dword_dopo_ACK Then

                header_lenDWD = 6

                immaginepacchetto(0) = CByte((Indirizzo_assoluto \ &H10000) And &HFF)           'da verificare, primo byte di indirizzo_assoluto
                immaginepacchetto(1) = CByte((Indirizzo_assoluto \ &H100) And &HFF)          ' secondo byte di indirizzo_assoluto
                immaginepacchetto(2) = CByte((Indirizzo_assoluto) And &HFF)                     ' terzo byte di indirizzo_assoluto
                immaginepacchetto(3) = CByte((Lunghezza_effettiva_Firmware \ &H10000) And &HFF)
                immaginepacchetto(4) = CByte((Lunghezza_effettiva_Firmware \ &H100) And &HFF)
                immaginepacchetto(5) = CByte((Lunghezza_effettiva_Firmware) And &HFF)
                _communication.SCO_GenericaScritturaPacchettoCan_ker(devicename, 6, header_lenDWD, immaginepacchetto)

                PrintBitRateLabel(devicename, OnBitRate)

            End If
            PrintBitRateLabel(devicename, OnBitRate)

            ' SpedizioneDati advances a counter that is compared with the firmware length and a
            ' sum that is later folded to 16 bits; a False return goes to cleanup.
            If Not SpedizioneDati(Buffone, RITARDO_indirizzi_pseudo_car_DWD, Lunghezza_effettiva_Firmware,
                              devicename, PacketPacketuSecInterval,
                              invio_addendo_counter_dword, Buffone_addendo_counter_dword, StatoCorrente_Code, StatoCorrente_Text,
                              Ritardo_indirizzi_pseudo_car_per_scriverli_nella_ECU, RITARDO_indirizzi_pseudo_car_del_programmatore, NomeFirmwareOriginale, NomeTabellaOriginale, CodiceInterfacciaCan, CodiceDelSofwareProgrammatore, SerialeECU) Then

                GoTo output
            End If

            ' If the counter falls short of the effective length, control leaves the loop and
            ' falls into the error selection below.
            If invio_addendo_counter_dword < Lunghezza_effettiva_Firmware Then Exit Do

            ' The sum is folded to 16 bits before the checksum wait; for example, 70000 becomes
            ' 4464.
            Buffone_addendo_counter_dword = Buffone_addendo_counter_dword Mod 65536

            Gestione_frmStato_Programmazione("SINGLE", Lunghezza_effettiva_Firmware.ToString & " / " & Lunghezza_effettiva_Firmware.ToString)

            Call LoopDiAttesaCheckSumDopoSendFirmware(Buffone_addendo_counter_dword, devicename, StatoCorrente_Code, StatoCorrente_Text, CheckSum_TimeOutLimit_mSec, AllowRetry, esci)

            ' esci False jumps to cleanup; True repeats the whole pass from the handshake.
            If Not esci Then
                GoTo output
            End If

        Loop

        ' Reached only through the Exit Do above. A recorded checksum NACK reports its optional
        ' second value, any other code lists values 2 to indice_ended, and with no code a bare
        ' unexpected error is recorded.
        If indice_ended > 0 Then
            Select Case Rnack_errore_Code2(1)
                Case ERRORE_Errore_di_Checksum

                    If indice_ended = 2 Then
                        stringa_errore_ack = ": " & Trim(Str(Rnack_errore_Code2(2)))
                    Else
                        stringa_errore_ack = ""
                    End If

                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_Ricevuto_NACK, stringa_errore_ack)

                Case Else
                    stringa_errore_ack = ":"
                    For k = 2 To indice_ended
                        stringa_errore_ack = stringa_errore_ack & " " & Trim(Str(Rnack_errore_Code2(k)))
                    Next
                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_Imprevisto, stringa_errore_ack)
            End Select
        Else

            AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_Imprevisto, "")
        End If

' Common cleanup reached on every path: it clears the flash write time, disables write enable and
' resets the bit-rate label before reporting.
output:
        PrintBitRateLabel(devicename, OffBitRate)

        _communication.SCO_Tempo_Scrittura_Flash_uSec(0)


        Logga("Dis. wren", True)
        Gestione_frmStato_Programmazione("APPEND", MSG_Array(Messaggio_DisabilitazioneWren_Index))
        _communication.SCO_DisWren()

        PrintBitRateLabel(devicename, OffBitRate)

        ' Success depends only on the error list being empty; the first error replaces the status
        ' text and the rest are appended in order.
        If UBound(StatoCorrente_Code) = 0 Then
            Gestione_frmStato_Programmazione("SINGLE", MSG_Array(Messaggio_TrasmissioneOk_Index))

            'MSG_Array(10) è "TRASMISSIONE AVVENUTA CON SUCCESSO"

            Client_SendFirmwareAndMapFromPCToECU = True
        Else
            Gestione_frmStato_Programmazione("SINGLE", MSG_Array(StatoCorrente_Code(1)) & Trim(StatoCorrente_Text(1)))
        End If

        For StatoBeforeLoops = 2 To UBound(StatoCorrente_Code)
            Gestione_frmStato_Programmazione("APPEND", MSG_Array(StatoCorrente_Code(StatoBeforeLoops)) & Trim(StatoCorrente_Text(StatoBeforeLoops)))
        Next

        ' If there are errors, a warning box shows the whole status text; on success the code
        ' pauses one second before the form closes.
        If UBound(StatoCorrente_Code) > 0 Then
            Filtered_Gestione_MsgBox(owner, _progressForm2.TestoStato.Text, MsgBoxStyle.Exclamation, "Warning!")
        Else
            msPause(1000)
        End If


        PrintBitRateLabel(devicename, OffBitRate)

        Logga("Fine procedura.", True)

        _progressForm2.TProgressBar.Visible = False
        _progressForm2.Close()

        ' The field is cleared so no closed form stays referenced after the call.
        _progressForm2 = Nothing
    End Function



End Class
