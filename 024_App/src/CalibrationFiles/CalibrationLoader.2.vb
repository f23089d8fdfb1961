' Loads calibration data into one calibration slot, indexed by NumObjChiamante into the shared
' CalibrationGlobals arrays, from a file, from the device description alone, or as a blank table,
' and keeps that slot's controls in step. OpenCalibrationFile picks the file and the mode.
' LoadCalibrationDescriptor then reads the device XML and picks the descriptor through
' SelectCalibrationType. ApplyLoadedCalibration calls LoadCalibrationTable to fill the byte table,
' checks the descriptor and checksum, and builds the area tree. OpenCalibrationFromDatabase
' follows a similar path without a file, ResetCalibrationView returns a slot to the unloaded
' state, and IsVersionCompatible guards every device-description read here. All methods read and
' write the slot's entries in Calibrations and CalibrationMenus, so call order decides which
' sizes, names and flags later steps see.
Imports DorroLio.EvmeLor
Imports AppState
Imports AppState2
Imports App.Calibration
Imports ApplicationState
Imports Calibration.Comparison
Imports Calibration.Utilities
Imports CalibrationEditor
Imports CalibrationEditor2
Imports CalibrationEditorUi
Imports CalibrationFileWriter
Imports CalibrationWorkspace
Imports DescriptorReader
Imports FeatureAccess
Imports FileChangeNotifier
Imports Localization
Imports MainMenuUi
Imports MessageDisplay
Imports DalmeTra
Imports CalneZa

Namespace CalibrationFiles
Partial Module CalibrationLoader

    ''' <summary>
    ''' Fills Tabella_array_0based for calibration NumObjChiamante. When NewRead is False, the bytes
    ''' come from file_tabella, chosen by its extension. When NewRead is True, an all-zero table is
    ''' created with the size taken from the descriptor. Returns False on read or conversion
    ''' errors and for an unrecognised extension.
    ''' </summary>
    Public Function LoadCalibrationTable(ByVal NumObjChiamante As Integer, ByVal NewRead As Boolean, ByVal CalibrationDataTable As DataSet) As Boolean
        ' The S-record branch passes these five locals by reference to the address-range dialog,
        ' which fills them; afterwards only the data and checksum byte counts reach the converter,
        ' and NumberOfSymbolsInBound decides whether a refusal is reported.
        Dim MaxDeviceAddressedMemory As Integer
        Dim NumberOfBytesOfDATA As ULong
        Dim NumberOfBytesOfCHECKSUM As ULong
        Dim NumberOfBytesOfAddress As Byte
        Dim NumberOfSymbolsInBound As Boolean
        Dim Tabella_caricata As Boolean
        Dim numbytestabella As Integer = 0
        Tabella_caricata = False
        Dim ubound_oggetto As Integer
        ' The table array is reused across loads; the branches below grow it with ReDim Preserve
        ' when the incoming data is longer but never shrink it, so its length can stay larger than
        ' the size counters.
        ubound_oggetto = UBound(CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based)
        For i As Integer = 1 To ubound_oggetto
            CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based(i) = 0
        Next
        ' Both size counters are zeroed before any read, so every early Return False leaves the
        ' slot reporting an empty table rather than the size of a previous load.
        CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella = 0
        CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella_reali = 0

        If NewRead = False Then

            Dim tipoDescrittore As Integer
            Dim estensionetab As String = ""
            Dim estensioneDescr As String = ""
            Select Case CalibrationGlobals.Calibrations(NumObjChiamante).Requested_Calibration_Type
                Case 3
                    estensioneDescr = ".CDS"
                    tipoDescrittore = 3
                    estensionetab = ".ECF"
                Case 2
                    estensioneDescr = ".LDS"
                    tipoDescrittore = 2
                    estensionetab = ".LRN"
                Case Else
                    estensioneDescr = ".DES"
                    tipoDescrittore = 1
                    estensionetab = ".TAB"
            End Select
            ' The reader is chosen by the file's own extension, with a dot prefixed, not by
            ' Requested_Calibration_Type, so for example a .BIN or .S19 file is accepted for any
            ' calibration type.
            Dim ExtensionC As String = "." & FileModule.GetExtension(CalibrationGlobals.Calibrations(NumObjChiamante).file_tabella)

            Select Case ExtensionC

                Case ".CDFX"
                    Try
                        Dim num_bytes_per_descrittori As Integer = 0
                        Dim num_blocco As Integer = 0
                        Dim num_bloccchi_file As Integer = 0
                        Dim num_bytes_per_modello As Integer = 0
                        Dim num_bytes_per_assi_tabelle As Integer = 0
                        ' ReadCdfx gets the slot, the descriptor DataSet, the file path and the
                        ' primary key field, and reports success through its return value; False
                        ' ends the load with no message of its own here.
                        If CalibrationGlobals.Calibrations(NumObjChiamante).ReadCdfx(CalibrationEditorModule.IsOnline, ApplicationModule.IsDirty, MainWindow, CalibrationGlobals.CalibrationMenus(NumObjChiamante).tutti.Text, _
                          NumObjChiamante, CalibrationDataTable, _
                          CalibrationGlobals.Calibrations(NumObjChiamante).file_tabella, True, _
                        CalibrationGlobals.PrimaryKeyField, num_bytes_per_descrittori, _
                        num_blocco, num_bloccchi_file, num_bytes_per_modello, num_bytes_per_assi_tabelle) = True Then
                            ' For CDFX the size recorded is the descriptor's byte count from
                            ' BasicCalibrationInfo, not a count of bytes taken from the file.
                            numbytestabella = CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_descrittore
                        Else
                            Return False
                        End If
                    Catch ex As Exception
                        ' Any exception raised while reading CDFX is logged and shown with the
                        ' same generic message and empty argument list used by the XML branch, and
                        ' the load fails with both counters still zero.
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                        Dim MSG(-1) As String
                        MessageService.flashmsgC(MainWindow, _
        ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
        CalibrationGlobals.LanguageCode, vbCritical + vbOKOnly, 2, MSG)
                        Return False
                    End Try
                Case ".TABX", ".LRNX", ".ECFX"
                    Dim newCalibrationDataTable As New DataSet
                    Dim BlockContent As String
                    Try
                        ' The XML calibration file is read into a separate DataSet; the first row
                        ' of its CDFA table carries Base64 text: Notes is decoded as UTF-8 into
                        ' the slot's notes, and Data is decoded into the raw table bytes.
                        newCalibrationDataTable.ReadXml(CalibrationGlobals.Calibrations(NumObjChiamante).file_tabella)
                        CalibrationGlobals.Calibrations(NumObjChiamante).Notes = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(CStr(newCalibrationDataTable.Tables("CDFA").Rows(0)("Notes"))))
                        BlockContent = CStr(newCalibrationDataTable.Tables("CDFA").Rows(0)("Data"))

                        Dim byteArray() As Byte = Convert.FromBase64String(BlockContent)
                        ' Grow-only copy: with a 100-byte array (upper bound 99) and 150 decoded
                        ' bytes the array is resized to upper bound 149 and all 150 are copied;
                        ' with 50 decoded bytes it stays at 100, only the first 50 are overwritten
                        ' and the counters become 50.
                        If UBound(CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based) < UBound(byteArray) Then ReDim Preserve CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based(UBound(byteArray))
                        Array.Copy(byteArray, CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based, byteArray.Length)
                        numbytestabella = byteArray.Length
                        ' Only this branch reveals the notes title and button;
                        ' ResetCalibrationView hides both again.
                        CalibrationGlobals.CalibrationMenus(NumObjChiamante).NOTE_TITOLO.Visible = True
                        CalibrationGlobals.CalibrationMenus(NumObjChiamante).note_su_tabella_GO.Visible = True
                    Catch ex As Exception
                        ' A missing CDFA table, row or column, text that is not valid Base64, or
                        ' XML that cannot be parsed all end here, so every malformed XML file
                        ' fails the same way.
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                        Dim MSG(-1) As String
                        MessageService.flashmsgC(MainWindow, _
        ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
        CalibrationGlobals.LanguageCode, vbCritical + vbOKOnly, 2, MSG)
                        Return False
                    End Try
                Case ".TAB", ".LRN", ".ECF"

                    Dim TablebytesArray() As Byte = {}
                    ' Native table files come in two encodings: when CalibrationASCIIFormatOrXML
                    ' reports a text form, ConvertiTabellaInArrayBase0 turns it into bytes;
                    ' otherwise the file is read byte for byte.
                    If ECTCalibrationMethods.CalibrationASCIIFormatOrXML(CalibrationGlobals.Calibrations(NumObjChiamante).file_tabella) Then
                        If ECTCalibrationMethods.ConvertiTabellaInArrayBase0(CalibrationGlobals.Calibrations(NumObjChiamante).file_tabella, TablebytesArray) = False Then
                            ' The converter reports failure only by its return value, so the
                            ' message gets an empty argument list.
                            Dim msgx(-1) As String
                            MessageService.flashmsgC(MainWindow, _
              ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
              CalibrationGlobals.LanguageCode, vbCritical + vbOKOnly, 2, msgx)
                            Return False
                        End If
                    Else
                        Try
                            TablebytesArray = System.IO.File.ReadAllBytes(CalibrationGlobals.Calibrations(NumObjChiamante).file_tabella)
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                            ' A read failure passes the exception text as the single message
                            ' argument, unlike the converter failure above.
                            Dim msgx(0) As String
                            msgx(0) = ex.Message
                            MessageService.flashmsgC(MainWindow, _
              ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
              CalibrationGlobals.LanguageCode, vbCritical + vbOKOnly, 2, msgx)
                            Return False
                        End Try
                    End If
                    ' Same grow-only copy as the XML branch; numbytestabella takes the number of
                    ' bytes produced, not the array length.
                    If UBound(CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based) < UBound(TablebytesArray) Then ReDim Preserve CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based(UBound(TablebytesArray))
                    Array.Copy(TablebytesArray, CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based, TablebytesArray.Length)

                    numbytestabella = TablebytesArray.Length

                Case ".BIN"
                    Dim TabellaBin() As Byte
                    Dim i As Integer

                    ' This branch has no Try block, so a read error leaves the function as an
                    ' exception instead of a False result, and the counters stay zero.
                    TabellaBin = My.Computer.FileSystem.ReadAllBytes(CalibrationGlobals.Calibrations(NumObjChiamante).file_tabella)

                    ' i is the byte count (upper bound plus one), so i - 1 is the upper bound the
                    ' table array needs; an 8192-byte file needs upper bound 8191.
                    i = UBound(TabellaBin) + 1
                    If UBound(CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based) < i - 1 Then ReDim Preserve CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based(i - 1)
                    Array.Copy(TabellaBin, CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based, TabellaBin.Length)
                    numbytestabella = TabellaBin.Length
                Case ".S19", ".S28", ".S37"
                    Dim msg As String = ""
                    Dim TabellaBin() As Byte = {}
                    ' S-record files need an address range and byte widths first; the dialog is
                    ' given the slot, a localised title and the default calibration type, and
                    ' returns its choices through the ByRef arguments.
                    If CalibrationGridHelper.ChooseCalibrationAddressRange(NumObjChiamante, LanguageStrings.GetLocalizedString("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_IN_TITLE", Nothing), CalibrationGlobals.Calibrations(NumObjChiamante).default_Calibration_Type, _
                                    MaxDeviceAddressedMemory, NumberOfBytesOfDATA, NumberOfBytesOfCHECKSUM, _
                        NumberOfBytesOfAddress, NumberOfSymbolsInBound, _
                                    False, False, True) = True Then
                        ' ConvertiDaSrecord returns 0 on success; any other value is a failure
                        ' whose text comes back in msg and is shown as the message argument. The
                        ' byte widths are converted to UInteger for the call.
                        If ECTCalibrationMethods.ConvertiDaSrecord(CalibrationGlobals.Calibrations(NumObjChiamante).file_tabella, TabellaBin, msg, _
              CUInt(NumberOfBytesOfDATA), CUInt(NumberOfBytesOfCHECKSUM)) <> 0 Then
                            MessageService.flashmsgC(MainWindow, _
                        ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
                        CalibrationGlobals.LanguageCode, vbCritical + vbOKOnly, 225, {msg})
                            Return False
                        End If
                    Else
                        ' When the address dialog is not accepted, a message appears only if
                        ' NumberOfSymbolsInBound came back False; in both cases the load fails,
                        ' and msg is still empty here.
                        If NumberOfSymbolsInBound = False Then
                            MessageService.flashmsgC(MainWindow, _
                         ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
                         CalibrationGlobals.LanguageCode, vbCritical + vbOKOnly, 226, {msg})
                        End If
                        Return False
                    End If
                    ' Same grow-and-copy step as the .BIN branch, applied to the bytes the
                    ' converter produced.
                    Dim i As Integer = UBound(TabellaBin) + 1
                    If UBound(CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based) < i - 1 Then ReDim Preserve CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based(i - 1)
                    Array.Copy(TabellaBin, CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based, TabellaBin.Length)
                    numbytestabella = TabellaBin.Length
                ' An unknown extension reads nothing, and the load fails as an unreadable file does.
                Case Else
                    MessageService.flashmsgC(MainWindow, _
        ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
        CalibrationGlobals.LanguageCode, vbCritical + vbOKOnly, 2, {})
                    Return False
            End Select
            ' Reached only after a branch succeeded. The nominal and real sizes start equal to the
            ' bytes produced; VerifyCalibrationDescriptor later copies exactly
            ' num_bytes_tabella_reali bytes out of the array.
            CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella = numbytestabella
            CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella_reali = numbytestabella
            Tabella_caricata = True
        Else

            Dim posizione As Integer
            posizione = DescriptorLookup.Trova_descrittore(CalibrationDataTable, StringModule.DesNormalizzaNomeC(CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore), NumObjChiamante)
            ' A new table is sized by the descriptor lookup, grown if needed and then cleared over
            ' its whole length. Example: a size of 4096 with a 2048-byte array gives upper bound
            ' 4095, 4096 zero bytes and both counters at 4096; an array already larger keeps its
            ' length but is zeroed throughout.
            If UBound(CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based) < posizione - 1 Then ReDim Preserve CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based(posizione - 1)
            Array.Clear(CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based, 0, CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based.Length)
            numbytestabella = posizione
            CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella = numbytestabella
            CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella_reali = numbytestabella
            Tabella_caricata = True
        End If
        ' Every failure returns early, so the flag is True whenever this line is reached.
        Return Tabella_caricata
    End Function

    ''' <summary>
    ''' Lets the user re-pick the descriptor of an already loaded calibration. The grid leaves
    ''' layout mode before anything else, even when the title check then fails. True, with
    ''' originaltutti_taken_to_false raised, comes back only when SelectCalibrationType returns OK,
    ''' and the new name and notes are then stored in the slot.
    ''' </summary>
    Public Function RenameDescriptor(ByRef MyCalibrationDataTable As DataSet, ByVal NumObjChiamante As Integer, ByVal Originaltitle As String, ByRef originaltutti_taken_to_false As Boolean) As Boolean
        'Carica i dati dalla calibrazione gia caricata in un riquadro

        Dim returnvalue As Boolean = False

        Dim NewName As String = ""
        Dim NewNote As String = ""

        CalibrationGridHelper.SetLayoutMode(NumObjChiamante, False)
        CalibrationGridHelper.ClearGridTitleReference()

        ' A blank or all-space title fails before the dialog and before the menu refresh at the
        ' end.
        If Trim(Originaltitle) = "" Then Return False

        ' With the current descriptor name as ID filter and default_Calibration_Type as category,
        ' OK needs exactly one CalibrationTypes row with that ID; an empty name lifts the ID
        ' filter, so then the category itself must have a single row.
        If SelectCalibrationType(CalibrationGlobals.Calibrations(NumObjChiamante).default_Calibration_Type, NewName, NewNote, MyCalibrationDataTable, NumObjChiamante, CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore) = DialogResult.OK Then
            CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore = NewName
            CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittorenote = NewNote
            originaltutti_taken_to_false = True
            returnvalue = True
        End If

        ' Refresh runs whether or not a new descriptor was chosen.
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).Refresh()
        Return returnvalue

    End Function


    ''' <summary>
    ''' Loads a slot's calibration without reading a file, from the descriptor already named in
    ''' nome_descrittore, and for TabelType 1 fetches the stored table through FindStoredTable. The
    ''' slot is marked loaded and its file name cleared before any check, so the title already shows
    ''' a loaded state; a failed descriptor read clears the table bytes instead.
    ''' </summary>
    Public Function OpenCalibrationFromDatabase(ByRef MyCalibrationDataTable As DataSet, ByVal NumObjChiamante As Integer, ByVal CalibType As CalibC, ByVal ReadMode As Boolean) As Boolean

        'Carica i dati dalla calibrazione 
        Dim returnvalue As Boolean = False
        Dim CalTypeData As New OggettoDescrittoreClass
        Dim NewNote As String = ""

        Dim CurrentDirectoryOfExecution As String
        CalibrationGlobals.Calibrations(NumObjChiamante).file_tabella = ""
        CalibrationGlobals.Calibrations(NumObjChiamante).CalibrazioneCaricata = True

        CalibrationGridHelper.RefreshWindowTitle(NumObjChiamante)

        Dim OC As Cursor = Cursor.Current
        ' The wait cursor covers only the descriptor lookup and read; it is restored before the
        ' table fetch and checksum steps.
        Cursor.Current = Cursors.WaitCursor

        'permette di reperire l address 
        Dim vexist As Boolean
        Dim drDSTable() As DataRow
        Dim NewName As String
        ' vexist stays False unless the descriptor set is valid, the ID is found and
        ' Leggi_descrittore_dtb succeeds; if any of these fails, the whole call goes to the
        ' clearing branch below.
        If ECTCalibrationMethods.CalibrazioniValide(MyCalibrationDataTable) Then

            ' The stored descriptor name is normalised with DesNormalizzaNomeC before it is
            ' matched against the ID column and before it is passed to the descriptor read.
            drDSTable = MyCalibrationDataTable.Tables("CalibrationTypes").Select("ID = '" & StringModule.DesNormalizzaNomeC(CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore) & "'")
            'check too  = descriptor memory availability
            If drDSTable.Length > 0 Then
                NewName = CStr(drDSTable(0)("Address"))
                CurrentDirectoryOfExecution = ""
                vexist = CalibrationGlobals.Calibrations(NumObjChiamante).Leggi_descrittore_dtb(CalibrationEditorModule.IsOnline, ApplicationModule.IsDirty, MainWindow, CalibrationGlobals.CalibrationMenus(NumObjChiamante).tutti.Text, MyCalibrationDataTable, StringModule.DesNormalizzaNomeC(CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore), NumObjChiamante, False)

                ' The size check runs only when memorySize is positive. Example: a descriptor of
                ' 5000 bytes against a memory size of 4096 shows a message with "5000" and "4096"
                ' and fails the load, even though the descriptor read itself succeeded.
                If CalibrationGlobals.Calibrations(NumObjChiamante).memorySize > 0 Then
                    If CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_descrittore > _
                    CalibrationGlobals.Calibrations(NumObjChiamante).memorySize Then
                        Dim msg(1) As String
                        msg(0) = Trim(Str(CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_descrittore))
                        msg(1) = Trim(Str(CalibrationGlobals.Calibrations(NumObjChiamante).memorySize))
                        MessageService.flashmsgC(MainWindow, _
                        ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
                        CalibrationGlobals.LanguageCode, vbOKOnly, 40, msg)
                        vexist = False
                    End If
                End If
            End If
        End If


        Cursor.Current = OC
        If vexist Then
            ' On success the section name is cleared, since NewNote is never filled in this
            ' method, and the comparison and modified flags are reset before the name and date
            ' fields are refreshed.
            CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore_Sezione = NewNote
            CalibrationGlobals.Calibrations(NumObjChiamante).confronto_svalidato = False
            CalibrationGlobals.SetTableModified(NumObjChiamante, False)
            CalibrationGridHelper.UpdateNameDateFields(NumObjChiamante)

            ' Name/date and notes editing follow ReadOnlyFlag here, while ApplyLoadedCalibration
            ' enables them unconditionally.
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).ModificaNomeEData.Enabled = Not CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.ReadOnlyFlag  ' ATTIVAZIONE
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).note_su_tabella_GO.Enabled = Not CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.ReadOnlyFlag  ' ATTIVAZIONE

            CalibrationGridHelper.SetLayoutMode(NumObjChiamante, False)
            CalibrationGridHelper.ClearGridTitleReference()
            returnvalue = True
            ' For TabelType 1 the bytes are fetched for the range 0 to num_bytes_tabella - 1, with
            ' MaxDownloadBuffer passed along. Success marks every object read, sets the real size
            ' equal to the nominal size and then checks the selected table's descriptor with
            ' LoadDeviceCalibrationTable.
            If CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.TabelType = 1 Then

                If CalibrationGridHelper.FindStoredTable(NumObjChiamante, 0, CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella - 1, CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.MaxDownloadBuffer) = True Then
                    CalibrationGlobals.Calibrations(NumObjChiamante).GiaLettaTutta = True
                    CalibrationGridHelper.MarkAllObjectsRead(NumObjChiamante)
                    CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella_reali = CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella
                    LoadDeviceCalibrationTable(NumObjChiamante, CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata)
                Else 'altrimenti
                    ' A failed fetch shows a message and sets the result to False, but the
                    ' checksum and area-tree steps below still run for this slot.
                    returnvalue = False
                    Dim ret As MsgBoxResult
                    ret = MessageService.flashmsgC(MainWindow, _
                        ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
                        CalibrationGlobals.LanguageCode, vbOKOnly, 85, Nothing)
                End If
            End If

            'lancio recupero riquadro
            Dim CalTypeData1 As New OggettoDescrittoreClass
            Dim posizioneworkNM, richiedo As Integer

            ' Checksum loading and labels run after every successful descriptor read; the True
            ' argument matches what ApplyLoadedCalibration passes for a load from a file.
            CalibrationGridHelper.LoadAndVerifyChecksum(NumObjChiamante, CalTypeData1, posizioneworkNM, richiedo, True)
            CalibrationGridHelper.ShowChecksumLabels(NumObjChiamante, CalTypeData1, posizioneworkNM, richiedo)
            ' The area tree is built at most once per load: the flag is set before
            ' DefinisciAree_conDescrittoreCaricato, and a real size of 0 skips it. Failures and a
            ' new open clear the flag, so the next load builds the tree again.
            If CalibrationGlobals.Calibrations(NumObjChiamante).AlberoDescrittoreCaricato = False And CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella_reali > 0 Then
                CalibrationGlobals.Calibrations(NumObjChiamante).AlberoDescrittoreCaricato = True
                DescriptorLookup.DefinisciAree_conDescrittoreCaricato(NumObjChiamante)
            End If

        Else
            ' On a failed read only the table bytes are zeroed; the counters and the loaded flag
            ' set at the start are left as they are.
            Array.Clear(CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based, 0, CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based.Length)
        End If

        ' Menus are refreshed on both outcomes; a failure also clears AlberoDescrittoreCaricato,
        ' and only success calls GestisciGestioneRiservataSelezionandoLeGrandezze for the
        ' GRANDEZZE control.
        ComparisonHelpers.RefreshMenus(False)

        If returnvalue = False Then
            CalibrationGlobals.Calibrations(NumObjChiamante).AlberoDescrittoreCaricato = False
        Else
            LanguageStrings.GestisciGestioneRiservataSelezionandoLeGrandezze( _
            CalibrationGlobals.CalibrationMenus(NumObjChiamante), _
             CalibrationGlobals.CalibrationMenus(NumObjChiamante).GRANDEZZE)
        End If
        Return returnvalue

    End Function

    ''' <summary>
    ''' Opens a calibration file into a slot. The file is one the user picks or one named in
    ''' inBatchFileName; in comparison mode, or for a missing file the user agrees to create, a new
    ''' blank calibration is built instead. The result is True only when ApplyLoadedCalibration
    ''' succeeds.
    ''' </summary>
    Public Function OpenCalibrationFile(ByVal NumObjChiamante As Integer, ByVal DiordinaryOrXml_Title As String, ByVal InConfrontoMode As Boolean, Optional ByVal inBatchFileName As String = "") As Boolean

        Dim returnvalue As Boolean = False
        Dim DialogTitle As String = ""
        ' Cleared first, so a failed open never leaves a previous area tree marked as built.
        CalibrationGlobals.Calibrations(NumObjChiamante).AlberoDescrittoreCaricato = False

        DialogTitle = LanguageStrings.Lang_string("OPEN_XCALIBRATION_TITLE", "STANDARD_OPEN")
        Dim ext As String = ""
        Dim filtercode As String = ""
        ' The filter lists the native extension of the requested type; the XML variant is added
        ' only when XmlFormatsEnabled, which starts False. Types other than 2 and 3 use the main
        ' table settings.
        Select Case CalibrationGlobals.Calibrations(NumObjChiamante).Requested_Calibration_Type
            Case 1
                ext = ".TAB" ' default extension
                filtercode = "Main calib. File (*.TAB)|*.TAB" 'file type filter for the common dialog
                If XmlFormatsEnabled Then filtercode += "|XML Main calib. file (*.TABX)|*.TABX"
            Case 3
                ext = ".ECF" ' default extension
                filtercode = "Setup calib. file (*.ECF)|*.ECF" 'file type filter for the common dialog
                If XmlFormatsEnabled Then filtercode += "|XML Setup calib. file (*.ECFX)|*.ECFX"
            Case 2
                ext = ".LRN" ' default extension
                filtercode = "Learn calib. file (*.LRN)|*.LRN" 'file type filter for the common dialog
                If XmlFormatsEnabled Then filtercode += "|XML Learn calib. file (*.LRNX)|*.LRNX"

            Case Else
                ext = ".TAB" ' default extension
                filtercode = "Main calib. File (*.TAB)|*.TAB" 'file type filter for the common dialog
                If XmlFormatsEnabled Then filtercode += "|XML Main calib. file (*.TABX)|*.TABX"
        End Select

        Dim indexdevice As Integer

        Dim singleDevice As Boolean
        ' The selected device's index is looked up once from its full path and reused after the
        ' descriptor load to read the device description and ELF name.
        indexdevice = ApplicationModule.SharedData.GetDevice_Index( _
        CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_fullPathDeviceName)


        ' The S-record entries join the filter only when the children count for this device is
        ' negative; the binary entries are always added.
        singleDevice = _
        (CalibrationGlobals.Calibrations(NumObjChiamante).CalibECTDevicesXMLClassObj.GetDevice_ChildrenCount(indexdevice) < 0)


        filtercode += ECTConst.filtroAltreCalibrazioniBin

        If singleDevice Then filtercode += ECTConst.filtroAltreCalibrazioniSxx_Open


        ' The last extension used for this type is read from the editor settings under DefaultEXT
        ' plus the type number, e.g. DefaultEXT1, and replaces the default only if the filter text
        ' contains it. Contains is a substring test, so a saved .TAB is also found inside *.TABX.
        Dim cal As String = ApplicationModule.SharedData.Carica_Settaggi(ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, AppSettingsKeys.EditorSettingsKey, "Editor", "DefaultEXT" & CStr(CalibrationGlobals.Calibrations(NumObjChiamante).Requested_Calibration_Type).Trim, False)
        If cal <> "" Then 'caricato x la chiave specifica
            If filtercode.Contains(cal) = True Then
                ext = cal
            End If
        End If
        ' The dialog starts in the folder remembered for this slot; LoadCalibrationDescriptor sets
        ' it to the chosen file's folder, or empties it for a blank calibration.
        Dim CurrentDirectoryOfExecution As String = CalibrationGlobals.Calibrations(NumObjChiamante).DIRTROVATA_EDITOR

        Dim NewRead As Boolean
        Dim risposta As MsgBoxResult
        ' Comparison mode skips the file dialog. LoadCalibrationDescriptor gets an empty file name
        ' with chiamatodaLOADstandard True, so no file is checked, and ApplyLoadedCalibration then
        ' builds a zeroed table sized from the descriptor. DiordinaryOrXml_Title goes into the
        ' ChecksumCalibFile parameter, which SelectCalibrationType uses as an ID filter when it is
        ' not empty.
        If InConfrontoMode Then

            Dim ext1 As String = ""
            Dim MyCalibrationDataFile As New DataSet
            Dim nomefile1 As String = ""


            ' NewRead receives the descriptor check result and ext1 the file name to show; both go
            ' straight into ApplyLoadedCalibration.
            If LoadCalibrationDescriptor(NumObjChiamante, nomefile1, NewRead, ext1, MyCalibrationDataFile, InConfrontoMode, DiordinaryOrXml_Title) Then

                CalibrationGlobals.Calibrations(NumObjChiamante).device_selezionato_descrizione_IDSymbol = CalibrationGlobals.Calibrations(NumObjChiamante).CalibECTDevicesXMLClassObj.GetDevice_Description(indexdevice)

                ' The ELF name is stored trimmed and upper-cased, taken from the Devices row at
                ' the same index used for the description.
                CalibrationGlobals.Calibrations(NumObjChiamante).device_selezionato_nomeELF = UCase(Trim(CStr(CalibrationGlobals.Calibrations(NumObjChiamante).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(indexdevice)("ELFName")))).ToUpper

                If ApplyLoadedCalibration(NumObjChiamante, NewRead, ext1, MyCalibrationDataFile, InConfrontoMode) = True Then

                    returnvalue = True
                End If
            Else
                CalibrationGlobals.Calibrations(NumObjChiamante).AlberoDescrittoreCaricato = False
            End If
            ' The descriptor DataSet lives only for this open and is disposed whatever the
            ' outcome.
            Call MyCalibrationDataFile.Dispose()
        Else

            ' With no batch name the user picks a file; cancelling leaves inBatchFileName empty,
            ' so nothing below runs and the result is False.
            If inBatchFileName = "" Then
                MainWindow.NewDialog().InitialDirectory = CurrentDirectoryOfExecution
                MainWindow.NewDialog().FileName = "*" & ext
                MainWindow.NewDialog().Title = DialogTitle
                MainWindow.NewDialog().DefaultExt = Replace(ext, ".", "")
                MainWindow.NewDialog().Filter = filtercode


                ' The dialog only returns paths of existing files; the existence check below
                ' matters for names passed in by callers.
                MainWindow.NewDialog().CheckFileExists = True
                MainWindow.NewDialog().RestoreDirectory = True


                ' IsFileDialogOpen is raised while the dialog is shown and then restored to its
                ' earlier value rather than cleared, so an outer caller that had set it keeps it
                ' set.
                Dim inBatch As Boolean = CalibrationUtilities.IsFileDialogOpen
                CalibrationUtilities.IsFileDialogOpen = True

                If MainWindow.NewDialog().ShowDialog(MainWindow) = DialogResult.OK Then
                    inBatchFileName = MainWindow.NewDialog().FileName
                End If
                CalibrationUtilities.IsFileDialogOpen = inBatch
                MainWindow.NewDialog().CheckFileExists = True
            End If
            'controlli x vedere se il file selezionato esiste

            If inBatchFileName <> "" Then
                Dim bFilesExists As Boolean = False
                ' A missing file can become a new calibration. On Yes the path is tested by
                ' writing and deleting an empty file, and InConfrontoMode switches on, so the load
                ' builds a blank table instead of reading the file. If the test write fails, a
                ' message names the path and nothing is loaded.
                If Not System.IO.File.Exists(inBatchFileName) Then
                    Dim msg(0) As String
                    msg(0) = inBatchFileName
                    risposta = MessageService.flashmsgC(MainWindow, _
                      ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
                      CalibrationGlobals.LanguageCode, vbYesNo, 35, msg)
                    If risposta = MsgBoxResult.Yes Then
                        Try
                            System.IO.File.WriteAllText(inBatchFileName, "")
                            System.IO.File.Delete(inBatchFileName)
                            InConfrontoMode = True
                            bFilesExists = True
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                            Dim msgx(0) As String
                            msgx(0) = inBatchFileName
                            MessageService.flashmsgC(MainWindow, _
      ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
      CalibrationGlobals.LanguageCode, vbOKOnly, 224, msgx)
                        End Try
                    End If
                Else
                    bFilesExists = True
                End If

                If bFilesExists Then
                    Dim ext1 As String = ""
                    Dim MyCalibrationDataFile As New DataSet
                    ' Same descriptor-then-apply sequence as comparison mode, with the chosen path
                    ' as the calibration file and the current mode deciding whether it is read or
                    ' replaced by a blank table.
                    If LoadCalibrationDescriptor(NumObjChiamante, inBatchFileName, NewRead, ext1, MyCalibrationDataFile, InConfrontoMode, DiordinaryOrXml_Title) Then

                        CalibrationGlobals.Calibrations(NumObjChiamante).device_selezionato_descrizione_IDSymbol = CalibrationGlobals.Calibrations(NumObjChiamante).CalibECTDevicesXMLClassObj.GetDevice_Description(indexdevice)

                        CalibrationGlobals.Calibrations(NumObjChiamante).device_selezionato_nomeELF = UCase(Trim(CStr(CalibrationGlobals.Calibrations(NumObjChiamante).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(indexdevice)("ELFName")))).ToUpper

                        ' Only a successful load saves the extension as the new default,
                        ' upper-cased with its dot; opening a.tabx saves .TABX under DefaultEXT
                        ' plus the type number, which the next open tries first.
                        If ApplyLoadedCalibration(NumObjChiamante, NewRead, ext1, MyCalibrationDataFile, InConfrontoMode) = True Then
                            'save defaults
                            ApplicationModule.SharedData.Salva_Settaggi(ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, AppSettingsKeys.EditorSettingsKey, "Editor", "DefaultEXT" & CStr(CalibrationGlobals.Calibrations(NumObjChiamante).Requested_Calibration_Type).Trim, System.IO.Path.GetExtension(inBatchFileName).ToUpper, False, False)
                            returnvalue = True
                        End If
                    Else
                        CalibrationGlobals.Calibrations(NumObjChiamante).AlberoDescrittoreCaricato = False
                    End If
                    Call MyCalibrationDataFile.Dispose()
                Else


                    ' A refused or failed creation of a missing file also leaves the area-tree
                    ' flag cleared.
                    CalibrationGlobals.Calibrations(NumObjChiamante).AlberoDescrittoreCaricato = False
                End If

            End If
        End If

        ' Cleared on the single exit whatever the result, so any open attempt leaves the slot
        ' editable as far as this flag goes.
        CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.ReadOnlyFlag = False
        Return returnvalue
    End Function

#Region "Private Common Methods for kSubsAO.vb"
    ''' <summary>
    ''' Mirrors ReadOnlyFlag onto the direct value input, the absolute and percentage correction
    ''' boxes and BP3D_TEXT, so they lock exactly when the calibration is read-only.
    ''' </summary>
    Public Sub SetInputsReadOnly(ByVal NumObjChiamante As Integer) 'disattivazione electrokaliute
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).Valore_input_diretto.ReadOnly = CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.ReadOnlyFlag  ' ATTIVAZIONE
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).correzione_assoluta_valore.ReadOnly = CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.ReadOnlyFlag  ' ATTIVAZIONE
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).correzione_percentuale_valore.ReadOnly = CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.ReadOnlyFlag  ' ATTIVAZIONE
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).BP3D_TEXT.ReadOnly = CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.ReadOnlyFlag  ' ATTIVAZIONE

    End Sub

    ''' <summary>
    ''' Returns a slot to the unloaded state. Info, notes, name, date and checksum controls are
    ''' hidden or emptied; sizes, counters and history are zeroed; descriptor and file names are
    ''' cleared; the object tree is emptied and the chart panes collapsed. ApplyLoadedCalibration
    ''' calls it when the table or descriptor set cannot be loaded.
    ''' </summary>
    Public Sub ResetCalibrationView(ByVal NumObjChiamante As Integer) 'modo controlli attivata

        CalibrationGlobals.CalibrationMenus(NumObjChiamante).clonemenu_Separator.Visible = False

        CalibrationGlobals.CalibrationMenus(NumObjChiamante).Clonemenu2.Visible = False
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).DEVICESCELTO.Visible = False
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).INFOTABELLACARICATA.Visible = False

        CalibrationGlobals.CalibrationMenus(NumObjChiamante).DeviceName.Text = ""
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).DESCRITTORE_LABEL.Text = ""
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).dimdescriptor.Text = ""
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).CalibrationIndex.Text = ""

        CalibrationGlobals.CalibrationMenus(NumObjChiamante).NOTE_TITOLO.Visible = False  ' ATTIVAZIONE
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).note_su_tabella_GO.Visible = False  ' ATTIVAZIONE

        ' Notes are cleared in both the slot and its text box.
        CalibrationGlobals.Calibrations(NumObjChiamante).Notes = ""
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).Notes.Text = ""
        CalibrationGlobals.Calibrations(NumObjChiamante).ChartVar_ValidAnimationPoint = False

        CalibrationGlobals.Calibrations(NumObjChiamante).Vettoreflag = False
        CalibrationGlobals.Calibrations(NumObjChiamante).VisualizzazioneGrid = False
        CalibrationGlobals.Calibrations(NumObjChiamante).Visualizzazione2d = False
        CalibrationGlobals.Calibrations(NumObjChiamante).Visualizzazione3d = False
        CalibrationGlobals.Calibrations(NumObjChiamante).currentGroup = -1
        CalibrationGlobals.Calibrations(NumObjChiamante).SessionDataLocalCopy.Initialize()
        CalibrationGlobals.Calibrations(NumObjChiamante).StatoDatiModificati = False
        CalibrationGlobals.Calibrations(NumObjChiamante).indice_oggetto = 0
        CalibrationGlobals.Calibrations(NumObjChiamante).MEMO_indice_oggetto_modificato = 0
        CalibrationGlobals.Calibrations(NumObjChiamante).aggiornamento_lista_tabelle_in_corso = False
        CalibrationGlobals.Calibrations(NumObjChiamante).NewToBeSaved = False
        ' NewToBeSaved was just set False, so the save menu ends up enabled.
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).Savetofilemenu2.Enabled = Not CalibrationGlobals.Calibrations(NumObjChiamante).NewToBeSaved


        'nuovoAssetto
        CalibrationGlobals.Calibrations(NumObjChiamante).num_gruppi = 0
        CalibrationGlobals.Calibrations(NumObjChiamante).num_oggetti = 0


        ' Sizes are zeroed here and CalibrazioneCaricata is cleared below, both before
        ' UpdateSizeDisplays runs, so that call blanks both size labels and resets their colours
        ' instead of showing a mismatch.
        CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella = 0
        CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella_reali = 0
        CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_descrittore = 0
        CalibrationGlobals.Calibrations(NumObjChiamante).memorySize = 0

        ' Resizing to 0 leaves historys as an empty array rather than Nothing.
        Array.Resize(CalibrationGlobals.Calibrations(NumObjChiamante).historys, 0)

        CalibrationGlobals.SetTableModified(NumObjChiamante, False)
        CalibrationGlobals.Calibrations(NumObjChiamante).file_tabella = ""
        ' The loaded flag is cleared before RefreshWindowTitle and MarkAllObjectsUnread, so both
        ' see the unloaded state.
        CalibrationGlobals.Calibrations(NumObjChiamante).CalibrazioneCaricata = False
        CalibrationGridHelper.RefreshWindowTitle(NumObjChiamante)
        CalibrationGridHelper.MarkAllObjectsUnread(NumObjChiamante)
        CalibrationGlobals.Calibrations(NumObjChiamante).GiaLettaTutta = False
        CalibrationGlobals.Calibrations(NumObjChiamante).CalibrationEditingGUID = ""
        'nuovoAssetto
        CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore = ""
        CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore_Sezione = ""
        ' A negative selected table is clamped to 0; non-negative selections survive the reset.
        If CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata < 0 Then CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata = 0
        ' Afterwards CalibrationDescription1Based is never Nothing and has at least one element;
        ' an existing array is kept as it is.
        If CalibrationGlobals.Calibrations(NumObjChiamante).CalibrationDescription1Based Is Nothing Then
            ReDim Preserve CalibrationGlobals.Calibrations(NumObjChiamante).CalibrationDescription1Based(0)
        End If
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).FixArrays.Visible = False
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).IllegalName.Visible = False
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).ToolTip1.SetToolTip( _
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).IllegalName, "")
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).NOME_TITOLO.Visible = False '  ATTIVAZIONE
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).NOME_LABEL.Visible = False
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).DATA_TITOLO.Visible = False  ' ATTIVAZIONE
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).DATA_LABEL.Visible = False
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).ModificaNomeEData.Visible = False
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).NOME_LABEL.Text = ""
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).DATA_LABEL.Text = ""
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).DESCRITTORE_LABEL.Text = ""
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).ToolTip1.SetToolTip( _
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).DESCRITTORE_LABEL, "")
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).ModificaNomeEData.Enabled = False  ' ATTIVAZIONE
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).note_su_tabella_GO.Enabled = False  ' ATTIVAZIONE
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).CHECKSUM_LABEL.Text = ""
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).CHECKSUM_LABEL0.Visible = False
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).CHECKSUM_LABEL.Visible = False
        'nuovoAssetto


        UpdateSizeDisplays(NumObjChiamante)

        CalibrationGlobals.Calibrations(NumObjChiamante).AlberoDescrittoreCaricato = False

        ' The tree is emptied and its nodes disposed through ClearAndDisposeAllNodes before it is
        ' hidden.
        If CalibrationGlobals.CalibrationMenus(NumObjChiamante).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).ElencoGruppiEOggettiTreeDEV.Nodes.Clear()
        End If
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).ElencoGruppiEOggettiTreeDEV.ClearAndDisposeAllNodes()
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).ElencoGruppiEOggettiTreeDEV.Visible = False

        ' The second panes of MainSplitContainer1, SplitGridE2D and SplitGridE3d collapse; the
        ' first panes of the two grid splits are reopened further down.
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).MainSplitContainer1.Panel2Collapsed = True
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).SplitGridE2D.Panel2Collapsed = True
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).SplitGridE3d.Panel2Collapsed = True
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).GRANDEZZE.Text = ""


        ' Row 2 of the main container gets zero height.
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).ContenitorePrincipale.RowStyles(2).Height = 0

        CalibrationGlobals.CalibrationMenus(NumObjChiamante).PARTI.SelectedTab = CalibrationGlobals.CalibrationMenus(NumObjChiamante).PARTI.TabPages("GENERALE")
        CalibrationGridHelper.SetLayoutMode(NumObjChiamante, False)
        CalibrationGridHelper.ClearGridTitleReference()
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).Grid_Filter.Visible = False

        CalibrationGlobals.CalibrationMenus(NumObjChiamante).SplitGridE2D.Panel1Collapsed = False ' per array 2D
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).SplitGridE3d.Panel1Collapsed = False ' per array 2D
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).SplitGridE2D.Panel2Collapsed = True 'sempre
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).SplitGridE3d.Panel2Collapsed = True 'sempre


        CalibrationGlobals.CalibrationMenus(NumObjChiamante).vback_Separator.Visible = False
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).Vback.Visible = False
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).VerificaVisiblityRicerca()

        CalibrationGlobals.CalibrationMenus(NumObjChiamante).modificamenu_separator.Visible = False
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).modificamenu.Visible = False
        ' Vectors are reset and both menu updates run after every slot field above is cleared, so
        ' the menus are built from the unloaded state.
        CalibrationGridHelper.ResetVectors(NumObjChiamante)
        MainMenuManager.UpdateCalibrationMenus()
        MainMenuManager.UpdateMainMenuState()
        ' Close stays visible even with nothing loaded.
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).Closemenu2.Visible = True

    End Sub

    ''' <summary>
    ''' Shows the calibration and descriptor byte sizes and flags a mismatch. Example: 1200 table
    ''' bytes against a 1024-byte descriptor shows the truncation marker with tooltip values 1024
    ''' and 176 and paints both sizes red. 800 against 1024 hides the marker but still paints red,
    ''' and equal sizes use a transparent background. An unloaded slot blanks everything.
    ''' </summary>
    Public Sub UpdateSizeDisplays(ByVal NumObjChiamante As Integer) 'allineamento array byte<>array descrittore
        If CalibrationGlobals.Calibrations(NumObjChiamante).CalibrazioneCaricata Then

            ' Str adds a leading space before non-negative numbers, which Trim removes before
            ' display.
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).dimcalibration.Text = Trim(Str(CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella))
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).dimdescriptor.Text = Trim(Str(CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_descrittore))

            'gestione trunc
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).truncal.Visible = (CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella > CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_descrittore)

            ' The tooltip arguments are the descriptor size and the excess, which is negative when
            ' the table is shorter, e.g. -224 for 800 against 1024.
            Dim s() As String = { _
            Trim(Str(CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_descrittore)), _
            Trim(Str(CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella - CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_descrittore)) _
            }
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).ToolTip1.SetToolTip( _
             CalibrationGlobals.CalibrationMenus(NumObjChiamante).truncal, _
             FormAndControlModule.Gestione_ToolTip(ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, "TRUNC", s))

            If CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella <> CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_descrittore Then


                CalibrationGlobals.CalibrationMenus(NumObjChiamante).dimcalibration.BackColor = Color.Red
                CalibrationGlobals.CalibrationMenus(NumObjChiamante).dimdescriptor.BackColor = Color.Red
            Else
                CalibrationGlobals.CalibrationMenus(NumObjChiamante).dimcalibration.BackColor = Color.Transparent
                CalibrationGlobals.CalibrationMenus(NumObjChiamante).dimdescriptor.BackColor = Color.Transparent

            End If

        Else 'non caricata

            CalibrationGlobals.CalibrationMenus(NumObjChiamante).truncal.Visible = False
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).dimcalibration.Text = ""

            CalibrationGlobals.CalibrationMenus(NumObjChiamante).dimdescriptor.Text = ""

            CalibrationGlobals.CalibrationMenus(NumObjChiamante).dimcalibration.BackColor = Color.Transparent
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).dimdescriptor.BackColor = Color.Transparent
        End If
    End Sub

    ''' <summary>
    ''' Shows the descriptor name with its notes as tooltip, then /section when a section name is
    ''' set; ABC with section S1 shows ABC/S1.
    ''' </summary>
    Public Sub UpdateDescriptorLabel(ByVal NumObjChiamante As Integer) 'titolo coordinate
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).DESCRITTORE_LABEL.Text = CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).ToolTip1.SetToolTip( _
        CalibrationGlobals.CalibrationMenus(NumObjChiamante).DESCRITTORE_LABEL, _
        CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittorenote)

        If Trim(CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore_Sezione) <> "" Then
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).DESCRITTORE_LABEL.Text = CalibrationGlobals.CalibrationMenus(NumObjChiamante).DESCRITTORE_LABEL.Text & "/" & Trim(CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore_Sezione)
        End If

    End Sub

    ''' <summary>
    ''' Applies Courier New to the filter and the breakpoint row and column headers, and Microsoft
    ''' Sans Serif to the object tree. Each font is applied only if installed and is sized by
    ''' GetCustomFontSize for the current DisplayScale; a missing font leaves those controls
    ''' unchanged.
    ''' </summary>
    Public Sub ApplyPreferredFonts(ByVal NumObjChiamante As Integer) 'carattere fisso
        Dim f As String = "Courier New"
        Dim newFont As Font
        If FontModule.Presente_font(f) Then
            newFont = New Font(f, FontModule.GetCustomFontSize(CalibrationGlobals.DisplayScale))

            CalibrationGlobals.CalibrationMenus(NumObjChiamante).Grid_Filter.Font = newFont
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).BPGrid_Column0.Font = newFont
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).BPGrid_Row0.Font = newFont

        End If

        f = "Microsoft Sans Serif"
        If FontModule.Presente_font(f) Then
            newFont = New Font(f, FontModule.GetCustomFontSize(CalibrationGlobals.DisplayScale))
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).ElencoGruppiEOggettiTreeDEV.Font = newFont
        End If
    End Sub

    ''' <summary>
    ''' Opens a calibration window only when no new setup or learn map is pending and no recent
    ''' workspace exists, then shows an Opener dialog for it if the returned index is not negative.
    ''' It returns True whenever those conditions hold, even if the window index came back as -1,
    ''' and False without opening anything otherwise.
    ''' </summary>
    Public Function ShowCalibrationEditor() As Boolean
        If CalibrationGlobals.NewMapSetupCount = 0 And CalibrationGlobals.NewMapLearnCount = 0 Then
            If WorkspaceStorage.HasRecentWorkspaces() = False Then
                Dim indexxdevice As Integer = CalibrationWindowModule.OpenCalibrationWindow(400601, 1, False)
                If indexxdevice > -1 Then
                    Dim ClonedDialogOpener As New Opener(indexxdevice)
                    ClonedDialogOpener.ShowDialog(MainWindow)
                End If

                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Checks whether the bytes just loaded belong to the chosen descriptor. The check applies only
    ''' when a CalibrationTypes row of the requested category defines a selector variable.
    ''' DeviceScanner then names the descriptor matching the current bytes, and a status message
    ''' reports both names when that name differs, ignoring case, from nome_descrittore. The outcome
    ''' is only shown, never returned.
    ''' </summary>
    Public Sub VerifyCalibrationDescriptor(ByVal NumObjChiamante As Integer)

        ' The copy holds exactly num_bytes_tabella_reali bytes; 0 gives an empty array, and a
        ' value larger than the table array would make the loop throw.
        Dim CurrentTableData(CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella_reali - 1) As Byte
        Dim i As Integer
        For i = 0 To CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella_reali - 1
            CurrentTableData(i) = CalibrationGlobals.Calibrations(NumObjChiamante).Tabella_array_0based(i)
        Next

        Dim altradescrizione As Boolean = False

        Dim myindex As Integer = ApplicationModule.SharedData.GetDevice_Index( _
        CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_fullPathDeviceName)
        ' An unknown device ends the check without a message.
        If myindex < 0 Then Exit Sub
        Dim IsEncrypted As Boolean = False
        Dim isPP As Boolean = False

        CalibrationGlobals.Calibrations(NumObjChiamante).CalibECTDevicesXMLClassObj.GetDeviceIsEncrypted(myindex, IsEncrypted, isPP)
        Dim DevKey As String
        DevKey = CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_DeviceKey
        Dim readvarcheck As New DataSet
        Dim deviceChecked As Boolean
        Dim descriptorFromKey As Boolean

        ' The device description is read into a private DataSet, with Not
        ' ApplicationModule.IsDirty passed as one of the flags, and must pass IsVersionCompatible
        ' before it is used.
        If ApplicationModule.SharedData.MyReadXML_device_MACRO(MainWindow, ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, readvarcheck, _
        CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_fullPathDeviceName, _
                        deviceChecked, 0, False, False, 0, 0, _
                        Not ApplicationModule.IsDirty, IsEncrypted, False, False) Then
            If IsVersionCompatible(readvarcheck, False) Then

                ' Descriptions without the SelectorVariableOffset column skip the scan, so no
                ' comparison happens.
                If readvarcheck.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                    Dim CurrentType() As System.Data.DataRow = _
                    readvarcheck.Tables("CalibrationTypes").Select("Category=" & CStr(CalibrationGlobals.Calibrations(NumObjChiamante).Requested_Calibration_Type))
                    For Each RowDBCalibr As DataRow In CurrentType
                        Dim dbCalibrID As String = CStr(RowDBCalibr("ID"))
                        ' Rows with missing or non-numeric selector fields throw in the
                        ' conversions and are skipped by the Catch; the first row with a non-empty
                        ' offset and a positive size ends the scan.
                        Try
                            Dim SelectorVariableOffset As String = CStr(RowDBCalibr("SelectorVariableOffset"))
                            Dim SelectorVariableSize As Integer = CInt(RowDBCalibr("SelectorVariableSize"))
                            Dim SelectorVariableValue As Integer = CInt(RowDBCalibr("SelectorVariableValue"))
                            If SelectorVariableOffset <> "" And SelectorVariableSize > 0 Then
                                'EQUIVALENZA SPECIALE
                                altradescrizione = True
                                Exit For
                            End If
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                    Next
                End If
                If altradescrizione Then
                    AddressRangeResolver.FillCells_DevNameDescr_DaID_DaSettaggi(NumObjChiamante, readvarcheck, IsEncrypted, DevKey, CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_fullPathDeviceName)

                    ' GetCurrentDescriptorFILE gets the copied bytes and returns a descriptor
                    ' name; an empty string shows no message.
                    Dim msg1 As String = ApplicationModule.DeviceScanner.GetCurrentDescriptorFILE(CalibrationEditorModule.IsOnline, _
                    CalibrationGlobals.Calibrations(NumObjChiamante).ECTCommObj, _
                    DevKey, _
                    readvarcheck, CalibrationGlobals.Calibrations(NumObjChiamante).Requested_Calibration_Type, CurrentTableData, descriptorFromKey)
                    If msg1 <> "" Then
                        If CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore.ToUpper <> msg1.ToUpper Then
                            Dim msg(1) As String
                            msg(0) = msg1
                            msg(1) = CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore
                            ' The message arguments are the detected descriptor first, then the
                            ' current one.
                            AppSettingsKeys.ShowStatusMessage(CalibrationGlobals.CalibrationMenus(NumObjChiamante), LanguageStrings.GetLocalizedString("MsgBox", "MSG159", msg))
                        End If
                    End If
                End If

                Call readvarcheck.Dispose()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Reports when the slot's descriptor is missing from the list that
    ''' DeviceScanner.GetCurrentDescriptorECU returns for table idcaltable;
    ''' OpenCalibrationFromDatabase calls it after a stored table is fetched. Unlike
    ''' VerifyCalibrationDescriptor, the query always runs once the description is compatible, and a
    ''' selector row only calls SetBusyState(False). An empty device path exits at once.
    ''' </summary>
    Public Sub LoadDeviceCalibrationTable(ByVal NumObjChiamante As Integer, ByVal idcaltable As Integer)

        If CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_fullPathDeviceName = "" Then Exit Sub
        Dim IsEncrypted As Boolean = False
        Dim isPP As Boolean = False

        ' Encryption is looked up here by device path, where VerifyCalibrationDescriptor uses the
        ' device index.
        CalibrationGlobals.Calibrations(NumObjChiamante).CalibECTDevicesXMLClassObj.GetDeviceIsEncrypted(CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_fullPathDeviceName, IsEncrypted, isPP)

        Dim DevKey As String
        DevKey = CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_DeviceKey
        Dim readvarcheck As New DataSet
        Dim deviceChecked As Boolean
        Dim descriptorFromKey As Boolean

        If ApplicationModule.SharedData.MyReadXML_device_MACRO(MainWindow, ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, readvarcheck, _
        CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_fullPathDeviceName, _
                        deviceChecked, 0, False, False, 0, 0, _
                        Not ApplicationModule.IsDirty, IsEncrypted, False, False) Then
            If IsVersionCompatible(readvarcheck, False) Then

                If readvarcheck.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                    Dim CurrentType() As System.Data.DataRow = _
                    readvarcheck.Tables("CalibrationTypes").Select("Category=" & CStr(CalibrationGlobals.Calibrations(NumObjChiamante).Requested_Calibration_Type))
                    For Each RowDBCalibr As DataRow In CurrentType
                        Try
                            Dim SelectorVariableOffset As String = CStr(RowDBCalibr("SelectorVariableOffset"))
                            Dim SelectorVariableSize As Integer = CInt(RowDBCalibr("SelectorVariableSize"))
                            Dim SelectorVariableValue As Integer = CInt(RowDBCalibr("SelectorVariableValue"))
                            If SelectorVariableOffset <> "" And SelectorVariableSize > 0 Then
                                'EQUIVALENZA SPECIALE
                                CalibrationEditorModule.SetBusyState(False)
                                Exit For
                            End If
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                    Next
                End If

                ' Runs whether or not a selector row was found.
                AddressRangeResolver.FillCells_DevNameDescr_DaID_DaSettaggi(NumObjChiamante, readvarcheck, IsEncrypted, DevKey, CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_fullPathDeviceName)
                Dim listacalibrazioniinvalide As List(Of String) = ApplicationModule.DeviceScanner.GetCurrentDescriptorECU( _
                CalibrationEditorModule.IsOnline, CalibrationGlobals.Calibrations(NumObjChiamante).ECTCommObj, CalibrationGlobals.Calibrations(NumObjChiamante).CalibECTDevicesXMLClassObj, DevKey, readvarcheck, CalibrationGlobals.Calibrations(NumObjChiamante).Requested_Calibration_Type, idcaltable, descriptorFromKey)

                ' An empty list shows nothing. Matching upper-cases the current name but not the
                ' list, so list entries must be upper-case to match; list A, B with current name c
                ' shows the message with "A, B" and "c".
                If listacalibrazioniinvalide.Count > 0 Then

                    If listacalibrazioniinvalide.Contains(CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore.ToUpper) = False Then
                        'ERRORE
                        Dim listmsgout As String = Join(listacalibrazioniinvalide.ToArray(), ", ")
                        Dim msg(1) As String
                        msg(0) = listmsgout
                        msg(1) = CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore
                        AppSettingsKeys.ShowStatusMessage(CalibrationGlobals.CalibrationMenus(NumObjChiamante), LanguageStrings.GetLocalizedString("MsgBox", "MSG159", msg))
                    End If
                End If
            End If
        End If
        ' Disposed on every path after the device path check, including failed reads.
        Call readvarcheck.Dispose()
    End Sub

    ''' <summary>
    ''' Reads the selected device's description into MyCalibrationDataTable and lets an XML
    ''' calibration file switch to the device and descriptor it was saved with. It then stores
    ''' device and memory details in the slot and finally picks and reads the descriptor. It returns
    ''' True, with checked True, only when SelectCalibrationType gives one descriptor and
    ''' Leggi_descrittore_dtb reads it; FILE_DIR_DA_VISUALIZZARE returns the name that
    ''' ApplyLoadedCalibration joins with DIRTROVATA_EDITOR.
    ''' </summary>
    Public Function LoadCalibrationDescriptor(ByVal NumObjChiamante As Integer, ByVal filecaliba As String, ByRef checked As Boolean, ByRef FILE_DIR_DA_VISUALIZZARE As String, ByRef MyCalibrationDataTable As DataSet, ByVal chiamatodaLOADstandard As Boolean, Optional ByVal ChecksumCalibFile As String = "") As Boolean
        Dim deviceChecked As Boolean
        Dim readFlag1 As Boolean
        Dim readFlag2 As Boolean
        Dim checksumHigh As Byte
        Dim checksumLow As Byte
        Dim IsEncrypted As Boolean
        Dim isPP As Boolean
        Dim tableSize As Integer
        Dim returnValue As Boolean = False
        Dim nomefile As String = ""
        Dim stringanome As String = ""
        Dim NewValue As String = ""
        Dim NewNote As String = ""
        ' The current device's path, description and key are captured first; the choice dialog
        ' lists them as the current device.
        Dim FullPathDeviceSaved As String = CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_fullPathDeviceName
        Dim Devicename As String = CalibrationGlobals.Calibrations(NumObjChiamante).device_selezionato_descrizione_IDSymbol 'col 0
        Dim DeviceKey As String = CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_DeviceKey

        ' The existence test uses the path after CleanMultiDeviceSuffix, while the XML read gets
        ' the path unchanged; a missing device file returns False with no message.
        If System.IO.File.Exists(ApplicationModule.SharedData.CleanMultiDeviceSuffix(FullPathDeviceSaved)) Then
            If CalibrationGlobals.Calibrations(NumObjChiamante).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(MainWindow, _
                        ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, MyCalibrationDataTable, _
                         FullPathDeviceSaved, deviceChecked, 0, _
                        readFlag1, readFlag2, checksumHigh, checksumLow, Not ApplicationModule.IsDirty, IsEncrypted, isPP, False) Then
                ' The descriptor set is only used if IsVersionCompatible accepts it, and that
                ' check shows its own message.
                If IsVersionCompatible(MyCalibrationDataTable, False) Then

                    Dim testDevBinaryCDFX As String = ""
                    Dim testDescBinaryCDFX As String = ""

                    ' Only the XML calibration extensions carry the device and descriptor they
                    ' were saved with; other extensions go straight to the common setup.
                    Select Case System.IO.Path.GetExtension(filecaliba).ToUpper

                        Case ".TABX", ".LRNX", ".ECFX"
                            'cerco device&desc nella lista
                            Try
                                Dim xml1 As New DataSet
                                ' Read failures are only logged and leave both names empty; an
                                ' empty device name skips the device switch.
                                xml1.ReadXml(filecaliba)
                                testDevBinaryCDFX = CStr(xml1.Tables("CDFA").Rows(0)("DeviceName"))
                                testDescBinaryCDFX = CStr(xml1.Tables("CDFA").Rows(0)("Descriptor"))
                                Call xml1.Dispose()
                            Catch ex As Exception
                                CommonModuleAC.SuperDebugPrint(ex.Message)
                            End Try
                            If testDevBinaryCDFX <> "" Then
                                ' Devices are compared by file name, ignoring case. A switch is
                                ' offered only when the saved device is known and its full path,
                                ' upper-cased and with the multi-device ID from the saved name
                                ' inserted, differs from the selected path.
                                If testDevBinaryCDFX.ToUpper <> IO.Path.GetFileName(FullPathDeviceSaved).ToUpper Then
                                    Dim indexnewdevice As Integer = -1
                                    '0 based
                                    indexnewdevice = ApplicationModule.SharedData.GetDevice_MainIndex(testDevBinaryCDFX)
                                    If indexnewdevice > -1 Then
                                        Dim newFile_full_path_device_name As String = ApplicationModule.SharedData.GetDevice_PathAndCompleteName(indexnewdevice).ToUpper
                                        newFile_full_path_device_name = ApplicationModule.SharedData.InsertMultiDeviceId(newFile_full_path_device_name, ApplicationModule.SharedData.ExtractMultiDeviceID(testDevBinaryCDFX))
                                        Dim newdevdescr As String = ApplicationModule.SharedData.GetDevice_Description(indexnewdevice)
                                        If CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_fullPathDeviceName.ToUpper <> newFile_full_path_device_name Then
                                            ' The choice list has two rows, AbsoluteIndex 0 for
                                            ' the device stored in the file and 1 for the current
                                            ' device; it is single-select with search hidden.
                                            Dim SearchDialogSecondoUpload As New FrmListaStringhePlain
                                            EvneZa.Carico_lingua_form(ApplicationModule.SettingsDataSet, CalibrationGlobals.LanguageCode, SearchDialogSecondoUpload, "frmListaStringhePlain", False)

                                            SearchDialogSecondoUpload.SearchVisible = False
                                            SearchDialogSecondoUpload.My_MultiSelectFlag = False
                                            SearchDialogSecondoUpload.My_RecordsCount = 0
                                            SearchDialogSecondoUpload.My_Record = Nothing
                                            SearchDialogSecondoUpload.My_List = New DataTable
                                            SearchDialogSecondoUpload.My_Rowfilter = ""
                                            SearchDialogSecondoUpload.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("AbsoluteIndex", 3, Nothing))
                                            SearchDialogSecondoUpload.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("Device", 10, Nothing))
                                            SearchDialogSecondoUpload.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("Description", 10, Nothing))
                                            SearchDialogSecondoUpload.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("Type", 10, Nothing))
                                            SearchDialogSecondoUpload.My_List.Columns(0).Caption = LanguageStrings.GetLocalizedString("frmWinEditor", "DEVICEOPTIONS_DEVICENAME", Nothing)
                                            SearchDialogSecondoUpload.My_List.Columns(1).Caption = LanguageStrings.GetLocalizedString("frmWinEditor", "DEVICEOPTIONS_DEVICEDESCRIPTION", Nothing)
                                            SearchDialogSecondoUpload.My_List.Columns(2).Caption = LanguageStrings.GetLocalizedString("frmWinEditor", "DEVICEOPTIONS_DEVICETYPE", Nothing)

                                            SearchDialogSecondoUpload.Text = LanguageStrings.GetLocalizedString("frmWinEditor", "DEVICEOPTIONS", Nothing)
                                            Dim rowToBeAdded As DataRow
                                            rowToBeAdded = SearchDialogSecondoUpload.My_List.NewRow
                                            rowToBeAdded("AbsoluteIndex") = 0
                                            rowToBeAdded("Device") = System.IO.Path.GetFileNameWithoutExtension(testDevBinaryCDFX)
                                            rowToBeAdded("Description") = newdevdescr
                                            rowToBeAdded("Type") = LanguageStrings.GetLocalizedString("frmWinEditor", "DEVICEOPTIONS_EMBEDDEDDEVICE", Nothing)
                                            SearchDialogSecondoUpload.My_List.Rows.Add(rowToBeAdded)

                                            rowToBeAdded = SearchDialogSecondoUpload.My_List.NewRow
                                            rowToBeAdded("AbsoluteIndex") = 1
                                            rowToBeAdded("Device") = DeviceKey
                                            rowToBeAdded("Description") = Devicename
                                            rowToBeAdded("Type") = LanguageStrings.GetLocalizedString("frmWinEditor", "DEVICEOPTIONS_CURRENTDEVICE", Nothing)
                                            SearchDialogSecondoUpload.My_List.Rows.Add(rowToBeAdded)

                                            ' A 3 x 2 array pairs each shown column key with its
                                            ' localised caption; AbsoluteIndex is kept in the rows
                                            ' but not shown.
                                            SearchDialogSecondoUpload.My_ColumnNamesToShowInTheVariableList = New String(2, 1) {}
                                            SearchDialogSecondoUpload.My_ColumnNamesToShowInTheVariableList(0, 0) = "Device"
                                            SearchDialogSecondoUpload.My_ColumnNamesToShowInTheVariableList(0, 1) = LanguageStrings.GetLocalizedString("frmWinEditor", "DEVICEOPTIONS_DEVICENAME", Nothing)
                                            SearchDialogSecondoUpload.My_ColumnNamesToShowInTheVariableList(1, 0) = "Description"
                                            SearchDialogSecondoUpload.My_ColumnNamesToShowInTheVariableList(1, 1) = LanguageStrings.GetLocalizedString("frmWinEditor", "DEVICEOPTIONS_DEVICEDESCRIPTION", Nothing)
                                            SearchDialogSecondoUpload.My_ColumnNamesToShowInTheVariableList(2, 0) = "Type"
                                            SearchDialogSecondoUpload.My_ColumnNamesToShowInTheVariableList(2, 1) = LanguageStrings.GetLocalizedString("frmWinEditor", "DEVICEOPTIONS_DEVICETYPE", Nothing)
                                            SearchDialogSecondoUpload.CaricaValori()

                                            ' IsFileDialogOpen is raised around the modal list and
                                            ' restored afterwards, as around the file dialog.
                                            Dim inBatch As Boolean = CalibrationUtilities.IsFileDialogOpen
                                            CalibrationUtilities.IsFileDialogOpen = True

                                            SearchDialogSecondoUpload.ShowDialog(MainWindow)
                                            CalibrationUtilities.IsFileDialogOpen = inBatch
                                            ' Closing the list without a choice aborts the whole
                                            ' load with False.
                                            If SearchDialogSecondoUpload.My_Record Is Nothing Then
                                                SearchDialogSecondoUpload.Dispose()
                                                Return False
                                            End If

                                            Dim mychoice_IndexZeroBase As Integer = CInt(Val(SearchDialogSecondoUpload.My_Record(0)("AbsoluteIndex")))
                                            SearchDialogSecondoUpload.Dispose()

                                            ' Choosing the saved device rereads its description
                                            ' into the same DataSet and, if compatible, stores it
                                            ' as the editor default and the selected device; a
                                            ' failed read or version check returns False. Choosing
                                            ' the current device keeps the data already read.
                                            If mychoice_IndexZeroBase = 0 Then
                                                If CalibrationGlobals.Calibrations(NumObjChiamante).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO( _
        MainWindow, ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, _
                                                MyCalibrationDataTable, newFile_full_path_device_name, _
                                                deviceChecked, 0, readFlag1, readFlag2, checksumHigh, checksumLow, _
                                                Not ApplicationModule.IsDirty, IsEncrypted, isPP, False) _
                                                Then
                                                    If IsVersionCompatible(MyCalibrationDataTable, False) Then
                                                        AppSettingsKeys.SaveEditorSetting("Editor", "Device", newFile_full_path_device_name)
                                                        CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_fullPathDeviceName = newFile_full_path_device_name
                                                    Else
                                                        Return False
                                                    End If
                                                Else
                                                    Return False
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' This lookup runs even when no switch was offered or the device name
                            ' was empty. The ID is quoted for DataTable.Select with inner quotes
                            ' doubled, so AB'C becomes 'AB''C'.
                            Dim filter As String
                            filter = "(Category = " & Str(CalibrationGlobals.Calibrations(NumObjChiamante).Requested_Calibration_Type) & ")"
                            filter = filter & " AND (ID ='" & testDescBinaryCDFX.Replace("'", "''") & "')"
                            Dim descrittoriTrovati() As DataRow = MyCalibrationDataTable.Tables("CalibrationTypes").Select(filter)
                            ' If the saved descriptor is not among this device's types, the user
                            ' may go on with Yes, keeping the caller's descriptor filter. If it is
                            ' found, it replaces that filter, so SelectCalibrationType looks only
                            ' for that ID.
                            If descrittoriTrovati.Length = 0 Then
                                Dim msgdisp(0) As String
                                msgdisp(0) = testDescBinaryCDFX
                                If MessageService.flashmsgC(MainWindow, _
                                    ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
                                    CalibrationGlobals.LanguageCode, vbYesNo, 251, msgdisp) = MsgBoxResult.No Then
                                    Return False
                                End If
                            Else
                                ChecksumCalibFile = testDescBinaryCDFX
                            End If

                        Case Else
                    End Select
                    ' Device properties are stored for whichever device was finally read,
                    ' including the checksum rebuilt as high * 256 + low; bytes 0x12 and 0x34 give
                    ' 4660.
                    CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.CurrentDeviceIsEncrypted = IsEncrypted
                    CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.CurrentDeviceIsPP = isPP
                    CalibrationGlobals.Calibrations(NumObjChiamante).device_della_calibrazione_Checksum = checksumHigh * 256 + checksumLow
                    CalibrationGlobals.Calibrations(NumObjChiamante).Device_della_calibrazione_fullPathDeviceName = CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_fullPathDeviceName
                    Dim cell_ContenutoCampoPerApertura As String = ""

                    ' FillCells_DevNameDescr_DaID_DaSettaggi fills cell_ContenutoCampoPerApertura,
                    ' which becomes the slot's Devicename and the key for the ElfOriented lookup.
                    AddressRangeResolver.FillCells_DevNameDescr_DaID_DaSettaggi(NumObjChiamante, MyCalibrationDataTable, IsEncrypted, cell_ContenutoCampoPerApertura, CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_fullPathDeviceName)
                    Dim passString As String = CalibrationGlobals.Calibrations(NumObjChiamante).ECTCommObj.ContenutoCampoGetPassSt(MyCalibrationDataTable)

                    CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.Devicename = cell_ContenutoCampoPerApertura
                    CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.ContenutoCampoPerAperturaMappa = passString
                    CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.ElfOriented = _
                    CalibrationGlobals.Calibrations(NumObjChiamante).ECTCommObj.DevIDVAR(cell_ContenutoCampoPerApertura).ElfOriented

                    Dim MapTable As DataTable = MyCalibrationDataTable.Tables("MemoryMap")
                    ' MemoryMap rows of the requested type, in Counter order, are split into
                    ' download, upload, editable and exportable sets. The rest of the load needs
                    ' at least one editable row and otherwise ends with False and no message.
                    Dim CalTab() As DataRow = _
                    MyCalibrationDataTable.Tables("MemoryMap").Select("CalibrationType=" & Str(CalibrationGlobals.Calibrations(NumObjChiamante).Requested_Calibration_Type), "Counter ASC")

                    Dim CalTablesDownload() As DataRow = {}
                    Dim CalTablesUpload() As DataRow = {}
                    Dim CalTabDESEditable() As DataRow = {}
                    Dim CalTablesXpt() As DataRow = {}
                    Dim MapIndexes() As Integer = {}

                    CalibrationGlobals.Calibrations(NumObjChiamante).CalibECTDevicesXMLClassObj.RicavaInsiemi_download_upload_editable_exportable( _
                        CalTab, CalibrationGlobals.Calibrations(NumObjChiamante).Requested_Calibration_Type _
                    , CalTablesDownload, CalTablesUpload, CalTabDESEditable, CalTablesXpt)

                    If CalTabDESEditable.Length > 0 Then
                        ' memorySize comes from the first editable row's start, stop and size
                        ' fields; OpenCalibrationFromDatabase later refuses descriptors larger
                        ' than it.
                        Dim lunghezzaValida As Boolean = CalibrationGlobals.Calibrations(NumObjChiamante).ECTCommObj.GetLunghezzaTabella(CalibrationEditorModule.IsOnline, _
                      CalTabDESEditable(0), _
                      cell_ContenutoCampoPerApertura, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", tableSize)
                        CalibrationGlobals.Calibrations(NumObjChiamante).memorySize = tableSize

                        If CalTabDESEditable(0).Table.Columns.Contains("Binary_Format") = True Then
                            CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.Binary_Format = CBool(CalTabDESEditable(0)("Binary_Format"))
                        Else
                            CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.Binary_Format = False
                        End If

                        ' estensionetab1 starts as the native extension for the type; the standard
                        ' path appends it to EditorDirectory.
                        Dim estensionetab1 As String = ""
                        Select Case CalibrationGlobals.Calibrations(NumObjChiamante).Requested_Calibration_Type
                            Case 3
                                estensionetab1 = ".ECF"

                            Case 2
                                estensionetab1 = ".LRN"

                            Case Else
                                estensionetab1 = ".TAB"

                        End Select

                        ' A file load fails without a message when the file is missing; the
                        ' standard (blank calibration) path has no file to check.
                        If Not chiamatodaLOADstandard Then
                            If Not System.IO.File.Exists(filecaliba) Then Return False
                        End If

                        ' From here the slot is marked loaded with this file, TabelType 0 and
                        ' index 0, before the descriptor is chosen; these stay set even if the
                        ' choice below fails.
                        CalibrationGlobals.Calibrations(NumObjChiamante).file_tabella = filecaliba
                        CalibrationGlobals.Calibrations(NumObjChiamante).CalibrazioneCaricata = True
                        CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.TabelType = 0
                        CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.Calibration1BasedIndex = 0
                        ' The Mode setting is saved for every type except 5.
                        If CalibrationGlobals.Calibrations(NumObjChiamante).Requested_Calibration_Type <> 5 Then
                            ApplicationModule.SharedData.Salva_Settaggi(ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, AppSettingsKeys.EditorSettingsKey, "Editor", "Mode", Trim(Str(CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.TabelType)), False, False)
                        End If

                        If chiamatodaLOADstandard Then

                            ' A blank calibration gets no folder: DIRTROVATA_EDITOR is emptied and
                            ' the displayed name is EditorDirectory followed by the extension.
                            stringanome = EditorDirectory & estensionetab1 ' sovrascrivo il nome calibrazione
                            CalibrationGlobals.Calibrations(NumObjChiamante).DIRTROVATA_EDITOR = ""

                        Else

                            Dim folderfiletabella As String = ""
                            ' dividi_nome_file fills folderfiletabella, nomefile and
                            ' estensionetab1 from file_tabella. The folder is kept in
                            ' DIRTROVATA_EDITOR both for ApplyLoadedCalibration, which joins it
                            ' back with the returned name, and for the next file dialog.
                            FileModule.dividi_nome_file(CalibrationGlobals.Calibrations(NumObjChiamante).file_tabella, folderfiletabella, nomefile, estensionetab1)
                            stringanome = nomefile & "." & estensionetab1
                            CalibrationGlobals.Calibrations(NumObjChiamante).DIRTROVATA_EDITOR = folderfiletabella
                        End If


                        checked = False
                        ' The name to show is returned even if the descriptor choice below fails.
                        FILE_DIR_DA_VISUALIZZARE = stringanome

                        ' Leggi_descrittore_dtb gets the ID exactly as selected; only a successful
                        ' read stores the name and notes in the slot and sets checked.
                        If SelectCalibrationType(CalibrationGlobals.Calibrations(NumObjChiamante).Requested_Calibration_Type, NewValue, NewNote, MyCalibrationDataTable, NumObjChiamante, ChecksumCalibFile) = DialogResult.OK Then
                            Dim descrittoreLetto As Boolean = CalibrationGlobals.Calibrations(NumObjChiamante).Leggi_descrittore_dtb(CalibrationEditorModule.IsOnline, ApplicationModule.IsDirty, MainWindow, CalibrationGlobals.CalibrationMenus(NumObjChiamante).tutti.Text, MyCalibrationDataTable, NewValue, NumObjChiamante, False)
                            If descrittoreLetto Then
                                CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore = NewValue
                                CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittorenote = NewNote
                                checked = True
                                returnValue = True
                            Else
                                checked = False
                                returnValue = False
                            End If
                        Else
                            returnValue = False
                        End If

                        CalibrationGlobals.CalibrationMenus(NumObjChiamante).Refresh()

                    End If

                End If
            End If
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Turns a chosen descriptor into a loaded calibration. It rebuilds file_tabella, loads the
    ''' byte table (a blank one when chiamatodaLOADstandard is True) and verifies the descriptor
    ''' against the bytes. It then rereads the descriptor, handles the checksum and builds the area
    ''' tree. A failed table load or an invalid descriptor set resets the whole view.
    ''' </summary>
    Public Function ApplyLoadedCalibration(ByVal NumObjChiamante As Integer, ByVal checked As Boolean, ByVal stringa_con_estensione_tabella As String, ByRef MyCalibrationDataTable As DataSet, ByVal chiamatodaLOADstandard As Boolean) As Boolean
        Dim msg1 As String = ""
        Dim msg2 As String = ""
        Dim notabinaria As String = ""
        Dim stringanome As String = ""
        Dim DescriptorSectionSelected As String = ""
        Dim returnValue As Boolean = False
        Dim posizioneworkNM, richiedo As Integer
        ' With checked False nothing is loaded: only the menus are refreshed and the area-tree
        ' flag is cleared.
        If checked Then

            CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.TabelType = 0
            CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.Calibration1BasedIndex = 0
            ' The main and calibration menus are updated before the file name and loaded flag are
            ' set.
            MainMenuManager.UpdateMainMenuState()
            MainMenuManager.UpdateCalibrationMenus()
            ' file_tabella is rebuilt from the folder LoadCalibrationDescriptor stored and the
            ' name it returned, joined with a backslash.
            CalibrationGlobals.Calibrations(NumObjChiamante).file_tabella = CalibrationGlobals.Calibrations(NumObjChiamante).DIRTROVATA_EDITOR & "\" & stringa_con_estensione_tabella
            CalibrationGlobals.Calibrations(NumObjChiamante).CalibrazioneCaricata = True

            CalibrationGridHelper.RefreshWindowTitle(NumObjChiamante)


            If ECTCalibrationMethods.CalibrazioniValide(MyCalibrationDataTable) Then

                ' chiamatodaLOADstandard is passed as NewRead, so the standard path creates a
                ' zeroed table sized from the descriptor instead of reading a file.
                If LoadCalibrationTable(NumObjChiamante, chiamatodaLOADstandard, MyCalibrationDataTable) Then
                    ' The descriptor check runs on the freshly loaded bytes and only reports; it
                    ' does not affect the result.
                    VerifyCalibrationDescriptor(NumObjChiamante)

                    Dim OC As Cursor = Cursor.Current
                    Cursor.Current = Cursors.WaitCursor
                    Dim vexist As Boolean
                    Dim DescriptorFolderinwhichiscalibraated As String = CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore
                    ' The descriptor is read again from the stored, normalised name; if the ID is
                    ' missing, vexist stays False and the method returns False without resetting
                    ' the view.
                    Dim drDSTable() As DataRow = MyCalibrationDataTable.Tables("CalibrationTypes").Select("ID = '" & StringModule.DesNormalizzaNomeC(DescriptorFolderinwhichiscalibraated) & "'")
                    If drDSTable.Length > 0 Then
                        Dim NewName As String = CStr(drDSTable(0)("Address"))
                        Dim NewNote As String = ""
                        ' This read passes True as its last argument, where
                        ' LoadCalibrationDescriptor and OpenCalibrationFromDatabase pass False.
                        vexist = CalibrationGlobals.Calibrations(NumObjChiamante).Leggi_descrittore_dtb(CalibrationEditorModule.IsOnline, ApplicationModule.IsDirty, MainWindow, CalibrationGlobals.CalibrationMenus(NumObjChiamante).tutti.Text, MyCalibrationDataTable, StringModule.DesNormalizzaNomeC(DescriptorFolderinwhichiscalibraated), NumObjChiamante, True)
                    End If
                    Cursor.Current = OC

                    If vexist Then

                        ' DescriptorSectionSelected is never filled here, so the section name is
                        ' cleared.
                        CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore_Sezione = DescriptorSectionSelected
                        CalibrationGlobals.Calibrations(NumObjChiamante).confronto_svalidato = False
                        CalibrationGlobals.SetTableModified(NumObjChiamante, False)
                        CalibrationGridHelper.UpdateNameDateFields(NumObjChiamante)

                        Dim row_cal_par_selezionata_CAL As New OggettoDescrittoreClass
                        ' The last argument is False for a blank calibration and True for a file
                        ' load, and only a blank calibration then gets WriteChecksumPage before
                        ' the labels are shown.
                        CalibrationGridHelper.LoadAndVerifyChecksum(NumObjChiamante, row_cal_par_selezionata_CAL, posizioneworkNM, richiedo, Not chiamatodaLOADstandard)
                        If chiamatodaLOADstandard Then CalibrationGridHelper.WriteChecksumPage(NumObjChiamante, row_cal_par_selezionata_CAL, posizioneworkNM, richiedo)
                        CalibrationGridHelper.ShowChecksumLabels(NumObjChiamante, row_cal_par_selezionata_CAL, posizioneworkNM, richiedo)
                        ' Same once-per-load area-tree rule as OpenCalibrationFromDatabase.
                        If CalibrationGlobals.Calibrations(NumObjChiamante).AlberoDescrittoreCaricato = False And CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.num_bytes_tabella_reali > 0 Then
                            CalibrationGlobals.Calibrations(NumObjChiamante).AlberoDescrittoreCaricato = True
                            DescriptorLookup.DefinisciAree_conDescrittoreCaricato(NumObjChiamante)
                        End If

                        ' Name/date and notes editing are enabled regardless of ReadOnlyFlag,
                        ' which OpenCalibrationFile clears on exit.
                        CalibrationGlobals.CalibrationMenus(NumObjChiamante).ModificaNomeEData.Enabled = True   ' ATTIVO
                        CalibrationGlobals.CalibrationMenus(NumObjChiamante).note_su_tabella_GO.Enabled = True   ' ATTIVAZIONE

                        CalibrationGridHelper.SetLayoutMode(NumObjChiamante, False)
                        CalibrationGridHelper.ClearGridTitleReference()
                        returnValue = True
                    End If
                Else
                    ' A failed table read or an invalid descriptor set resets the whole view, so
                    ' no half-loaded state remains.
                    ResetCalibrationView(NumObjChiamante)
                End If
            Else
                ResetCalibrationView(NumObjChiamante)
            End If
        End If
        ComparisonHelpers.RefreshMenus(False)

        If returnValue = False Then
            CalibrationGlobals.Calibrations(NumObjChiamante).AlberoDescrittoreCaricato = False
        Else
            LanguageStrings.GestisciGestioneRiservataSelezionandoLeGrandezze(CalibrationGlobals.CalibrationMenus(NumObjChiamante), CalibrationGlobals.CalibrationMenus(NumObjChiamante).GRANDEZZE)
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Finds the single CalibrationTypes row of category Type_Chosen, optionally with ID equal to
    ''' DescriptorFolderinwhichiscalibraated, and returns its ID and notes. OK comes back only for
    ''' exactly one row. Several rows that cannot be narrowed give None with no message; no rows or
    ''' an invalid set show a message and give None.
    ''' </summary>
    Function SelectCalibrationType(ByVal Type_Chosen As Integer, _
 ByRef NewName As String, ByRef NewNote As String, _
 ByRef MyCalibrationDataTable As DataSet, ByVal NumObjChiamante As Integer, ByVal DescriptorFolderinwhichiscalibraated As String) As DialogResult

        Dim ret As DialogResult = DialogResult.None 'variabile che raggruppa lo stato inerente alla corretta selezione

        Try
            If ECTCalibrationMethods.CalibrazioniValide(MyCalibrationDataTable) Then
                Dim filter As String

                filter = "(Category = " & Str(Type_Chosen) & ")"
                ' An empty ID lifts the filter; otherwise inner single quotes are doubled for
                ' DataTable.Select.
                If DescriptorFolderinwhichiscalibraated <> "" Then filter &= " AND (ID ='" & DescriptorFolderinwhichiscalibraated.Replace("'", "''") & "')"
                Dim CurrentType() As DataRow = MyCalibrationDataTable.Tables("CalibrationTypes").Select(filter)
                ' With several matches and TabelType 1, the rows are narrowed by start address
                ' when the device is ELF oriented, otherwise by the current descriptor name.
                ' Example: three rows at addresses 0x1000, 0x2000 and 0x3000, with the selected
                ' table at 0x2000, count one match, so that row moves to index 0 and the array is
                ' cut to one element. Two matches leave all three rows.
                If CurrentType.Length > 1 And CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.TabelType = 1 Then

                    Dim IndexCaltab_aSTARTADDRES As UInt64 = CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()

                    'controllo se identificare gi la voce solamente con l'indirizzo
                    Dim countIndirizzi As Integer = 0
                    Dim i As Integer
                    For i = 0 To CurrentType.Length - 1
                        If CalibrationGlobals.Calibrations(NumObjChiamante).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_DeviceKey).ElfOriented Then
                            If CLng(StringModule.ValTollerante_EsaDecSeparatori(CStr(CurrentType(i)("Address")), False)) = IndexCaltab_aSTARTADDRES Then
                                countIndirizzi += 1
                            End If
                        Else
                            If CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore = CStr(CurrentType(i)("ID")) Then
                                countIndirizzi += 1
                            End If
                        End If

                    Next

                    If countIndirizzi = 1 Then
                        For i = 0 To CurrentType.Length - 1
                            If CalibrationGlobals.Calibrations(NumObjChiamante).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(NumObjChiamante).Device_selezionato_DeviceKey).ElfOriented Then
                                If CLng(StringModule.ValTollerante_EsaDecSeparatori(CStr(CurrentType(i)("Address")), False)) = IndexCaltab_aSTARTADDRES Then

                                    CurrentType(0) = CurrentType(i)
                                    ReDim Preserve CurrentType(0)
                                    Exit For
                                End If
                            Else
                                If CalibrationGlobals.Calibrations(NumObjChiamante).nome_descrittore = CStr(CurrentType(i)("ID")) Then
                                    CurrentType(0) = CurrentType(i)
                                    ReDim Preserve CurrentType(0)
                                    Exit For
                                End If
                            End If

                        Next

                    Else
                    End If


                End If

                If CurrentType.Length > 1 Then
                ElseIf CurrentType.Length = 1 Then
                    NewName = CStr(CurrentType(0)("ID"))
                    ' Notes is optional in the schema; without the column the note is empty.
                    If CurrentType(0).Table.Columns.Contains("Notes") Then NewNote = CStr(CurrentType(0)("Notes")) Else NewNote = ""
                    ret = DialogResult.OK

                Else
                    Dim msg(-1) As String
                    Dim ritorno As MsgBoxResult
                    ritorno = MessageService.flashmsgC(MainWindow, _
             ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
             CalibrationGlobals.LanguageCode, vbOKOnly, 43, msg)
                End If

            Else

                Dim msg(-1) As String
                Dim ritorno As MsgBoxResult
                ritorno = MessageService.flashmsgC(MainWindow, _
         ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
         CalibrationGlobals.LanguageCode, vbOKOnly, 43, msg)
            End If
        Catch ex As Exception
            ' Exceptions are only logged, and the caller receives None.
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

        Return ret
    End Function
    ''' <summary>
    ''' When the vector flag is set, the back button gets its localised text and shows only while
    ''' the first main panel is collapsed; otherwise it and its separator are hidden.
    ''' </summary>
    Public Sub UpdateGetBackButton(ByVal NumObjChiamante As Integer)
        If CalibrationGridHelper.IsVectorFlagSet(NumObjChiamante) Then
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).Vback.Text = LanguageStrings.GetLocalizedString("frmWinEditor", "GETBACK", Nothing)

            CalibrationGlobals.CalibrationMenus(NumObjChiamante).vback_Separator.Visible = True
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).Vback.Visible = CalibrationGlobals.CalibrationMenus(NumObjChiamante).MainSplitContainer1.Panel1Collapsed

        Else
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).vback_Separator.Visible = False
            CalibrationGlobals.CalibrationMenus(NumObjChiamante).Vback.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Switches the slot to calibration table idTable and reloads it. The main timer and
    ''' IsCollapsed are held for the whole call, and every exit goes through Fine, which restores
    ''' them and the cursor. It returns True whenever idTable is not 0 and no refusal jumps to Fine,
    ''' even when no reload was needed.
    ''' </summary>
    Public Function SwitchCalibrationTable(ByVal NumObjChiamante As Integer, ByVal idTable As Integer, ByVal settaggio As Integer, ByRef Descriptorname_in_cima_a_tab As String, Optional ByVal reset As Boolean = False) As Boolean
        SwitchCalibrationTable = False
        ' The main timer stays off for the whole switch; Fine turns it back on on every path.
        MainWindow.GetMainTimer().Enabled = False

        Dim vbresult As MsgBoxResult

        Dim defaultCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        CalibrationGridHelper.IsCollapsed = True
        Dim calibName As String = ""

        ' A table id of 0 does nothing and returns False.
        If idTable = 0 Then

        Else

            Dim filetabtext, nametabtext, dattab, oratab As String
            Dim posteriore As Boolean

            ' The current name is the file name from file_tabella for TabelType 0 and
            ' NomeInCalibrazione otherwise; it is compared below with the name parsed from the tab
            ' caption.
            If CalibrationGlobals.Calibrations(NumObjChiamante).BasicCalibrationInfo.TabelType = 0 Then
                Dim successivotab As String = CalibrationGlobals.Calibrations(NumObjChiamante).file_tabella
                Dim successivofolder As String = ""
                Dim successivoext As String = ""

                FileModule.dividi_nome_file(successivotab, successivofolder, calibName, successivoext)
            Else
                calibName = CalibrationGlobals.Calibrations(NumObjChiamante).NomeInCalibrazione
            End If

            filetabtext = calibName
            nametabtext = CalibrationGlobals.Calibrations(NumObjChiamante).NomeInCalibrazione
            dattab = CalibrationGlobals.Calibrations(NumObjChiamante).DataInCalibrazione
            oratab = CalibrationGlobals.Calibrations(NumObjChiamante).OraInCalibrazione
            posteriore = CalibrationGlobals.Calibrations(NumObjChiamante).IllegalNameAndDateField

            ' For non-negative ids the caption name is checked with PULISCI_STRINGA; if cleaning
            ' would change it, the user must confirm, and that is later stored in
            ' IllegalNameAndDateField. IsolaPartiNomeTabella then splits the caption into name,
            ' date and time.
            If idTable > -1 Then

                Dim nomeDaVerificare As String = Descriptorname_in_cima_a_tab
                Dim nomeNonPulito As Boolean = False
                If StringModule.PULISCI_STRINGA(nomeDaVerificare, False) <> nomeDaVerificare Then
                    Dim msg(-1) As String
                    vbresult = MessageService.flashmsgC(MainWindow, _
                        ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
                        CalibrationGlobals.LanguageCode, vbYesNo, 229, msg)
                    If Not (vbresult = MsgBoxResult.Yes) Then GoTo Fine
                    nomeNonPulito = True
                End If

                Dim nometemp, datatemp, oratemp As String
                nometemp = "" : datatemp = "" : oratemp = ""

                BriraLix.IsolaPartiNomeTabella(nomeDaVerificare, nometemp, datatemp, oratemp)
                posteriore = nomeNonPulito
                nametabtext = nometemp
                dattab = datatemp
                oratab = oratemp

            End If
            ' A reload happens when the table changes, the file name differs from the caption
            ' name, or reset is set; otherwise True is returned with nothing reloaded.
            If CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata <> idTable Or _
            filetabtext <> nametabtext Or _
            reset Then
                CursorManager.abilita_bottoni_per_marcia_calib(False)
                ' Tables above 0 need loading permission for the requested type; a refusal shows
                ' the communication error and leaves through Fine with False.
                If idTable > 0 Then
                    Select Case CalibrationGlobals.Calibrations(NumObjChiamante).Requested_Calibration_Type
                        Case 1
                            If CursorManager.DiordinaryCalibLoadingAllowed = False Then
                                Dim msg(-1) As String
                                CalibrationGlobals.ShowCommunicationError(CalibrationGlobals.Calibrations(NumObjChiamante).ECTCommObj, _
                                ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
                                     CalibrationGlobals.LanguageCode, msg)

                                idTable = CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata
                                GoTo Fine
                            End If

                        Case 3
                            If CursorManager.SetupCalibLoadingAllowed = False Then
                                Dim msg(-1) As String
                                CalibrationGlobals.ShowCommunicationError(CalibrationGlobals.Calibrations(NumObjChiamante).ECTCommObj, _
              ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
                        CalibrationGlobals.LanguageCode, msg)

                                idTable = CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata
                                GoTo Fine
                            End If
                        Case 2
                            If CursorManager.LearnCalibLoadingAllowed = False Then
                                Dim msg(-1) As String
                                CalibrationGlobals.ShowCommunicationError(CalibrationGlobals.Calibrations(NumObjChiamante).ECTCommObj, _
                           ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
                                 CalibrationGlobals.LanguageCode, msg)

                                idTable = CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata
                                GoTo Fine
                            End If
                    End Select
                End If

                ' The table is reloaded before the caption's name, date and time are stored and
                ' before the type-specific loader runs.
                CalibrationFormHelper.ReloadCalibrationTable(NumObjChiamante, False)

                CalibrationGlobals.Calibrations(NumObjChiamante).IllegalNameAndDateField = posteriore
                CalibrationGlobals.Calibrations(NumObjChiamante).NomeInCalibrazione = nametabtext
                CalibrationGlobals.Calibrations(NumObjChiamante).DataInCalibrazione = dattab
                CalibrationGlobals.Calibrations(NumObjChiamante).OraInCalibrazione = oratab
                ' default_Calibration_Type picks the loader. For type 1, table 1 calls
                ' LoadCalibrationTable3 with 0 when settaggio is 2 and with 1 otherwise, and
                ' higher tables pass their own id. After each load, an empty NOME_LABEL with
                ' settaggio above 0 sets idTable to 0; for tables above 1 and for types 2 and 3,
                ' tabella_selezionata is reset to 0 too.
                If CalibrationGlobals.Calibrations(NumObjChiamante).default_Calibration_Type = 1 Then
                    CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata = CShort(idTable)
                    Select Case CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata
                        Case 1 ''Main
                            If settaggio = 2 Then

                                CalibrationGridHelper.LoadCalibrationTable3(NumObjChiamante, 0)

                                If CalibrationGlobals.CalibrationMenus(NumObjChiamante).NOME_LABEL.Text = "" Then
                                    If settaggio > 0 Then
                                        idTable = 0
                                    End If
                                End If
                            Else
                                CalibrationGridHelper.LoadCalibrationTable3(NumObjChiamante, 1)
                                If CalibrationGlobals.CalibrationMenus(NumObjChiamante).NOME_LABEL.Text = "" Then
                                    If settaggio > 0 Then idTable = 0
                                End If
                            End If


                        Case Is > 1
                            CalibrationGridHelper.LoadCalibrationTable3(NumObjChiamante, CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata)
                            If CalibrationGlobals.CalibrationMenus(NumObjChiamante).NOME_LABEL.Text = "" Then
                                If settaggio > 0 Then
                                    'controllo derivato
                                    idTable = 0
                                    CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata = CShort(idTable)
                                End If
                            End If
                        Case Else
                    End Select

                ElseIf CalibrationGlobals.Calibrations(NumObjChiamante).default_Calibration_Type = 2 Then
                    CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata = CShort(idTable)
                    CalibrationGridHelper.LoadCalibrationTable(NumObjChiamante, CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata)
                    If CalibrationGlobals.CalibrationMenus(NumObjChiamante).NOME_LABEL.Text = "" Then
                        If settaggio > 0 Then
                            'controllo derivato
                            idTable = 0
                            CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata = CShort(idTable)
                        End If
                    End If

                ElseIf CalibrationGlobals.Calibrations(NumObjChiamante).default_Calibration_Type = 3 Then
                    CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata = CShort(idTable)
                    CalibrationGridHelper.SearchIndexesAndCoordinates(NumObjChiamante)
                    If CalibrationGlobals.CalibrationMenus(NumObjChiamante).NOME_LABEL.Text = "" Then
                        If settaggio > 0 Then
                            'controllo derivato
                            idTable = 0
                            CalibrationGlobals.Calibrations(NumObjChiamante).tabella_selezionata = CShort(idTable)
                        End If
                    End If


                Else
                End If

                ' The workspace is exported after every reload, whichever loader ran.
                WorkspaceStorage.ExportWorkspace()
            End If
            SwitchCalibrationTable = True
        End If

Fine:
        ' Every exit, including each GoTo, restores IsCollapsed, the cursor and the main timer
        ' here.
        CalibrationGridHelper.IsCollapsed = False
        Cursor.Current = defaultCursor

        MainWindow.GetMainTimer().Enabled = True

    End Function

    ''' <summary>
    ''' Accepts a device description only if it has a Version table whose first row is not older
    ''' than the application version, and a Groups table. Each failure shows the same message unless
    ''' silentmode is set, and returns False.
    ''' </summary>
    Public Function IsVersionCompatible(ByVal Calibrations_4_NV3 As DataSet, ByVal silentmode As Boolean) As Boolean

        If Calibrations_4_NV3.Tables.Contains("Version") = False Then
            If silentmode = False Then
                Dim msg(-1) As String
                MessageService.flashmsgC(MainWindow, _
            ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
            CalibrationGlobals.LanguageCode, vbOKOnly, 177, msg)
            End If
            Return False
        End If
        Dim NV3Mx As VersionModule.MyVersion
        ' All four version parts come from row 0; a missing row or column throws here, as nothing
        ' is caught.
        NV3Mx.Major = CInt(Calibrations_4_NV3.Tables("Version").Rows(0)("Major"))
        NV3Mx.Minor = CInt(Calibrations_4_NV3.Tables("Version").Rows(0)("Minor"))
        NV3Mx.Revision = CInt(Calibrations_4_NV3.Tables("Version").Rows(0)("Revision"))
        NV3Mx.Build = CInt(Calibrations_4_NV3.Tables("Version").Rows(0)("Build"))

        If VersionModule.VersioneMinore_COMPLETA(NV3Mx, _
        CalibrationEditorModule.AppVersion) = True Then
            'versione dati troppo vecchia                
            If silentmode = False Then
                Dim msg(-1) As String
                MessageService.flashmsgC(MainWindow, _
            ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
            CalibrationGlobals.LanguageCode, vbOKOnly, 177, msg)
            End If
            Return False

        End If

        If Calibrations_4_NV3.Tables.Contains("Groups") = False Then
            If silentmode = False Then
                Dim msg(-1) As String
                MessageService.flashmsgC(MainWindow, _
            ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, _
            CalibrationGlobals.LanguageCode, vbOKOnly, 177, msg)
            End If
            Return False
        End If


        Return True


    End Function

#End Region
End Module
End Namespace
