' Reads the selected device's memory-map description into a DataSet, validates it, configures the
' CAN device, and then works on the memory-map rows whose CalibrationType matches a requested
' value. Those rows are split into download, upload, editable and exportable sets.
' CollectCalibrationTableNames uses the upload rows of calibration type 2 to refresh per-table
' descriptions and to gather the names of editable tables into a caller list, setting
' ByteReadFlags for the grid. SelectCalibrationRange turns upload rows into candidate address
' ranges, each with a fill byte, and lets the user pick one from a list dialog when there is more
' than one candidate outside silent mode. Both functions find their editor and grid state through
' the index e in AppContext.AppState, and both dispose their DataSet before returning.
Imports CanDeviceMap
Imports CalneZa.EvneZa
Namespace Calibration
Partial Module CalibrationLoader

    ''' <summary>
    ''' Fills m with at most one name per editable upload table. The return value is
    ''' ByteReadFlags(e) after the scan, not whether m has entries. m is cleared first, so on the
    ''' early-exit path it comes back empty and False is returned.
    ''' </summary>
    Public Function CollectCalibrationTableNames(ByVal e As Integer, ByRef m As List(Of String)) As Boolean


        Dim risultato As Boolean
        Dim deviceFound, canBus As Boolean


        Dim s$ = ""

        Dim tablenumerogenerico%
        Dim datoLetto$ = ""
        Dim DatoScritto$ = ""
        Dim ID_istruzione As String = ""
        Dim datoTabella As String = ""

        Dim X_Address_Download As New CalneZa.AddressS
        Dim X_Address_Upload As New CalneZa.AddressS
        Dim bExistInARollback As Boolean = False


        ' UpdateEditableTableCount runs before Get_Numero_Tabelle_Editor is read, so the count
        ' used below reflects this refresh.
        UpdateEditableTableCount(e, 2)
        ' NCalibrationTables drives both the early exit and the choice between single-table and
        ' multi-table handling.
        Dim NCalibrationTables As Integer = AppContext.AppState.GridStates(e).Get_Numero_Tabelle_Editor

        risultato = False
        m.Clear()

        ' When there are no tables, the application is offline or TabelType is 0, the function
        ' returns False without reading the device, disabling the editor or touching
        ' ByteReadFlags.
        If NCalibrationTables = 0 _
            Or Not AppConfig.AppConfiguration.IsOnline _
            Or AppContext.AppState.GridStates(e).Base.TabelType = 0 Then
            risultato = False
        Else
            ' The editor stays disabled for the whole device read and is enabled again at the end
            ' of this branch, after the DataSet is disposed.
            AppContext.AppState.CalibEditors(e).Enabled = False

            s = AppContext.AppState.CalibEditors(e).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(AppContext.AppState.GridStates(e).device_selezionato_indiceDevice)

            Dim MemoryMapDataSet As New DataSet

            ' If reading or validating the memory map fails, nothing below runs, and the result is
            ' whatever ByteReadFlags(e) already holds.
            If AppContext.AppState.CalibEditors(e).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.DeviceManager, MemoryMapDataSet, AppContext.AppState.GridStates(e).device_selezionato_indiceDevice, deviceFound, 0, False, False, 0, 0, Not AppConstants.VectorDisplayHost.SilentMode, canBus, False, False) Then
                If CalibrationIO.TableSession.ValidateMemoryMap(MemoryMapDataSet, False) Then

                    ' datoLetto is passed to ConfigureCanDevice and then to the start-address
                    ' lookup and the communication-problem message below, so the three calls share
                    ' it.
                    ConfigureCanDevice(e, MemoryMapDataSet, canBus, datoLetto, AppContext.AppState.GridStates(e).device_selezionato_indiceDevice)

                    Dim datatableFAGFU As DataTable

                    ' Table names are gathered only for TabelType 1; any other nonzero type goes
                    ' straight to cleanup.
                    If AppConfig.AppConfiguration.IsOnline And AppContext.AppState.GridStates(e).Base.TabelType = 1 Then
                        Dim X_Address_inizio_init_ID_SEND_UPLOAD_SERIAL_BAUD_RATE As New CalneZa.AddressS
                        X_Address_inizio_init_ID_SEND_UPLOAD_SERIAL_BAUD_RATE = AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(AppConfig.AppConfiguration.IsOnline, datoLetto, False)

                        'registrazione del device al quale e' riferito l'inizio della tabella statica
                        AppContext.AppState.GridStates(e).device_selezionato_indiceDevice_durante_ultima_ricerca_inizio_tabella_statica = AppContext.AppState.GridStates(e).device_selezionato_indiceDevice

                        ' When the static-table start address cannot be obtained, a
                        ' communication-problem message is shown instead and no names are
                        ' collected.
                        If X_Address_inizio_init_ID_SEND_UPLOAD_SERIAL_BAUD_RATE.IsOK Then
                            datatableFAGFU = MemoryMapDataSet.Tables("MemoryMap")
                            ' Str adds a leading space to a positive number, giving the filter
                            ' "CalibrationType= 2", which DataTable expressions accept. Sorting by
                            ' Counter fixes the row order that the table numbers below depend on.
                            Dim drDaFile = MemoryMapDataSet.Tables("MemoryMap").Select("CalibrationType=" & Str(CByte(2)), "Counter ASC")
                            Dim dr2() As DataRow
                            dr2 = New DataRow() {}
                            Dim drDownload(-1) As DataRow
                            Dim drUpload(-1) As DataRow
                            Dim drExportable(-1) As DataRow
                            ' Only drUpload is used after this call; the other sets are filled but
                            ' not read here.
                            AppContext.AppState.CalibEditors(e).CalibECTDevicesXMLClassObj.ricavaInsiemi_download_upload_editable_exportable(drDaFile, 2, dr2, drDownload, drUpload, drExportable)
                            'primo check 
                            If drUpload.Length <> 0 Then

                                Dim n_alias As Integer = drUpload.Length
                                Dim ia As Integer

                                For ia = 1 To n_alias
                                    ' CalibrationDescription1Based is indexed from 1, and slot 0
                                    ' is not written. When the array is too short it grows to
                                    ' upper bound ia+1; for example, Length 1 at ia=1 becomes
                                    ' Length 3. Slots beyond n_alias keep their earlier
                                    ' descriptions.
                                    If AppContext.AppState.GridStates(e).CalibrationDescription1Based.Length <= ia Then
                                        ReDim Preserve AppContext.AppState.GridStates(e).CalibrationDescription1Based(ia + 1)
                                    End If
                                    ' If the memory map has no description column for the current
                                    ' language, the description is blanked and no other language
                                    ' is tried.
                                    If MemoryMapDataSet.Tables("MemoryMap").Columns.Contains("DescL" & Trim(Str(AppContext.AppState.LanguageIndex))) Then
                                        AppContext.AppState.GridStates(e).CalibrationDescription1Based(ia) = CalneZa.StringModule.StringaNonNull(drUpload(ia - 1), "DescL" & Trim(Str(AppContext.AppState.LanguageIndex)))
                                    Else
                                        AppContext.AppState.GridStates(e).CalibrationDescription1Based(ia) = ""
                                    End If
                                Next

                                ' With a single table, only the first upload row is considered,
                                ' even when more upload rows exist.
                                If NCalibrationTables = 1 Then 'single table

                                    tablenumerogenerico = 0

                                    If drUpload.Length <> 0 Then
                                        Dim drUploadcorr As DataRow = drUpload(0)

                                        Dim myscelta As String = ""

                                        ' A non-editable row leaves myscelta and DatoScritto
                                        ' empty, so nothing is added to m for it.
                                        If drUploadcorr("Editable") Then
                                            ' SplitTableName is given the 1-based table number,
                                            ' and its results come back through myscelta and
                                            ' DatoScritto. A non-empty myscelta is what sets the
                                            ' grid's read flag.
                                            SplitTableName(1, myscelta, ID_istruzione, datoTabella, DatoScritto)
                                            If myscelta <> "" Then
                                                ByteReadFlags(e) = True
                                            End If
                                        Else
                                            myscelta = ""
                                        End If
                                        ' DatoScritto takes priority over myscelta, so each table
                                        ' adds at most one string to m.
                                        If DatoScritto <> "" Then
                                            m.Add(DatoScritto)
                                        Else
                                            If myscelta <> "" Then
                                                m.Add(myscelta)
                                            End If
                                        End If
                                    End If

                                Else 'more tables

                                    ' Table numbers run from 1 to NCalibrationTables but stop at
                                    ' the number of upload rows; with 3 tables and 2 upload rows,
                                    ' only tables 1 and 2 are read.
                                    For tablenumerogenerico = 1 To NCalibrationTables
                                        If tablenumerogenerico > drUpload.Length Then
                                            Exit For
                                        End If
                                        Dim drUploadcorr As DataRow = drUpload(tablenumerogenerico - 1)

                                        Dim myscelta As String = ""
                                        ' DatoScritto is reset for each table so that a value
                                        ' returned for an earlier table is not added again for a
                                        ' later non-editable one.
                                        DatoScritto = ""

                                        If drUploadcorr("Editable") Then
                                            SplitTableName(tablenumerogenerico, myscelta, ID_istruzione, datoTabella, DatoScritto)
                                            If myscelta <> "" Then
                                                ByteReadFlags(e) = True
                                            End If
                                        Else
                                            myscelta = ""
                                        End If
                                        If DatoScritto <> "" Then
                                            m.Add(DatoScritto)
                                        Else
                                            If myscelta <> "" Then
                                                m.Add(myscelta)
                                            End If

                                        End If
                                    Next

                                End If
                            End If
                        Else
                            AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.MessaggioProblemaComunicazione(datoLetto, AppConstants.VectorDisplayHost.MessageCaption, AppContext.AppState.LanguageIndex, "", False)
                        End If
                    End If

                End If
            End If

            ' This runs on every path of the online branch, whether the read succeeded or not.
            MemoryMapDataSet.Dispose()
            If bExistInARollback Then
                ByteReadFlags(e) = False
            End If
            ' The result is taken from ByteReadFlags(e), which this method only ever sets to True.
            ' A flag that was already True before the call therefore yields True even if m is
            ' empty.
            risultato = ByteReadFlags(e)
            AppContext.AppState.CalibEditors(e).Enabled = True
        End If

        Return risultato

    End Function

    '******************************************************************************
    'Routine: SelectCalibrationRange
    'Abstract: ricava l'area (indirizzo iniziale, finale e byte di riempimento) della calibrazione;
    'se ci sono piu' aree le mostra in una lista e fa scegliere l'utente
    'Return Value: True se un'area e' stata scelta
    Function SelectCalibrationRange(ByVal e As Integer, ByVal m$, ByVal o As Integer, ByRef s%, ByRef w As ULong, ByRef x As ULong, ByRef y As Byte, ByRef z As Boolean, ByVal aa As Boolean, ByVal ab As Boolean, ByVal ac As Boolean) As Boolean
        ' m is the dialog title and o is the CalibrationType to filter on. The chosen area comes
        ' back through s (its 1-based upload-row ID), w and x (start and end address) and y (fill
        ' byte). z is set True only when the user closes the list without choosing. aa selects the
        ' short three-column view, while ab and ac decide which end-address candidates are built.
        Dim deviceFound, canBus As Boolean
        Dim risultato As Boolean = False



        Dim ECUDescriptionXMLComplete_sPath As String = AppContext.AppState.CalibEditors(e).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(AppContext.AppState.GridStates(e).device_selezionato_indiceDevice)

        Dim MemoryMapDS As New DataSet

        If AppContext.AppState.CalibEditors(e).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.DeviceManager, MemoryMapDS, AppContext.AppState.GridStates(e).device_selezionato_indiceDevice, deviceFound, 0, False, False, 0, 0, Not AppConstants.VectorDisplayHost.SilentMode, canBus, False, False) Then
            If CalibrationIO.TableSession.ValidateMemoryMap(MemoryMapDS, False) Then
                Dim DescrivedOneIndex$ = ""

                ConfigureCanDevice(e, MemoryMapDS, canBus, DescrivedOneIndex, AppContext.AppState.GridStates(e).device_selezionato_indiceDevice)

                Dim datatableFAGFU As DataTable = MemoryMapDS.Tables("MemoryMap")
                ' Unlike the table-name scan, the calibration type here comes from the parameter
                ' o.
                Dim drDaFile = MemoryMapDS.Tables("MemoryMap").Select("CalibrationType=" & Str(o), "Counter ASC")
                Dim dr2() As DataRow
                dr2 = New DataRow() {}
                Dim drDownload(-1) As DataRow
                Dim drUpload(-1) As DataRow
                Dim drExportable(-1) As DataRow
                AppContext.AppState.CalibEditors(e).CalibECTDevicesXMLClassObj.ricavaInsiemi_download_upload_editable_exportable(drDaFile, o, dr2, drDownload, drUpload, drExportable)

                ' Candidates are collected in row order, with a row's max-size candidate placed
                ' before its descriptor candidate. Index 0 is the one taken without asking.
                Dim binfilesstarts As New List(Of CalneZa.EvneZa.CalibraType)
                Dim binfilesstarts1 As CalneZa.EvneZa.CalibraType
                Dim DownloadDataError As Boolean = False
                Dim iB As Integer = 0
                Dim iBMax As Integer = 0

                ' All three SRecord columns must exist and there must be at least one upload row;
                ' otherwise the function returns False without touching the ByRef outputs.
                If drUpload.Length <> 0 And datatableFAGFU.Columns.Contains("SRecordStartAddress") _
                    And datatableFAGFU.Columns.Contains("SRecordMaxSize") _
                    And datatableFAGFU.Columns.Contains("SRecordFill") Then

                    ' Each upload row can give zero, one or two candidates. Any row with a bad
                    ' address or empty size or fill text sets DownloadDataError, which discards
                    ' every candidate, not just that row's.
                    For iB = 0 To drUpload.Length - 1
                        Dim maxSize As ULong
                        'ritrovo l'indirizzo iniziale dell'area
                        Dim X_Address_inizio As CalneZa.AddressS = AppContext.AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.Get_XA_AMMStartAddress(AppConfig.AppConfiguration.IsOnline, DescrivedOneIndex, drUpload(iB), "SRecordStartAddress")
                        Dim Values$ = CalneZa.StringModule.StringaNonNull(drUpload(iB), "SRecordMaxSize")
                        Dim FillByteS$ = CalneZa.StringModule.StringaNonNull(drUpload(iB), "SRecordFill")
                        Dim Description$ = CalneZa.StringModule.StringaNonNull(drUpload(iB), "DescL" & Trim(Str(AppContext.AppState.LanguageIndex))) 'descrizione della variabile

                        If X_Address_inizio.IsOK And Values <> "" And FillByteS <> "" Then
                            ' w, and x below, are ByRef outputs overwritten for each valid row, so
                            ' the caller sees changed values even when the function later returns
                            ' False.
                            w = X_Address_inizio.ReadOnlyAddressValue
                            maxSize = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(Values)
                            ' The deciding test is maxSize > 0; a zero size marks the row as an
                            ' error.
                            If w >= 0 And maxSize > 0 Then
                                If ab And maxSize > 0 Then
                                    ' The end address is inclusive; a start of 0x1000 with an
                                    ' SRecordMaxSize of 0x200 gives x = 0x11FF.
                                    x = w + (maxSize - 1)

                                    binfilesstarts1 = New CalneZa.EvneZa.CalibraType
                                    ' ID is the 1-based position of the upload row, so both
                                    ' candidates built from one row share the same ID.
                                    binfilesstarts1.ID = iB + 1
                                    binfilesstarts1.Partenza = w
                                    binfilesstarts1.Arrivo = x
                                    binfilesstarts1.fbs = FillByteS
                                    binfilesstarts1.source = Localization.LocalizationService.GetLocalizedText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_ADDRESSSOURCE_MAXSIZE", Nothing)
                                    binfilesstarts1.Description = Description

                                    iBMax = iBMax + 1
                                    binfilesstarts.Add(binfilesstarts1)
                                End If
                                If ac Then
                                    ' This candidate uses the grid's num_bytes_descrittore instead
                                    ' of the row's size; a start of 0x1000 with 16 bytes ends at
                                    ' 0x100F. It is built only when ac is True and the row's size
                                    ' is above zero.
                                    x = w + (AppContext.AppState.GridStates(e).Base.num_bytes_descrittore - 1)
                                    binfilesstarts1 = New CalneZa.EvneZa.CalibraType
                                    binfilesstarts1.ID = iB + 1
                                    binfilesstarts1.Partenza = w
                                    binfilesstarts1.Arrivo = x
                                    binfilesstarts1.fbs = FillByteS
                                    binfilesstarts1.source = Localization.LocalizationService.GetLocalizedText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_ADDRESSSOURCE_DESCRIPTOR", Nothing)
                                    binfilesstarts1.Description = Description
                                    iBMax = iBMax + 1
                                    binfilesstarts.Add(binfilesstarts1)
                                End If
                            Else
                                DownloadDataError = True
                            End If

                        Else
                            DownloadDataError = True
                        End If

                    Next


                    If Not DownloadDataError Then
                        ' With exactly one candidate, or in silent mode, the first candidate is
                        ' taken without asking, so silent mode picks the first of several.
                        If binfilesstarts.Count = 1 Or AppConstants.VectorDisplayHost.SilentMode Then
                            s = binfilesstarts(0).ID
                            w = binfilesstarts(0).Partenza
                            x = binfilesstarts(0).Arrivo
                            ' The fill-byte text is parsed and stored into the Byte output y.
                            y = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(binfilesstarts(0).fbs)
                            risultato = True

                        Else

                            ' Otherwise every candidate is listed in a modal dialog and the user
                            ' picks one row.
                            Dim frmLista As New CalneZa.frmListaStringhePlain

                            CalneZa.EvneZa.Carico_lingua_form(AppConstants.VectorDisplayHost.LanguageFolder, AppContext.AppState.CurrentLanguage, frmLista, "frmListaStringhePlain", False)
                            frmLista.SearchVisible = False
                            frmLista.My_MultiSelectFlag = False
                            frmLista.My_RecordsCount = 0
                            frmLista.My_Record = Nothing
                            frmLista.My_List = New DataTable
                            frmLista.My_Rowfilter = ""


                            'nome colonne e tipo
                            frmLista.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ID", 3, Nothing))
                            frmLista.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Description", 10, Nothing))
                            frmLista.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Start", 10, Nothing))
                            frmLista.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("End", 10, Nothing))
                            frmLista.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Source", 10, Nothing))
                            frmLista.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("FillByte", 10, Nothing))


                            ' The caller's m becomes the dialog title.
                            frmLista.Text = m
                            Dim senzacopia As Boolean
                            Dim ik As Integer
                            'popolo la datatable
                            For ik = 0 To binfilesstarts.Count - 1
                                Dim dr As DataRow = frmLista.My_List.NewRow
                                dr("ID") = binfilesstarts(ik).ID
                                dr("Description") = binfilesstarts(ik).Description
                                ' Addresses are shown as "0x" hex text, and the chosen row's Start
                                ' and End are parsed back from that same text, so the display
                                ' format and the parsing below must stay compatible.
                                dr("Start") = "0x" & Hex(binfilesstarts(ik).Partenza)
                                dr("End") = "0x" & Hex(binfilesstarts(ik).Arrivo)
                                dr("FillByte") = binfilesstarts(ik).fbs
                                dr("Source") = binfilesstarts(ik).source
                                frmLista.My_List.Rows.Add(dr)
                            Next

                            'nome e visibilita!

                            If aa Then
                                ' The first dimension sets how many columns are shown: bound 2
                                ' gives ID, Description and Start, and bound 4 adds End and
                                ' Source. FillByte is never in this list, although it is still
                                ' read from the chosen row.
                                frmLista.My_ColumnNamesToShowInTheVariableList = New String(2, 1) {} 'vista short
                            Else
                                frmLista.My_ColumnNamesToShowInTheVariableList = New String(4, 1) {}
                            End If

                            frmLista.My_ColumnNamesToShowInTheVariableList(0, 0) = "ID"
                            frmLista.My_ColumnNamesToShowInTheVariableList(0, 1) = Localization.LocalizationService.GetLocalizedText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_ID", Nothing)

                            frmLista.My_ColumnNamesToShowInTheVariableList(1, 0) = "Description"
                            frmLista.My_ColumnNamesToShowInTheVariableList(1, 1) = Localization.LocalizationService.GetLocalizedText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_DESCRIPTION", Nothing)


                            frmLista.My_ColumnNamesToShowInTheVariableList(2, 0) = "Start"
                            frmLista.My_ColumnNamesToShowInTheVariableList(2, 1) = Localization.LocalizationService.GetLocalizedText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_STARTADDRESS", Nothing)

                            ' Entries 3 and 4 exist only in the long view, so they are filled only
                            ' when aa is False.
                            If Not aa Then
                                frmLista.My_ColumnNamesToShowInTheVariableList(3, 0) = "End"
                                frmLista.My_ColumnNamesToShowInTheVariableList(3, 1) = Localization.LocalizationService.GetLocalizedText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_ENDADDRESS", Nothing)
                                frmLista.My_ColumnNamesToShowInTheVariableList(4, 0) = "Source"
                                frmLista.My_ColumnNamesToShowInTheVariableList(4, 1) = Localization.LocalizationService.GetLocalizedText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_ADDRESSSOURCE", Nothing)
                            End If

                            frmLista.CaricaValori()

                            ' Refreshing is suspended while the modal dialog is open and the
                            ' previous setting is restored afterwards, so a caller that had
                            ' already suspended it keeps it suspended.
                            senzacopia = CalibrationRefreshService.DeviceViewController.RefreshSuspended
                            CalibrationRefreshService.DeviceViewController.RefreshSuspended = True
                            frmLista.ShowDialog(MainApp.AppShell.MainWindowHolder.frmMDI)
                            CalibrationRefreshService.DeviceViewController.RefreshSuspended = senzacopia
                            ' A missing record means the dialog was closed without a choice. z
                            ' reports this to the caller, while w and x may still hold values left
                            ' by the candidate loop.
                            If frmLista.My_Record Is Nothing Then
                                z = True
                                risultato = False
                                frmLista.Dispose()
                            Else
                                ' The chosen row's ID, Start, End and FillByte are parsed back
                                ' from the dialog's DataTable values into the outputs.
                                s = Val(frmLista.My_Record(0)("ID"))
                                w = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(frmLista.My_Record(0)("Start"))
                                x = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(frmLista.My_Record(0)("End"))
                                y = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(frmLista.My_Record(0)("FillByte"))

                                risultato = True
                                frmLista.Dispose()
                            End If
                        End If

                    End If
                End If
            End If
        End If

        ' The DataSet is disposed on every path, including read and validation failures.
        MemoryMapDS.Dispose()
        Return risultato
    End Function

End Module
End Namespace
