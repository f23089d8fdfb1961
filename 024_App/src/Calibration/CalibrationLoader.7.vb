' Loads one calibration table for the editor slot CalIndex from the device selected in that slot.
' It reads the device description into a DataSet, stores device, address and paging settings in
' AppState.GridStates(CalIndex), and picks the editable memory-map row chosen by
' numberOfIndexToUpload. When the table is protected by a flag word, it runs a passkey check
' first. It then reads the software name string, loads the table under a name built from it and
' refreshes the editor, checksum labels, tree and menus. Each failure step cancels the
' calibration, disposes the DataSet, resets the table slot and returns early, so the final Dispose
' runs only on paths that did not exit.
Imports System.IO
Imports CalneZa
Imports AppConfig
Imports AppContext
Imports AppConstants
Imports CalibrationCleanup
Imports CalibrationCleanup2
Imports CalibrationIO
Imports CalibrationRefreshService
Imports CalibrationViewService
Imports CommunicationPolling
Imports DataReaders
Imports CanDeviceMap
Imports MainApp
Imports MessageModule

Namespace Calibration
Partial Module CalibrationLoader

    ''' <summary>
    ''' numberOfIndexToUpload is a 1-based position among the editable calibration rows; 0 is
    ''' treated as 1. Every early exit after the device read undoes partial state through
    ''' AnnullaCalibrazione and TableSession.ResetTable.
    ''' </summary>
    Public Sub LoadCalibrationTable2(ByVal CalIndex As Integer, ByVal numberOfIndexToUpload As Integer)
        Dim LunghezzaStringaSoft As Integer
        Dim IndirizzoTabella As Long
        Dim AbsoluteStartAddress As New AddressS
        Dim LunghezzaTabella As Integer
        Dim YFlag As Boolean
        Dim CalibrationFileName As String = ""
        Dim AMM_Filename As String = ""
        Dim DeviceNameDatabase As String = ""
        Dim IndexInChargedCalib As Integer
        Dim ok As MsgBoxResult
        Dim bypassed As Boolean, PassKeyBypassed_Y As Boolean
        Dim Construct As String = ""
        Dim rispostamsgboxvsspnp As String = ""
        Dim ExistParams_YFlag As Boolean
        Dim NomeSoloCalibrazioneInCalib As String = ""
        Dim DataEVOraNelFileTAB_NomeInCalib As String = ""
        Dim OraSoloTabella As String = ""

        ' Guard: nothing is loaded unless CalibrationNotOnly is set, which also makes the later
        ' CalibrationNotOnly test always true inside this method.
        If AppConfiguration.CalibrationNotOnly = False Then Exit Sub

        ' Starts as the device's full path; it is replaced by the software name string once the
        ' table name is known.
        AMM_Filename = AppState.CalibEditors(CalIndex).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(AppState.GridStates(CalIndex).device_selezionato_indiceDevice)

        Dim PausaFlag_Y As Boolean
        Dim DataSetSingleIndex As New DataSet
        Dim BigEndianFlag As Boolean, OtherFlag As Boolean
        Dim CalibrationFileChecksumHighByte As Byte
        Dim CalibrationFileChecksumLowByte As Byte
        Dim CurrDevIsPassParams As Boolean
        Dim LetturaOK As Boolean
        Dim MenuWasEnabled As Boolean
        Dim PassKeyCancelEnable As Boolean = False
        Dim ena As Boolean
        Dim ExistsParametro_Calibration_DD_File_Name_ELFAddrOffset As Boolean = False
        Dim SWNameStringFromDD_CAL_HEX As String
        Dim ExistPasskey_Y As Boolean = False
        Dim SYSBYTEnum1lo As Integer = 0, SYSBYTEnum1hi As Integer = 0

        ' Fills DataSetSingleIndex and the ByRef flags (checksum bytes, encryption, read status)
        ' from the selected device; if the read or the validation fails, nothing else runs and
        ' only the final Dispose executes.
        If AppState.CalibEditors(CalIndex).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(CType(AppShell.MainWindowHolder.frmMDI, Form), VectorDisplayHost.DeviceManager, DataSetSingleIndex, AppState.GridStates(CalIndex).device_selezionato_indiceDevice, YFlag, 0, BigEndianFlag, OtherFlag, CalibrationFileChecksumHighByte, CalibrationFileChecksumLowByte, Not VectorDisplayHost.QuietMode, CurrDevIsPassParams, LetturaOK, False) = True Then
            If TableSession.ValidateDataSet(DataSetSingleIndex, False) = True Then
                AppState.GridStates(CalIndex).Base.TabelType = 1

                If AppConfiguration.CalibrationNotOnly = True Then
                    ' The toolbar is disabled while the device view refreshes and then set back to
                    ' whatever state it had before, not forced on.
                    MenuWasEnabled = AppShell.MainWindowHolder.frmMDI.GetMainToolbar().Enabled
                    AppShell.MainWindowHolder.frmMDI.GetMainToolbar().Enabled = False
                    DeviceViewController.RefreshDeviceView(CalIndex, False)
                    AppShell.MainWindowHolder.frmMDI.GetMainToolbar().Enabled = MenuWasEnabled
                End If

                ' These two flags are provisional; they are overwritten below after
                ' GetDeviceIsEncrypted re-reads them for the same device index.
                AppState.GridStates(CalIndex).Base.CurrentDeviceIsEncrypted = CurrDevIsPassParams
                AppState.GridStates(CalIndex).Base.CurrentDeviceIsPP = LetturaOK

                ' Combines the two checksum bytes into a 16-bit value; e.g. high 18 and low 52
                ' give 18*256+52 = 4660.
                AppState.GridStates(CalIndex).device_della_calibrazione_Checksum = CalibrationFileChecksumHighByte * 256 + CalibrationFileChecksumLowByte
                AppState.GridStates(CalIndex).device_della_calibrazione_indiceDevice = AppState.GridStates(CalIndex).device_selezionato_indiceDevice
                AppState.GridStates(CalIndex).device_della_calibrazione_nome = AMM_Filename

                ' Fills DeviceNameDatabase, the key that every later ECTCommObj call in this
                ' method uses to find the device.
                DeviceDataReader.ConfigureCanDevice(CalIndex, DataSetSingleIndex, CurrDevIsPassParams, DeviceNameDatabase, AppState.GridStates(CalIndex).device_selezionato_indiceDevice)
                AppState.GridStates(CalIndex).Base.Devicename = DeviceNameDatabase

                AppState.CalibEditors(CalIndex).CalibECTDevicesXMLClassObj.GetDeviceIsEncrypted(AppState.GridStates(CalIndex).device_selezionato_indiceDevice, CurrDevIsPassParams, LetturaOK)

                AppState.GridStates(CalIndex).Base.CurrentDeviceIsEncrypted = CurrDevIsPassParams
                AppState.GridStates(CalIndex).Base.CurrentDeviceIsPP = LetturaOK

                ' A non-empty result is later passed as a Boolean to the flag-word lookup and is
                ' stored so the map can be opened with it.
                rispostamsgboxvsspnp = AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.ContenutoCampoGetPassSt(DataSetSingleIndex)
                AppState.GridStates(CalIndex).Base.ContenutoCampoPerAperturaMappa = rispostamsgboxvsspnp
                AppState.GridStates(CalIndex).Base.ElfOriented = AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.DevIDVAR(DeviceNameDatabase).ElfOriented

                Construct = AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(DataSetSingleIndex)

                ' Start of the static table; an address that fails IsOK aborts the load with a
                ' communication-problem message.
                AbsoluteStartAddress = AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(AppConfiguration.CalibrationNotOnly, DeviceNameDatabase, False)

                ' Records which device index this static-table search was done for.
                AppState.GridStates(CalIndex).device_selezionato_indiceDevice_durante_ultima_ricerca_inizio_tabella_statica = AppState.GridStates(CalIndex).device_selezionato_indiceDevice

                If AbsoluteStartAddress.IsOK() = False Then
                    DeviceHelper.AnnullaCalibrazione(AppState.CalibEditors(CalIndex))
                    AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.MessaggioProblemaComunicazione(DeviceNameDatabase, VectorDisplayHost.LanguageDatabase, AppState.LanguageIndex, "", False)
                    DataSetSingleIndex.Dispose()
                    TableSession.ResetTable(CalIndex)
                    Exit Sub
                End If

                Dim tabDataSetSingleIndex As DataTable = DataSetSingleIndex.Tables("MemoryMap")
                ' Str(CByte(1)) yields " 1", so the filter reads "CalibrationType= 1"; rows come
                ' back ordered by Counter ascending.
                Dim SelRowsSingleIndex() As DataRow = DataSetSingleIndex.Tables("MemoryMap").Select("CalibrationType=" & Str(CByte(1)), "Counter ASC")

                Dim insiemeCaricamentoDownload() As DataRow = New DataRow() {}
                Dim insiemeCaricamentoUpload() As DataRow = New DataRow() {}
                Dim insiemeRowsEditabili() As DataRow = New DataRow() {}
                Dim insiemeRowsExportabili() As DataRow = New DataRow() {}
                ' Splits the type-1 rows into download, upload, editable and exportable sets; only
                ' the editable set is used below.
                AppState.CalibEditors(CalIndex).CalibECTDevicesXMLClassObj.ricavaInsiemi_download_upload_editable_exportable(SelRowsSingleIndex, 1, insiemeCaricamentoDownload, insiemeCaricamentoUpload, insiemeRowsEditabili, insiemeRowsExportabili)

                ' A device with no editable rows is abandoned silently, with no message shown.
                If insiemeRowsEditabili.Length = 0 Then
                    DeviceHelper.AnnullaCalibrazione(AppState.CalibEditors(CalIndex))
                    DataSetSingleIndex.Dispose()
                    TableSession.ResetTable(CalIndex)
                    Exit Sub
                End If

                ' Paging, buffer and read-only settings are first taken from the first editable
                ' row; they are recomputed below for the row actually selected.
                AppState.GridStates(CalIndex).Base.DD_PageSize = AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.PageSizeFromOpenedDatabase(insiemeRowsEditabili(0), "", PausaFlag_Y)
                AppState.GridStates(CalIndex).Base.PausaFlag = PausaFlag_Y
                AppState.GridStates(CalIndex).Base.MaxDownloadBuffer = CInt(insiemeRowsEditabili(0).Item("MaxDownloadBuffer"))
                If insiemeRowsEditabili(0).Table.Columns.Contains("ReadOnly") Then
                    AppState.GridStates(CalIndex).Base.ReadOnlyFlag = CBool(insiemeRowsEditabili(0).Item("ReadOnly"))
                Else
                    AppState.GridStates(CalIndex).Base.ReadOnlyFlag = False
                End If
                ' The first-table start address comes from the first type-1 row by Counter, not
                ' from the editable set, and is the base for the flag-word offset below.
                AppState.GridStates(CalIndex).Base.IndirizzoAssolutoInizioTab1 = AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.Get_XA_AMMStartAddress(AppConfiguration.CalibrationNotOnly, DeviceNameDatabase, SelRowsSingleIndex(0), "XA_AMMStartAddress")

                If AppState.GridStates(CalIndex).Base.IndirizzoAssolutoInizioTab1.IsOK() = False Then
                    DeviceHelper.AnnullaCalibrazione(AppState.CalibEditors(CalIndex))
                    DataSetSingleIndex.Dispose()
                    AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.MessaggioProblemaComunicazione(DeviceNameDatabase, VectorDisplayHost.LanguageDatabase, AppState.LanguageIndex, EvneZa.VoceDiDatabaseMenu(VectorDisplayHost.LanguageDatabase, "CommunicationErrorMessages", "DETAILED_ERROR_FirstCalibration_Address", AppState.LanguageName, Nothing), False)
                    TableSession.ResetTable(CalIndex)
                    Exit Sub
                End If

                ' Example: a request of 0 loads the first editable row and is also reported as
                ' index 1 from here on.
                If numberOfIndexToUpload = 0 Then
                    numberOfIndexToUpload = 1
                    IndexInChargedCalib = 1
                Else
                    IndexInChargedCalib = numberOfIndexToUpload
                End If

                ' IndexInChargedCalib is 1-based; e.g. with 2 editable rows a request for index 3
                ' aborts here.
                If insiemeRowsEditabili.Length < IndexInChargedCalib Then
                    DeviceHelper.AnnullaCalibrazione(AppState.CalibEditors(CalIndex))
                    DataSetSingleIndex.Dispose()
                    TableSession.ResetTable(CalIndex)
                    Exit Sub
                End If

                AppState.GridStates(CalIndex).Base.IndirizzoAssolutoInizioTabSelezionata = AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.Get_XA_AMMStartAddress(AppConfiguration.CalibrationNotOnly, DeviceNameDatabase, insiemeRowsEditabili(IndexInChargedCalib - 1), "XA_AMMStartAddress")

                If AppState.GridStates(CalIndex).Base.IndirizzoAssolutoInizioTabSelezionata.IsOK() = False Then
                    DeviceHelper.AnnullaCalibrazione(AppState.CalibEditors(CalIndex))
                    DataSetSingleIndex.Dispose()
                    AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.MessaggioProblemaComunicazione(DeviceNameDatabase, VectorDisplayHost.LanguageDatabase, AppState.LanguageIndex, "", False)
                    TableSession.ResetTable(CalIndex)
                    Exit Sub
                End If

                ' Binary_Format, like ReadOnly, defaults to False when the column is absent from
                ' the memory map.
                If insiemeRowsEditabili(IndexInChargedCalib - 1).Table.Columns.Contains("Binary_Format") Then
                    AppState.GridStates(CalIndex).Base.Binary_Format = CBool(insiemeRowsEditabili(IndexInChargedCalib - 1).Item("Binary_Format"))
                Else
                    AppState.GridStates(CalIndex).Base.Binary_Format = False
                End If

                AppState.GridStates(CalIndex).Base.DD_PageSize = AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.PageSizeFromOpenedDatabase(insiemeRowsEditabili(IndexInChargedCalib - 1), "", PausaFlag_Y)
                AppState.GridStates(CalIndex).Base.PausaFlag = PausaFlag_Y
                AppState.GridStates(CalIndex).Base.MaxDownloadBuffer = CInt(insiemeRowsEditabili(IndexInChargedCalib - 1).Item("MaxDownloadBuffer"))
                If insiemeRowsEditabili(IndexInChargedCalib - 1).Table.Columns.Contains("ReadOnly") Then
                    AppState.GridStates(CalIndex).Base.ReadOnlyFlag = CBool(insiemeRowsEditabili(IndexInChargedCalib - 1).Item("ReadOnly"))
                Else
                    AppState.GridStates(CalIndex).Base.ReadOnlyFlag = False
                End If

                ' Returns whether the start, stop and size parameters exist, and passes the table
                ' length back in LunghezzaTabella; when they are missing, message 175 is shown and
                ' the load aborts.
                ExistParams_YFlag = AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.GetLunghezzaTabella(AppConfiguration.CalibrationNotOnly, insiemeRowsEditabili(IndexInChargedCalib - 1), DeviceNameDatabase, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", LunghezzaTabella)

                If ExistParams_YFlag = False Then
                    DeviceHelper.AnnullaCalibrazione(AppState.CalibEditors(CalIndex))
                    DataSetSingleIndex.Dispose()
                    ' A zero-length array, so the message is shown with no substitution arguments.
                    Dim emptyString(-1) As String
                    ok = MessageBoxHelper.ShowMessage(AppShell.MainWindowHolder.frmMDI, VectorDisplayHost.MessageCaption, VectorDisplayHost.LanguageDatabase, AppState.LanguageName, MsgBoxStyle.OkOnly, 175, emptyString)
                    TableSession.ResetTable(CalIndex)
                    Exit Sub
                End If

                AppState.GridStates(CalIndex).memorySize = LunghezzaTabella

                AppState.GridStates(CalIndex).Base.DD_ByteUpdateDelay = CLng(AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.ByteUpdateDelayFromOpenedDatabase(insiemeRowsEditabili(IndexInChargedCalib - 1), ""))

                ' The result decides whether the table goes through the flag-word path;
                ' IndirizzoAssolutoWwTab1 is passed in and its validity is checked right after.
                bypassed = AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.GetParolaFlagDaIndirizzoAssolutoInizioTab1(insiemeRowsEditabili(IndexInChargedCalib - 1), DeviceNameDatabase, EvneZa.ContenutoCampoStpp(Construct), rispostamsgboxvsspnp <> "", AppState.GridStates(CalIndex).Base.IndirizzoAssolutoWwTab1)

                If bypassed = True Then

                    If AppState.GridStates(CalIndex).Base.IndirizzoAssolutoWwTab1.IsOK() = False Then
                        DeviceHelper.AnnullaCalibrazione(AppState.CalibEditors(CalIndex))
                        DataSetSingleIndex.Dispose()
                        TableSession.ResetTable(CalIndex)
                        Exit Sub
                    End If

                    ' The offset between the first table's start and its flag word; e.g. start
                    ' 0x8000 and flag word 0x1000 give 0x7000.
                    IndirizzoTabella = CLng(AppState.GridStates(CalIndex).Base.IndirizzoAssolutoInizioTab1.ReadOnlyAddressValue()) - _
                    CLng(AppState.GridStates(CalIndex).Base.IndirizzoAssolutoWwTab1.ReadOnlyAddressValue())

                    ' The selected table's flag-word address is shifted by the same offset; e.g.
                    ' selected start 0x9000 minus 0x7000 gives 0x2000. A start below the offset
                    ' leaves the address initialized instead.
                    If AppState.GridStates(CalIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() >= IndirizzoTabella Then
                        AppState.GridStates(CalIndex).Base.IndirizzoAssolutoWwTabSelezionata.SetAddress(CULng(AppState.GridStates(CalIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() - IndirizzoTabella))
                    Else
                        AppState.GridStates(CalIndex).Base.IndirizzoAssolutoWwTabSelezionata.Initialize()
                    End If
                End If

                PassKeyBypassed_Y = False
                If bypassed = True Then
                    ena = False
                    ' Checks the flag word for the selected table. ena is set when the password
                    ' changed, and PassKeyCancelEnable tells whether a refusal should cancel the
                    ' load.
                    If AppConstants.VectorDisplayHost.DataManager.Check_Parola_Tabelle(CType(AppShell.MainWindowHolder.frmMDI, Form).Text, True, AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj, DeviceNameDatabase, AppState.GridStates(CalIndex).Base.IndirizzoAssolutoWwTabSelezionata.ReadOnlyAddressValue(), CShort(numberOfIndexToUpload), VectorDisplayHost.LanguageDatabase, AppState.LanguageName, False, PassKeyCancelEnable, ena) = True Then
                        'se = stato cliccato il bottone OK oppure c'è la chiave vuota
                        PassKeyBypassed_Y = True
                        AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.ApriMappa(DeviceNameDatabase, rispostamsgboxvsspnp, numberOfIndexToUpload, AppConfiguration.CalibrationNotOnly)
                        If ena Then
                            ProcessAndWindowModule.CalibrationPasswordHasChanged(1, numberOfIndexToUpload, CalibrationProgressService.GetCalibrationPassword())
                        End If
                    Else
                        ' When the check fails but cancel is not enabled, the load is neither
                        ' aborted nor performed: the block below is skipped and only the final
                        ' Dispose runs.
                        If PassKeyCancelEnable = True Then
                            DeviceHelper.AnnullaCalibrazione(AppState.CalibEditors(CalIndex))
                            DataSetSingleIndex.Dispose()
                            TableSession.ResetTable(CalIndex)
                            Exit Sub
                        End If
                    End If
                End If

                ' Loading proceeds either when the table has no flag word or when the passkey
                ' check accepted it.
                If bypassed = False Or PassKeyBypassed_Y = True Then

                    Dim AmmPwdStartAddress As New AddressS
                    ' Two clones keep the selected start address unchanged; AmmPwdStartAddress is
                    ' passed to the descriptor reader and CurrCalAmmPwdStartAddress is moved to
                    ' the software name field.
                    AmmPwdStartAddress = CType(AppState.GridStates(CalIndex).Base.IndirizzoAssolutoInizioTabSelezionata.Clone(), AddressS)

                    Dim CurrCalAmmPwdStartAddress As New AddressS
                    CurrCalAmmPwdStartAddress = CType(AppState.GridStates(CalIndex).Base.IndirizzoAssolutoInizioTabSelezionata.Clone(), AddressS)

                    Dim CalAmmSWNameELFAddrOffset As New OggettoDescrittoreClass
                    If MemoryBlockReader.ReadSoftwareNameDescriptor(DataSetSingleIndex, 1, CalIndex, AmmPwdStartAddress, CalAmmSWNameELFAddrOffset, ExistsParametro_Calibration_DD_File_Name_ELFAddrOffset) = True Then
                        ' Example: a table starting at 0x4000 with a name field at byte 0x20 reads
                        ' the name from 0x4020, for lunghezza_in_bytes bytes.
                        CurrCalAmmPwdStartAddress.SetAddress(CULng(AmmPwdStartAddress.ReadOnlyAddressValue() + CalAmmSWNameELFAddrOffset.byte_inizio.QByte))
                        LunghezzaStringaSoft = CalAmmSWNameELFAddrOffset.lunghezza_in_bytes.QByte
                    Else
                        LunghezzaStringaSoft = 0
                    End If

                    ' If the descriptor reader reports this parameter, the load is abandoned
                    ' without a message.
                    If ExistsParametro_Calibration_DD_File_Name_ELFAddrOffset = True Then
                        DeviceHelper.AnnullaCalibrazione(AppState.CalibEditors(CalIndex))
                        DataSetSingleIndex.Dispose()
                        TableSession.ResetTable(CalIndex)
                        Exit Sub
                    End If

                    SWNameStringFromDD_CAL_HEX = ""

                    If LunghezzaStringaSoft > 0 Then
                        ' A failed read of the software name shows message 176 and aborts.
                        If AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.SCO_ReadSWNAmeString(AppConfiguration.CalibrationNotOnly, DeviceNameDatabase, CurrCalAmmPwdStartAddress.ReadOnlyAddressValue(), LunghezzaStringaSoft, SWNameStringFromDD_CAL_HEX) = False Then
                            DeviceHelper.AnnullaCalibrazione(AppState.CalibEditors(CalIndex))
                            Dim emptyString(-1) As String
                            ok = MessageBoxHelper.ShowMessage(AppShell.MainWindowHolder.frmMDI, VectorDisplayHost.MessageCaption, VectorDisplayHost.LanguageDatabase, AppState.LanguageName, MsgBoxStyle.OkOnly, 176, emptyString)
                            DeviceHelper.AnnullaCalibrazione(AppState.CalibEditors(CalIndex))
                            DataSetSingleIndex.Dispose()
                            TableSession.ResetTable(CalIndex)
                            Exit Sub
                        End If

                    Else
                        ' With no name field, the 1-based index becomes the name; Str(3) gives "
                        ' 3", trimmed to "3", so the file name below becomes "3.TAB".
                        SWNameStringFromDD_CAL_HEX = Trim(Str(IndexInChargedCalib))
                    End If

                    ' Splits the name into the calibration name, the date-time part and the time
                    ' alone; these are shown in the editor labels after a successful load.
                    BriraLix.IsolaPartiNomeTabella(SWNameStringFromDD_CAL_HEX, NomeSoloCalibrazioneInCalib, DataEVOraNelFileTAB_NomeInCalib, OraSoloTabella)
                    AMM_Filename = Trim(SWNameStringFromDD_CAL_HEX)
                    'Potrebbe già avere estensione .tab, ma qua lo aggiungiamo comunque
                    CalibrationFileName = AMM_Filename & ".TAB"

                    AppState.GridStates(CalIndex).Base.Devicename = DeviceNameDatabase
                    AppState.GridStates(CalIndex).Base.CurrentDeviceIsEncrypted = CurrDevIsPassParams

                    AppState.GridStates(CalIndex).Base.ContenutoCampoPerAperturaMappa = rispostamsgboxvsspnp

                    AppState.GridStates(CalIndex).Base.ElfOriented = AppState.CalibEditors(CalIndex).servernodeslist(0).ECTCommObj.DevIDVAR(DeviceNameDatabase).ElfOriented

                    ' Only negative addresses are changed here; they are reset through Initialize.
                    If AppState.GridStates(CalIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() >= 0 Then
                    Else
                        AppState.GridStates(CalIndex).Base.IndirizzoAssolutoInizioTabSelezionata.Initialize()
                    End If

                    AppState.GridStates(CalIndex).Base.Calibration1BasedIndex = numberOfIndexToUpload
                    ' Both animation channels are bound to this device and their variable sources
                    ' are cleared, so they do not keep addresses from a previous table.
                    AppState.GridStates(CalIndex).CanaliAnimazioni(1).DbMisBasePuro_set(DeviceNameDatabase)
                    AppState.GridStates(CalIndex).CanaliAnimazioni(1).VarAddressAndSize.VarSource.initialize()

                    AppState.GridStates(CalIndex).CanaliAnimazioni(2).DbMisBasePuro_set(DeviceNameDatabase)
                    AppState.GridStates(CalIndex).CanaliAnimazioni(2).VarAddressAndSize.VarSource.initialize()

                    ' ReDim Preserve can only grow the last dimension, so only the byte column is
                    ' extended; e.g. a length of 4096 with UBound 2047 becomes UBound 4095. The
                    ' buffer never shrinks here.
                    If UBound(AppState.TableBuffer, 2) < LunghezzaTabella - 1 Then
                        ReDim Preserve AppState.TableBuffer(UBound(AppState.TableBuffer, 1), LunghezzaTabella - 1)
                    End If

                    AppState.GridStates(CalIndex).Base.num_bytes_tabella = LunghezzaTabella

                    ' Marks the descriptor tree as not loaded until BuildTree runs after a
                    ' successful load.
                    AppState.GridStates(CalIndex).AlberoDescrittoreCaricato = False

                    ' ExistPasskey_Y is filled by LoadTable and passed on to ApplyLoadedTable; the
                    ' editor is updated only when loading succeeds.
                    If TableSession.LoadTable(DataSetSingleIndex, CalIndex, CalibrationFileName, ExistPasskey_Y) = True Then
                        TableSession.ApplyLoadedTable(DataSetSingleIndex, CalIndex, AppState.CalibEditors(CalIndex), ExistPasskey_Y)

                        AppState.GridStates(CalIndex).NomeInCalibrazione = NomeSoloCalibrazioneInCalib
                        AppState.GridStates(CalIndex).DataInCalibrazione = DataEVOraNelFileTAB_NomeInCalib
                        AppState.GridStates(CalIndex).OraInCalibrazione = OraSoloTabella

                        AppState.CalibEditors(CalIndex).CalibrationIndex.Text = CStr(numberOfIndexToUpload)
                        AppState.CalibEditors(CalIndex).DeviceName.Text = Path.GetFileNameWithoutExtension(AppState.CalibEditors(CalIndex).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(AppState.GridStates(CalIndex).device_selezionato_indiceDevice))
                        AppState.CalibEditors(CalIndex).NOME_LABEL.Text = AppState.GridStates(CalIndex).NomeInCalibrazione
                        AppState.CalibEditors(CalIndex).DATA_LABEL.Text = MessageBoxHelper.FormatDate(AppState.GridStates(CalIndex).DataInCalibrazione) & " " & AppState.GridStates(CalIndex).OraInCalibrazione

                        AppState.CalibEditors(CalIndex).DEVICESCELTO.Visible = True
                        AppState.CalibEditors(CalIndex).INFOTABELLACARICATA.Visible = True
                        ' Save is enabled only when the grid state does not mark the table as new
                        ' and still to be saved.
                        AppState.CalibEditors(CalIndex).Savetofilemenu2.Enabled = Not AppState.GridStates(CalIndex).NewToBeSaved
                        AppState.CalibEditors(CalIndex).Closemenu2.Visible = True
                        TableSession.RefreshTableView(CalIndex)

                        Dim ridimensionaGigiTab1ERow As New OggettoDescrittoreClass

                        ' A fresh descriptor and the SYSBYTE values are filled by
                        ' LoadChecksumValues, then passed to ShowChecksumLabel, so the two calls
                        ' must stay in this order.
                        LoadChecksumValues(CalIndex, ridimensionaGigiTab1ERow, SYSBYTEnum1lo, SYSBYTEnum1hi, False)
                        ShowChecksumLabel(CalIndex, ridimensionaGigiTab1ERow, SYSBYTEnum1lo, SYSBYTEnum1hi)

                        CalibrationTreeBuilder.BuildTree(CalIndex, True, True)

                        AppState.CalibEditors(CalIndex).ValutaCompare()

                        ' Each successful load gets a new GUID that identifies this editing
                        ' session.
                        AppState.GridStates(CalIndex).CalibrationEditingGUID = Guid.NewGuid.ToString

                        CalibrationEvents.AppState.RaiseCalibrationLoaded(CalIndex)

                        CalibrationProgressService.PanicConnectedHasChanged(CalIndex, False, 1000, 0UL, 0)
                    End If

                    ' Menus, calibration window and status bar are refreshed whether or not
                    ' LoadTable succeeded.
                    HookRunner.RefreshMenus()
                    HookRunner.RefreshCalibrationWindow(CalIndex)
                    HookRunner.RefreshStatusBar()

                End If
            End If
        End If
        ' Reached only on paths that did not exit early, including a failed device read or
        ' validation, since each early exit disposes the DataSet itself.
        DataSetSingleIndex.Dispose()

    End Sub

End Module
End Namespace
