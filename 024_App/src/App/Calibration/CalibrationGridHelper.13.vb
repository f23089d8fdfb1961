' Builds, for one calibration slot ICT, the list of table and file names that can be edited (Cal01
' rows) or exported (Cal02 rows) while the device is online. Both loaders follow the same path.
' They read the device XML into a DataSet, check its version and resolve addresses. They then
' locate the static table on the device and take the editable MemoryMap rows. Finally they refresh
' the 1-based description array and add one entry per usable table to the caller's list. The
' editable loader also reads the calibration area start address and, when a password word is
' required, an offset. ReadTableRowValues applies that offset to each row to find its descriptor
' collection and check the password, then reads the table's name string from the device. The state
' shared across these methods is CalibrationGlobals.Calibrations(ICT), the flag
' DeviceCalibrationFlags(ICT), whose value becomes each loader's result, and the slot's
' calibration menu, which is disabled while a load runs.
Imports AppForms
Imports AppState
Imports AppState2
Imports CalibrationEditor
Imports CalibrationFiles
Imports CalibrationFileWriter
Imports DescriptorReader
Imports CalneZa
Imports MessageDisplay

Namespace App.Calibration
    Partial Module CalibrationGridHelper

        ''' <summary>
        ''' Fills the caller's list with the XML file name, or failing that the table name, of each
        ''' editable Cal01 table that can be read from the online device, and returns
        ''' DeviceCalibrationFlags(ICT). The list object is cleared in place rather than replaced,
        ''' so on failure the caller keeps the entries added for the tables read before the failing
        ''' one.
        ''' </summary>
        Public Function LoadEditableCalibration(ByVal ICT As Integer, ByRef lista_stringhe_messaggio_calib_eventuale As List(Of String)) As Boolean

            Dim ReadXmlFlag As Boolean
            ' Stays 0 unless a password word is required. In that case it holds the distance from
            ' the calibration area start to the variable descriptor collection, and it is handed
            ' unchanged to ReadTableRowValues for every table.
            Dim parola_offset As Long
            Dim myflgcambiodev As Boolean
            Dim IndSupPassPhr_param As Boolean
            ' Only assigned before the end; the value actually returned is
            ' DeviceCalibrationFlags(ICT) read at Uscita, or the function's default False on the
            ' entry exit.
            Dim esito As Boolean

            Dim NomeDevice As String = ""
            Dim t1 As Integer
            Dim NomeDeviceCompleto As String = ""
            Dim MemoryMapFileName_W As String = ""
            Dim XMLFileNameMemoryMap_W As String = ""
            Dim XMLFileName_W As String = ""
            Dim CSI_Read As String = ""
            Dim tempAddress_XAAMMStartAddress As CalneZa.AddressS = New CalneZa.AddressS()
            Dim tempAddress_VariableDescriptorCol As CalneZa.AddressS = New CalneZa.AddressS()

            ' Set on every read failure that shows message 94; at Uscita it forces the slot flag
            ' to False, so one failing table withdraws the whole slot.
            Dim condizione_error_check As Boolean = False

            ' The constant 1 marks the editable view for UpdateEditableTablesCount;
            ' LoadExportableCalibration passes 2 to the same helper before reading its own table
            ' count.
            Const ICTDisplayedIndex As Integer = 1
            UpdateEditableTablesCount(ICT, ICTDisplayedIndex)

            Dim NumeroTab As Integer = CalibrationGlobals.Calibrations(ICT).Get_Numero_Tabelle_Editor()

            esito = True '042416

            ' Cleared before the entry check, so a load that is refused at once still leaves the
            ' caller with an empty list.
            lista_stringhe_messaggio_calib_eventuale.Clear()

            ' Or does not short-circuit, so BasicCalibrationInfo of slot ICT is read even when
            ' NumeroTab is 0 or the editor is offline. On this exit the menu is never touched, and
            ' the function returns its default False rather than the slot flag.
            If (NumeroTab = 0) Or (CalibrationEditorModule.IsOnline = False) Or (CalibrationGlobals.Calibrations(ICT).BasicCalibrationInfo.TabelType = TabCalibEnum.notabella0) Then
                'questo accade solo a button grigio button cliccabile
                esito = False
                Exit Function
            End If

            ' The menu stays disabled for the whole load; every GoTo Uscita and the normal end
            ' pass through the line that enables it again.
            CalibrationGlobals.CalibrationMenus(ICT).Enabled = False

            NomeDeviceCompleto = CalibrationGlobals.Calibrations(ICT).Device_selezionato_fullPathDeviceName


            ' Read XML----------------------can be refreshed in button calib area cliccable---------------
            Dim dt As New DataSet
            Dim CalibECTDevicesXMLClassObj As DorroLio.EvmeLor = CalibrationGlobals.Calibrations(ICT).CalibECTDevicesXMLClassObj
            Dim wind As CalibrationEditorUi.MainForm = AppRoot.MainForms.MainWindow
            Dim remotabledevman As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = ApplicationModule.RemoteDeviceManagement
            Dim typeofalteronXMlreadDevice As DorroLio.EvmeLor.AlterDeviceEnum = ApplicationModule.CurrentAlterDevice
            Dim myECTDevicefullpath As String = CalibrationGlobals.Calibrations(ICT).Device_selezionato_fullPathDeviceName
            Dim ListaCampiselector As Integer = 0
            Dim AddPrefisso As Boolean = False
            Dim AddSuffisso As Boolean = False
            Dim PrefissoDimensione As Byte = 0
            Dim SuffissoDimensione As Byte = 0
            ' Event handling during the XML read is turned on only when the application has no
            ' unsaved changes.
            Dim ActivateEventHandler As Boolean = (Not ApplicationModule.IsDirty)
            Dim myflgnuovodev As Boolean = False
            ' When this read returns False, or the version check below fails, nothing else runs:
            ' control drops straight to Uscita with the slot flag unchanged.
            If CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(wind, remotabledevman, _
                                              typeofalteronXMlreadDevice, _
                                              dt, myECTDevicefullpath, ReadXmlFlag, ListaCampiselector, AddPrefisso, AddSuffisso, _
                                              PrefissoDimensione, SuffissoDimensione, _
                                              ActivateEventHandler, myflgcambiodev, myflgnuovodev, False) Then
                ' Check parameters in xml 
                If CalibrationLoader.IsVersionCompatible(dt, False) Then ' PROGREL012316 
                    ' NomeDevice is handed to ResolveAddresses here and is then the device name
                    ' used by every device call that follows.
                    AddressRangeResolver.ResolveAddresses(ICT, dt, myflgcambiodev, NomeDevice, CalibrationGlobals.Calibrations(ICT).Device_selezionato_fullPathDeviceName) ' PROGREL020216
                    Dim tmpindirizzostatinit As CalneZa.AddressS
                    ' The online case was already required at entry, so in practice only statica2
                    ' tables go on; any other table type ends the load silently at Uscita.
                    If (CalibrationEditorModule.IsOnline) And (CalibrationGlobals.Calibrations(ICT).BasicCalibrationInfo.TabelType = TabCalibEnum.statica2) Then
                        tmpindirizzostatinit = New CalneZa.AddressS()

                        ' Searches the device for the start of the static table; its IsOK also
                        ' reflects whether the device answered at all.
                        tmpindirizzostatinit = CalibrationGlobals.Calibrations(ICT).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(CalibrationEditorModule.IsOnline, NomeDevice, False, _
                                                                                                        True)

                        ' Recorded before the IsOK test, so the path is stored even when the
                        ' search fails.
                        CalibrationGlobals.Calibrations(ICT).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = CalibrationGlobals.Calibrations(ICT).Device_selezionato_fullPathDeviceName '070513
                        '.............sto comando serve per ripercorrere la memory mapp fino alla calibrazione selezionata 
                        '.............oltre a fra questa operazione anche verificato se c'è comunicazione con il device e configurazione
                        'se non è andata a buon fine esco
                        If Not tmpindirizzostatinit.IsOK Then
                            ' procedura che gestice le possibili risposte negative in base ai flags.
                            CalibrationGlobals.Calibrations(ICT).ECTCommObj.MessaggioProblemaComunicazione(NomeDevice, _
                                                                               ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageId, "", False)
                            GoTo Uscita
                        End If
                    Else
                        GoTo Uscita
                    End If
                    '.............leggi password
                    Dim tempPasswordField As String
                    ' Only whether this field is empty is used to decide the password word; the
                    ' field itself is passed to each table read for the password check.
                    tempPasswordField = CalibrationGlobals.Calibrations(ICT).ECTCommObj.ContenutoCampoGetPassSt(dt)


                    'leggi csi da database aperto
                    CSI_Read = CalibrationGlobals.Calibrations(ICT).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(dt)


                    '.......eseguire la ricerca del indirizzo inizio tabella statica leggere cal_addressstart indirizzo variabile Direx_AM
                    'calcolo offset parola
                    'leggere byte indirizzo di inizio descrittore collezione variabili

                    Dim MemoryMapDataTable As DataTable = dt.Tables("MemoryMap")
                    ' qui prendo i dati che riguardano le variabili della calibrazione
                    Dim MemoryMapDataRowArray2_Download As DataRow() = dt.Tables("MemoryMap").Select("CalibrationType=" & Str(TipoCalibrazione.Cal01), "Counter ASC")
                    Dim MemoryMapDataRowArray2_UploadArray As DataRow()
                    Dim MemoryMapDataRowArray2_ReadOnlyArray As DataRow()
                    Dim MemoryMapDataRowArray2_EditableArray As DataRow()
                    Dim MemoryMapDataRowArray2_exportableArray As DataRow()

                    ' Every output array starts empty so that a subset RicavaInsiemi leaves
                    ' unfilled still has Length 0 rather than Nothing when tested below.
                    MemoryMapDataRowArray2_UploadArray = New DataRow() {}
                    MemoryMapDataRowArray2_ReadOnlyArray = New DataRow() {}
                    MemoryMapDataRowArray2_EditableArray = New DataRow() {}
                    MemoryMapDataRowArray2_exportableArray = New DataRow() {}


                    CalibrationGlobals.Calibrations(ICT).CalibECTDevicesXMLClassObj.RicavaInsiemi_download_upload_editable_exportable(MemoryMapDataRowArray2_Download, TipoCalibrazione.Cal01, _
                                                                                                          MemoryMapDataRowArray2_UploadArray, _
                                                                                                          MemoryMapDataRowArray2_ReadOnlyArray, _
                                                                                                          MemoryMapDataRowArray2_EditableArray, _
                                                                                                          MemoryMapDataRowArray2_exportableArray)
                    ' With no editable rows no table can be listed; the slot flag keeps whatever
                    ' value it already had.
                    If MemoryMapDataRowArray2_EditableArray.Length = 0 Then
                        'Non ci sono label editabili
                        GoTo Uscita
                    End If
                    ' inizializza i nuovi campi, poi seguono i campi gia presenti
                    Dim lunghezza_arr_descrizioni As Integer = MemoryMapDataRowArray2_EditableArray.Length
                    ' Descriptions are 1-based: editable row ind_label-1 goes to slot ind_label,
                    ' and slot 0 is never written here. When the array is too short it grows to
                    ' upper bound ind_label+1. For example, Length 3 at ind_label 3 becomes upper
                    ' bound 4, Length 5, and ReDim Preserve keeps the earlier entries.
                    For ind_label As Integer = 1 To lunghezza_arr_descrizioni
                        If (CalibrationGlobals.Calibrations(ICT).CalibrationDescription1Based.Length > ind_label) Then
                        Else
                            ReDim Preserve CalibrationGlobals.Calibrations(ICT).CalibrationDescription1Based(ind_label + 1)
                        End If
                        ' Trim drops that same leading space, so LanguageId 2 looks up column
                        ' "DescL2". When the column is missing the description is blank. A
                        ' DBNull cell also gives a blank description.
                        If dt.Tables("MemoryMap").Columns.Contains("DescL" & Trim(Str(CalibrationGlobals.LanguageId))) Then
                            CalibrationGlobals.Calibrations(ICT).CalibrationDescription1Based(ind_label) = CalneZa.StringModule.StringaNonNull(MemoryMapDataRowArray2_EditableArray(ind_label - 1), "DescL" & Trim(Str(CalibrationGlobals.LanguageId)))
                        Else
                            CalibrationGlobals.Calibrations(ICT).CalibrationDescription1Based(ind_label) = ""
                        End If
                    Next

                    'leggi subito l'indirizzo base del inzio dell'area calibrazione perchè da cui partono tutte le variabili di calibrazione
                    tempAddress_XAAMMStartAddress = CalibrationGlobals.Calibrations(ICT).ECTCommObj.Get_XA_AMMStartAddress(CalibrationEditorModule.IsOnline, NomeDevice, _
                                                                                                MemoryMapDataRowArray2_Download(0), _
                                                                                                "XA_AMMStartAddress")
                    ' The start address comes from the first Cal01 download row, not from an
                    ' editable row. If it cannot be read, message 94 is shown with "1" as its
                    ' argument and the load is marked failed.
                    If Not tempAddress_XAAMMStartAddress.IsOK Then
                        Dim SF() As String = {"1"}
                        ' The OK-only dialog blocks until it is dismissed; the single Case has no
                        ' body, so the answer does not change what happens next.
                        Select Case MessageService.ShowModal(AppRoot.MainForms.MainWindow, _
                            ApplicationModule.SettingsDataSet, _
                            ApplicationModule.CalibrationDataSet, _
                            CalibrationGlobals.LanguageCode, _
                            MsgBoxStyle.OkOnly, _
                            94, SF)
                            Case MsgBoxResult.Ok
                        End Select
                        condizione_error_check = True
                        GoTo Uscita
                    End If

                    ' Decides from the first editable row, the CSI field and the presence of a
                    ' password whether a password word is required. The call is also given
                    ' tempAddress_VariableDescriptorCol, whose IsOK and value are read just below.
                    CalibrationGlobals.Calibrations(ICT).Parola_richiesta = CalibrationGlobals.Calibrations(ICT).ECTCommObj.GetParolaFlagDaIndirizzoAssolutoInizioTab1(MemoryMapDataRowArray2_EditableArray(0), NomeDevice, CalneZa.EvneZa.ContenutoCampoStpp(CSI_Read), _
                                                                                   (tempPasswordField <> ""), tempAddress_VariableDescriptorCol)


                    'impostare qui il parola offset da condizionare a parola_richiesta
                    If CalibrationGlobals.Calibrations(ICT).Parola_richiesta Then
                        ' A required word without a valid descriptor collection address cannot
                        ' yield an offset, so the load fails with message 94.
                        If Not tempAddress_VariableDescriptorCol.IsOK Then
                            Dim SF() As String = {"1"}
                            Select Case MessageService.ShowModal(AppRoot.MainForms.MainWindow, _
                                ApplicationModule.SettingsDataSet, _
                                ApplicationModule.CalibrationDataSet, _
                                CalibrationGlobals.LanguageCode, _
                                MsgBoxStyle.OkOnly, _
                                94, SF)
                                Case MsgBoxResult.Ok
                            End Select
                            condizione_error_check = True
                            GoTo Uscita
                        End If
                        ' For example, a start of 0x8400 with the collection at 0x8000 gives an
                        ' offset of 0x400. ReadTableRowValues subtracts this same offset from each
                        ' table's own start to rebuild that table's collection address.
                        parola_offset = CLng(tempAddress_XAAMMStartAddress.ReadOnlyAddressValue) - CLng(tempAddress_VariableDescriptorCol.ReadOnlyAddressValue)
                    End If


                    ' With a single table the row is read with counter 0, which ReadTableRowValues
                    ' turns into index 1 when it falls back to a numeric name; the error message
                    ' also says "1".
                    If NumeroTab = 1 Then 'singola
                        'solo  la prima tabella trovata che punta per ora a Cal01 and editable cal
                        t1 = 0
                        If MemoryMapDataRowArray2_EditableArray.Length = 0 Then GoTo Uscita
                        Dim MemoryMapDataRow As DataRow = MemoryMapDataRowArray2_EditableArray(0)
                        Dim strOwnNomeDescrittoreCollVar As String = ""
                        ' Rows come from the editable subset but their Editable column is still
                        ' tested; when it is false the device read is skipped and the table adds
                        ' nothing unless an XML file name is already set.
                        If CBool(MemoryMapDataRow.Item("Editable")) Then
                            If Not ReadTableRowValues(dt, MemoryMapDataTable, ICT, MemoryMapDataRow, NomeDevice, _
                                                CalibrationGlobals.Calibrations(ICT).Parola_richiesta, _
                                                parola_offset, t1, _
                                                tempPasswordField, _
                                                MemoryMapFileName_W, XMLFileNameMemoryMap_W, XMLFileName_W, _
                                                strOwnNomeDescrittoreCollVar, _
                                                IndSupPassPhr_param) Then
                                ' When ReadTableRowValues reports IndSupPassPhr_param no message
                                ' is shown here, but the load is still marked failed.
                                If IndSupPassPhr_param Then
                                Else
                                    Dim SF() As String = {"1"}
                                    Select Case MessageService.ShowModal(AppRoot.MainForms.MainWindow, _
                                        ApplicationModule.SettingsDataSet, _
                                        ApplicationModule.CalibrationDataSet, _
                                        CalibrationGlobals.LanguageCode, _
                                        MsgBoxStyle.OkOnly, _
                                        94, SF)
                                        Case MsgBoxResult.Ok
                                    End Select
                                End If

                                condizione_error_check = True
                                GoTo Uscita
                            End If
                            ' Only a non-empty name marks the slot as calibratable; an empty name
                            ' leaves the flag as it was.
                            If strOwnNomeDescrittoreCollVar <> "" Then DeviceCalibrationFlags(ICT) = True '181115 mark for calibr possible
                        Else
                            strOwnNomeDescrittoreCollVar = "" ' else required else the previous value should be keeped because it is also in file
                        End If

                        ' elenco file generici
                        If XMLFileName_W <> "" Then
                            lista_stringhe_messaggio_calib_eventuale.Add(XMLFileName_W)
                        Else
                            If strOwnNomeDescrittoreCollVar <> "" Then lista_stringhe_messaggio_calib_eventuale.Add(strOwnNomeDescrittoreCollVar)
                            'elenco files che possono essere modificati solo
                        End If
                    Else
                        ' Tables are numbered from 1 and matched to editable rows by position. The
                        ' loop stops early when NumeroTab exceeds the row count, so NumeroTab 4
                        ' with 3 editable rows reads tables 1 to 3.
                        For t1 = 1 To NumeroTab
                            If t1 > MemoryMapDataRowArray2_EditableArray.Length Then Exit For
                            Dim MemoryMapDataRow As DataRow = MemoryMapDataRowArray2_EditableArray(t1 - 1)
                            Dim strOwnNomeDescrittoreCollVar As String = ""
                            If CBool(MemoryMapDataRow.Item("Editable")) Then
                                If Not ReadTableRowValues(dt, MemoryMapDataTable, ICT, MemoryMapDataRow, NomeDevice, _
                                    CalibrationGlobals.Calibrations(ICT).Parola_richiesta, _
                                    parola_offset, t1, _
                                    tempPasswordField, _
                                    MemoryMapFileName_W, XMLFileNameMemoryMap_W, XMLFileName_W, _
                                    strOwnNomeDescrittoreCollVar, _
                                    IndSupPassPhr_param) Then
                                    If IndSupPassPhr_param Then
                                    Else
                                        ' The message names the failing table, e.g. "2" for the
                                        ' second one, with Str's leading space trimmed off.
                                        Dim SF() As String = {Trim(Str(t1))}
                                        Select Case MessageService.ShowModal(AppRoot.MainForms.MainWindow, _
                                            ApplicationModule.SettingsDataSet, _
                                            ApplicationModule.CalibrationDataSet, _
                                            CalibrationGlobals.LanguageCode, _
                                            MsgBoxStyle.OkOnly, _
                                            94, SF)
                                            Case MsgBoxResult.Ok
                                        End Select
                                    End If

                                    condizione_error_check = True
                                    ' Stops at the first failing table; entries already added for
                                    ' earlier tables stay in the list, and the slot flag is then
                                    ' cleared at Uscita.
                                    Exit For
                                End If
                                If strOwnNomeDescrittoreCollVar <> "" Then DeviceCalibrationFlags(ICT) = True '181115 mark for calibr possible
                            Else
                                strOwnNomeDescrittoreCollVar = ""
                            End If
                            ' elenco file generici
                            If XMLFileName_W <> "" Then
                                lista_stringhe_messaggio_calib_eventuale.Add(XMLFileName_W)
                            Else
                                If strOwnNomeDescrittoreCollVar <> "" Then lista_stringhe_messaggio_calib_eventuale.Add(strOwnNomeDescrittoreCollVar)
                                'elenco files che possono essere modificati solo
                            End If
                        Next
                    End If
                End If
            End If

Uscita:

            ' Reached on every path after the XML read, whether or not that read succeeded, so the
            ' DataSet is always disposed here.
            dt.Dispose()

            ' An error overrides any True set by earlier tables in the same load.
            If condizione_error_check Then DeviceCalibrationFlags(ICT) = False


            ' The result is the slot flag itself. This call sets it True only for a named table
            ' and False only on error, so on the silent exits it keeps whatever value it held
            ' before the call.
            esito = DeviceCalibrationFlags(ICT)

            ' Re-enables the menu that was disabled once the entry check passed.
            CalibrationGlobals.CalibrationMenus(ICT).Enabled = True


            Return esito

        End Function

        ''' <summary>
        ''' Resolves the name of the table in MemoryMapDataRo. It finds the table's start address
        ''' and, when a password word is required, checks the password against the rebuilt
        ''' descriptor collection address. It then reads descriptor 1 and either reads the name
        ''' string from the device or uses the table index as the name. Returns False when the
        ''' address is unusable, the password does not match, the address sum fails, or
        ''' IndSupPassPhr_param comes back True.
        ''' </summary>
        Public Function ReadTableRowValues(ByRef dataset As DataSet, ByVal dti As DataTable, ByVal ICT As Integer, ByVal MemoryMapDataRo As DataRow, ByVal myDevice As String, _
             ByVal parolarichiesta As Boolean, _
             ByVal parolaoffset As Long, ByVal counter As Integer, _
             ByVal passwordField As String, _
             ByRef MemoryMapFileName_W As String, ByRef XMLFileNameMemoryMap_W As String, ByRef XMLFileName_W As String, _
             ByRef OwnLabNameString_W As String, _
             ByRef IndSupPassPhr_param As Boolean _
             ) As Boolean '270716

            ' Absolute device address of the name string: the table start plus the descriptor's
            ' start byte.
            Dim Comm_IndirizzoDescrittoreCollVar As UInt64
            Dim PasswordNotMatched As Boolean
            ' Reset on entry so the caller sees only what this call's descriptor read reports;
            ' every exit before that read leaves it False, which makes the caller show message 94.
            IndSupPassPhr_param = False  '270716
            Dim esito As Boolean
            ' Byte length of the name string on the device; 0 selects the numeric default name
            ' further down.
            Dim CountingSizeInBytes As Integer

            Dim tempAddress_XAAMMStartAddress As CalneZa.AddressS = New CalneZa.AddressS()
            Dim tempAddress_VariableDescriptorCol As CalneZa.AddressS = New CalneZa.AddressS()

            esito = True '042416

            ' Unlike in LoadEditableCalibration, the start address here is read from this table's
            ' own row.
            tempAddress_XAAMMStartAddress = CalibrationGlobals.Calibrations(ICT).ECTCommObj.Get_XA_AMMStartAddress(CalibrationEditorModule.IsOnline, myDevice, _
                                                                            MemoryMapDataRo, _
                                                                            "XA_AMMStartAddress")
            If Not tempAddress_XAAMMStartAddress.IsOK Then
                esito = False
                GoTo UscitaLettura
            End If


            If parolarichiesta Then
                ' Tested before subtracting, because CULng throws on a negative result. A start of
                ' 0x300 with an offset of 0x400, for instance, has no collection address.
                If tempAddress_XAAMMStartAddress.ReadOnlyAddressValue < parolaoffset Then
                    esito = False
                    GoTo UscitaLettura
                Else
                    tempAddress_VariableDescriptorCol.SetAddress(CULng(tempAddress_XAAMMStartAddress.ReadOnlyAddressValue - parolaoffset)) '270716
                    ' Verifies the password for table counter at the rebuilt collection address;
                    ' only PasswordNotMatched decides the outcome here.
                    Dim ErrFlagaac As Boolean = Global.App.Calibration2.CalibrationAccess.VerifyPasswordAndOpenMapping(ICT, myDevice, counter, passwordField, tempAddress_VariableDescriptorCol, PasswordNotMatched, True)
                    If PasswordNotMatched Then
                        esito = False
                        GoTo UscitaLettura
                    End If

                End If
            End If

            ' Cleared only after the address and password checks, so those early exits leave the
            ' caller's variable untouched.
            OwnLabNameString_W = ""


            Dim varDESCR As New CalneZa.OggettoDescrittoreClass()


            ' Reads descriptor 1 at the table start into varDESCR. When the read fails the length
            ' stays 0, which leads to the numeric default name unless IndSupPassPhr_param was set.
            If DescriptorLookup.TryReadDescriptor(dataset _
                            , 1, ICT, tempAddress_XAAMMStartAddress, varDESCR, IndSupPassPhr_param) Then

                Try
                    ' Any exception from the sum or the unsigned conversion is logged, and the
                    ' read ends with False.
                    Comm_IndirizzoDescrittoreCollVar = CULng(tempAddress_XAAMMStartAddress.ReadOnlyAddressValue + varDESCR.byte_inizio.QByte)
                Catch ex As Exception
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                    Comm_IndirizzoDescrittoreCollVar = 0
                    CountingSizeInBytes = 0
                    esito = False
                    GoTo UscitaLettura
                End Try
                CountingSizeInBytes = varDESCR.lunghezza_in_bytes.QByte

            Else
                CountingSizeInBytes = 0
            End If
            ' Tested whether the descriptor read succeeded or not; when set, the read fails and
            ' the caller shows no message.
            If IndSupPassPhr_param Then 'PROGREL040116
                esito = False
                GoTo UscitaLettura
            End If


            If CountingSizeInBytes > 0 Then
                ' Reads CountingSizeInBytes bytes at the computed address into the name. esito
                ' carries the result of this read, but the split below runs either way.
                esito = CalibrationGlobals.Calibrations(ICT).ECTCommObj.SCO_ReadSWNAmeString(CalibrationEditorModule.IsOnline, myDevice, Comm_IndirizzoDescrittoreCollVar, CountingSizeInBytes, OwnLabNameString_W)
                ' Is given the name and the three file-name variables the caller reads afterwards,
                ' including XMLFileName_W used for its list.
                CalneZa.BriraLix.IsolaPartiNomeTabella(OwnLabNameString_W, MemoryMapFileName_W, XMLFileNameMemoryMap_W, XMLFileName_W)
                'PROGREL061115
            Else 'allora siamo nello statico all/absolute ritorno una stringa default con l'indice della tabella

                esito = True ' PROGREL080116
                ' Counter 0 comes from the single-table path and becomes 1, giving the name "1";
                ' counter 3 gives "3" once Trim removes Str's leading space.
                Dim temp_table_index As Integer = counter
                If temp_table_index = 0 Then temp_table_index = 1 ' caso service data
                OwnLabNameString_W = Trim(Str(temp_table_index))
                CalneZa.BriraLix.IsolaPartiNomeTabella(OwnLabNameString_W, MemoryMapFileName_W, XMLFileNameMemoryMap_W, XMLFileName_W)

            End If

UscitaLettura:

            Return esito

        End Function

        ''' <summary>
        ''' Follows the same path as LoadEditableCalibration but over the Cal02 rows, with no
        ''' password, CSI or start-address step. Each editable row's name comes from
        ''' SplitNumberedTableName with its table number instead of from the device. Returns
        ''' DeviceCalibrationFlags(ICT).
        ''' </summary>
        Public Function LoadExportableCalibration(ByVal ICT As Integer, ByRef lista_stringhe_messaggio_calib_eventuale As List(Of String)) As Boolean

            Dim ReadXmlFlag As Boolean
            Dim myflgcambiodev As Boolean
            Dim esito As Boolean

            Dim NomeDevice As String = ""
            Dim t1 As Integer
            Dim NomeDeviceCompleto As String = ""
            Dim MemoryMapFileName_W As String = ""
            Dim XMLFileNameMemoryMap_W As String = ""
            Dim XMLFileName_W As String = ""
            Dim tempAddress_VariableDescriptorCol As CalneZa.AddressS = New CalneZa.AddressS()
            Dim tempAddress_XAAMMStartAddress As CalneZa.AddressS = New CalneZa.AddressS()

            Dim condizione_error_check As Boolean = False

            ' The constant 2 marks the exportable view; the editable loader passes 1.
            Const ICTDisplayedIndex As Integer = 2
            UpdateEditableTablesCount(ICT, ICTDisplayedIndex)

            Dim NumeroTab As Integer = CalibrationGlobals.Calibrations(ICT).Get_Numero_Tabelle_Editor()

            esito = True '042416

            lista_stringhe_messaggio_calib_eventuale.Clear()

            ' Same entry check as the editable loader: the list is already empty, the menu is
            ' untouched, and the default False is returned.
            If (NumeroTab = 0) Or (CalibrationEditorModule.IsOnline = False) Or (CalibrationGlobals.Calibrations(ICT).BasicCalibrationInfo.TabelType = TabCalibEnum.notabella0) Then
                'questo accade solo a button grigio button cliccabile
                esito = False
                Exit Function
            End If

            CalibrationGlobals.CalibrationMenus(ICT).Enabled = False

            NomeDeviceCompleto = CalibrationGlobals.Calibrations(ICT).Device_selezionato_fullPathDeviceName


            ' Read XML----------------------can be refreshed in button calib area cliccable---------------
            Dim dt As New DataSet
            Dim CalibECTDevicesXMLClassObj As DorroLio.EvmeLor = CalibrationGlobals.Calibrations(ICT).CalibECTDevicesXMLClassObj
            Dim wind As CalibrationEditorUi.MainForm = AppRoot.MainForms.MainWindow
            Dim remotabledevman As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = ApplicationModule.RemoteDeviceManagement
            Dim typeofalteronXMlreadDevice As DorroLio.EvmeLor.AlterDeviceEnum = ApplicationModule.CurrentAlterDevice
            Dim myECTDevicefullpath As String = CalibrationGlobals.Calibrations(ICT).Device_selezionato_fullPathDeviceName
            Dim ListaCampiselector As Integer = 0
            Dim AddPrefisso As Boolean = False
            Dim AddSuffisso As Boolean = False
            Dim PrefissoDimensione As Byte = 0
            Dim SuffissoDimensione As Byte = 0
            Dim ActivateEventHandler As Boolean = (Not ApplicationModule.IsDirty)
            Dim myflgnuovodev As Boolean = False
            If CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(wind, remotabledevman, _
                                              typeofalteronXMlreadDevice, _
                                              dt, myECTDevicefullpath, ReadXmlFlag, ListaCampiselector, AddPrefisso, AddSuffisso, _
                                              PrefissoDimensione, SuffissoDimensione, _
                                              ActivateEventHandler, myflgcambiodev, myflgnuovodev, False) Then

                ' Check parameters in xml 
                If CalibrationLoader.IsVersionCompatible(dt, False) Then ' PROGREL012316
                    ' As in the editable loader, the NomeDevice given here is the device name used
                    ' by the static-table search below.
                    AddressRangeResolver.ResolveAddresses(ICT, dt, myflgcambiodev, NomeDevice, CalibrationGlobals.Calibrations(ICT).Device_selezionato_fullPathDeviceName) ' PROGREL020216
                    Dim tmpindirizzostatinit As CalneZa.AddressS
                    ' Only statica2 tables go on; any other type ends silently at Uscita.
                    If (CalibrationEditorModule.IsOnline) And (CalibrationGlobals.Calibrations(ICT).BasicCalibrationInfo.TabelType = TabCalibEnum.statica2) Then
                        tmpindirizzostatinit = New CalneZa.AddressS()

                        tmpindirizzostatinit = CalibrationGlobals.Calibrations(ICT).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(CalibrationEditorModule.IsOnline, NomeDevice, False, _
                                                                                                        True)

                        CalibrationGlobals.Calibrations(ICT).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = CalibrationGlobals.Calibrations(ICT).Device_selezionato_fullPathDeviceName '070513
                        '.............sto comando serve per ripercorrere la memory mapp fino alla calibrazione selezionata 
                        '.............oltre a fra questa operazione anche verificato se c'è comunicazione con il device e configurazione
                        'se non è andata a buon fine esco
                        If Not tmpindirizzostatinit.IsOK Then
                            ' procedura che gestice le possibili risposte negative in base ai flags.

                            CalibrationGlobals.Calibrations(ICT).ECTCommObj.MessaggioProblemaComunicazione(NomeDevice, _
                                                                               ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageId, "", False)
                            GoTo Uscita
                        End If
                    Else
                        GoTo Uscita
                    End If

                    ' qui prendo i dati che riguardano le variabili della calibrazione
                    Dim MemoryMapDataTable As DataTable = dt.Tables("MemoryMap")
                    ' Selects the Cal02 rows, where the editable loader selects Cal01; rows come
                    ' back sorted by Counter.
                    Dim MemoryMapDataRowArray2_Download As DataRow() = dt.Tables("MemoryMap").Select("CalibrationType=" & Str(TipoCalibrazione.Cal02), "Counter ASC")
                    Dim MemoryMapDataRowArray2_UploadArray As DataRow()
                    Dim MemoryMapDataRowArray2_ReadOnlyArray As DataRow()
                    Dim MemoryMapDataRowArray2_EditableArray As DataRow()
                    Dim MemoryMapDataRowArray2_exportableArray As DataRow()

                    MemoryMapDataRowArray2_UploadArray = New DataRow() {}
                    MemoryMapDataRowArray2_ReadOnlyArray = New DataRow() {}
                    MemoryMapDataRowArray2_EditableArray = New DataRow() {}
                    MemoryMapDataRowArray2_exportableArray = New DataRow() {}

                    CalibrationGlobals.Calibrations(ICT).CalibECTDevicesXMLClassObj.RicavaInsiemi_download_upload_editable_exportable( _
                        MemoryMapDataRowArray2_Download, TipoCalibrazione.Cal02, _
                        MemoryMapDataRowArray2_UploadArray, _
                        MemoryMapDataRowArray2_ReadOnlyArray, _
                        MemoryMapDataRowArray2_EditableArray, _
                        MemoryMapDataRowArray2_exportableArray)
                    ' With no editable Cal02 rows the list stays empty and the slot flag keeps its
                    ' value.
                    If MemoryMapDataRowArray2_EditableArray.Length = 0 Then
                        'Non ci sono label editabili
                        GoTo Uscita
                    End If

                    ' inizializza i nuovi campi, poi seguono i campi gia presenti
                    Dim lunghezza_arr_descrizioni As Integer = MemoryMapDataRowArray2_EditableArray.Length
                    ' Same 1-based growth as the editable loader: Length 2 at ind_label 2 grows to
                    ' upper bound 3.
                    For ind_label As Integer = 1 To lunghezza_arr_descrizioni
                        If (CalibrationGlobals.Calibrations(ICT).CalibrationDescription1Based.Length > ind_label) Then
                        Else
                            ReDim Preserve CalibrationGlobals.Calibrations(ICT).CalibrationDescription1Based(ind_label + 1)
                        End If
                        If dt.Tables("MemoryMap").Columns.Contains("DescL" & Trim(Str(CalibrationGlobals.LanguageId))) Then
                            ' Here the cell is converted with CStr directly, where the editable
                            ' loader goes through StringaNonNull.
                            CalibrationGlobals.Calibrations(ICT).CalibrationDescription1Based(ind_label) = CStr(MemoryMapDataRowArray2_EditableArray(ind_label - 1).Item("DescL" & Trim(Str(CalibrationGlobals.LanguageId))))
                        Else
                            CalibrationGlobals.Calibrations(ICT).CalibrationDescription1Based(ind_label) = ""
                        End If
                    Next

                    'solo  la prima tabella trovata che punta per ora a Cal01 and editable cal
                    If NumeroTab = 1 Then
                        ' On this path the single table is always passed as number 1, not as t1.
                        t1 = 0
                        If MemoryMapDataRowArray2_EditableArray.Length = 0 Then GoTo Uscita
                        Dim MemoryMapDataRow As DataRow = MemoryMapDataRowArray2_EditableArray(0)
                        Dim strOwnNomeTabella As String = ""
                        If CBool(MemoryMapDataRow.Item("Editable")) Then
                            ' Gets the table number and the three file-name variables;
                            ' strOwnNomeTabella is read right afterwards to decide whether the
                            ' slot is marked.
                            SplitNumberedTableName(1, strOwnNomeTabella, _
                                MemoryMapFileName_W, XMLFileNameMemoryMap_W, XMLFileName_W)
                            If strOwnNomeTabella <> "" Then DeviceCalibrationFlags(ICT) = True '181115 mark for calibr possible
                        Else
                            strOwnNomeTabella = ""
                        End If
                        ' elenco file generici
                        If XMLFileName_W <> "" Then
                            lista_stringhe_messaggio_calib_eventuale.Add(XMLFileName_W)
                        Else
                            If strOwnNomeTabella <> "" Then lista_stringhe_messaggio_calib_eventuale.Add(strOwnNomeTabella)
                            'elenco files che possono essere modificati solo
                        End If
                    Else
                        ' Tables 1 to NumeroTab map to editable rows by position, and the loop
                        ' stops when the rows run out. There is no failure branch, so every row in
                        ' range is visited.
                        For t1 = 1 To NumeroTab
                            If t1 > MemoryMapDataRowArray2_EditableArray.Length Then Exit For
                            Dim MemoryMapDataRow As DataRow = MemoryMapDataRowArray2_EditableArray(t1 - 1)

                            Dim strOwnNomeTabella As String = ""

                            If CBool(MemoryMapDataRow.Item("Editable")) Then
                                SplitNumberedTableName(t1, strOwnNomeTabella, _
                                    MemoryMapFileName_W, XMLFileNameMemoryMap_W, XMLFileName_W)
                                If strOwnNomeTabella <> "" Then DeviceCalibrationFlags(ICT) = True '181115 mark for calibr possible
                            Else
                                strOwnNomeTabella = ""
                            End If
                            ' elenco file generici
                            If XMLFileName_W <> "" Then
                                lista_stringhe_messaggio_calib_eventuale.Add(XMLFileName_W)
                            Else
                                If strOwnNomeTabella <> "" Then lista_stringhe_messaggio_calib_eventuale.Add(strOwnNomeTabella)
                                'elenco files che possono essere modificati solo
                            End If

                        Next
                    End If
                End If
            End If

Uscita:

            ' Disposes the DataSet whether or not the XML read succeeded.
            dt.Dispose()

            If condizione_error_check Then DeviceCalibrationFlags(ICT) = False


            ' As in the editable loader, the slot flag is the result and may still hold a True set
            ' before this call.
            esito = DeviceCalibrationFlags(ICT)

            ' Re-enables the menu disabled after the entry check.
            CalibrationGlobals.CalibrationMenus(ICT).Enabled = True


            Return esito

        End Function

    End Module
End Namespace
