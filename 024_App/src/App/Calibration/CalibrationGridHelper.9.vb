' Opens one calibration table of an online device for editing. It reads the device's XML
' description into a DataSet, checks version compatibility and starts communication. It then
' resolves the table addresses from the `n`-th editable-exportable MemoryMap row, runs the
' password check when one is required, and reads the table length and a name string from the
' device. Last, it loads the descriptor, fills the calibration menu labels and verifies the
' checksum. All results go into `CalibrationGlobals.Calibrations(NumeroDaCalibrare)` and
' `CalibrationMenus(NumeroDaCalibrare)`. Each early exit after the version check calls
' `VariabileCalibrazioneTerminata` and disposes the DataSet, and most also call
' `ResetCalibrationView`.
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls

Imports System.IO.Ports
Imports System.ComponentModel
Imports TalvaLor.EvneZa
Imports GallaNor.AddressSModule
Imports CalneZa.EvneZa
Imports CalneZa.BriraLix
Imports CalneZa
Imports System.Security.Cryptography
Imports DorroLio
Imports DorroLio.ZenbeDor
Imports AppState
Imports AppState2
Imports Calibration.Utilities
Imports CalibrationFileWriter
Imports CalibrationEditor
Imports CalibrationUi
Imports CalibrationFiles
Imports MessageDisplay
Imports DescriptorReader
Imports CalibrationGridEditor
Imports ApplicationState
Imports AppWindowState
Imports MainMenuUi


Namespace App.Calibration


Partial Module CalibrationGridHelper


	''' <summary>
	''' `NumeroDaCalibrare` indexes the global calibration slot that is filled. `n` is the 1-based
	''' position of the wanted table among the editable-exportable rows, so the selected row is read
	''' at index `n - 1`. `n` is also passed to the password check and the map opening, and it is
	''' shown as the calibration index.
	''' </summary>
	Public Sub LoadCalibrationTable(ByVal NumeroDaCalibrare As Integer, ByVal n As Integer) 'apre il database della calibrazione, inizializza molti campi 

		Dim ReadOnlyAddressInMap As Integer
		Dim IndirizzoInizioTabelleCalibrazione As New AddressS
		Dim num_byte_tabella As Integer
		Dim read_only As Boolean = False
		Dim filestr As String = "" 'string name
		Dim tipo_tabella As String = "" 'string name
		Dim devicename As String = ""
		Dim myPosizioneRowNellArrayRow As Integer
		Dim ris As MsgBoxResult
		Dim byteStartAddressEepromString As String = ""
		Dim mappaElencoContenutoCampoperAperturaMappa As String = "" 'contenuto del campo usato per protezione scrittura
		Dim dimensioneTabella As Boolean
		Dim fl As String = ""
		Dim datator As String = ""
		Dim oratator As String = ""

		' Nothing is read offline, because every address, length and name below is fetched from
		' the device.
		If Not CalibrationEditorModule.IsOnline Then
			Exit Sub
		End If

		Dim PausaFlagForLongTextField As Boolean
		Dim deviceFullPathDeviceName As String = CalibrationGlobals.Calibrations(NumeroDaCalibrare).Device_selezionato_fullPathDeviceName

		Dim dtXMLDOC_DOCUMENT As New DataSet
		Dim PrimaParolaAlfabetico As Boolean
		Dim TipoPrimaParolaNumerico As Boolean
		Dim ChecksumHighByte As Byte
		Dim ChecksumLowByte As Byte
		Dim DeviceEncrypted As Boolean
		Dim DeviceIsPP As Boolean
		Dim parola_richiesta_per_aprire_mappa As Boolean
		Dim ErroreLetturaDescrittore As Boolean
		Dim Read_Only_primo_sottogruppo_dbtable As Boolean
		Dim testdb As Boolean = False
		Dim DefaultPasswordInUse As Boolean
		Dim r() As String 'dimensioni non note
		Dim checksumLetto As Integer
		Dim checksumCalcolato As Integer

		' The encryption and PP flags and the two checksum bytes used below come from this call.
		' When it fails, or the version check fails, control goes straight to the final `Dispose`
		' without resetting the calibration state.
		If CalibrationGlobals.Calibrations(NumeroDaCalibrare).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(My.Forms.MainWindow, ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, dtXMLDOC_DOCUMENT, deviceFullPathDeviceName,
																		   read_only, 0, PrimaParolaAlfabetico, TipoPrimaParolaNumerico, ChecksumHighByte, ChecksumLowByte, Not ApplicationModule.IsDirty, DeviceEncrypted, DeviceIsPP, False) Then

			If CalibrationLoader.IsVersionCompatible(dtXMLDOC_DOCUMENT, False) Then

				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.TabelType =
										   CurrentTabelType.ECT_Editor

				' The status strip is disabled while communication starts and then set back to its
				' earlier state saved in `testdb`, rather than forced on.
				If CalibrationEditorModule.IsOnline Then
					testdb = My.Forms.MainWindow.MyStatusStrip().Enabled
					My.Forms.MainWindow.MyStatusStrip().Enabled = False
					CalibrationUtilities.InitializeCommunication(NumeroDaCalibrare, False)
					My.Forms.MainWindow.MyStatusStrip().Enabled = testdb
				End If
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.CurrentDeviceIsEncrypted = DeviceEncrypted
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.CurrentDeviceIsPP = DeviceIsPP
				' The two bytes form a 16-bit value; for example, high 18 and low 52 give 18 * 256
				' + 52 = 4660.
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).device_della_calibrazione_Checksum = ChecksumHighByte * 256 + ChecksumLowByte
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).Device_della_calibrazione_fullPathDeviceName = deviceFullPathDeviceName
				AddressRangeResolver.GetdeviceNameFromRCSxml_REMOTE(NumeroDaCalibrare, dtXMLDOC_DOCUMENT, DeviceEncrypted, devicename, CalibrationGlobals.Calibrations(NumeroDaCalibrare).Device_selezionato_fullPathDeviceName)
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.Devicename = devicename
				' The flags are read again for the selected device path and overwrite the values
				' stored just above, so these later values are the ones kept.
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).CalibECTDevicesXMLClassObj.GetDeviceIsEncrypted(CalibrationGlobals.Calibrations(NumeroDaCalibrare).Device_selezionato_fullPathDeviceName, DeviceEncrypted, DeviceIsPP)
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.CurrentDeviceIsEncrypted = DeviceEncrypted
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.CurrentDeviceIsPP = DeviceIsPP
				mappaElencoContenutoCampoperAperturaMappa = CalibrationGlobals.Calibrations(NumeroDaCalibrare).ECTCommObj.ContenutoCampoGetPassSt(dtXMLDOC_DOCUMENT)
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.ContenutoCampoPerAperturaMappa = mappaElencoContenutoCampoperAperturaMappa
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.ElfOriented = CalibrationGlobals.Calibrations(NumeroDaCalibrare).ECTCommObj.DevIDVAR(devicename).ElfOriented

				byteStartAddressEepromString = CalibrationGlobals.Calibrations(NumeroDaCalibrare).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(dtXMLDOC_DOCUMENT)
				' This is the start address of the static tables. If it is not valid, the
				' communication problem message is shown and the view is reset.
				IndirizzoInizioTabelleCalibrazione = CalibrationGlobals.Calibrations(NumeroDaCalibrare).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(CalibrationEditorModule.IsOnline, devicename, False, True)
				' Records which device path the last start-address search was made for.
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = CalibrationGlobals.Calibrations(NumeroDaCalibrare).Device_selezionato_fullPathDeviceName

				If Not IndirizzoInizioTabelleCalibrazione.IsOK Then
					CalibrationStateReset.VariabileCalibrazioneTerminata(CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare))
					CalibrationGlobals.Calibrations(NumeroDaCalibrare).ECTCommObj.MessaggioProblemaComunicazione(devicename, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageId, "", False)
					dtXMLDOC_DOCUMENT.Dispose()
					CalibrationLoader.ResetCalibrationView(NumeroDaCalibrare)
					Exit Sub
				End If

				Dim mYman_table As DataTable = dtXMLDOC_DOCUMENT.Tables("MemoryMap")
				' Only editor-calibration rows are kept, sorted by Counter ascending, so the
				' position `n` counts rows in Counter order.
				Dim manRows As DataRow() = dtXMLDOC_DOCUMENT.Tables("MemoryMap").Select("CalibrationType=" & Str(CalibrationTypeEnum.EditorCalibration), "Counter ASC")
				Dim downloadRows As DataRow() = New DataRow() {}
				Dim editableRows As DataRow() = New DataRow() {}
				Dim editableExportableRows As DataRow() = New DataRow() {}
				Dim exportableRows As DataRow() = New DataRow() {}

				' This splits the rows into download, editable, editable-exportable and exportable
				' sets. Only `editableExportableRows` is used afterwards.
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).CalibECTDevicesXMLClassObj.RicavaInsiemi_download_upload_editable_exportable(manRows, CalibrationTypeEnum.EditorCalibration, downloadRows,
																	   editableRows, editableExportableRows, exportableRows)
				' With no editable-exportable row there is no table to open. These page size,
				' pause, buffer and read-only values come from the first row and are overwritten
				' from the selected row once the password check has passed.
				If editableExportableRows.Length = 0 Then
					CalibrationStateReset.VariabileCalibrazioneTerminata(CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare))
					dtXMLDOC_DOCUMENT.Dispose()
					CalibrationLoader.ResetCalibrationView(NumeroDaCalibrare)
					Exit Sub
				End If
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.DD_PageSize = PageSizeFromOpenedDatabase(editableExportableRows(0), "", PausaFlagForLongTextField)
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.PausaFlag = PausaFlagForLongTextField
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.MaxDownloadBuffer = editableExportableRows(0).Item("MaxDownloadBuffer")
				If editableExportableRows(0).Table.Columns.Contains("ReadOnly") Then
					CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.ReadOnlyFlag = editableExportableRows(0).Item("ReadOnly")
				Else
					CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.ReadOnlyFlag = False
				End If
				' `n` must lie between 1 and the number of rows. For example, with 3 rows, `n = 4`
				' exits here, while `n = 3` selects index 2.
				myPosizioneRowNellArrayRow = n
				If editableExportableRows.Length < myPosizioneRowNellArrayRow Then
					CalibrationStateReset.VariabileCalibrazioneTerminata(CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare))
					dtXMLDOC_DOCUMENT.Dispose()
					CalibrationLoader.ResetCalibrationView(NumeroDaCalibrare)
					Exit Sub
				End If

				' The absolute start of the selected table is taken from its `XA_AMMStartAddress`
				' column. Later steps rely on it being valid.
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata =
						CalibrationGlobals.Calibrations(NumeroDaCalibrare).ECTCommObj.Get_XA_AMMStartAddress(CalibrationEditorModule.IsOnline, devicename, editableExportableRows(myPosizioneRowNellArrayRow - 1), "XA_AMMStartAddress")
				If Not CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.IsOK Then
					CalibrationStateReset.VariabileCalibrazioneTerminata(CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare))
					dtXMLDOC_DOCUMENT.Dispose()
					CalibrationGlobals.Calibrations(NumeroDaCalibrare).ECTCommObj.MessaggioProblemaComunicazione(devicename, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageId, "", False)
					CalibrationLoader.ResetCalibrationView(NumeroDaCalibrare)
					Exit Sub
				End If

				' Whether a password is needed is decided from the first row, not the selected
				' one, together with whether the map-opening field is non-empty. The call also
				' fills `IndirizzoAssolutoWwTab1`, which the password check reads.
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).Parola_richiesta =
					CalibrationGlobals.Calibrations(NumeroDaCalibrare).ECTCommObj.GetParolaFlagDaIndirizzoAssolutoInizioTab1(editableExportableRows(0), devicename,
																				   CalneZa.EvneZa.ContenutoCampoStpp(byteStartAddressEepromString),
																				   mappaElencoContenutoCampoperAperturaMappa <> "",
																				   CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.IndirizzoAssolutoWwTab1)


				If CalibrationGlobals.Calibrations(NumeroDaCalibrare).Parola_richiesta Then
					' A required password with an invalid address ends the load without a message
					' and without resetting the view.
					If Not CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.IndirizzoAssolutoWwTab1.IsOK Then
						CalibrationStateReset.VariabileCalibrazioneTerminata(CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare))
						dtXMLDOC_DOCUMENT.Dispose()
						Exit Sub
					End If

				End If

				parola_richiesta_per_aprire_mappa = False
				If CalibrationGlobals.Calibrations(NumeroDaCalibrare).Parola_richiesta Then
					Dim PasswordHasChanged As Boolean = False
					' The password check gets the window title and the value of the Ww address.
					' Only a True result marks the map as opened, and `ApriMappa` then opens it
					' with the map-opening field content. A changed password is also reported
					' onward.
					If ApplicationModule.CalibrationEditor.Check_Parola_Tabelle(CType(My.Forms.MainWindow, Form).Text, True, CalibrationGlobals.Calibrations(NumeroDaCalibrare).ECTCommObj, devicename, _
									CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.IndirizzoAssolutoWwTab1.ReadOnlyAddressValue, _
									n, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, False, DefaultPasswordInUse, PasswordHasChanged) Then
						parola_richiesta_per_aprire_mappa = True
						CalibrationGlobals.Calibrations(NumeroDaCalibrare).ECTCommObj.ApriMappa(devicename, mappaElencoContenutoCampoperAperturaMappa, n, CalibrationEditorModule.IsOnline)
						If PasswordHasChanged Then
							CalneZa.ProcessAndWindowModule.CalibrationPasswordHasChanged(CalibrationTypeEnum.EditorCalibration, n, CalibrationProgressMonitor.UserCalibrationRoleIndex())
						End If
					Else
						' With the default password in use the load ends here. Otherwise it falls
						' through to the guard below, which also exits, so every failed check ends
						' the load.
						If DefaultPasswordInUse Then
							CalibrationStateReset.VariabileCalibrazioneTerminata(CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare))
							dtXMLDOC_DOCUMENT.Dispose()
							Exit Sub
						End If
					End If 'Check_parola
				End If

				' This catches the case where a password was required but the map was not opened.
				If CalibrationGlobals.Calibrations(NumeroDaCalibrare).Parola_richiesta And Not parola_richiesta_per_aprire_mappa Then
					CalibrationStateReset.VariabileCalibrazioneTerminata(CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare))
					dtXMLDOC_DOCUMENT.Dispose()
					Exit Sub
				End If

				' From here on, the selected row's format, page size, pause, buffer and read-only
				' values replace the first-row values set earlier.
				If editableExportableRows(myPosizioneRowNellArrayRow - 1).Table.Columns.Contains("Binary_Format") Then
					CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.Binary_Format = editableExportableRows(myPosizioneRowNellArrayRow - 1).Item("Binary_Format")


				Else
					CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.Binary_Format = False
				End If
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.DD_PageSize = PageSizeFromOpenedDatabase(editableExportableRows(myPosizioneRowNellArrayRow - 1), "", PausaFlagForLongTextField)
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.PausaFlag = PausaFlagForLongTextField
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.MaxDownloadBuffer = editableExportableRows(myPosizioneRowNellArrayRow - 1).Item("MaxDownloadBuffer")
				If editableExportableRows(myPosizioneRowNellArrayRow - 1).Table.Columns.Contains("ReadOnly") Then
					CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.ReadOnlyFlag = editableExportableRows(myPosizioneRowNellArrayRow - 1).Item("ReadOnly")
				Else
					CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.ReadOnlyFlag = False

				End If

				' `num_byte_tabella` receives the table length, derived from the row's start, stop
				' and size columns. On failure, message 175 is shown.
				dimensioneTabella = CalibrationGlobals.Calibrations(NumeroDaCalibrare).ECTCommObj.GetLunghezzaTabella(CalibrationEditorModule.IsOnline, editableExportableRows(myPosizioneRowNellArrayRow - 1), devicename, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", num_byte_tabella)
				If Not dimensioneTabella Then
					CalibrationStateReset.VariabileCalibrazioneTerminata(CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare))
					dtXMLDOC_DOCUMENT.Dispose()
					ReDim r(-1)
					ris = MessageService.DotNetBarMessageShow(My.Forms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 175, r)
					CalibrationLoader.ResetCalibrationView(NumeroDaCalibrare)
					Exit Sub
				End If

				CalibrationGlobals.Calibrations(NumeroDaCalibrare).memorySize = num_byte_tabella
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.DD_ByteUpdateDelay =
										 ZenbeDor.ByteUpdateDelayFromOpenedDatabase(editableExportableRows(myPosizioneRowNellArrayRow - 1), "")
				' `AddressTemp` and `BitmaskReadOnlyAddres` both start from the selected table's
				' start address. The first is passed to `FindDescriptor`; the second is shifted to
				' where the name string lies.
				Dim AddressTemp As New AddressS
				AddressTemp = CType(CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Clone, AddressS) 'indirizzo della tabella
				Dim BitmaskReadOnlyAddres As New AddressS
				BitmaskReadOnlyAddres = CType(CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Clone, AddressS) 'indirizzo della tabella
				Dim OggettoDescrittore As New OggettoDescrittoreClass

				' When a descriptor is found, the name string sits at the table start plus the
				' descriptor's `byte_inizio`, and its length is `lunghezza_in_bytes`. For example,
				' start 4096 and `byte_inizio` 16 give address 4112. Without a descriptor the
				' length is 0.
				If DescriptorLookup.FindDescriptor(dtXMLDOC_DOCUMENT, CalibrationTypeEnum.EditorCalibration, NumeroDaCalibrare, AddressTemp, OggettoDescrittore, ErroreLetturaDescrittore) Then

					BitmaskReadOnlyAddres.SetAddress(AddressTemp.ReadOnlyAddressValue + OggettoDescrittore.byte_inizio.QByte)

					ReadOnlyAddressInMap = OggettoDescrittore.lunghezza_in_bytes.QByte
				Else
					ReadOnlyAddressInMap = 0
				End If

				' A read error is checked separately, since a descriptor that is not found is not
				' by itself an error.
				If ErroreLetturaDescrittore Then
					CalibrationStateReset.VariabileCalibrazioneTerminata(CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare))
					dtXMLDOC_DOCUMENT.Dispose()
					CalibrationLoader.ResetCalibrationView(NumeroDaCalibrare)
					Exit Sub
				End If

				Dim ReadValueString As String = ""
				' A positive length means the name is read from the device, and a failed read
				' shows message 176. Otherwise the name is the row position: `Str(2)` gives " 2",
				' which is trimmed to "2".
				If ReadOnlyAddressInMap > 0 Then
					If Not CalibrationGlobals.Calibrations(NumeroDaCalibrare).ECTCommObj.SCO_ReadSWNAmeString(CalibrationEditorModule.IsOnline, devicename, BitmaskReadOnlyAddres.ReadOnlyAddressValue, ReadOnlyAddressInMap, ReadValueString) Then
						CalibrationStateReset.VariabileCalibrazioneTerminata(CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare))
						ReDim r(-1)
						ris = MessageService.DotNetBarMessageShow(My.Forms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 176, r)
						CalibrationStateReset.VariabileCalibrazioneTerminata(CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare))
						dtXMLDOC_DOCUMENT.Dispose()
						CalibrationLoader.ResetCalibrationView(NumeroDaCalibrare)
						Exit Sub
					End If
				Else
					ReadValueString = Trim(Str(myPosizioneRowNellArrayRow))
				End If

				' This splits the name string into name, date and time parts, which fill the
				' labels after loading.
				Call IsolaPartiNomeTabella(ReadValueString, fl, datator, oratator)

				' The file name is built from the whole trimmed string, not from the name part
				' alone; for example, "2" becomes "2.LRN".
				tipo_tabella = Trim(ReadValueString)
				filestr = tipo_tabella & ".LRN"
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.Devicename = devicename
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.CurrentDeviceIsEncrypted = DeviceEncrypted
				' The map-opening field content is cleared once it has served the password step.
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.ContenutoCampoPerAperturaMappa = ""
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.ElfOriented = CalibrationGlobals.Calibrations(NumeroDaCalibrare).ECTCommObj.DevIDVAR(devicename).ElfOriented
				' A negative start address is reset with `Initialize`; a non-negative one is kept
				' as it is.
				If CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue >= 0 Then
				Else
					CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Initialize()
				End If

				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.Calibration1BasedIndex = n
				' Animation channels 1 and 2 are both rebound to this device and their variable
				' sources are reset.
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).CanaliAnimazioni(1).DbMisBasePuro_set(devicename)
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).CanaliAnimazioni(2).DbMisBasePuro_set(devicename)
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

				' The buffer only grows, and `Preserve` keeps its old bytes. For example, UBound
				' 511 and 1024 bytes give 511 < 1023, so it is resized to index 1023. A buffer
				' that is already large enough is left unchanged.
				If UBound(CalibrationGlobals.Calibrations(NumeroDaCalibrare).Tabella_array_0based) < num_byte_tabella - 1 Then
					ReDim Preserve CalibrationGlobals.Calibrations(NumeroDaCalibrare).Tabella_array_0based(num_byte_tabella - 1)
				End If
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).BasicCalibrationInfo.num_bytes_tabella = num_byte_tabella
				' Clearing this flag marks the descriptor tree as not loaded for the new table.
				CalibrationGlobals.Calibrations(NumeroDaCalibrare).AlberoDescrittoreCaricato = False

				' `RenameDescriptor` also supplies the read-only flag of the first subgroup, which
				' is passed on to the load. If it fails, nothing is loaded, but the menus below
				' are still refreshed.
				If CalibrationLoader.RenameDescriptor(dtXMLDOC_DOCUMENT, NumeroDaCalibrare, filestr, Read_Only_primo_sottogruppo_dbtable) Then

					CalibrationLoader.OpenCalibrationFromDatabase(dtXMLDOC_DOCUMENT, NumeroDaCalibrare, CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare), Read_Only_primo_sottogruppo_dbtable)

					CalibrationGlobals.Calibrations(NumeroDaCalibrare).NomeInCalibrazione = fl
					CalibrationGlobals.Calibrations(NumeroDaCalibrare).DataInCalibrazione = datator
					CalibrationGlobals.Calibrations(NumeroDaCalibrare).OraInCalibrazione = oratator

					CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare).CalibrationIndex.Text = n
					CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare).DeviceName.Text = System.IO.Path.GetFileNameWithoutExtension(CalibrationGlobals.Calibrations(NumeroDaCalibrare).Device_selezionato_fullPathDeviceName)
					CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare).NOME_LABEL.Text = CalibrationGlobals.Calibrations(NumeroDaCalibrare).NomeInCalibrazione
					' The label shows the formatted date followed by the time read from the name
					' string.
					CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare).DATA_LABEL.Text = CalibrationGlobals.Calibrations(NumeroDaCalibrare).FormattaData(CalibrationGlobals.Calibrations(NumeroDaCalibrare).DataInCalibrazione) & " " & CalibrationGlobals.Calibrations(NumeroDaCalibrare).OraInCalibrazione
					CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare).DEVICESCELTO.Visible = True
					CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare).INFOTABELLACARICATA.Visible = True
					' Saving to file is offered only when the calibration is not flagged as new
					' and unsaved.
					CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare).Savetofilemenu2.Enabled = Not CalibrationGlobals.Calibrations(NumeroDaCalibrare).NewToBeSaved
					CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare).Closemenu2.Visible = True

					CalibrationLoader.SetInputsReadOnly(NumeroDaCalibrare)

					Dim descrittoreChecksum As New OggettoDescrittoreClass
					' The read and computed checksums are obtained first, and the labels then show
					' both values.
					LoadAndVerifyChecksum(NumeroDaCalibrare, descrittoreChecksum, checksumLetto, checksumCalcolato, False)
					ShowChecksumLabels(NumeroDaCalibrare, descrittoreChecksum, checksumLetto, checksumCalcolato)
					BreakpointGridEditor.ReviewObjectPlacement(NumeroDaCalibrare, True, True)
					Call CalibrationGlobals.CalibrationMenus(NumeroDaCalibrare).ValutaCompare()
					' Each successful load gets a fresh GUID identifying this editing session.
					CalibrationGlobals.Calibrations(NumeroDaCalibrare).CalibrationEditingGUID = Guid.NewGuid().ToString
					Call CalibrationWindowModule.RefreshDeviceTree(NumeroDaCalibrare)
					CalibrationProgressMonitor.CalibrationTableWrite(NumeroDaCalibrare, False, 1000, 0, 0)

				End If
				' The menus are refreshed whether or not `RenameDescriptor` succeeded, but only
				' after a compatible version was read.
				MainMenuManager.UpdateMainMenuState()
				MainMenuManager.LocalizeCalibrationMenu(NumeroDaCalibrare)
				MainMenuManager.UpdateCalibrationMenus()
			End If
		End If

		' This is reached after a completed load, a failed XML read or an incompatible version.
		dtXMLDOC_DOCUMENT.Dispose()
	End Sub

End Module
End Namespace
