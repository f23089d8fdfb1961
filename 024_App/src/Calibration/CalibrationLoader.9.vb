' Loads a device's calibration map into one editor channel and lists the writer used for each
' descriptor type. LoadDeviceCalibration reads the device macro into a DataSet and records the
' device identity and checksum in the channel's GridStates entry. It then reads the table geometry
' from the first digital-writeable part-number row, passes the map's protection check and reads
' the table name from the device. Last, it sizes the shared byte buffer, loads the descriptor tree
' and refreshes the editor's labels, checksum, comparison and permissions. Every failure after the
' DataSet is created resets the editor, disposes the DataSet and returns. DispatchDescriptor
' routes one descriptor to its writer by its tipo code.
Imports CalneZa
Imports CalneZa.EvneZa
Imports CalneZa.BriraLix
Imports CalneZa.ProcessAndWindowModule

Namespace Calibration
Partial Module CalibrationLoader
    ''' <summary>
    ''' Every state read and write below is indexed by indice_canale, so the index must be valid for
    ''' both AppState.CalibEditors and AppState.GridStates.
    ''' </summary>
    Public Sub LoadDeviceCalibration(ByVal indice_canale As Integer)

        ' Passed to the macro read as its send-command argument; it stays False here.
        Dim send_command As Boolean = False

        Dim frm_txt As String = ""
        ' Byte length of the table-name string taken from the descriptor; 0 means no descriptor
        ' was found, and the name is then built from the constant "1".
        Dim mare As Integer

        ' Replaced by the result of the static-table start lookup; only its IsOK is tested.
        Dim rapresentazioni_combo_background_task As New AddressS

        ' Nothing on an Integer gives 0; GetLunghezzaTabella later puts the table length in bytes
        ' here.
        Dim rslt As Integer = Nothing
        Dim TIENICONTO_versione As String = ""
        Dim risultato_getlunghezzatabella As Boolean
        Dim nome_tabella As String = ""
        Dim DATA_tabella As String = "", ora_tabella As String = ""
        Dim dopoRichiesteUScita As Boolean
        Dim TROVATA As Boolean
        Dim PausaFlag As Boolean = False
        Dim NOMEFILE As String = ""

        Dim CampoPassword_1_0_base As String = ""
        ' The device path is resolved from the selected device index before the connection check,
        ' and is stored as the calibration's device name once the map is accepted.
        Dim devicename As String = AppContext.AppState.CalibEditors(indice_canale).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(AppContext.AppState.GridStates(indice_canale).device_selezionato_indiceDevice)

        Dim DATASET_calibration_on_device As New DataSet

        ' Nothing is read when there is no connection, so the channel state is left as it was.
        If Not AppConfig.AppConfiguration.IsConnected Then Return

        Dim xmlFlag1 As Boolean = False, xmlFlag2 As Boolean = False
        ' The two checksum bytes filled by the macro read; they are combined into one 16-bit value
        ' further down.
        Dim CasLoVar1 As Byte = 0, CasHiVar1 As Byte = 0
        Dim deviceIsEncrypted As Boolean = False, deviceIsPP As Boolean = False

        ' The map is processed only if the macro read succeeds. It fills the DataSet, the checksum
        ' bytes and the encryption flags for the selected device, and shows messages unless
        ' SuppressMessages is set.
        If AppContext.AppState.CalibEditors(indice_canale).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(MainApp.AppShell.MainWindowHolder.frmMDI,
                                  AppConstants.VectorDisplayHost.DeviceManager,
                                  DATASET_calibration_on_device,
                                  AppContext.AppState.GridStates(indice_canale).device_selezionato_indiceDevice,
                                  send_command,
                                  0,
                                  xmlFlag1,
                                  xmlFlag2,
                                  CasLoVar1,
                                  CasHiVar1,
                                  Not AppConstants.VectorDisplayHost.SuppressMessages,
                                  deviceIsEncrypted,
                                  deviceIsPP,
                                  False) Then
            ' A second check on the DataSet content itself; if either check fails, the method only
            ' disposes the DataSet at its end.
            If CalibrationIO.TableSession.checkile_calibration_on_device(DATASET_calibration_on_device, False) Then

                ' Marks the loaded table as type 1 in the channel state.
                AppContext.AppState.GridStates(indice_canale).Base.TabelType = 1

                '+++++++++++++++++++++++++++++++++++++++++++++++
                If AppConfig.AppConfiguration.IsConnected Then
                    ' Keeps the dashboard's current Enabled value so it can be disabled while the
                    ' channel is opened and restored afterwards, whatever it was before.
                    Dim vecchio_lntb_ActiveDisabled As Boolean

                    vecchio_lntb_ActiveDisabled = MainApp.AppShell.MainWindowHolder.frmMDI.ritornaCircutInternoComponenti_Dashboard_LNTBDashBoard().Enabled
                    ' Disabled during ReadInDatabaseOpenChannel, so the dashboard cannot be used
                    ' while the channel opens.
                    MainApp.AppShell.MainWindowHolder.frmMDI.ritornaCircutInternoComponenti_Dashboard_LNTBDashBoard().Enabled = False

                    ' apertura canale
                    CalibrationRefreshService.DeviceViewController.ReadInDatabaseOpenChannel(indice_canale, False)

                    MainApp.AppShell.MainWindowHolder.frmMDI.ritornaCircutInternoComponenti_Dashboard_LNTBDashBoard().Enabled = vecchio_lntb_ActiveDisabled
                End If
                '+++++++++++++++++++++++++++++++++++++++++++++++

                '+++++++++++++++++++++++++++++++++++++++++++++++
                AppContext.AppState.GridStates(indice_canale).Base.CurrentDeviceIsEncrypted = deviceIsEncrypted
                ' These flags come from the macro read and are overwritten later from
                ' GetDeviceIsEncrypted once the table length is known.
                AppContext.AppState.GridStates(indice_canale).Base.CurrentDeviceIsPP = deviceIsPP

                ' The byte in CasLoVar1 becomes the high-order byte. For example, CasLoVar1 = 18
                ' and CasHiVar1 = 52 give 18*256+52 = 4660, and the largest possible value is
                ' 65535.
                AppContext.AppState.GridStates(indice_canale).device_della_calibrazione_Checksum = CasLoVar1 * 256 + CasHiVar1
                ' Records which device the calibration belongs to, separately from the selected
                ' device, which can change later.
                AppContext.AppState.GridStates(indice_canale).device_della_calibrazione_indiceDevice = AppContext.AppState.GridStates(indice_canale).device_selezionato_indiceDevice
                AppContext.AppState.GridStates(indice_canale).device_della_calibrazione_nome = devicename

                ' ho letto l'indice 3 è l'unico indice di mappa di calibrazione 
                ' quindi estraggo la partnumber table
                Dim Part_Number_Tables() As DataRow = DATASET_calibration_on_device.Tables("MemoryMap").Select("CalibrationType=" & Str(CByte(3)), "Counter ASC")

                ' Start as empty arrays so the Length test below works even if the split leaves an
                ' array unfilled.
                Dim part_number_table_analog_not_writeable() As DataRow = New DataRow() {}
                Dim part_number_table_analog_writeable() As DataRow = New DataRow() {}
                Dim part_number_table_digital_writeable() As DataRow = New DataRow() {}
                Dim part_number_table_digital_not_writeable() As DataRow = New DataRow() {}

                AppContext.AppState.CalibEditors(indice_canale).CalibECTDevicesXMLClassObj.ricavaInsiemi_download_upload_editable_exportable(Part_Number_Tables, 3, part_number_table_analog_not_writeable, part_number_table_analog_writeable, part_number_table_digital_writeable, part_number_table_digital_not_writeable)

                ' verifiche di versione standard di mappa di calibrazione devono esserci comunque
                CanDeviceMap.DeviceTables.ConfigureCanDevice(indice_canale, DATASET_calibration_on_device, deviceIsEncrypted, frm_txt, AppContext.AppState.GridStates(indice_canale).device_selezionato_indiceDevice)

                ' Index 0 of the digital-writeable set supplies the format, page size, buffer
                ' size, read-only flag and table addresses, so a map without such a row is
                ' rejected with no message.
                If part_number_table_digital_writeable.Length = 0 Then
                    CalibrationCleanup.DeviceHelper.ResetEditor(AppContext.AppState.CalibEditors(indice_canale))
                    DATASET_calibration_on_device.Dispose()
                    Return
                End If
                ' The first server node carries every device communication call in this method.
                AppContext.AppState.GridStates(indice_canale).Base.ElfOriented = AppContext.AppState.CalibEditors(indice_canale).servernodeslist(0).ECTCommObj.DevIDVAR(frm_txt).ElfOriented

                ' The password-field content is kept in a local because its non-empty state
                ' decides the protection-word lookup, and ApriMappa uses it to open the map.
                CampoPassword_1_0_base = AppContext.AppState.CalibEditors(indice_canale).servernodeslist(0).ECTCommObj.ContenutoCampoGetPassSt(DATASET_calibration_on_device)

                AppContext.AppState.GridStates(indice_canale).Base.ContenutoCampoPerAperturaMappa = CampoPassword_1_0_base

                '-----------------------------------------------------------------------------------------------------------------

                NOMEFILE = AppContext.AppState.CalibEditors(indice_canale).servernodeslist(0).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(DATASET_calibration_on_device)
                '-----------------------------------------------------------------------------------------------------------------

                rapresentazioni_combo_background_task = AppContext.AppState.CalibEditors(indice_canale).servernodeslist(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(AppConfig.AppConfiguration.IsConnected, frm_txt, False)

                ' Records which device the static-table start lookup was run for.
                AppContext.AppState.GridStates(indice_canale).device_selezionato_indiceDevice_durante_ultima_ricerca_inizio_tabella_statica = AppContext.AppState.GridStates(indice_canale).device_selezionato_indiceDevice

                ' A failed static-table lookup is reported as a communication problem with no
                ' detail text.
                If Not rapresentazioni_combo_background_task.IsOK Then
                    CalibrationCleanup.DeviceHelper.ResetEditor(AppContext.AppState.CalibEditors(indice_canale))
                    AppContext.AppState.CalibEditors(indice_canale).servernodeslist(0).ECTCommObj.MessaggioProblemaComunicazione(frm_txt, AppConstants.VectorDisplayHost.CasVarBin, AppContext.AppState.MyLastSelectdDevice, "", False)
                    DATASET_calibration_on_device.Dispose()
                    Return
                End If

                'Ricava INCLUDE_BINARY_FORMAT_F3170
                Dim Table_object As DataTable = DATASET_calibration_on_device.Tables("MemoryMap")

                ' Binary_Format is an optional column: when it is absent the format is taken as
                ' False.
                If part_number_table_digital_writeable(0).Table.Columns.Contains("Binary_Format") Then
                    AppContext.AppState.GridStates(indice_canale).Base.Binary_Format = CBool(part_number_table_digital_writeable(0).Item("Binary_Format"))
                Else
                    AppContext.AppState.GridStates(indice_canale).Base.Binary_Format = False
                End If

                ' PausaFlag is passed to the page-size reader and then stored in the channel state
                ' just after.
                AppContext.AppState.GridStates(indice_canale).Base.DD_PageSize = AppContext.AppState.CalibEditors(indice_canale).servernodeslist(0).ECTCommObj.PageSizeFromOpenedDatabase(part_number_table_digital_writeable(0), "", PausaFlag)

                AppContext.AppState.GridStates(indice_canale).Base.PausaFlag = PausaFlag

                ' MaxDownloadBuffer is read without a column check, so the MemoryMap table must
                ' have this column.
                AppContext.AppState.GridStates(indice_canale).Base.MaxDownloadBuffer = CInt(part_number_table_digital_writeable(0).Item("MaxDownloadBuffer"))

                ' Like Binary_Format, a missing ReadOnly column means the table is writable.
                If part_number_table_digital_writeable(0).Table.Columns.Contains("ReadOnly") Then
                    AppContext.AppState.GridStates(indice_canale).Base.ReadOnlyFlag = CBool(part_number_table_digital_writeable(0).Item("ReadOnly"))
                Else
                    AppContext.AppState.GridStates(indice_canale).Base.ReadOnlyFlag = False

                End If

                ' Table 1's absolute start address is taken from the XA_AMMStartAddress column
                ' through the device connection. The selected-table address starts from the same
                ' value.
                AppContext.AppState.GridStates(indice_canale).Base.IndirizzoAssolutoInizioTab1 = AppContext.AppState.CalibEditors(indice_canale).servernodeslist(0).ECTCommObj.Get_XA_AMMStartAddress(AppConfig.AppConfiguration.IsConnected, frm_txt, part_number_table_digital_writeable(0), "XA_AMMStartAddress")

                AppContext.AppState.GridStates(indice_canale).Base.IndirizzoAssolutoInizioTabSelezionata = CType(AppContext.AppState.GridStates(indice_canale).Base.IndirizzoAssolutoInizioTab1.Clone, AddressS)

                AppContext.AppState.GridStates(indice_canale).Base.DD_ByteUpdateDelay = CLng(AppContext.AppState.CalibEditors(indice_canale).servernodeslist(0).ECTCommObj.ByteUpdateDelayFromOpenedDatabase(part_number_table_digital_writeable(0), ""))

                ' An invalid start address stops the load with a communication message that
                ' carries the first-calibration-address error text in the current language.
                If Not AppContext.AppState.GridStates(indice_canale).Base.IndirizzoAssolutoInizioTabSelezionata.IsOK Then
                    CalibrationCleanup.DeviceHelper.ResetEditor(AppContext.AppState.CalibEditors(indice_canale))
                    AppContext.AppState.CalibEditors(indice_canale).servernodeslist(0).ECTCommObj.MessaggioProblemaComunicazione(frm_txt, AppConstants.VectorDisplayHost.CasVarBin, AppContext.AppState.MyLastSelectdDevice, VoceDiDatabaseMenu(AppConstants.VectorDisplayHost.CasVarBin, "CommunicationErrorMessages", "DETAILED_ERROR_FirstCalibration_Address", AppContext.AppState.CurrentLanguage, Nothing), False)
                    DATASET_calibration_on_device.Dispose()
                    Return
                End If

                ' TROVATA reports whether a protection word address was found for table 1. When it
                ' is True, IndirizzoAssolutoWwTab1 holds that address.
                TROVATA = AppContext.AppState.CalibEditors(indice_canale).servernodeslist(0).ECTCommObj.GetParolaFlagDaIndirizzoAssolutoInizioTab1(part_number_table_digital_writeable(0), frm_txt, ContenutoCampoStpp(NOMEFILE), CampoPassword_1_0_base <> "", AppContext.AppState.GridStates(indice_canale).Base.IndirizzoAssolutoWwTab1)

                If TROVATA Then
                    ' A found but invalid word address ends the load without any message.
                    If Not AppContext.AppState.GridStates(indice_canale).Base.IndirizzoAssolutoWwTab1.IsOK Then
                        CalibrationCleanup.DeviceHelper.ResetEditor(AppContext.AppState.CalibEditors(indice_canale))

                        DATASET_calibration_on_device.Dispose()
                        Return
                    End If
                End If

                ' Set to True only when the protection check passes. Together with TROVATA it
                ' decides whether the table is loaded.
                dopoRichiesteUScita = False

                ' There are four outcomes. With no word found, the table loads. A passed check
                ' opens the map and loads the table. A failed check with ESC resets and returns. A
                ' failed check without ESC skips loading, and the DataSet is disposed at the end.
                If TROVATA Then
                    Dim richiediScriviPassword As Boolean = False
                    Dim Wrong_Password_pressed_ESC As Boolean = False

                    ' The check reads the word at IndirizzoAssolutoWwTab1 for table 1. It reports
                    ' through its ByRef flags whether ESC was pressed and whether a new password
                    ' must be written.
                    If AppConstants.VectorDisplayHost.DataManager.Check_Parola_Tabelle(MainApp.AppShell.MainWindowHolder.frmMDI.Text,
                                            True,
                                            AppContext.AppState.CalibEditors(indice_canale).servernodeslist(0).ECTCommObj,
                                            frm_txt,
                                            AppContext.AppState.GridStates(indice_canale).Base.IndirizzoAssolutoWwTab1.ReadOnlyAddressValue,
                                            CShort(1),
                                            AppConstants.VectorDisplayHost.CasVarBin,
                                            AppContext.AppState.CurrentLanguage,
                                            False,
                                            Wrong_Password_pressed_ESC,
                                            richiediScriviPassword) Then
                        dopoRichiesteUScita = True
                        ' The map is opened for table 1 with the stored password-field content
                        ' before the table name and length are read.
                        AppContext.AppState.CalibEditors(indice_canale).servernodeslist(0).ECTCommObj.ApriMappa(frm_txt,
                                                                                               CampoPassword_1_0_base,
                                                                                               1,
                                                                                               AppConfig.AppConfiguration.IsConnected)
                        ' A request from the check to write a password is handled right after the
                        ' map is opened, using the virgin password array for calibration type 3,
                        ' table 1.
                        If richiediScriviPassword Then
                            ' scrivo la password, 8 bytes byte a byte
                            CalibrationPasswordHasChanged(3, 1, CommunicationPolling.CalibrationProgressService.VirginPasswordArray())
                        End If
                    Else
                        ' Only ESC aborts with a reset. Any other failed check leaves the editor
                        ' as it is.
                        If Wrong_Password_pressed_ESC Then

                            CalibrationCleanup.DeviceHelper.ResetEditor(AppContext.AppState.CalibEditors(indice_canale))

                            DATASET_calibration_on_device.Dispose()
                            Return
                        End If
                    End If

                End If


                ' Both operands are Booleans, so Or gives the same result as OrElse here.
                If (Not TROVATA) Or (dopoRichiesteUScita) Then

                    Dim FieldDescriptor As New OggettoDescrittoreClass
                    Dim costante As String
                    Dim descriptorError As Boolean = False

                    Dim startaddress As New AddressS

                    ' The name string is read relative to the selected table's start, from a clone
                    ' of that address.
                    startaddress = CType(AppContext.AppState.GridStates(indice_canale).Base.IndirizzoAssolutoInizioTabSelezionata.Clone, AddressS)

                    costante = ""

                    ' On success, the read address moves forward by the descriptor's start offset.
                    ' For example, a start of 32768 with byte_inizio 16 reads from 32784, for
                    ' lunghezza_in_bytes bytes. A False return without descriptorError sets mare
                    ' to 0.
                    If DataReaders.MemoryBlockReader.EstraiDescrittore(DATASET_calibration_on_device, 3, indice_canale, startaddress, FieldDescriptor, descriptorError) Then
                        startaddress.SetAddress(CULng(startaddress.ReadOnlyAddressValue + FieldDescriptor.byte_inizio.QByte))
                        mare = FieldDescriptor.lunghezza_in_bytes.QByte
                    Else
                        mare = 0
                    End If

                    ' descriptorError is tested apart from the return value, so a descriptor that
                    ' is present but malformed stops the load, while a missing one only falls back
                    ' to "1".
                    If descriptorError Then
                        CalibrationCleanup.DeviceHelper.ResetEditor(AppContext.AppState.CalibEditors(indice_canale))
                        DATASET_calibration_on_device.Dispose()
                        Return
                    End If

                    If mare > 0 Then
                        ' The string read from the device is split into the table name, date and
                        ' time. A failed read shows message 176 with the channel's device name.
                        If AppContext.AppState.CalibEditors(indice_canale).servernodeslist(0).ECTCommObj.SCO_ReadSWNAmeString(AppConfig.AppConfiguration.IsConnected,
                                                frm_txt,
                                                startaddress.ReadOnlyAddressValue,
                                                mare,
                                                costante) Then
                            IsolaPartiNomeTabella(costante, nome_tabella, DATA_tabella, ora_tabella)
                        Else
                            CalibrationCleanup.DeviceHelper.ResetEditor(AppContext.AppState.CalibEditors(indice_canale))
                            Dim devicenamelst() As String = {CStr(AppContext.AppState.GridStates(indice_canale).Base.Devicename)}
                            MessageModule.MessageBoxHelper.ShowMessage(MainApp.AppShell.MainWindowHolder.frmMDI,
                                                                       AppConstants.VectorDisplayHost.MessageTitle,
                                                                       AppConstants.VectorDisplayHost.CasVarBin,
                                                                       AppContext.AppState.CurrentLanguage,
                                                                       MsgBoxStyle.OkOnly,
                                                                       176,
                                                                       devicenamelst)

                            DATASET_calibration_on_device.Dispose()

                            Return
                        End If
                    Else
                        ' Without a descriptor, the table name, date and time are taken from the
                        ' constant "1".
                        costante = "1"
                        IsolaPartiNomeTabella(costante, nome_tabella, DATA_tabella, ora_tabella)

                    End If

                    ' The table name with an .ECF extension is passed to CountDescriptors.
                    TIENICONTO_versione = nome_tabella & ".ECF"

                    ' ricava lunghezza tabella
                    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    Dim StartTableAddress_absolute As UInt64

                    ' The table length comes from the start, stop and size columns of the
                    ' digital-writeable row and is returned in rslt. A failure shows message 175
                    ' with no arguments.
                    risultato_getlunghezzatabella = AppContext.AppState.CalibEditors(indice_canale).servernodeslist(0).ECTCommObj.GetLunghezzaTabella(AppConfig.AppConfiguration.IsConnected, part_number_table_digital_writeable(0), frm_txt, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", rslt)

                    If Not risultato_getlunghezzatabella Then
                        CalibrationCleanup.DeviceHelper.ResetEditor(AppContext.AppState.CalibEditors(indice_canale))

                        DATASET_calibration_on_device.Dispose()
                        Dim devicenamelst() As String = {}
                        MessageModule.MessageBoxHelper.ShowMessage(MainApp.AppShell.MainWindowHolder.frmMDI,
                                                                   AppConstants.VectorDisplayHost.MessageTitle,
                                                                   AppConstants.VectorDisplayHost.CasVarBin,
                                                                   AppContext.AppState.CurrentLanguage,
                                                                   MsgBoxStyle.OkOnly,
                                                                   175,
                                                                   devicenamelst)

                        Return
                    Else

                        ' The same length is kept as memorySize here and as num_bytes_tabella
                        ' further down.
                        AppContext.AppState.GridStates(indice_canale).memorySize = rslt
                        StartTableAddress_absolute = AppContext.AppState.GridStates(indice_canale).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue
                        If StartTableAddress_absolute >= 0 Then

                        Else
                            AppContext.AppState.GridStates(indice_canale).Base.IndirizzoAssolutoInizioTabSelezionata.Initialize()
                        End If


                    End If
                    ' frm_txt, as left by the calls above, becomes the channel's device name.
                    AppContext.AppState.GridStates(indice_canale).Base.Devicename = frm_txt

                    ' The encryption flags are read again from the device list and replace those
                    ' from the macro read.
                    AppContext.AppState.CalibEditors(indice_canale).CalibECTDevicesXMLClassObj.GetDeviceIsEncrypted(AppContext.AppState.GridStates(indice_canale).device_selezionato_indiceDevice, deviceIsEncrypted, deviceIsPP)
                    AppContext.AppState.GridStates(indice_canale).Base.CurrentDeviceIsEncrypted = deviceIsEncrypted
                    AppContext.AppState.GridStates(indice_canale).Base.CurrentDeviceIsPP = deviceIsPP

                    ' The loaded calibration is always index 1, matching the "1" shown in the
                    ' editor below.
                    AppContext.AppState.GridStates(indice_canale).Base.Calibration1BasedIndex = 1

                    ' Cleared once the map is open or found without a protection word; the local
                    ' copy has already been used.
                    AppContext.AppState.GridStates(indice_canale).Base.ContenutoCampoPerAperturaMappa = ""

                    AppContext.AppState.GridStates(indice_canale).Base.IndirizzoAssolutoWwTabSelezionata.Initialize()

                    ' Both animation channels are bound to the device and have their variable
                    ' sources reset, so no source from an earlier table remains.
                    AppContext.AppState.GridStates(indice_canale).CanaliAnimazioni(1).DbMisBasePuro_set(frm_txt)
                    AppContext.AppState.GridStates(indice_canale).CanaliAnimazioni(1).VarAddressAndSize.VarSource.initialize()

                    AppContext.AppState.GridStates(indice_canale).CanaliAnimazioni(2).DbMisBasePuro_set(frm_txt)
                    AppContext.AppState.GridStates(indice_canale).CanaliAnimazioni(2).VarAddressAndSize.VarSource.initialize()

                    ' CasL16VarBytes is shared across channels. Its second dimension only grows,
                    ' to fit rslt bytes. For example, an upper bound of 1023 with rslt 4096
                    ' becomes 4095, while rslt 512 leaves it unchanged. ReDim Preserve can change
                    ' only the last dimension, so the first keeps its bound.
                    If UBound(AppContext.AppState.CasL16VarBytes, 2) < (rslt - 1) Then
                        ReDim Preserve AppContext.AppState.CasL16VarBytes(UBound(AppContext.AppState.CasL16VarBytes, 1), rslt - 1)
                    End If
                    AppContext.AppState.GridStates(indice_canale).Base.num_bytes_tabella = rslt
                    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    AppContext.AppState.GridStates(indice_canale).AlberoDescrittoreCaricato = False

                    ' The descriptor tree is marked unloaded before the count, and
                    ' EstrazioneDescrittoreCorretta carries the count's result into
                    ' LoadDescriptorTree.
                    Dim EstrazioneDescrittoreCorretta As Boolean = False

                    ' If counting fails, the editor labels, checksum and permissions are not
                    ' refreshed, but the three hooks below still run.
                    If CalibrationIO.TableSession.CountDescriptors(DATASET_calibration_on_device, indice_canale, TIENICONTO_versione, EstrazioneDescrittoreCorretta) Then

                        CalibrationIO.TableSession.LoadDescriptorTree(DATASET_calibration_on_device, indice_canale, AppContext.AppState.CalibEditors(indice_canale), EstrazioneDescrittoreCorretta)


                        '+++++++++++++++++++++++++++++++++++++++++++++++++++

                        AppContext.AppState.GridStates(indice_canale).NomeInCalibrazione = nome_tabella
                        AppContext.AppState.GridStates(indice_canale).DataInCalibrazione = DATA_tabella
                        AppContext.AppState.GridStates(indice_canale).OraInCalibrazione = ora_tabella

                        AppContext.AppState.CalibEditors(indice_canale).CalibrationIndex.Text = "1"
                        ' Shows the device file name without folder or extension; for example,
                        ' Dev/Unit7.xml shows as Unit7.
                        AppContext.AppState.CalibEditors(indice_canale).DeviceName.Text = IO.Path.GetFileNameWithoutExtension(AppContext.AppState.CalibEditors(indice_canale).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(AppContext.AppState.GridStates(indice_canale).device_selezionato_indiceDevice))
                        AppContext.AppState.CalibEditors(indice_canale).NOME_LABEL.Text = AppContext.AppState.GridStates(indice_canale).NomeInCalibrazione
                        ' The formatted date and the raw time are joined with one space.
                        AppContext.AppState.CalibEditors(indice_canale).DATA_LABEL.Text = MessageModule.MessageBoxHelper.FormatDate(AppContext.AppState.GridStates(indice_canale).DataInCalibrazione) & " " & AppContext.AppState.GridStates(indice_canale).OraInCalibrazione
                        AppContext.AppState.CalibEditors(indice_canale).DEVICESCELTO.Visible = True
                        AppContext.AppState.CalibEditors(indice_canale).INFOTABELLACARICATA.Visible = True
                        ' Saving to file is offered only when the table is not marked as new and
                        ' still to be saved.
                        AppContext.AppState.CalibEditors(indice_canale).Savetofilemenu2.Enabled = Not AppContext.AppState.GridStates(indice_canale).NewToBeSaved
                        AppContext.AppState.CalibEditors(indice_canale).Closemenu2.Visible = True

                        CalibrationIO.TableSession.setLabelKeyMemoryProtectDownload(indice_canale)

                        Dim FieldDescriptor_origin_m As New OggettoDescrittoreClass
                        Dim MemStartAddress As Integer = 0
                        Dim MemSize As Integer = 0
                        ' The descriptor and the two integers are handed from LoadChecksumValues
                        ' straight to ShowChecksumLabel, so the label shows what the load left in
                        ' them.
                        LoadChecksumValues(indice_canale,
                                           FieldDescriptor_origin_m,
                                           MemStartAddress,
                                           MemSize,
                                           False)

                        ShowChecksumLabel(indice_canale, FieldDescriptor_origin_m, MemStartAddress, MemSize)

                        ' The comparison runs before ValutaCompare evaluates its result in the
                        ' editor.
                        CalibrationViewService.CalibrationTreeBuilder.EseguiComparazione2(indice_canale, True, True)
                        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                        AppContext.AppState.CalibEditors(indice_canale).ValutaCompare()
                        ' A fresh GUID marks each successful load as a new editing session for
                        ' this channel.
                        AppContext.AppState.GridStates(indice_canale).CalibrationEditingGUID = Guid.NewGuid.ToString ' identificativo
                        CalibrationEvents.AppState.SetPermissionsAtStart(indice_canale)
                        ' Permissions are set first, and then the title bar is updated for this
                        ' channel.
                        CommunicationPolling.CalibrationProgressService.ChangeTitleBarName(indice_canale, False, 1000, 0UL, 0)
                    End If

                    ' These hooks run on every path that reaches the table-load block, whether or
                    ' not the descriptor count succeeded.
                    CalibrationCleanup2.HookRunner.AggiornaTendinaWorkArray()
                    CalibrationCleanup2.HookRunner.ReadInDatabaseOpenChannelPollIsOnGoingCheck(indice_canale)
                    CalibrationCleanup2.HookRunner.AggiornaTendinaEnder()

                End If
            End If
        End If

        ' Reached on the success path and when a check skipped the load; every early return after
        ' the DataSet is created disposes it itself.
        DATASET_calibration_on_device.Dispose()

    End Sub
    ''' <summary>
    ''' e, i, rowindex and descriptorindex are passed unchanged to the chosen writer, and the
    ''' descriptor is passed on ByRef.
    ''' </summary>
    Public Sub DispatchDescriptor(ByVal e As Integer,
                          ByRef copy_elemento_da_analizzare As OggettoDescrittoreClass,
                          ByVal i As ULong,
                          ByVal rowindex As Integer,
                          ByVal descriptorindex As Integer)

        ' Each code is matched to one writer. Codes 6, 66, 69, 70 and 71 are listed with no
        ' action, and any code that is not listed also does nothing.
        Select Case copy_elemento_da_analizzare.tipo

            Case 60
                WriteRowByteByValue(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 61
                WriteRowWordChecked(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 2
                WriteRowByteByCorrectionMode(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 3
                WriteByteByLayout(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 7
                WriteRowByteWhenIndexed(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 8
                WriteByteByLayoutPlain(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 4
                WriteUnsignedByteDecimal(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 5
                WriteUnsignedWordDecimal(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 62
                WriteRowByteAtStart(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 63
                WriteCellByte(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 67
                WriteRowByteWhenSet(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 68
                WriteCellByteFromOne(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 64
                WriteRowWordWhenSet(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 65
                WriteCellWord(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 72
                WriteRowByteLinear(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 73
                WriteCellByteIndexed(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 74
                WriteRowWordGuarded(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 75
                WriteCellWordChecked(e, copy_elemento_da_analizzare, i, rowindex, descriptorindex)

            Case 6

            Case 66

            Case 69

            Case 70

            Case 71

        End Select

    End Sub

End Module
End Namespace
