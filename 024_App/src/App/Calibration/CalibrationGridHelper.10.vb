' Loads the variant calibration (memory-map rows of type 3) of the selected device into
' calibration slot e, and does so only while online. It reads the device's macro description into
' a working DataSet and prepares communication. From the first exportable memory-map row it takes
' the table layout, start address and transfer settings. A password gate, a descriptor lookup for
' the stored configuration name and a table-length check must all pass before the calibration is
' opened from the database and the slot's menu, checksum labels and device tree are refreshed.
' Most failed checks reset the slot's menu, dispose the DataSet and return early, leaving
' Calibrations(e) partly updated.
Imports AppState.CalibrationGlobals

Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' The parameter e indexes both Calibrations and CalibrationMenus, so the data slot and its
    ''' menu are always updated together.
    ''' </summary>
    Public Sub LoadVariantsCalibrationFromDevice(ByVal e As Integer)
        Dim DescrCampoPasswordStart As String = ""
        Dim SubsetD As System.Data.DataSet
        Dim LunghezzaSwn As Integer
        Dim QStartAddress As New CalneZa.AddressS
        Dim NumeroByteTabella As Integer
        Dim Devicename As String = ""
        Dim ImpiantoFlag As Boolean
        Dim TabellaValidaFlag As Boolean
        Dim TabelleNomeUsatoDefDelFile As String = ""

        Dim Querynometabella As String = ""
        Dim NomeTabella As String = ""
        Dim DataTabella As String = ""
        Dim OraTabella As String = ""
        Dim PausaFlag As Boolean

        Dim Device As String = Calibrations(e).Device_selezionato_fullPathDeviceName

        SubsetD = New System.Data.DataSet
        If AppState2.CalibrationEditorModule.IsOnline = False Then Exit Sub
        Dim MACRO_SubTypeFlag As Boolean
        Dim MutatedTypeFlag As Boolean
        Dim Checksum1 As Byte
        Dim Checksum2 As Byte

        Dim currentDeviceIsEncryptedFlag As Boolean
        Dim currentDeviceIsPPFlag As Boolean
        ' Fills SubsetD with the device description and returns the encryption flag, the PP flag
        ' and two checksum bytes through its arguments. If this read fails or the version check
        ' below fails, nothing in the slot is changed and control drops straight to the final
        ' Dispose.
        If Calibrations(e).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(AppForms.AppRoot.MainForms.MainWindow, CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, SubsetD, Calibrations(e).Device_selezionato_fullPathDeviceName, ImpiantoFlag, 0, MACRO_SubTypeFlag, MutatedTypeFlag, Checksum1, Checksum2, Not CalibrationEditor.ApplicationModule.IsDirty, currentDeviceIsEncryptedFlag, currentDeviceIsPPFlag, False) Then

            If CalibrationFiles.CalibrationLoader.IsVersionCompatible(SubsetD, False) = True Then
                Calibrations(e).BasicCalibrationInfo.TabelType = 1
                If AppState2.CalibrationEditorModule.IsOnline = True Then
                    ' Keeps the menu bar's current Enabled state so it can be restored after
                    ' communication setup, rather than being forced back on; this stops menu
                    ' actions from starting while the link is being set up.
                    Dim enabledFlag As Boolean = AppForms.AppRoot.MainForms.MainWindow.GetMainMenuBar().Enabled
                    AppForms.AppRoot.MainForms.MainWindow.GetMainMenuBar().Enabled = False
                    Call Global.Calibration.Utilities.CalibrationUtilities.InitializeCommunication(e, False)
                    AppForms.AppRoot.MainForms.MainWindow.GetMainMenuBar().Enabled = enabledFlag
                End If
                Calibrations(e).BasicCalibrationInfo.CurrentDeviceIsEncrypted = currentDeviceIsEncryptedFlag
                Calibrations(e).BasicCalibrationInfo.CurrentDeviceIsPP = currentDeviceIsPPFlag
                ' Joins the two checksum bytes high byte first, so Checksum1=18 and Checksum2=52
                ' give 18*256+52=4660. Because 256 is an Integer literal, the product is Integer
                ' and the largest result, 65535, does not overflow a Byte.
                Calibrations(e).device_della_calibrazione_Checksum = Checksum1 * 256 + Checksum2
                Calibrations(e).Device_della_calibrazione_fullPathDeviceName = Device

                Dim sotto_tabella_download_variants As System.Data.DataRow()
                Dim nessuna_in_questo_caso As System.Data.DataRow()
                Dim sottoinsieme_upload As System.Data.DataRow()
                Dim sottoinsieme_editable As System.Data.DataRow()
                Dim sottoinsieme_exportable As System.Data.DataRow()

                ' Str puts a leading space before positive numbers, so the filter reads
                ' "CalibrationType= 3". The rows come back in Counter order, which fixes which row
                ' counts as the first one below.
                sotto_tabella_download_variants = SubsetD.Tables("MemoryMap").Select("CalibrationType=" & Str(CByte(3)), "Counter ASC")

                ' ReDim to -1 gives empty arrays instead of Nothing, so the Length test on the
                ' exportable subset works even if the split call assigns nothing to it.
                ReDim nessuna_in_questo_caso(-1)
                ReDim sottoinsieme_upload(-1)
                ReDim sottoinsieme_editable(-1)
                ReDim sottoinsieme_exportable(-1)

                Calibrations(e).CalibECTDevicesXMLClassObj.RicavaInsiemi_download_upload_editable_exportable(sotto_tabella_download_variants, _
        3, nessuna_in_questo_caso, sottoinsieme_upload, _
        sottoinsieme_editable, sottoinsieme_exportable)

                ' Supplies Devicename, the short name that every later communication call uses to
                ' address the device.
                CalibrationFileWriter.AddressRangeResolver.ResolveDeviceName(e, SubsetD, currentDeviceIsEncryptedFlag, Devicename, Calibrations(e).Device_selezionato_fullPathDeviceName)
                ' With no exportable rows there is no row 0 to read the layout from, so the load
                ' stops here.
                If sottoinsieme_exportable.Length = 0 Then


                    Call CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(CalibrationMenus(e))
                    SubsetD.Dispose()
                    Return
                End If


                ' The ElfOriented setting is looked up through the resolved device name, not the
                ' full path.
                Calibrations(e).BasicCalibrationInfo.ElfOriented = Calibrations(e).ECTCommObj.DevIDVAR(Devicename).ElfOriented
                DescrCampoPasswordStart = Calibrations(e).ECTCommObj.ContenutoCampoGetPassSt(SubsetD)
                Calibrations(e).BasicCalibrationInfo.ContenutoCampoPerAperturaMappa = DescrCampoPasswordStart
                Querynometabella = Calibrations(e).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(SubsetD)

                ' Finding the static table start is the first real read from the device; the full
                ' path searched is recorded for later comparison even when the read fails.
                QStartAddress = Calibrations(e).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(AppState2.CalibrationEditorModule.IsOnline, Devicename, False, True)
                Calibrations(e).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = Calibrations(e).Device_selezionato_fullPathDeviceName
                If QStartAddress.IsOK = False Then

                    Call CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(CalibrationMenus(e))
                    Calibrations(e).ECTCommObj.MessaggioProblemaComunicazione(Devicename, CalibrationEditor.ApplicationModule.CalibrationDataSet, LanguageId, "")
                    SubsetD.Dispose()
                    Return
                End If
                With SubsetD.Tables("MemoryMap")

                    ' Binary_Format and ReadOnly are optional columns and default to False when
                    ' missing. MaxDownloadBuffer below is read without such a check, so that
                    ' column must exist.
                    If sottoinsieme_exportable(0).Table.Columns.Contains("Binary_Format") Then
                        Calibrations(e).BasicCalibrationInfo.Binary_Format = CBool(sottoinsieme_exportable(0)("Binary_Format"))
                    Else
                        Calibrations(e).BasicCalibrationInfo.Binary_Format = False
                    End If

                    ' PageSizeFromOpenedDatabase also returns the pause flag by reference, and it
                    ' is stored right after.
                    Calibrations(e).BasicCalibrationInfo.DD_PageSize = DorroLio.ZenbeDor.PageSizeFromOpenedDatabase(sottoinsieme_exportable(0), "", PausaFlag)
                    Calibrations(e).BasicCalibrationInfo.PausaFlag = PausaFlag
                    Calibrations(e).BasicCalibrationInfo.MaxDownloadBuffer = CInt(sottoinsieme_exportable(0)("MaxDownloadBuffer"))

                    If sottoinsieme_exportable(0).Table.Columns.Contains("ReadOnly") Then
                        Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag = CBool(sottoinsieme_exportable(0)("ReadOnly"))
                    Else
                        Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag = False
                    End If

                    Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTab1 = Calibrations(e).ECTCommObj.Get_XA_AMMStartAddress(AppState2.CalibrationEditorModule.IsOnline, Devicename, sottoinsieme_exportable(0), "XA_AMMStartAddress")
                    ' The selected table starts out at the first table's absolute start address.
                    ' Only the selected address is checked below, so a bad first-table address
                    ' shows up as the detailed first-calibration-address error.
                    Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata = Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTab1.Clone
                        Calibrations(e).BasicCalibrationInfo.DD_ByteUpdateDelay = DorroLio.ZenbeDor.ByteUpdateDelayFromOpenedDatabase(sottoinsieme_exportable(0), "")


                        If Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.IsOK = False Then


                            Call CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(CalibrationMenus(e))
                            Calibrations(e).ECTCommObj.MessaggioProblemaComunicazione(Devicename, CalibrationEditor.ApplicationModule.CalibrationDataSet, LanguageId, CalneZa.EvneZa.VoceDiDatabaseMenu(CalibrationEditor.ApplicationModule.CalibrationDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_FirstCalibration_Address", LanguageCode, Nothing))
                            SubsetD.Dispose()
                            Return
                        End If

                    ' Decides whether the table needs a password. It also returns, in
                    ' IndirizzoAssolutoWwTab1, the address where the password is held; a non-empty
                    ' password-start field is passed in as a hint.
                    Calibrations(e).Parola_richiesta = Calibrations(e).ECTCommObj.GetParolaFlagDaIndirizzoAssolutoInizioTab1(sottoinsieme_exportable(0), Devicename, CalneZa.EvneZa.ContenutoCampoStpp(Querynometabella), (DescrCampoPasswordStart <> ""), Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoWwTab1)
                    If Calibrations(e).Parola_richiesta = True Then
                        ' A required password with no valid address is unusable, so the load
                        ' stops. No message is shown on this path.
                        If Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoWwTab1.IsOK = False Then


                            Call CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(CalibrationMenus(e))
                            SubsetD.Dispose()
                            Return
                        End If
                    End If


                    Dim PasswordEsegue = False
                    If Calibrations(e).Parola_richiesta = True Then



                        Dim PasswordHasChanged = False
                        Dim PasswordEntered_equal_to_DB As Boolean

                        ' Checks the entered password against the device at the password address
                        ' for calibration 1. It reports separately whether the entry matched the
                        ' database and whether the password was changed.
                        If CalibrationEditor.ApplicationModule.CalibrationEditor.Check_Parola_Tabelle(AppForms.AppRoot.MainForms.MainWindow.Text, _
                                                                                    True, _
Calibrations(e).ECTCommObj, _
Devicename, _
                                                                                    Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoWwTab1.ReadOnlyAddressValue, _
                                                                                    1, CalibrationEditor.ApplicationModule.CalibrationDataSet, LanguageCode, False, PasswordEntered_equal_to_DB, PasswordHasChanged) = True Then

                            PasswordEsegue = True

                            ' The map is opened with the password-start content only after the
                            ' password check succeeds.
                            Calibrations(e).ECTCommObj.ApriMappa(Devicename, DescrCampoPasswordStart, 1, AppState2.CalibrationEditorModule.IsOnline)

                            If PasswordHasChanged = True Then
                                Call CalneZa.ProcessAndWindowModule.CalibrationPasswordHasChanged(3, 1, AppWindowState.CalibrationProgressMonitor.GetOwnerWindow())
                            End If
                        Else
                            ' A failed check whose entry matched the database stops here with a
                            ' menu reset. Any other failed check leaves PasswordEsegue False, so
                            ' the block below is skipped and the slot is not reset or reloaded.
                            If PasswordEntered_equal_to_DB = True Then

                                Call CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(CalibrationMenus(e))
                                SubsetD.Dispose()
                                Return
                            End If
                        End If
                    End If
                    ' Loading goes on when no password is needed or the password was accepted;
                    ' both operands are plain Booleans, so Or evaluates both without harm.
                    If Calibrations(e).Parola_richiesta = False Or PasswordEsegue = True Then
                        'Cerca se esiste (già) una configurazione compatibile salvata sulla macchina con tipo e indirizzi uguali a quelli letti dal device
                        Dim RecordDescrittore As New CalneZa.OggettoDescrittoreClass
                        Dim AddressDaCercareNella_CFG_IN_HOST_DAT As New CalneZa.AddressS

                        AddressDaCercareNella_CFG_IN_HOST_DAT = Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Clone
                        Dim NomeCfgTabellaRicercataNel_CFG_IN_HOST_DAT As String = ""
                        Dim errore_campo_non_trovato_flag_from_reading_CFG_In_Host_DAT As Boolean

                        ' Looks up the type-3 descriptor field that holds the configuration name,
                        ' starting from the selected table's start address.
                        If DescriptorReader.DescriptorLookup.FindDescriptorField(SubsetD, 3 _
            , e, AddressDaCercareNella_CFG_IN_HOST_DAT, RecordDescrittore, errore_campo_non_trovato_flag_from_reading_CFG_In_Host_DAT) = True Then


                            'call function FindDescriptorField to obtain the lenght of the input configuration (it's CFG_IN_HOST_DAT in the specific case)

                            AddressDaCercareNella_CFG_IN_HOST_DAT.SetAddress(CULng(AddressDaCercareNella_CFG_IN_HOST_DAT.ReadOnlyAddressValue + RecordDescrittore.byte_inizio.QByte))
                            LunghezzaSwn = RecordDescrittore.lunghezza_in_bytes.QByte

                        Else
                            LunghezzaSwn = 0
                        End If


                        ' The error flag is checked apart from the lookup result. A field that is
                        ' simply not found, with no error, leads to length 0 and the default name
                        ' below.
                        If errore_campo_non_trovato_flag_from_reading_CFG_In_Host_DAT = True Then

                            Call CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(CalibrationMenus(e))
                            SubsetD.Dispose()
                            Return
                        End If


                        If LunghezzaSwn > 0 Then
                            ' Reads LunghezzaSwn bytes of the name from the device and splits it
                            ' into table name, date and time.
                            If Calibrations(e).ECTCommObj.SCO_ReadSWNAmeString(AppState2.CalibrationEditorModule.IsOnline, Devicename, AddressDaCercareNella_CFG_IN_HOST_DAT.ReadOnlyAddressValue, LunghezzaSwn, NomeCfgTabellaRicercataNel_CFG_IN_HOST_DAT) = True Then
                                CalneZa.BriraLix.IsolaPartiNomeTabella(NomeCfgTabellaRicercataNel_CFG_IN_HOST_DAT, NomeTabella, DataTabella, OraTabella)
                            Else

                                Call CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(CalibrationMenus(e))
                                Dim item1() As String = {Devicename}
                                ' Message 176 gets the device name as its only insert. The empty
                                ' Select Case just throws away the OK-only result.
                                Select Case MessageDisplay.MessageService.ShowMessage(AppForms.AppRoot.MainForms.MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, LanguageCode, MsgBoxStyle.OkOnly, 176, item1)

                                End Select
                                SubsetD.Dispose()
                                Return
                            End If
                        Else


                            ' With no name field on the device, the placeholder "1" is split in
                            ' the same way, so NomeTabella, DataTabella and OraTabella still come
                            ' from IsolaPartiNomeTabella.
                            NomeCfgTabellaRicercataNel_CFG_IN_HOST_DAT = "1"
                            CalneZa.BriraLix.IsolaPartiNomeTabella(NomeCfgTabellaRicercataNel_CFG_IN_HOST_DAT, NomeTabella, DataTabella, OraTabella)
                        End If

                        ' The descriptor file name is the table name plus ".ECF", so a table name
                        ' ABC gives ABC.ECF.
                        TabelleNomeUsatoDefDelFile = NomeTabella & ".ECF"

                        ' Works out the table's byte count from the first exportable row's start,
                        ' stop and size fields and returns it in NumeroByteTabella; a False result
                        ' means no usable length.
                        TabellaValidaFlag = Calibrations(e).ECTCommObj.GetLunghezzaTabella(AppState2.CalibrationEditorModule.IsOnline, sottoinsieme_exportable(0), Devicename, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", NumeroByteTabella)

                        If TabellaValidaFlag = False Then

                            Call CalibrationUi.CalibrationStateReset.ResetCalibrationMenu(CalibrationMenus(e))
                            ' Here the DataSet is disposed before message 175 is shown. Message
                            ' 175 has no inserts.
                            SubsetD.Dispose()
                            Dim item2() As String = {}
                            Select Case MessageDisplay.MessageService.ShowMessage(AppForms.AppRoot.MainForms.MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, LanguageCode, MsgBoxStyle.OkOnly, 175, item2)

                            End Select
                            Return


                        Else
                            Calibrations(e).memorySize = NumeroByteTabella
                        End If


                        ' A negative selected start address is reset through Initialize; a
                        ' non-negative one is kept as it is.
                        If Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue >= 0 Then

                        Else
                            Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Initialize()
                        End If

                        Calibrations(e).BasicCalibrationInfo.Devicename = Devicename
                        ' Reads the encryption and PP flags again for the selected device path,
                        ' overwriting the values stored after the first read.
                        Calibrations(e).CalibECTDevicesXMLClassObj.GetDeviceIsEncrypted(Calibrations(e).Device_selezionato_fullPathDeviceName, currentDeviceIsEncryptedFlag, currentDeviceIsPPFlag)
                        Calibrations(e).BasicCalibrationInfo.CurrentDeviceIsEncrypted = currentDeviceIsEncryptedFlag
                        Calibrations(e).BasicCalibrationInfo.CurrentDeviceIsPP = currentDeviceIsPPFlag
                        ' The variant load always targets the first calibration. The
                        ' password-start content stored earlier is cleared here because the map
                        ' has already been opened.
                        Calibrations(e).BasicCalibrationInfo.Calibration1BasedIndex = 1 ' E' sempre la prima
                        Calibrations(e).BasicCalibrationInfo.ContenutoCampoPerAperturaMappa = ""
                        Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoWwTabSelezionata.Initialize()


                        ' Both animation channels are rebound to this device and their variable
                        ' sources are cleared, so no earlier device's variables stay attached.
                        Calibrations(e).CanaliAnimazioni(1).DbMisBasePuro_set(Devicename)
                        Calibrations(e).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()

                        Calibrations(e).CanaliAnimazioni(2).DbMisBasePuro_set(Devicename)
                        Calibrations(e).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()


                        ' The byte buffer only grows. For 4096 bytes it needs an upper bound of
                        ' 4095; if it already reaches 8191 it is left as is. Preserve keeps the
                        ' existing contents.
                        If UBound(Calibrations(e).Tabella_array_0based) < (NumeroByteTabella - 1) Then
                            ReDim Preserve Calibrations(e).Tabella_array_0based(NumeroByteTabella - 1)

                        End If
                        Calibrations(e).BasicCalibrationInfo.num_bytes_tabella = NumeroByteTabella

                        ' Marking the descriptor tree as not loaded makes the open below build it
                        ' again for the new table.
                        Calibrations(e).AlberoDescrittoreCaricato = False
                        Dim dev_della_calibrazione_e_supportato_da_device_manager As Boolean


                        ' Finds the descriptor by the .ECF name and reports whether the
                        ' calibration's device is supported by the device manager; that result is
                        ' passed on to the open.
                        If CalibrationFiles.CalibrationLoader.RenameDescriptor(SubsetD, e, TabelleNomeUsatoDefDelFile, dev_della_calibrazione_e_supportato_da_device_manager) Then

                            CalibrationFiles.CalibrationLoader.OpenCalibrationFromDatabase(SubsetD, e, CalibrationMenus(e), dev_della_calibrazione_e_supportato_da_device_manager)


                            Calibrations(e).NomeInCalibrazione = NomeTabella
                            Calibrations(e).DataInCalibrazione = DataTabella
                            Calibrations(e).OraInCalibrazione = OraTabella


                            ' The index label shows "1" to match Calibration1BasedIndex.
                            CalibrationMenus(e).CalibrationIndex.Text = "1"

                            CalibrationMenus(e).DeviceName.Text = System.IO.Path.GetFileNameWithoutExtension(Calibrations(e).Device_selezionato_fullPathDeviceName)


                            CalibrationMenus(e).NOME_LABEL.Text = Calibrations(e).NomeInCalibrazione


                            ' The stored date is formatted, then joined to the raw time with one
                            ' space.
                            CalibrationMenus(e).DATA_LABEL.Text = Calibrations(e).FormattaData(Calibrations(e).DataInCalibrazione) & " " & Calibrations(e).OraInCalibrazione

                            CalibrationMenus(e).DEVICESCELTO.Visible = True
                            CalibrationMenus(e).INFOTABELLACARICATA.Visible = True

                            ' Saving to file is offered only for a calibration that is not flagged
                            ' as new and still unsaved.
                            CalibrationMenus(e).Savetofilemenu2.Enabled = Not Calibrations(e).NewToBeSaved
                            CalibrationMenus(e).Closemenu2.Visible = True
                            CalibrationFiles.CalibrationLoader.SetInputsReadOnly(e)

                            Dim RecordDescrittore_Comparato As New CalneZa.OggettoDescrittoreClass
                            Dim _1BasedFirstChangedRowIndex As Integer
                            Dim _1BasedLastChangedRowIndex As Integer

                            ' LoadAndVerifyChecksum fills the compared descriptor and the first
                            ' and last changed row indices (1-based), and ShowChecksumLabels reads
                            ' them, so these two calls must stay in this order.
                            LoadAndVerifyChecksum(e, RecordDescrittore_Comparato, _1BasedFirstChangedRowIndex, _1BasedLastChangedRowIndex, False)
                            ShowChecksumLabels(e, RecordDescrittore_Comparato, _1BasedFirstChangedRowIndex, _1BasedLastChangedRowIndex)


                            Call CalibrationGridEditor.BreakpointGridEditor.ReviewObjectPlacement(e, True, True)

                            CalibrationMenus(e).ValutaCompare()
                            ' Each successful load gets a fresh editing GUID, so any earlier
                            ' editing session on this slot no longer matches.
                            Calibrations(e).CalibrationEditingGUID = Guid.NewGuid.ToString

                            Call ApplicationState.CalibrationWindowModule.RefreshDeviceTree(e)
                            AppWindowState.CalibrationProgressMonitor.UpdateProgressMonitor(e, False, 1000, 0UL, 0)

                        End If


                        ' The main-menu refresh runs whenever the password gate passed, even when
                        ' the descriptor could not be found and nothing was opened.
                        MainMenuUi.MainMenuManager.UpdateMainMenuState()
                        MainMenuUi.MainMenuManager.LocalizeCalibrationMenu(e)
                        MainMenuUi.MainMenuManager.UpdateCalibrationMenus()
                    End If
                End With
            End If
        End If

        ' Reached on normal completion and when the device read, version check or password gate
        ' did not lead to a load. Early returns dispose the DataSet themselves.
        SubsetD.Dispose()

    End Sub
End Module
End Namespace
