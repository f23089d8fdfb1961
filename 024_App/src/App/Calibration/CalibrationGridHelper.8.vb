' Loads a calibration table from an online device into the calibration window selected by
' indiceFinestra. The single procedure reads the device's XML description into a local DataSet,
' checks that its version is compatible and restarts communication. It then stores the device
' flags, checksum, page size, buffer and read-only settings in the window's BasicCalibrationInfo.
' Next it resolves the start addresses and length of the chosen editable table, runs the
' access-word check when the device asks for one, and reads the table name from device memory.
' Finally it opens the calibration from the DataSet and refreshes menus, labels, checksum display
' and progress; each failure path resets the window's menu and view, disposes the DataSet and
' returns.
Imports TalvaLor
Imports CalneZa
Imports RemoteDeviceManagementInterface
Imports DorroLio

Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' IndiceCalibrazione is a 1-based position among the editable tables, and 0 is taken as the
    ''' first one; indiceFinestra indexes both AppState.CalibrationGlobals.Calibrations and
    ''' CalibrationMenus, so the two arrays must stay aligned for the same window.
    ''' </summary>
    Public Sub LoadCalibrationTable3(ByVal indiceFinestra As Integer, ByVal IndiceCalibrazione As Integer)


        ' Start address of the static table as returned by the device layer; only its IsOK result
        ' is used here, to decide whether communication works at all.
        Dim prima_add_in_simboli As New CalneZa.AddressS
        Dim ind As Int32
        Dim lunghezza_swname As Int32
        Dim resp As MsgBoxResult
        ' Passed to ResolveDeviceName and afterwards used as the device key for nearly every
        ' ECTCommObj call and stored as Devicename, so the resolve step must come before any of
        ' those calls.
        Dim Parola_per_classe_Utility_passata_a_componente As String = ""
        Dim NumBytes As Integer
        Dim lunghezza_ok As Boolean
        Dim bitmask As Boolean
        Dim annulla_caricamento As Boolean
        Dim tabella_ricodificata As Boolean
        Dim ContenutoCampo1Passata As String = ""
        Dim ContenutoCampoAkPassata As String = ""
        Dim IndirizzoAssoluto As Boolean
        Dim NomeTab As String = ""
        Dim NomeLetto As String = ""
        Dim DataLetta As String = ""
        Dim OraLetta As String = ""
        Dim IndirizzoAssolutoUb As Boolean
        Dim cambiato_statotoolbar As Boolean

        ' Reading a table needs a live device, so when the editor is offline the call returns at
        ' once without changing any window state.
        If Not AppState2.CalibrationEditorModule.IsOnline Then Exit Sub


        Dim avc As Boolean
        Dim avd As Boolean
        ' Path of the device selected in this window; after a successful XML read it is also
        ' recorded as the device the calibration belongs to.
        Dim curr_full_path_devicename = AppState.CalibrationGlobals.Calibrations(indiceFinestra).Device_selezionato_fullPathDeviceName

        ' Local DataSet holding the device description; every exit path disposes it, and the last
        ' line disposes it when no early exit occurs.
        Dim _dataset As New DataSet

        Dim XML_editable As Boolean
        Dim XML_download As Boolean
        Dim checksum_alto As Byte
        Dim checksum_basso As Byte

        Dim encrypted As Boolean
        Dim PP As Boolean


        Dim Tabella_editable As DataTable
        Dim InsiemeCalibrazioni() As DataRow
        Dim InsiemeDownload() As DataRow
        Dim InsiemeUpload() As DataRow
        Dim InsiemeEditabili() As DataRow
        Dim InsiemeExportabili() As DataRow

        ' Fills _dataset and, through its arguments, the editable and download flags, the two
        ' checksum bytes and the encrypted and PP flags; when it returns False nothing else runs
        ' except the final Dispose.
        If AppState.CalibrationGlobals.Calibrations(indiceFinestra).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(AppForms.AppRoot.MainForms.MainWindow, CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, _dataset, curr_full_path_devicename, avc, 0, XML_editable, XML_download, checksum_alto, checksum_basso, Not CalibrationEditor.ApplicationModule.IsDirty, encrypted, PP, False) Then


            ' An incompatible description is skipped silently: no message is shown and the window
            ' is not reset, only the DataSet is disposed.
            If CalibrationFiles.CalibrationLoader.IsVersionCompatible(_dataset, False) Then
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.TabelType = 1  'tipo file xml


                ' Keeps the toolbar's previous Enabled value, disables the toolbar while
                ' communication is set up, then restores the saved value, so a toolbar that was
                ' already disabled stays disabled.
                If AppState2.CalibrationEditorModule.IsOnline Then
                    cambiato_statotoolbar = AppForms.AppRoot.MainForms.MainWindow.MainToolbar.Enabled
                    AppForms.AppRoot.MainForms.MainWindow.MainToolbar.Enabled = False
                    Global.Calibration.Utilities.CalibrationUtilities.InitializeCommunication(indiceFinestra, False)
                    AppForms.AppRoot.MainForms.MainWindow.MainToolbar.Enabled = cambiato_statotoolbar
                End If


                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.CurrentDeviceIsEncrypted = encrypted
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.CurrentDeviceIsPP = PP

                ' Joins the two checksum bytes high byte first, for example 0x12 and 0x34 give
                ' 18*256 + 52 = 4660, which is 0x1234.
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).device_della_calibrazione_Checksum = checksum_alto * 256 + checksum_basso
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).Device_della_calibrazione_fullPathDeviceName = curr_full_path_devicename
                CalibrationFileWriter.AddressRangeResolver.ResolveDeviceName(indiceFinestra, _dataset, encrypted, Parola_per_classe_Utility_passata_a_componente, AppState.CalibrationGlobals.Calibrations(indiceFinestra).Device_selezionato_fullPathDeviceName)


                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.Devicename = Parola_per_classe_Utility_passata_a_componente
                ' The encrypted and PP flags are read again from the selected device path and
                ' overwrite the values the XML read set just above.
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).CalibECTDevicesXMLClassObj.GetDeviceIsEncrypted(AppState.CalibrationGlobals.Calibrations(indiceFinestra).Device_selezionato_fullPathDeviceName, encrypted, PP)
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.CurrentDeviceIsEncrypted = encrypted
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.CurrentDeviceIsPP = PP

                ' This value is stored for opening the map, and whether it is empty later decides
                ' one argument of the access-word query.
                ContenutoCampoAkPassata = AppState.CalibrationGlobals.Calibrations(indiceFinestra).ECTCommObj.ContenutoCampoGetPassSt(_dataset)
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.ContenutoCampoPerAperturaMappa = ContenutoCampoAkPassata

                ' ElfOriented is looked up by the resolved device name, so it depends on
                ' Parola_per_classe_Utility_passata_a_componente being set already.
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.ElfOriented = AppState.CalibrationGlobals.Calibrations(indiceFinestra).ECTCommObj.DevIDVAR(Parola_per_classe_Utility_passata_a_componente).ElfOriented

                ContenutoCampo1Passata = AppState.CalibrationGlobals.Calibrations(indiceFinestra).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(_dataset)
                prima_add_in_simboli = AppState.CalibrationGlobals.Calibrations(indiceFinestra).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(AppState2.CalibrationEditorModule.IsOnline, Parola_per_classe_Utility_passata_a_componente, False, True)

                ' Records the device path for which the static-table start was last searched.
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = AppState.CalibrationGlobals.Calibrations(indiceFinestra).Device_selezionato_fullPathDeviceName

                ' A failed static-table lookup is treated as a communication problem: the menu is
                ' reset, the message is shown, and only then are the DataSet and view released.
                If Not prima_add_in_simboli.IsOK Then
                    CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra))
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).ECTCommObj.MessaggioProblemaComunicazione(Parola_per_classe_Utility_passata_a_componente, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageId, "", False)
                    _dataset.Dispose()
                    CalibrationFiles.CalibrationLoader.ResetCalibrationView(indiceFinestra)
                    Exit Sub
                End If


                Tabella_editable = _dataset.Tables("MemoryMap")
                ' Takes the MemoryMap rows whose CalibrationType is 1, ordered by Counter;
                ' Str(CByte(1)) yields " 1" with a leading space, which the filter expression
                ' still reads as 1.
                InsiemeCalibrazioni = _dataset.Tables("MemoryMap").Select("CalibrationType=" & Str(CByte(1)), "Counter ASC")
                ' Zero-length arrays are created so the split call below receives real arrays
                ' rather than Nothing.
                ReDim InsiemeDownload(-1)
                ReDim InsiemeUpload(-1)
                ReDim InsiemeEditabili(-1)
                ReDim InsiemeExportabili(-1)


                ' Splits the type-1 rows into the download, upload, editable and exportable
                ' subsets; only the editable subset is used later in this procedure.
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).CalibECTDevicesXMLClassObj.RicavaInsiemi_download_upload_editable_exportable(InsiemeCalibrazioni, 1, InsiemeDownload, InsiemeUpload, InsiemeEditabili, InsiemeExportabili)

                ' Without an editable table there is nothing to load, so the window is reset with
                ' no message.
                If InsiemeEditabili.Length = 0 Then
                    CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra))
                    _dataset.Dispose()
                    CalibrationFiles.CalibrationLoader.ResetCalibrationView(indiceFinestra)
                    Exit Sub
                End If

                ' Page size, pause flag, download buffer and read-only flag are first taken from
                ' the first editable row; they are assigned again from the selected row further
                ' down, which is the same row when the index is 1.
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.DD_PageSize = DorroLio.ZenbeDor.PageSizeFromOpenedDatabase(InsiemeEditabili(0), "", avd)

                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.PausaFlag = avd

                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.MaxDownloadBuffer = CType(InsiemeEditabili(0).Item("MaxDownloadBuffer"), Integer)

                ' Older descriptions may lack the ReadOnly column, and then the table is treated
                ' as writable.
                If InsiemeEditabili(0).Table.Columns.Contains("ReadOnly") Then
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.ReadOnlyFlag = CBool(InsiemeEditabili(0).Item("ReadOnly"))
                Else
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.ReadOnlyFlag = False
                End If
                ' Start address of the first type-1 row, not the selected one; it serves as the
                ' reference point for computing the access-word address of the selected table.
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoInizioTab1 = AppState.CalibrationGlobals.Calibrations(indiceFinestra).ECTCommObj.Get_XA_AMMStartAddress(AppState2.CalibrationEditorModule.IsOnline, Parola_per_classe_Utility_passata_a_componente, InsiemeCalibrazioni(0), "XA_AMMStartAddress")

                If Not AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoInizioTab1.IsOK Then
                    CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra))
                    _dataset.Dispose()
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).ECTCommObj.MessaggioProblemaComunicazione(Parola_per_classe_Utility_passata_a_componente, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageId, CalneZa.EvneZa.VoceDiDatabaseMenu(CalibrationEditor.ApplicationModule.CalibrationDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_FirstCalibration_Address", AppState.CalibrationGlobals.LanguageCode, Nothing), False)
                    CalibrationFiles.CalibrationLoader.ResetCalibrationView(indiceFinestra)
                    Exit Sub
                End If

                ' A request for table 0 is turned into table 1, so the menu text and
                ' Calibration1BasedIndex show 1 rather than 0.
                If IndiceCalibrazione = 0 Then
                    IndiceCalibrazione = 1
                    ind = 1
                Else
                    ind = IndiceCalibrazione
                End If

                ' The requested index must not exceed the number of editable tables; with 3
                ' editable rows a request for 4 resets the window without a message.
                If InsiemeEditabili.Length < ind Then
                    CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra))
                    _dataset.Dispose()
                    CalibrationFiles.CalibrationLoader.ResetCalibrationView(indiceFinestra)
                    Exit Sub
                End If

                ' The array is 0-based while ind is 1-based, hence ind - 1 here and in the reads
                ' below.
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata = AppState.CalibrationGlobals.Calibrations(indiceFinestra).ECTCommObj.Get_XA_AMMStartAddress(AppState2.CalibrationEditorModule.IsOnline, Parola_per_classe_Utility_passata_a_componente, InsiemeEditabili(ind - 1), "XA_AMMStartAddress")

                If Not AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.IsOK Then
                    CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra))
                    _dataset.Dispose()
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).ECTCommObj.MessaggioProblemaComunicazione(Parola_per_classe_Utility_passata_a_componente, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageId, "", False)
                    CalibrationFiles.CalibrationLoader.ResetCalibrationView(indiceFinestra)
                    Exit Sub
                End If

                ' A missing Binary_Format column defaults to False.
                If InsiemeEditabili(ind - 1).Table.Columns.Contains("Binary_Format") Then
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.Binary_Format = CBool(InsiemeEditabili(ind - 1).Item("Binary_Format"))
                Else
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.Binary_Format = False
                End If


                ' These reads repeat the ones made from the first editable row, now from the
                ' selected row, and overwrite them.
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.DD_PageSize = DorroLio.ZenbeDor.PageSizeFromOpenedDatabase(InsiemeEditabili(ind - 1), "", avd)

                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.PausaFlag = avd
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.MaxDownloadBuffer = CType(InsiemeEditabili(ind - 1).Item("MaxDownloadBuffer"), Integer)

                If InsiemeEditabili(ind - 1).Table.Columns.Contains("ReadOnly") Then
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.ReadOnlyFlag = CBool(InsiemeEditabili(ind - 1).Item("ReadOnly"))
                Else
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.ReadOnlyFlag = False
                End If

                ' Works out the table length in bytes into NumBytes from the start, stop and size
                ' columns of the selected row; False aborts the load with message 175.
                lunghezza_ok = AppState.CalibrationGlobals.Calibrations(indiceFinestra).ECTCommObj.GetLunghezzaTabella(AppState2.CalibrationEditorModule.IsOnline, InsiemeEditabili(ind - 1), _
                                                                                Parola_per_classe_Utility_passata_a_componente, "XA_AMMStartAddress", "XA_AMMStopAddress", _
                                                                                 "XAV_SizeValue", NumBytes)

                If Not lunghezza_ok Then
                    CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra))
                    _dataset.Dispose()
                    ' The message is shown with an empty argument array.
                    Dim stringarray(-1) As String

                    resp = MessageDisplay.MessageService.ShowMessage(AppForms.AppRoot.MainForms.MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, _
                                               AppState.CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 175, stringarray)
                    CalibrationFiles.CalibrationLoader.ResetCalibrationView(indiceFinestra)
                    Exit Sub
                End If



                ' NumBytes is also stored as num_bytes_tabella and used to size
                ' Tabella_array_0based further down.
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).memorySize = NumBytes


                ' The byte update delay read from the selected row is stored as a Long.
                AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.DD_ByteUpdateDelay = CLng(DorroLio.ZenbeDor.ByteUpdateDelayFromOpenedDatabase(InsiemeEditabili(ind - 1), ""))

                '--la condizione per vedere se il device chiede parola d'accesso NON può più essere nome device perché è mutato, 
                ' NON può essere presenza di sistema di protezione perché comunque c'è lo start anche nel device quindi in questa maniera non vede il richiesta parola 
                'Non può essere IP perché anche ora che parlo con un device locale, se vedo da USB o seriale la parola in un altro dispositivo,
                ' poi la scrivo e da LAN non posso più accedere.


                AppState.CalibrationGlobals.Calibrations(indiceFinestra).Parola_richiesta = AppState.CalibrationGlobals.Calibrations(indiceFinestra).ECTCommObj.GetParolaFlagDaIndirizzoAssolutoInizioTab1(InsiemeEditabili(ind - 1), _
                             Parola_per_classe_Utility_passata_a_componente, CalneZa.EvneZa.ContenutoCampoStpp(ContenutoCampo1Passata), ContenutoCampoAkPassata <> "", _
                             AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoWwTab1)

                ' Parola_richiesta was set just above from the selected row, the device name, the
                ' transformed field content and whether ContenutoCampoAkPassata is non-empty; the
                ' same call also fills IndirizzoAssolutoWwTab1, which is needed only when a word
                ' is required.
                If AppState.CalibrationGlobals.Calibrations(indiceFinestra).Parola_richiesta Then
                    ':[&&: è un rimedio per sopperire al "salto" della tabella di flag di protezione


                    If Not AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoWwTab1.IsOK Then
                        ' Without a valid access-word address for the first table, the address for
                        ' the selected table cannot be derived, so the load stops.
                        CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra))
                        _dataset.Dispose()
                        CalibrationFiles.CalibrationLoader.ResetCalibrationView(indiceFinestra)
                        Exit Sub
                    End If

                    Dim indassWWA As Long
                    ' The access-word table is taken to sit at a fixed distance below each table
                    ' start; the distance is measured on the first table, for example 4096 - 3840
                    ' = 256.
                    indassWWA = CLng(AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoInizioTab1.ReadOnlyAddressValue) - CLng(AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoWwTab1.ReadOnlyAddressValue)
                    ' With the distance of 256 and a selected start of 5120, the selected
                    ' access-word address becomes 4864; when the start is smaller than the
                    ' distance the address is initialized, because the subtraction would go below
                    ' zero before the UInt64 conversion.
                    If AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue >= indassWWA Then
                        AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoWwTabSelezionata.SetAddress(CType(AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue - indassWWA, UInt64))
                    Else
                        AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoWwTabSelezionata.Initialize()
                    End If
                End If


                ' Set True only when the access-word check passes, and together with
                ' Parola_richiesta it decides whether the table is loaded at all.
                IndirizzoAssoluto = False
                If AppState.CalibrationGlobals.Calibrations(indiceFinestra).Parola_richiesta Then

                    bitmask = False
                    ' The check receives the derived access-word address of the selected table and
                    ' its index, returns True when access is granted, and reports a user cancel
                    ' through annulla_caricamento and a further condition through bitmask.
                    If CalibrationEditor.ApplicationModule.CalibrationEditor.Check_Parola_Tabelle(CType(AppForms.AppRoot.MainForms.MainWindow, Form).Text, True, AppState.CalibrationGlobals.Calibrations(indiceFinestra).ECTCommObj, _
                                       Parola_per_classe_Utility_passata_a_componente, AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoWwTabSelezionata.ReadOnlyAddressValue, CShort(IndiceCalibrazione), CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageCode, False, annulla_caricamento, bitmask) Then
                        IndirizzoAssoluto = True
                        ' After a passed check the map is opened with the stored field content
                        ' before any table data is read.
                        AppState.CalibrationGlobals.Calibrations(indiceFinestra).ECTCommObj.ApriMappa(Parola_per_classe_Utility_passata_a_componente, ContenutoCampoAkPassata, IndiceCalibrazione, AppState2.CalibrationEditorModule.IsOnline)
                        If bitmask Then

                            ' When the check reports bitmask, the password-change handling is
                            ' called for this table with the current progress state.
                            CalneZa.ProcessAndWindowModule.CalibrationPasswordHasChanged(1, IndiceCalibrazione, AppWindowState.CalibrationProgressMonitor.GetProgressState())

                        End If
                    Else

                        ' Only a cancel resets the window; a failed check without a cancel skips
                        ' the load below but leaves the menu and view as they are.
                        If annulla_caricamento Then
                            CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra))
                            _dataset.Dispose()
                            CalibrationFiles.CalibrationLoader.ResetCalibrationView(indiceFinestra)
                            Exit Sub
                        End If
                    End If
                End If

                ' Loading goes on when no access word is needed or when the check passed.
                If (Not AppState.CalibrationGlobals.Calibrations(indiceFinestra).Parola_richiesta) Or IndirizzoAssoluto Then

                    Dim IndirizzoAssolutoUaByte1 As New CalneZa.AddressS
                    ' Two clones of the selected start address are taken so that the descriptor
                    ' lookup and the later SetAddress never change the stored address.
                    IndirizzoAssolutoUaByte1 = AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Clone

                    IndirizzoAssolutoUb = False
                    Dim IndirizzoAssolutoUa As New CalneZa.AddressS
                    IndirizzoAssolutoUa = AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Clone


                    Dim ogg As New CalneZa.OggettoDescrittoreClass

                    'ATTENZIONE!!!!!!!!!!!!!!!!!!!!!!!!!!!!
                    'In Memory_Map gli elementi sopra di byte non possono avere dimensioni diverse da 1

                    If DescriptorReader.DescriptorLookup.FindDescriptor(_dataset, 1, indiceFinestra, IndirizzoAssolutoUaByte1, ogg, IndirizzoAssolutoUb) Then
                        ' When a descriptor is found, the name field address is the table start
                        ' plus its byte offset, for example 8192 + 16 = 8208, and the field length
                        ' is the name length to read.
                        IndirizzoAssolutoUa.SetAddress(CULng(IndirizzoAssolutoUaByte1.ReadOnlyAddressValue + ogg.byte_inizio.QByte))
                        lunghezza_swname = ogg.lunghezza_in_bytes.QByte
                    Else
                        ' Without a descriptor no name is read from the device and the table index
                        ' is used as the name.
                        lunghezza_swname = 0
                    End If

                    ' The lookup sets IndirizzoAssolutoUb to ask for the load to stop, which
                    ' happens after the name length has already been set.
                    If IndirizzoAssolutoUb Then
                        CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra))
                        _dataset.Dispose()
                        CalibrationFiles.CalibrationLoader.ResetCalibrationView(indiceFinestra)
                        Exit Sub
                    End If

                    Dim indicelocale As String = ""

                    'lo swname e' o vuoto (ind=0 [caso PC] oppure non deve essere letto dal device (ind=0 [caso dispositivo locale]
                    If lunghezza_swname > 0 Then
                        ' Reads lunghezza_swname bytes at the name field address into
                        ' indicelocale; a failed read stops the load with message 176.
                        If Not AppState.CalibrationGlobals.Calibrations(indiceFinestra).ECTCommObj.SCO_ReadSWNAmeString(AppState2.CalibrationEditorModule.IsOnline, Parola_per_classe_Utility_passata_a_componente, IndirizzoAssolutoUa.ReadOnlyAddressValue, lunghezza_swname, indicelocale) Then
                            CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra))
                            Dim stringarray(-1) As String
                            resp = MessageDisplay.MessageService.ShowMessage(AppForms.AppRoot.MainForms.MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, _
                                AppState.CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 176, stringarray)
                            CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra))
                            _dataset.Dispose()
                            CalibrationFiles.CalibrationLoader.ResetCalibrationView(indiceFinestra)
                            Exit Sub
                        End If
                    Else
                        ' Str puts a leading space before a positive number and Trim strips it, so
                        ' index 2 gives "2".
                        indicelocale = Trim(Str(ind))
                    End If

                    ' Splits the text read from the device into name, date and time, which are
                    ' stored on the window once the calibration opens.
                    CalneZa.BriraLix.IsolaPartiNomeTabella(indicelocale, NomeLetto, DataLetta, OraLetta)
                    ' For example index 2 with no stored name gives the descriptor name "2.TAB".
                    NomeTab = Trim(indicelocale) & ".TAB"

                    ' The device name, encryption flag, field content and ElfOriented are written
                    ' again just before the calibration is opened.
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.Devicename = Parola_per_classe_Utility_passata_a_componente
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.CurrentDeviceIsEncrypted = encrypted
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.ContenutoCampoPerAperturaMappa = ContenutoCampoAkPassata
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.ElfOriented = AppState.CalibrationGlobals.Calibrations(indiceFinestra).ECTCommObj.DevIDVAR(Parola_per_classe_Utility_passata_a_componente).ElfOriented
                    If AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue >= 0 Then
                    Else
                        AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Initialize()
                    End If
                    ' Stores the 1-based index after the 0-to-1 substitution above.
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.Calibration1BasedIndex = IndiceCalibrazione

                    ' Both animation channels are reset for the current device, and their variable
                    ' sources are cleared so they point at nothing.
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).CanaliAnimazioni(1).DbMisBasePuro_set(Parola_per_classe_Utility_passata_a_componente)
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()


                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).CanaliAnimazioni(2).DbMisBasePuro_set(Parola_per_classe_Utility_passata_a_componente)
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

                    ' Grows the byte buffer to at least NumBytes elements, for example 512 bytes
                    ' give an upper bound of 511; Preserve keeps the existing contents and the
                    ' buffer is never shrunk here.
                    If UBound(AppState.CalibrationGlobals.Calibrations(indiceFinestra).Tabella_array_0based) < NumBytes - 1 Then ReDim Preserve AppState.CalibrationGlobals.Calibrations(indiceFinestra).Tabella_array_0based(NumBytes - 1)  'serve in ingresso

                    ' The table length is stored for later use, and the descriptor tree is marked
                    ' as not loaded so it is built again for this table.
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).BasicCalibrationInfo.num_bytes_tabella = NumBytes
                    AppState.CalibrationGlobals.Calibrations(indiceFinestra).AlberoDescrittoreCaricato = False

                    ' Renames the descriptor in the DataSet to NomeTab and reports through
                    ' tabella_ricodificata whether the table was recoded, and that value is then
                    ' passed to the open call.
                    If CalibrationFiles.CalibrationLoader.RenameDescriptor(_dataset, indiceFinestra, NomeTab, tabella_ricodificata) Then

                        CalibrationFiles.CalibrationLoader.OpenCalibrationFromDatabase(_dataset, indiceFinestra, AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra), tabella_ricodificata)
                        AppState.CalibrationGlobals.Calibrations(indiceFinestra).NomeInCalibrazione = NomeLetto
                        AppState.CalibrationGlobals.Calibrations(indiceFinestra).DataInCalibrazione = DataLetta
                        AppState.CalibrationGlobals.Calibrations(indiceFinestra).OraInCalibrazione = OraLetta
                        AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra).CalibrationIndex.Text = CStr(IndiceCalibrazione)
                        ' The device label shows the selected device file name without its folder
                        ' or extension.
                        AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra).DeviceName.Text = System.IO.Path.GetFileNameWithoutExtension(AppState.CalibrationGlobals.Calibrations(indiceFinestra).Device_selezionato_fullPathDeviceName)
                        AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra).NOME_LABEL.Text = AppState.CalibrationGlobals.Calibrations(indiceFinestra).NomeInCalibrazione
                        ' The date is formatted by the window's FormattaData, and the time is
                        ' added after a space.
                        AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra).DATA_LABEL.Text = AppState.CalibrationGlobals.Calibrations(indiceFinestra).FormattaData(AppState.CalibrationGlobals.Calibrations(indiceFinestra).DataInCalibrazione) & " " & AppState.CalibrationGlobals.Calibrations(indiceFinestra).OraInCalibrazione

                        AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra).DEVICESCELTO.Visible = True
                        AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra).INFOTABELLACARICATA.Visible = True

                        ' Saving to file is offered only when the calibration is not flagged as
                        ' new and waiting to be saved.
                        AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra).Savetofilemenu2.Enabled = Not AppState.CalibrationGlobals.Calibrations(indiceFinestra).NewToBeSaved
                        AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra).Closemenu2.Visible = True
                        ' Applies the read-only setting that was read from the selected row to the
                        ' window's inputs.
                        CalibrationFiles.CalibrationLoader.SetInputsReadOnly(indiceFinestra)

                        Dim local_add_Byte_1 As Int32
                        Dim local_add_Byte_2 As Int32
                        Dim obh_cm As New CalneZa.OggettoDescrittoreClass
                        ' LoadAndVerifyChecksum fills the descriptor and the two checksum byte
                        ' addresses that ShowChecksumLabels needs, so the two calls must stay in
                        ' this order.
                        LoadAndVerifyChecksum(indiceFinestra, obh_cm, local_add_Byte_1, local_add_Byte_2, False)
                        ShowChecksumLabels(indiceFinestra, obh_cm, local_add_Byte_1, local_add_Byte_2)

                        CalibrationGridEditor.BreakpointGridEditor.ReviewObjectPlacement(indiceFinestra, True, True)

                        AppState.CalibrationGlobals.CalibrationMenus(indiceFinestra).ValutaCompare()

                        ' Every successful load gets a fresh editing GUID.
                        AppState.CalibrationGlobals.Calibrations(indiceFinestra).CalibrationEditingGUID = Guid.NewGuid().ToString
                        ' Refreshes the device tree and then reports progress for this window once
                        ' loading is complete.
                        ApplicationState.CalibrationWindowModule.RefreshDeviceTree(indiceFinestra)
                        AppWindowState.CalibrationProgressMonitor.UpdateProgress(indiceFinestra, False, 1000, 0UL, 0)

                    End If

                    ' The main and calibration menus are refreshed even when the descriptor could
                    ' not be renamed and the calibration was not opened.
                    MainMenuUi.MainMenuManager.UpdateMainMenuState()
                    MainMenuUi.MainMenuManager.LocalizeCalibrationMenu(indiceFinestra)
                    MainMenuUi.MainMenuManager.UpdateCalibrationMenus()
                End If
            End If


        End If

        ' Releases the DataSet on every path that reaches the end, including a failed XML read, an
        ' incompatible version and a failed access-word check.
        _dataset.Dispose()

    End Sub

End Module
End Namespace
