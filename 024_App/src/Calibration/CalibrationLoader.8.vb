' Loads one editable calibration table from an online device into editor slot e, where m is the
' 1-based position of the table among the device's editable memory-map rows. The device
' description is read into a DataSet, and the calibration rows of its MemoryMap are split into
' sets. Then the table's start address, optional flag word, length and name are resolved through
' the communication object. Each step either writes its result into GridStates(e).Base or releases
' the editor and returns early. When the .LRN file opens, the data, labels, checksum, tree and
' polling are set up; the hook sequence runs after every load that got past the column check.
Imports System.IO
Imports CalneZa

Namespace Calibration
    Partial Module CalibrationLoader

        ''' <summary>
        ''' Does nothing when the application is offline. Parameter e indexes both CalibEditors and
        ''' GridStates, so both must hold an entry at e. Parameter m selects row m-1 of the editable
        ''' rows: with three editable rows, m=3 loads the last one and m=4 returns at the length
        ''' check. Failures release the editor and dispose the DataSet before returning, and most of
        ''' them also close the table.
        ''' </summary>
        Public Sub LoadCalibrationTable3(ByVal e As Integer, ByVal m As Integer)
            Dim Lunghezza_In_Bytes As Integer
            Dim Start_Addr As New AddressS
            Dim Lunghezza_Tabella As Integer
            Dim Chiedi_Modalita As Boolean
            Dim NomeFileLRN As String = ""
            Dim deviceName_extended As String = ""
            Dim dev As String = ""
            Dim Index As Integer
            Dim UScita As MsgBoxResult
            Dim ContenutoCampoCsi As String = ""
            Dim ContenutoCampoDefaultDaMappa As String = ""
            Dim LunghezzaOK As Boolean
            Dim NomeInCalibrazioneDaMappa As String = ""
            Dim DataInCalibrazioneDaMappa As String = ""
            Dim OraInCalibrazioneDaMappa As String = ""

            If Not AppConfig.AppConfiguration.IsOnline Then Exit Sub

            ' The full device path and name is stored as the calibration's device name further
            ' down, and is later replaced by the table name when the .LRN file name is built.
            deviceName_extended = AppContext.AppState.CalibEditors(e).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(AppContext.AppState.GridStates(e).device_selezionato_indiceDevice)
            Dim PausaFlag As Boolean
            Dim app As New DataSet
            Dim checksum, checksumVerificato As Boolean
            Dim n1, n2 As Byte
            Dim isEncrypted, isPP As Boolean
            Dim memoryMapTable As DataTable
            Dim righeCalibrazione, righeDownload, righeUpload, righeEditabili, righeEsportabili As DataRow()
            Dim parolaFlagPresente, parolaOK As Boolean
            Dim indirizzoInizio, indirizzoNome As AddressS
            Dim descrittore As OggettoDescrittoreClass
            Dim erroreLettura As Boolean
            Dim nomeTabella As String
            Dim SavedBinaryFormatVar, timerEnabled, annulla, passwordCambiata As Boolean
            Dim parametriMessaggio, parametriMessaggio2 As String()
            Dim checksumValore, checksumAtteso As Integer

            ' Reads the selected device's description into app and fills the output arguments: the
            ' two checksum bytes n1 and n2 and the encryption and PP flags. A False result skips
            ' everything except the final Dispose.
            If AppContext.AppState.CalibEditors(e).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.DeviceManager, app, AppContext.AppState.GridStates(e).device_selezionato_indiceDevice, Chiedi_Modalita, 0, checksum, checksumVerificato, n1, n2, Not AppConstants.VectorDisplayHost.CanBasicDraw, isEncrypted, isPP, False) Then
                ' The column check must pass before anything is written to the grid state.
                ' TabelType 1 is set only after it passes.
                If CalibrationIO.TableSession.ISCheck_db_columns_and_set_ConvRelatedFLags(app, False) Then
                    AppContext.AppState.GridStates(e).Base.TabelType = 1
                    If AppConfig.AppConfiguration.IsOnline Then
                        ' The polling timer's current state is saved and the timer stopped, so
                        ' that polling cannot run during the view refresh. The saved state is then
                        ' restored rather than forced on.
                        timerEnabled = MainApp.AppShell.MainWindowHolder.frmMDI.GetPollingTimer().Enabled
                        MainApp.AppShell.MainWindowHolder.frmMDI.GetPollingTimer().Enabled = False
                        CalibrationRefreshService.DeviceViewController.RefreshDeviceView(e, False)
                        MainApp.AppShell.MainWindowHolder.frmMDI.GetPollingTimer().Enabled = timerEnabled
                    End If
                    AppContext.AppState.GridStates(e).Base.CurrentDeviceIsEncrypted = isEncrypted
                    AppContext.AppState.GridStates(e).Base.CurrentDeviceIsPP = isPP
                    ' The two checksum bytes form a 16-bit value with n1 as the high byte: n1=1
                    ' and n2=2 give 258.
                    AppContext.AppState.GridStates(e).device_della_calibrazione_Checksum = n1 * 256 + n2
                    AppContext.AppState.GridStates(e).device_della_calibrazione_indiceDevice = AppContext.AppState.GridStates(e).device_selezionato_indiceDevice
                    AppContext.AppState.GridStates(e).device_della_calibrazione_nome = deviceName_extended
                    ' ConfigureCanDevice fills dev by reference, and every later call identifies
                    ' the device through dev.
                    CanDeviceMap.CanDeviceSetup.ConfigureCanDevice(e, app, isEncrypted, dev, AppContext.AppState.GridStates(e).device_selezionato_indiceDevice)
                    AppContext.AppState.GridStates(e).Base.Devicename = dev
                    ' The encryption and PP flags are read again from the device list, and these
                    ' values replace the ones returned by the XML read.
                    AppContext.AppState.CalibEditors(e).CalibECTDevicesXMLClassObj.GetDeviceIsEncrypted(AppContext.AppState.GridStates(e).device_selezionato_indiceDevice, isEncrypted, isPP)
                    AppContext.AppState.GridStates(e).Base.CurrentDeviceIsEncrypted = isEncrypted
                    AppContext.AppState.GridStates(e).Base.CurrentDeviceIsPP = isPP
                    ' This default field content is stored here and also decides, by being
                    ' non-empty, one argument of the flag-word lookup. It is later passed to
                    ' ApriMappa.
                    ContenutoCampoDefaultDaMappa = AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.ContenutoCampoGetPassSt(app)
                    AppContext.AppState.GridStates(e).Base.ContenutoCampoPerAperturaMappa = ContenutoCampoDefaultDaMappa
                    AppContext.AppState.GridStates(e).Base.ElfOriented = AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.DevIDVAR(dev).ElfOriented
                    ContenutoCampoCsi = AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(app)
                    ' Looks up the static table start address and records which device index it
                    ' was searched for. An invalid address is treated as a communication problem.
                    Start_Addr = AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(AppConfig.AppConfiguration.IsOnline, dev, False)
                    AppContext.AppState.GridStates(e).device_selezionato_indiceDevice_durante_ultima_ricerca_inizio_tabella_statica = AppContext.AppState.GridStates(e).device_selezionato_indiceDevice
                    ' Shows the communication problem message, then disposes the DataSet and
                    ' closes the table.
                    If Not Start_Addr.IsOK() Then
                        CalibrationCleanup.DeviceHelper.ReleaseEditor(AppContext.AppState.CalibEditors(e))
                        AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.MessaggioProblemaComunicazione(dev, AppConstants.VectorDisplayHost.AppTitle, AppContext.AppState.CommMessageFile, "", False)
                        app.Dispose()
                        CalibrationIO.TableSession.CloseTable(e)
                        Exit Sub
                    End If
                    memoryMapTable = app.Tables("MemoryMap")
                    ' Str(2) yields " 2" with a leading space, so the filter reads
                    ' "CalibrationType= 2". The DataTable expression parser accepts it, and rows
                    ' come back ordered by Counter.
                    righeCalibrazione = app.Tables("MemoryMap").Select("CalibrationType=" & Str(CByte(2)), "Counter ASC")
                    ' Empty arrays are passed in so that ricavaInsiemi can fill the four sets by
                    ' reference, split by download, upload, editable and exportable.
                    righeDownload = New DataRow(-1) {}
                    righeUpload = New DataRow(-1) {}
                    righeEditabili = New DataRow(-1) {}
                    righeEsportabili = New DataRow(-1) {}
                    AppContext.AppState.CalibEditors(e).CalibECTDevicesXMLClassObj.ricavaInsiemi_download_upload_editable_exportable(righeCalibrazione, 2, righeDownload, righeUpload, righeEditabili, righeEsportabili)
                    ' A device with no editable rows is closed silently, without any message.
                    If righeEditabili.Length = 0 Then
                        CalibrationCleanup.DeviceHelper.ReleaseEditor(AppContext.AppState.CalibEditors(e))
                        app.Dispose()
                        CalibrationIO.TableSession.CloseTable(e)
                        Exit Sub
                    End If
                    ' Page size, pause flag, buffer size and read-only flag are first taken from
                    ' the first editable row. They are taken again from the selected row once the
                    ' flag word has been checked.
                    AppContext.AppState.GridStates(e).Base.DD_PageSize = AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.PageSizeFromOpenedDatabase(righeEditabili(0), "", PausaFlag)
                    AppContext.AppState.GridStates(e).Base.PausaFlag = PausaFlag
                    AppContext.AppState.GridStates(e).Base.MaxDownloadBuffer = CInt(righeEditabili(0)("MaxDownloadBuffer"))
                    ' A MemoryMap without a ReadOnly column is treated as writable.
                    If righeEditabili(0).Table.Columns.Contains("ReadOnly") Then
                        AppContext.AppState.GridStates(e).Base.ReadOnlyFlag = CBool(righeEditabili(0)("ReadOnly"))
                    Else
                        AppContext.AppState.GridStates(e).Base.ReadOnlyFlag = False
                    End If
                    Index = m
                    ' Only the upper bound is checked here: Length 3 with m=4 exits, while m=3
                    ' uses row index 2.
                    If righeEditabili.Length < Index Then
                        CalibrationCleanup.DeviceHelper.ReleaseEditor(AppContext.AppState.CalibEditors(e))
                        app.Dispose()
                        CalibrationIO.TableSession.CloseTable(e)
                        Exit Sub
                    End If
                    ' The absolute start of the selected table comes from that row's
                    ' XA_AMMStartAddress column. An invalid result gets the same communication
                    ' message as the static-table case.
                    AppContext.AppState.GridStates(e).Base.IndirizzoAssolutoInizioTabSelezionata = AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.Get_XA_AMMStartAddress(AppConfig.AppConfiguration.IsOnline, dev, righeEditabili(Index - 1), "XA_AMMStartAddress")
                    If Not AppContext.AppState.GridStates(e).Base.IndirizzoAssolutoInizioTabSelezionata.IsOK() Then
                        CalibrationCleanup.DeviceHelper.ReleaseEditor(AppContext.AppState.CalibEditors(e))
                        app.Dispose()
                        AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.MessaggioProblemaComunicazione(dev, AppConstants.VectorDisplayHost.AppTitle, AppContext.AppState.CommMessageFile, "", False)
                        CalibrationIO.TableSession.CloseTable(e)
                        Exit Sub
                    End If
                    ' The flag-word lookup always uses the first editable row, whatever the value
                    ' of m. When the lookup finds a flag word, it also fills
                    ' IndirizzoAssolutoWwTab1.
                    parolaFlagPresente = AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.GetParolaFlagDaIndirizzoAssolutoInizioTab1(righeEditabili(0), dev, EvneZa.ContenutoCampoStpp(ContenutoCampoCsi), ContenutoCampoDefaultDaMappa <> "", AppContext.AppState.GridStates(e).Base.IndirizzoAssolutoWwTab1)
                    If parolaFlagPresente Then
                        ' A flag word with an invalid address ends the load without a message and
                        ' without CloseTable.
                        If Not AppContext.AppState.GridStates(e).Base.IndirizzoAssolutoWwTab1.IsOK() Then
                            CalibrationCleanup.DeviceHelper.ReleaseEditor(AppContext.AppState.CalibEditors(e))
                            app.Dispose()
                            Exit Sub
                        End If
                    End If
                    parolaOK = False
                    If parolaFlagPresente Then
                        passwordCambiata = False
                        ' Checks the table word at the flag-word address for table m, which must
                        ' fit in a Short. On success the map is opened with the default field
                        ' content. A changed password is also reported with the current polling
                        ' session id.
                        If AppConstants.VectorDisplayHost.DataManager.Check_Parola_Tabelle(MainApp.AppShell.MainWindowHolder.frmMDI.Text, True, AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj, dev, AppContext.AppState.GridStates(e).Base.IndirizzoAssolutoWwTab1.ReadOnlyAddressValue(), CShort(m), AppConstants.VectorDisplayHost.AppTitle, AppContext.AppState.MessageFile, False, annulla, passwordCambiata) Then
                            parolaOK = True
                            AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.ApriMappa(dev, ContenutoCampoDefaultDaMappa, m, AppConfig.AppConfiguration.IsOnline)
                            If passwordCambiata Then ProcessAndWindowModule.CalibrationPasswordHasChanged(2, m, CommunicationPolling.CalibrationProgressService.GetSessionId())
                        Else
                            ' If the user cancelled the check, the load ends at once.
                            If annulla Then
                                CalibrationCleanup.DeviceHelper.ReleaseEditor(AppContext.AppState.CalibEditors(e))
                                app.Dispose()
                                Exit Sub
                            End If
                        End If
                    End If
                    ' This also catches a failed check that was not a cancel, so a load goes on
                    ' only with no flag word or a confirmed one.
                    If parolaFlagPresente And Not parolaOK Then
                        CalibrationCleanup.DeviceHelper.ReleaseEditor(AppContext.AppState.CalibEditors(e))
                        app.Dispose()
                        Exit Sub
                    End If
                    ' The binary format flag is read per table, and defaults to False when the
                    ' column is absent.
                    If righeEditabili(Index - 1).Table.Columns.Contains("Binary_Format") Then
                        AppContext.AppState.GridStates(e).Base.Binary_Format = CBool(righeEditabili(Index - 1)("Binary_Format"))
                    Else
                        AppContext.AppState.GridStates(e).Base.Binary_Format = False
                    End If
                    AppContext.AppState.GridStates(e).Base.DD_PageSize = AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.PageSizeFromOpenedDatabase(righeEditabili(Index - 1), "", PausaFlag)
                    AppContext.AppState.GridStates(e).Base.PausaFlag = PausaFlag
                    AppContext.AppState.GridStates(e).Base.MaxDownloadBuffer = CInt(righeEditabili(Index - 1)("MaxDownloadBuffer"))
                    If righeEditabili(Index - 1).Table.Columns.Contains("ReadOnly") Then
                        AppContext.AppState.GridStates(e).Base.ReadOnlyFlag = CBool(righeEditabili(Index - 1)("ReadOnly"))
                    Else
                        AppContext.AppState.GridStates(e).Base.ReadOnlyFlag = False
                    End If
                    ' The table length is worked out from the row's start, stop and size columns
                    ' and written to Lunghezza_Tabella. A failure shows message 175.
                    LunghezzaOK = AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.GetLunghezzaTabella(AppConfig.AppConfiguration.IsOnline, righeEditabili(Index - 1), dev, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", Lunghezza_Tabella)
                    If Not LunghezzaOK Then
                        CalibrationCleanup.DeviceHelper.ReleaseEditor(AppContext.AppState.CalibEditors(e))
                        app.Dispose()
                        parametriMessaggio = New String(-1) {}
                        UScita = MessageModule.MessageBoxHelper.ShowMessage(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.LanguageTable, AppConstants.VectorDisplayHost.AppTitle, AppContext.AppState.MessageFile, MsgBoxStyle.OkOnly, 175, parametriMessaggio)
                        CalibrationIO.TableSession.CloseTable(e)
                        Exit Sub
                    End If
                    AppContext.AppState.GridStates(e).memorySize = Lunghezza_Tabella
                    ' The byte update delay is taken from the selected row and widened to Long.
                    AppContext.AppState.GridStates(e).Base.DD_ByteUpdateDelay = CLng(AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.ByteUpdateDelayFromOpenedDatabase(righeEditabili(Index - 1), ""))
                    indirizzoInizio = New AddressS
                    ' indirizzoInizio and indirizzoNome both start from the selected table's start
                    ' address. Only indirizzoNome is moved to the name field below.
                    indirizzoInizio = AppContext.AppState.GridStates(e).Base.IndirizzoAssolutoInizioTabSelezionata.Clone()
                    indirizzoNome = New AddressS
                    indirizzoNome = AppContext.AppState.GridStates(e).Base.IndirizzoAssolutoInizioTabSelezionata.Clone()
                    descrittore = New OggettoDescrittoreClass
                    ' When a software-name descriptor is found, the name lies at the table start
                    ' plus the descriptor's start offset: start 4096 with offset 32 reads at 4128,
                    ' for lunghezza_in_bytes bytes. When none is found, the length stays 0.
                    If DataReaders.MemoryBlockReader.FindSoftwareNameDescriptor(app, 2, e, indirizzoInizio, descrittore, erroreLettura) Then
                        indirizzoNome.SetAddress(Convert.ToUInt64(indirizzoInizio.ReadOnlyAddressValue() + descrittore.byte_inizio.QByte))
                        Lunghezza_In_Bytes = descrittore.lunghezza_in_bytes.QByte
                    Else
                        Lunghezza_In_Bytes = 0
                    End If
                    ' A read error ends the load even when no descriptor was found.
                    If erroreLettura Then
                        CalibrationCleanup.DeviceHelper.ReleaseEditor(AppContext.AppState.CalibEditors(e))
                        app.Dispose()
                        CalibrationIO.TableSession.CloseTable(e)
                        Exit Sub
                    End If
                    nomeTabella = ""
                    If Lunghezza_In_Bytes > 0 Then
                        ' Reads the name string from the device. A failure shows message 176
                        ' before closing.
                        If Not AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.SCO_ReadSWNAmeString(AppConfig.AppConfiguration.IsOnline, dev, indirizzoNome.ReadOnlyAddressValue(), Lunghezza_In_Bytes, nomeTabella) Then
                            CalibrationCleanup.DeviceHelper.ReleaseEditor(AppContext.AppState.CalibEditors(e))
                            parametriMessaggio2 = New String(-1) {}
                            UScita = MessageModule.MessageBoxHelper.ShowMessage(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.LanguageTable, AppConstants.VectorDisplayHost.AppTitle, AppContext.AppState.MessageFile, MsgBoxStyle.OkOnly, 176, parametriMessaggio2)
                            CalibrationCleanup.DeviceHelper.ReleaseEditor(AppContext.AppState.CalibEditors(e))
                            app.Dispose()
                            CalibrationIO.TableSession.CloseTable(e)
                            Exit Sub
                        End If
                    Else
                        ' Without a stored name, the table is named by its index: Str(3) gives "
                        ' 3", Trim makes it "3", and the file becomes "3.LRN".
                        nomeTabella = Trim(Str(Index))
                    End If
                    ' Splits the table name into name, date and time parts. These are shown in the
                    ' editor labels only if the file opens.
                    BriraLix.IsolaPartiNomeTabella(nomeTabella, NomeInCalibrazioneDaMappa, DataInCalibrazioneDaMappa, OraInCalibrazioneDaMappa)
                    deviceName_extended = Trim(nomeTabella)
                    NomeFileLRN = deviceName_extended & ".LRN"
                    AppContext.AppState.GridStates(e).Base.Devicename = dev
                    AppContext.AppState.GridStates(e).Base.CurrentDeviceIsEncrypted = isEncrypted
                    ' The field content was needed only to open the map, so it is cleared here.
                    AppContext.AppState.GridStates(e).Base.ContenutoCampoPerAperturaMappa = ""
                    AppContext.AppState.GridStates(e).Base.ElfOriented = AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.DevIDVAR(dev).ElfOriented
                    ' A negative start address is reset with Initialize before the 1-based index
                    ' is stored.
                    If AppContext.AppState.GridStates(e).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() < 0 Then
                        AppContext.AppState.GridStates(e).Base.IndirizzoAssolutoInizioTabSelezionata.Initialize()
                    End If
                    AppContext.AppState.GridStates(e).Base.Calibration1BasedIndex = m
                    ' Both animation channels are bound to the current device, and their variable
                    ' sources are reset.
                    AppContext.AppState.GridStates(e).CanaliAnimazioni(1).DbMisBasePuro_set(dev)
                    AppContext.AppState.GridStates(e).CanaliAnimazioni(1).VarAddressAndSize.VarSource.initialize()
                    AppContext.AppState.GridStates(e).CanaliAnimazioni(2).DbMisBasePuro_set(dev)
                    AppContext.AppState.GridStates(e).CanaliAnimazioni(2).VarAddressAndSize.VarSource.initialize()
                    ' ReDim Preserve can only change the last dimension, so only the per-table
                    ' byte dimension grows, and it never shrinks. An upper bound of 1023 with a
                    ' 2048-byte table becomes 2047.
                    If UBound(AppContext.AppState.TableBuffer, 2) < Lunghezza_Tabella - 1 Then ReDim Preserve AppContext.AppState.TableBuffer(UBound(AppContext.AppState.TableBuffer, 1), Lunghezza_Tabella - 1)
                    AppContext.AppState.GridStates(e).Base.num_bytes_tabella = Lunghezza_Tabella
                    AppContext.AppState.GridStates(e).AlberoDescrittoreCaricato = False
                    ' The data, labels, checksum, tree, comparison and polling are set up only
                    ' when the .LRN file opens. SavedBinaryFormatVar comes from the file and is
                    ' passed on to LoadTableData.
                    If CalibrationIO.TableSession.OpenTableFile(app, e, NomeFileLRN, SavedBinaryFormatVar) Then
                        CalibrationIO.TableSession.LoadTableData(app, e, AppContext.AppState.CalibEditors(e), SavedBinaryFormatVar)
                        AppContext.AppState.GridStates(e).NomeInCalibrazione = NomeInCalibrazioneDaMappa
                        AppContext.AppState.GridStates(e).DataInCalibrazione = DataInCalibrazioneDaMappa
                        AppContext.AppState.GridStates(e).OraInCalibrazione = OraInCalibrazioneDaMappa
                        AppContext.AppState.CalibEditors(e).CalibrationIndex.Text = CStr(m)
                        AppContext.AppState.CalibEditors(e).DeviceName.Text = Path.GetFileNameWithoutExtension(AppContext.AppState.CalibEditors(e).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(AppContext.AppState.GridStates(e).device_selezionato_indiceDevice))
                        AppContext.AppState.CalibEditors(e).NOME_LABEL.Text = AppContext.AppState.GridStates(e).NomeInCalibrazione
                        ' The date part is formatted by FormatDate, and the time is appended after
                        ' a space.
                        AppContext.AppState.CalibEditors(e).DATA_LABEL.Text = MessageModule.MessageBoxHelper.FormatDate(AppContext.AppState.GridStates(e).DataInCalibrazione) & " " & AppContext.AppState.GridStates(e).OraInCalibrazione
                        AppContext.AppState.CalibEditors(e).DEVICESCELTO.Visible = True
                        AppContext.AppState.CalibEditors(e).INFOTABELLACARICATA.Visible = True
                        ' Save to file is disabled while the table is still marked new and
                        ' unsaved.
                        AppContext.AppState.CalibEditors(e).Savetofilemenu2.Enabled = Not AppContext.AppState.GridStates(e).NewToBeSaved
                        AppContext.AppState.CalibEditors(e).Closemenu2.Visible = True
                        CalibrationIO.TableSession.UpdateTableView(e)
                        Dim checksumDescrittore As New OggettoDescrittoreClass
                        ' LoadChecksumValues fills the descriptor and both values, and
                        ' ShowChecksumLabel then shows them, so the two calls must stay in this
                        ' order.
                        LoadChecksumValues(e, checksumDescrittore, checksumValore, checksumAtteso, False)
                        ShowChecksumLabel(e, checksumDescrittore, checksumValore, checksumAtteso)
                        CalibrationViewService.CalibrationTreeBuilder.BuildTree(e, True, True)
                        AppContext.AppState.CalibEditors(e).ValutaCompare()
                        ' Each successful open gets a fresh GUID, which identifies this editing
                        ' session.
                        AppContext.AppState.GridStates(e).CalibrationEditingGUID = Guid.NewGuid().ToString()
                        CalibrationEvents.AppState.NotifyCalibrationOpened(e)
                        ' Polling starts with an interval argument of 1000 and zero start values.
                        CommunicationPolling.CalibrationProgressService.StartPolling(e, False, 1000, 0UL, 0)
                    End If
                    ' The hook runs between BeginHook and EndHook whether or not the file opened.
                    CalibrationCleanup2.HookRunner.BeginHook()
                    CalibrationCleanup2.HookRunner.RunHook(e)
                    CalibrationCleanup2.HookRunner.EndHook()
                End If
            End If
            ' The normal path ends here; every early exit disposes app itself.
            app.Dispose()
        End Sub

    End Module
End Namespace
