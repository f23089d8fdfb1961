' Opens a device display window from a window database file, which is either an EFITBaseNET table
' file with the .WDB extension or an XML DataSet file that may be encrypted. OpenDeviceWindow
' claims a FormStates slot and reads the window geometry, chart settings and flags. It refuses
' files that name unsupported devices. It then builds one CtrlWinClass per stored control,
' resolving each control's device database and asking the user for a replacement when that file is
' missing. The controls go into ControlCache under the slot index; then the window is created and
' laid out, sliders are bound to calibration data, and chart, logging and edit state are applied.
' Polling and MainWindowModule.IsUpdating are switched off during the load and restored at the
' shared exit label, which every later failure path reaches through GoTo.
Imports GallaNor
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports DorroLio
Imports System.Drawing.Printing
Imports TalvaLor
Imports System.IO

Imports System.Xml
Imports System.Text
Imports ECTSCLibrary
Imports MelriZaCommon
Imports ClientHelpers
Imports PotentiometerCalibration
Imports App.KnobControl
Imports MainWindow
Imports ApplicationRuntime
Imports CalibrationData
Imports DialogService
Imports ApplicationState
Imports AccessControl
Imports DisplayWorkspace

Namespace App.DeviceStatus
Partial Module CalibrationTools
    ''' <summary>
    ''' Returns the FormStates slot index of the new window, or -1 when the file is already open or
    ''' loading fails. databaseFile is replaced by its latest-version, upper-cased form before use,
    ''' so the title suffix and ultimo_dtb_aperto both get that form. containerType chooses the
    ''' window icon and is stored in the slot. startMaximized only reaches ApplyWindowBounds at the
    ''' end.
    ''' </summary>
    Public Function OpenDeviceWindow(ByVal databaseFile As String, ByVal isRealChild As Boolean, ByVal containerType As MelriZa.DisplayFormStateClass.CONTAINER_TYPE, ByVal title As String, Optional ByVal description As String = "", Optional ByVal startMaximized As Boolean = False) As Integer

        ' Chart and flag locals filled by the settings readers. chartMode, legendPreference and
        ' singleTrack are used only after the window exists, when the strip chart is created.
        ' chartSecondInterval and legendDockMode are copied into the slot right after loading.
        Dim chartMode As Short
        Dim legendPreference As Short
        Dim singleTrack As Boolean
        Dim chartSecondInterval As Integer
        Dim legendDockMode As Integer
        Dim openReadOnly As Boolean
        Dim logEnabled As Boolean
        Dim isFrozen As Boolean
        Dim hasUnsupported As Boolean
        Dim xmlLogEnabled As Boolean
        Dim isLocked As Boolean

        Dim conversionFormulasExist As Boolean
        ' Checked once. When the conversion formulas file is absent, any control whose third
        ' scaling stage is not the identity (gain 1, offset 0) gets AlignToDB forced to True later
        ' on.
        conversionFormulasExist = System.IO.File.Exists(EvneZa.Nome_File_Memorizzazione_ConversionFormulas())

        ' Default result. Every early exit, including the already-loaded case and all GoTo
        ' failures, leaves this -1; only the success path at the end overwrites it with winIndex.
        OpenDeviceWindow = -1
        Dim deviceBaseName As String
        deviceBaseName = ""

        Dim answer As MsgBoxResult
        Dim winTop As Integer
        Dim winLeft As Integer
        Dim winHeight As Integer
        Dim winWidth As Integer
        Dim controlId As Integer

        Dim smoothingLevel As Integer
        smoothingLevel = 0
        Dim Databasepath As String
        Dim DatabaseFileNameNoPath As String
        Dim DatabaseFileExtension As String
        Dim selectedDevicePath As String
        Databasepath = ""
        DatabaseFileNameNoPath = ""
        DatabaseFileExtension = ""
        selectedDevicePath = ""

        ' deviceAliases holds the distinct device base forms the file refers to and is used for
        ' the unsupported-device check. resolvedAliases records the user's replacements for
        ' missing device databases so each missing pair is asked about only once. usedDevices
        ' collects the distinct (complete path, base) pairs actually bound to controls.
        Dim deviceAliases As List(Of MelriZaCommonModule.NameValuePair)
        Dim resolvedAliases As List(Of MelriZaCommonModule.NameValuePair)
        Dim usedDevices As List(Of MelriZaCommonModule.NameValuePair)
        deviceAliases = New List(Of MelriZaCommonModule.NameValuePair)
        resolvedAliases = New List(Of MelriZaCommonModule.NameValuePair)
        usedDevices = New List(Of MelriZaCommonModule.NameValuePair)

        Dim dbPassword As String
        dbPassword = ""
        Dim firstDeviceBase As String
        Dim lastDevicePath As String
        Dim missingDeviceBase As String
        firstDeviceBase = ""
        lastDevicePath = ""
        missingDeviceBase = ""
        Dim controlKey As String
        Dim ctrl As CtrlWinClass
        Dim netColor As Color
        Dim inputStep As Integer

        Dim efiDb As EFITBaseNET

        Dim xmlData As DataSet

        Dim startTick As Long
        ' The timer is restarted before the XML file-lock wait, so this first reading only matters
        ' if that branch is never taken.
        startTick = My.Computer.Clock.TickCount

        ' Any currently active window is closed and hidden before the new one is prepared.
        If ActiveWindowProvider.ActiveWindow IsNot Nothing Then
            ActiveWindowProvider.CloseActiveWindow()
            ActiveWindowProvider.SetWindowVisible(False)
        End If
        ' Resolves to the latest version of the database and upper-cases it. The later checks
        ' compare the extension after ToUpper, so ".wdb" and ".WDB" take the same branch.
        databaseFile = GetLastVersionDb(databaseFile).ToUpper

        ' I comandi seguenti servono a ricavare i nomi utili dal nome completo del database (SENZA VERSIONE)
        dividi_nome_file(databaseFile, Databasepath, DatabaseFileNameNoPath, DatabaseFileExtension)
        ' A file that is already open is not loaded twice: its window is brought forward by file
        ' name and the function ends with -1. Polling and IsUpdating have not been touched yet, so
        ' leaving directly here needs no restore.
        If IsDatabaseFileLoaded(databaseFile) Then
            ActiveWindowProvider.ActivateWindow(DatabaseFileNameNoPath)
            Exit Function
        End If

        Dim windowIcon As Icon
        ' The icon is resolved before polling is paused and is handed to CreateWindowForm much
        ' later.
        windowIcon = GetContainerIcon(containerType, databaseFile, False, False)
        ResetUpdateState()
        Cursor.Current = Cursors.WaitCursor

        ' IsUpdating and PollingEnabled are saved and switched off for the whole load. The short
        ' pause and WaitForPendingWorker give any polling pass already running a chance to finish
        ' before the new slot is filled. The exit label puts both saved values back.
        Dim wasUpdating As Boolean
        wasUpdating = MainWindowModule.IsUpdating
        MainWindowModule.IsUpdating = False
        Dim wasPolling As Boolean
        wasPolling = AppContext.AppContext.PollingEnabled
        AppContext.AppContext.PollingEnabled = False
        msPause(10)
        PollingModule.WaitForPendingWorker()

        ' Set for the duration of the load and cleared again at the exit label.
        MelriZaCommonModule.IsDefaultLayout = True

        Dim dbPath As String
        Dim winIndex As Short

        dbPath = databaseFile
        ' The slot index is the key shared by FormStates, ControlCache and ItemControllers for
        ' this window.
        winIndex = AllocateDisplaySlot()

        efiDb = Nothing
        xmlData = Nothing
        ' Reads the frozen and log flags before anything else, for either format. On failure the
        ' slot is marked not loaded. An empty EFITBaseNET is created so that the .WDB cleanup at
        ' the exit label has an object to dispose.
        If ReadDeviceFlags(dbPath, isFrozen, logEnabled) = False Then
            MelriZaCommonModule.FormStates(winIndex).StatoDatiModificati = False
            MelriZaCommonModule.FormStates(winIndex).Loaded = False
            efiDb = New EFITBaseNET
            GoTo UscitaDalloAperturaDb
        End If

        ' Puts the slot into a known starting state before any control is read: counters at zero,
        ' the "fully loaded" flag off, no focused object, no data-modified mark, and a fresh empty
        ' dataset for the device properties that are loaded per control further down.
        MelriZaCommonModule.FormStates(winIndex).RealChild = isRealChild
        MelriZaCommonModule.FormStates(winIndex).Frozen = isFrozen
        MelriZaCommonModule.FormStates(winIndex).LogEnable = logEnabled

        MelriZaCommonModule.FormStates(winIndex).FormWineditorPrimoResize = True

        MelriZaCommonModule.FormStates(winIndex).OperationCounter = 0
        MelriZaCommonModule.FormStates(winIndex).OperationIndex = 0

        MelriZaCommonModule.FormStates(winIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False
        MelriZaCommonModule.FormStates(winIndex).Flag_disegna_puntini = False

        MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra = 0
        MelriZaCommonModule.FormStates(winIndex).CommIDListCount = 0

        MelriZaCommonModule.FormStates(winIndex).ContainerType = containerType
        MelriZaCommonModule.FormStates(winIndex).DatabaseName = UCase(DatabaseFileNameNoPath)
        ' The extension recorded in the slot is ".WDB" whether the file is a table database or
        ' XML.
        MelriZaCommonModule.FormStates(winIndex).DatabaseExtension = CStr(".WDB")

        MelriZaCommonModule.FormStates(winIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY

        MelriZaCommonModule.FormStates(winIndex).Oggetto_focusato = 0
        MelriZaCommonModule.FormStates(winIndex).ultimo_dtb_aperto = ""
        MelriZaCommonModule.FormStates(winIndex).stato_ultima_win_aperta = False
        MelriZaCommonModule.FormStates(winIndex).StatoDatiModificati = False

        MelriZaCommonModule.FormStates(winIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset = New DataSet
        MelriZaCommonModule.FormStates(winIndex).update_controllo_da_vettore_DbDeviceDiverso.FullPathDatabaseName = ""
        MelriZaCommonModule.FormStates(winIndex).Databasepath = Databasepath

        ' Table-database branch: the window is described by the WinCfgInfo and WinCfg tables of an
        ' EFITBaseNET file. The Else branch handles the XML format.
        If System.IO.Path.GetExtension(dbPath).ToUpper = ".WDB" Then
            efiDb = New EFITBaseNET
            ' If the file can't be opened, the slot is marked not loaded and the shared exit runs;
            ' the result stays -1.
            If EFIDbOpen(efiDb, dbPath, openReadOnly, dbPassword, False, False) = False Then
                MelriZaCommonModule.FormStates(winIndex).StatoDatiModificati = False
                MelriZaCommonModule.FormStates(winIndex).Loaded = False
                GoTo UscitaDalloAperturaDb
            End If

            ' The password left in dbPassword after opening is compared with the cleaned text of
            ' the first 100 bytes returned by cooler(). When they match, the window is treated as
            ' frozen no matter what ReadDeviceFlags reported.
            Dim coolerKey() As Byte
            coolerKey = cooler()

            If dbPassword = PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(coolerKey, 0, 100), False) Then
                isFrozen = True
                MelriZaCommonModule.FormStates(winIndex).Frozen = isFrozen
            End If

            ' WinCfgInfo holds window-level settings in its first record. An empty table gets one
            ' record seeded with Top 0, Left 0, Width 1000 and Height 1000, so the reads below
            ' always find a row.
            efiDb.EFIDtbSetActiveTable("WinCfgInfo", 0, False)
            If efiDb.EFIDtbTableRecordsCount = 0 Then
                efiDb.EFIDtbTableAddRecord(0)
                efiDb.EFIDtbTableRecordSet("Top") = "0"
                efiDb.EFIDtbTableRecordSet("Left") = "0"
                efiDb.EFIDtbTableRecordSet("Width") = "1000"
                efiDb.EFIDtbTableRecordSet("Height") = "1000"
            End If
            efiDb.EFIDtbTableRecordsMoveFirst()
            ' Val returns 0 for text that is not numeric, so a damaged geometry field gives 0
            ' instead of raising an error.
            winTop = CInt(Val(efiDb.EFIDtbTableRecordSet("Top")))
            winLeft = CInt(Val(efiDb.EFIDtbTableRecordSet("Left")))
            winWidth = CInt(Val(efiDb.EFIDtbTableRecordSet("Width")))
            winHeight = CInt(Val(efiDb.EFIDtbTableRecordSet("Height")))

            ' LogEnable is reset to False and then taken from the Loggable field. Older files
            ' without that field get it added and filled with the current value: CInt(False) is 0,
            ' Str gives " 0", and Trim stores "0".
            MelriZaCommonModule.FormStates(winIndex).LogEnable = False
            If efiDb.EFIDtbTableFieldExists("Loggable", 0) Then
                MelriZaCommonModule.FormStates(winIndex).LogEnable = CBool(efiDb.EFIDtbTableRecordSet("Loggable"))
            Else
                efiDb.EFIDtbTableAddField("Loggable", 1, 0)
                efiDb.EFIDtbTableRecordSet("Loggable") = Trim(Str(CInt(MelriZaCommonModule.FormStates(winIndex).LogEnable)))
            End If
            'Leggo il settaggio del chart dal database
            chartSecondInterval = 8
            ' Defaults of 8 seconds and dock mode 5 are set first; LoadStripChartSettings can
            ' overwrite them from the database.
            legendDockMode = 5
            LoadStripChartSettings(efiDb, winIndex, chartMode, legendPreference, singleTrack, chartSecondInterval, legendDockMode)

            ' A missing StripChartSmoothingLevel field is added with 0, so the file carries it
            ' from now on; the change is written by EFIDtbSave near the end.
            If efiDb.EFIDtbTableFieldExists("StripChartSmoothingLevel", 0) Then
                smoothingLevel = CInt(efiDb.EFIDtbTableRecordSet("StripChartSmoothingLevel"))
            Else
                smoothingLevel = 0
                efiDb.EFIDtbTableAddField("StripChartSmoothingLevel", 3, 0)
                efiDb.EFIDtbTableRecordSet("StripChartSmoothingLevel") = CStr(smoothingLevel)
            End If
        Else
            ' The flags are read again here into xmlLogEnabled, and the slot takes LogEnable
            ' straight from the file, unlike the .WDB branch which reads the Loggable field.
            If ReadDeviceFlags(dbPath, isFrozen, xmlLogEnabled) Then
                MelriZaCommonModule.FormStates(winIndex).Frozen = isFrozen
                MelriZaCommonModule.FormStates(winIndex).LogEnable = xmlLogEnabled
            Else
                MelriZaCommonModule.FormStates(winIndex).StatoDatiModificati = False
                MelriZaCommonModule.FormStates(winIndex).Loaded = False
                GoTo UscitaDalloAperturaDb
            End If

            ' The stream is opened only to find out whether the file can be read; the content
            ' itself is read with File.ReadAllText below. Every failure path closes the stream
            ' before jumping to the exit.
            Dim stream As FileStream
            stream = Nothing
            Try

                xmlData = New DataSet

                startTick = My.Computer.Clock.TickCount
                ' Calls TryOpenFileStream again and again while it returns True. If that lasts
                ' more than 5000 ticks, the file is logged as locked and loading stops.
                While TryOpenFileStream(dbPath, stream, FileMode.Open, FileAccess.Read)
                    If My.Computer.Clock.TickCount - startTick > 5000 Then
                        InstantErrorLog("Device XML read - Can't open stream - file is locked:" & dbPath, True)
                        MelriZaCommonModule.FormStates(winIndex).StatoDatiModificati = False
                        MelriZaCommonModule.FormStates(winIndex).Loaded = False
                        GoTo UscitaDalloAperturaDb
                    End If
                End While
                Try
                    ' Setting Position is a check that the stream is usable; if it throws, the
                    ' stream is closed and loading stops.
                    stream.Position = 0
                Catch positionEx As Exception
                    Try
                        stream.Close()
                    Catch closeEx As Exception
                        SuperDebugPrint("catch: " & closeEx.Message)
                        InstantErrorLog("Device XML read - can't close stream:" & dbPath, True)
                    End Try
                    MelriZaCommonModule.FormStates(winIndex).StatoDatiModificati = False
                    MelriZaCommonModule.FormStates(winIndex).Loaded = False
                    GoTo UscitaDalloAperturaDb
                End Try

                Dim xmlText As String
                xmlText = ""

                ' Frozen files are decrypted with the same cleaned key text used for the password
                ' check above. Files that are not frozen are read as UTF-8. Either way the whole
                ' file is loaded into memory at once.
                If isFrozen = True Then
                    Dim decryptKey() As Byte
                    decryptKey = cooler()
                    xmlText = File.ReadAllText(dbPath) ' Singoli database molto piccoli (1K)
                    xmlText = StringCipher.DecryptUTF8(xmlText, PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(decryptKey, 0, 100), False))
                Else
                    xmlText = File.ReadAllText(dbPath, Encoding.UTF8) ' Singoli database molto piccoli (1K)
                End If

                Dim xmlDoc As XmlDocument
                xmlDoc = New XmlDocument()
                Try
                    ' Malformed text, including text that failed to decrypt into valid XML, ends
                    ' the load here with a log entry.
                    xmlDoc.LoadXml(xmlText)
                Catch loadEx As Exception
                    SuperDebugPrint("catch: " & loadEx.Message)
                    InstantErrorLog("Device XML read - LoadXml - Can't read db:" & dbPath, True)
                    Try
                        stream.Close()
                    Catch closeEx As Exception
                        SuperDebugPrint("catch: " & closeEx.Message)
                        InstantErrorLog("Device XML read - can't close stream:" & dbPath, True)
                    End Try
                    MelriZaCommonModule.FormStates(winIndex).StatoDatiModificati = False
                    MelriZaCommonModule.FormStates(winIndex).Loaded = False
                    GoTo UscitaDalloAperturaDb
                End Try
                Try
                    ' The parsed document fills the DataSet through an XmlNodeReader. A failure
                    ' drops xmlData, closes the stream and stops. On success the stream is closed
                    ' straight away because it is no longer needed.
                    xmlData.ReadXml(New XmlNodeReader(xmlDoc))
                    Try
                        stream.Close()
                    Catch closeEx As Exception
                        SuperDebugPrint("catch: " & closeEx.Message)
                        InstantErrorLog("Device XML read - can't close stream:" & dbPath, True)
                    End Try
                Catch readEx As Exception
                    xmlData = Nothing
                    SuperDebugPrint("catch: " & readEx.Message)
                    InstantErrorLog("Device XML read - Can't read device db - cripto - serflag=false  (funzione readXML):" & dbPath, True)
                    Try
                        stream.Close()
                    Catch closeEx As Exception
                        SuperDebugPrint("catch: " & closeEx.Message)
                        InstantErrorLog("Device XML read - can't close stream:" & dbPath, True)
                    End Try
                    MelriZaCommonModule.FormStates(winIndex).StatoDatiModificati = False
                    MelriZaCommonModule.FormStates(winIndex).Loaded = False
                    GoTo UscitaDalloAperturaDb
                End Try

            Catch ex As Exception
                If stream IsNot Nothing Then stream.Close()
                MelriZaCommonModule.FormStates(winIndex).StatoDatiModificati = False
                MelriZaCommonModule.FormStates(winIndex).Loaded = False
                GoTo UscitaDalloAperturaDb
            End Try

            'Leggo il settaggio del chart dal database
            winTop = CInt(xmlData.Tables("Main").Rows(0).Item("Top")) * AppContext.AppContext.ScaleY
            winLeft = CInt(xmlData.Tables("Main").Rows(0).Item("Left")) * AppContext.AppContext.ScaleX
            winWidth = CInt(xmlData.Tables("Main").Rows(0).Item("Width")) * AppContext.AppContext.ScaleX
            winHeight = CInt(xmlData.Tables("Main").Rows(0).Item("Height")) * AppContext.AppContext.ScaleY
            ReadStripChartSettingsFromDataSet(xmlData, winIndex, chartMode, legendPreference, singleTrack, chartSecondInterval, legendDockMode, smoothingLevel)
            ' The SmoothingLevel column of the Main row replaces whatever the chart-settings
            ' reader put into smoothingLevel.
            smoothingLevel = CInt(xmlData.Tables("Main").Rows(0).Item("SmoothingLevel"))
        End If

        ' Only chart modes 0, 1 and 3 are accepted; anything else, for example 2, becomes 0. A
        ' strip chart is created later only for mode 1.
        If chartMode <> 0 AndAlso chartMode <> 1 AndAlso chartMode <> 3 Then
            chartMode = 0
        End If
        ' Intervals outside 2..256 are ignored and leave the slot's ChartSecondInterval as it was.
        ' For example, 300 is not stored, while 8 is.
        If chartSecondInterval >= 2 And chartSecondInterval <= 256 Then
            MelriZaCommonModule.FormStates(winIndex).ChartSecondInterval = chartSecondInterval
        End If
        MelriZaCommonModule.FormStates(winIndex).ChartLegendDockMode = legendDockMode

        ' Smoothing is clamped to 0..10 before it reaches the slot and each control: -3 becomes 0
        ' and 14 becomes 10.
        If smoothingLevel < 0 Then smoothingLevel = 0
        If smoothingLevel > 10 Then smoothingLevel = 10
        MelriZaCommonModule.FormStates(winIndex).SmoothingLevel = smoothingLevel

        Dim addedColumns As List(Of String)
        addedColumns = New List(Of String)
        ' EnsureGraphColumns may add missing columns to WinCfg and lists their names in
        ' addedColumns. The table is made active again after a change, so the record loops below
        ' run on WinCfg. A newly added "BitIndex" column changes how BitIndex is read later.
        If System.IO.Path.GetExtension(dbPath).ToUpper = ".WDB" Then
            efiDb.EFIDtbSetActiveTable("WinCfg", 0, False)
            If (EnsureGraphColumns(efiDb, addedColumns)) Then
                efiDb.EFIDtbSetActiveTable("WinCfg", 0, False)
            End If
        End If

        Dim unsupportedDevices As List(Of String)
        unsupportedDevices = New List(Of String)
        ' First pass over the control records, done only to collect device names. Text controls
        ' (type 1) have no device. Every other record's DBName is resolved to a base form, and
        ' each distinct base (compared trimmed and upper-cased) is added once to deviceAliases,
        ' with the file name without extension as its Description.
        If System.IO.Path.GetExtension(dbPath).ToUpper = ".WDB" Then
            If efiDb.EFIDtbTableRecordsCount > 0 Then
                efiDb.EFIDtbTableRecordsMoveFirst()

                While Not efiDb.EFIDtbTableRecordsEof
                    Dim controlType As Short
                    controlType = CShort(efiDb.EFIDtbTableRecordSet("ControlType"))

                    If controlType <> 1 Then
                        Dim recordDbName As String
                        Dim recordDevice As String
                        recordDbName = efiDb.EFIDtbTableRecordSet("DBName")

                        recordDevice = AppContext.AppContext.DeviceCatalog.Xmlforce(UCase(ResolveDevicePath(recordDbName)))

                        Dim recordBase As String
                        Dim recordComplete As String
                        Dim recordDescription As String
                        recordBase = ""
                        recordComplete = ""
                        recordDescription = ""
                        AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(recordDevice, recordBase, recordComplete, recordDescription)

                        Dim FileNameNoExt As String
                        FileNameNoExt = Path.GetFileNameWithoutExtension(recordBase)

                        Dim aliasFound As Boolean
                        aliasFound = False

                        For Each knownAlias As MelriZaCommonModule.NameValuePair In deviceAliases
                            If Trim(UCase(knownAlias.Value)) = Trim(recordBase.ToUpper) Then
                                aliasFound = True
                                Exit For
                            End If
                        Next

                        If aliasFound = False Then

                            Dim newAlias As MelriZaCommonModule.NameValuePair

                            newAlias.Value = recordBase.ToUpper

                            newAlias.Description = FileNameNoExt
                            newAlias.Key = ""

                            deviceAliases.Add(newAlias)
                        End If
                    End If

                    efiDb.EFIDtbTableRecordsMoveNext()
                End While

            End If
        Else

            ' XML equivalent of the pass above: the distinct DeviceName values are gathered from
            ' the Value, MemoryView, Led, Slider and Gauge tables, then each is resolved to its
            ' base form and deduplicated into deviceAliases in the same way.
            Dim deviceNames As List(Of String)
            deviceNames = New List(Of String)

            For Each valueRow As DataRow In xmlData.Tables("Value").Rows
                If Not deviceNames.Contains(CStr(valueRow("DeviceName"))) Then
                    deviceNames.Add(CStr(valueRow("DeviceName")))
                End If
            Next

            For Each memoryRow As DataRow In xmlData.Tables("MemoryView").Rows
                If Not deviceNames.Contains(CStr(memoryRow("DeviceName"))) Then
                    deviceNames.Add(CStr(memoryRow("DeviceName")))
                End If
            Next

            For Each ledRow As DataRow In xmlData.Tables("Led").Rows
                If Not deviceNames.Contains(CStr(ledRow("DeviceName"))) Then
                    deviceNames.Add(CStr(ledRow("DeviceName")))
                End If
            Next

            For Each sliderRow As DataRow In xmlData.Tables("Slider").Rows
                If Not deviceNames.Contains(CStr(sliderRow("DeviceName"))) Then
                    deviceNames.Add(CStr(sliderRow("DeviceName")))
                End If
            Next

            For Each gaugeRow As DataRow In xmlData.Tables("Gauge").Rows
                If Not deviceNames.Contains(CStr(gaugeRow("DeviceName"))) Then
                    deviceNames.Add(CStr(gaugeRow("DeviceName")))
                End If
            Next


            For Each deviceName As String In deviceNames
                Dim nameBase As String
                Dim nameComplete As String
                Dim nameDescription As String
                nameBase = ""
                nameComplete = ""
                nameDescription = ""
                AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(deviceName, nameBase, nameComplete, nameDescription)

                Dim FileNameNoExt As String
                FileNameNoExt = Path.GetFileNameWithoutExtension(nameBase)

                Dim aliasFound As Boolean
                aliasFound = False

                For Each knownAlias As MelriZaCommonModule.NameValuePair In deviceAliases
                    If Trim(UCase(knownAlias.Value)) = Trim(nameBase.ToUpper) Then
                        aliasFound = True
                        Exit For
                    End If
                Next

                If aliasFound = False Then

                    Dim newAlias As MelriZaCommonModule.NameValuePair

                    newAlias.Value = nameBase.ToUpper

                    newAlias.Description = FileNameNoExt
                    newAlias.Key = ""

                    deviceAliases.Add(newAlias)
                End If
            Next

        End If

        Dim devicesTable As DataTable
        devicesTable = New DataTable
        ' The device catalog table, expanded with multi-device entries, is searched once per
        ' alias. The first row with ChildrenCount of 0 or more whose DeviceName matches the alias
        ' Description, ignoring case, decides the result. If that row is flagged Unsupported, the
        ' name is recorded once; either way the search for that alias stops at the first match.
        devicesTable = AppContext.AppContext.DeviceCatalog.ExpandWithMultiDevice(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices"))
        For Each deviceAlias As MelriZaCommonModule.NameValuePair In deviceAliases
            For rowIndex As Integer = 0 To devicesTable.Rows.Count - 1
                If CInt(devicesTable.Rows(rowIndex).Item("ChildrenCount")) >= 0 Then
                    If CStr(devicesTable.Rows(rowIndex).Item("DeviceName")).ToUpper = deviceAlias.Description.ToUpper Then
                        If CBool(devicesTable.Rows(rowIndex).Item("Unsupported")) Then
                            hasUnsupported = True
                            If Not (unsupportedDevices.Contains(deviceAlias.Description)) Then
                                unsupportedDevices.Add(deviceAlias.Description)
                            End If
                        End If
                        Exit For
                    End If
                End If
            Next
        Next

        ' Any unsupported device stops the whole load after message 147 lists the collected names,
        ' so no control is built and no window is created.
        If hasUnsupported = True Then
            Dim unsupportedArgs() As String
            unsupportedArgs = unsupportedDevices.ToArray

            MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 147, unsupportedArgs)

            MelriZaCommonModule.FormStates(winIndex).StatoDatiModificati = False
            MelriZaCommonModule.FormStates(winIndex).Loaded = False
            GoTo UscitaDalloAperturaDb
        End If

        ' Records which optional WinCfg fields the file already has. The flags start True and only
        ' the .WDB branch can clear them. The six fields added here get default values written per
        ' record in the loop below. The four gauge fields are only checked, not added.
        Dim hasMinimumSamplingInterval As Boolean
        Dim hasSamplingType As Boolean
        Dim hasLedSize As Boolean
        Dim hasGaugeDivider As Boolean
        Dim hasGaugeDelay As Boolean
        Dim hasGaugeMajor As Boolean
        Dim hasGauge As Boolean
        Dim hasCommandSize As Boolean
        Dim hasCommandHue As Boolean
        Dim hasAlignToDB As Boolean
        hasMinimumSamplingInterval = True
        hasSamplingType = True
        hasLedSize = True
        hasGaugeDivider = True
        hasGaugeDelay = True
        hasGaugeMajor = True
        hasGauge = True
        hasCommandSize = True
        hasCommandHue = True
        hasAlignToDB = True
        If System.IO.Path.GetExtension(dbPath).ToUpper = ".WDB" Then
            If Not (efiDb.EFIDtbTableFieldExists("MinimumSamplingInterval", 0)) Then
                efiDb.EFIDtbTableAddField("MinimumSamplingInterval", 7, 0)
                hasMinimumSamplingInterval = False
            End If
            If Not (efiDb.EFIDtbTableFieldExists("SamplingType", 0)) Then
                efiDb.EFIDtbTableAddField("SamplingType", 4, 0)
                hasSamplingType = False
            End If
            If Not (efiDb.EFIDtbTableFieldExists("LedSize", 0)) Then
                efiDb.EFIDtbTableAddField("LedSize", 4, 0)
                hasLedSize = False
            End If

            If Not (efiDb.EFIDtbTableFieldExists("CommandSize", 0)) Then
                efiDb.EFIDtbTableAddField("CommandSize", 4, 0)
                hasCommandSize = False
            End If
            If Not (efiDb.EFIDtbTableFieldExists("CommandHue", 0)) Then
                efiDb.EFIDtbTableAddField("CommandHue", 4, 0)
                hasCommandHue = False
            End If
            If Not (efiDb.EFIDtbTableFieldExists("AlignToDB", 0)) Then
                efiDb.EFIDtbTableAddField("AlignToDB", 1, 0)
                hasAlignToDB = False
            End If

            If Not (efiDb.EFIDtbTableFieldExists("GaugeDivider", 0)) Then
                hasGaugeDivider = False
            End If

            If Not (efiDb.EFIDtbTableFieldExists("GaugeDelay", 0)) Then
                hasGaugeDelay = False
            End If

            If Not (efiDb.EFIDtbTableFieldExists("GaugeMajor", 0)) Then
                hasGaugeMajor = False
            End If

            If Not (efiDb.EFIDtbTableFieldExists("Gauge", 0)) Then
                hasGauge = False
            End If

        End If

        '/////// CARICO I VARI RECORDSET PER VARI CONTROLLI PRESENTI NEL DATABASE

        Dim controls As New Dictionary(Of Integer, CtrlWinClass)

        ' Main .WDB loop: one CtrlWinClass is built per record of control type 1, 2, 4, 5, 6, 11
        ' or 13. Records of any other type are skipped but the cursor still moves on, so the loop
        ' always ends at Eof.
        If System.IO.Path.GetExtension(dbPath).ToUpper = ".WDB" Then

            If efiDb.EFIDtbTableRecordsCount > 0 Then
                efiDb.EFIDtbTableRecordsMoveFirst()

                Do While Not efiDb.EFIDtbTableRecordsEof
                    Dim ctrlType As Short
                    ctrlType = CShort(efiDb.EFIDtbTableRecordSet("ControlType"))
                    Select Case ctrlType
                        Case 1, 2, 4, 5, 6, 11, 13

                            ' The record ID becomes both the dictionary key in controls and,
                            ' combined with the slot, the control's collection key. Two records
                            ' with the same ID would make controls.Add throw.
                            controlId = CShort(Val(efiDb.EFIDtbTableRecordSet("ID")))
                            controlKey = BuildTimestampedId(winIndex, controlId)
                            ctrl = New CtrlWinClass With {.MyKeyInCollection = controlKey, .windowindex = winIndex, .tipo = ctrlType}

                            If ctrl.tipo = 6 Then
                                ctrl.LastF4ValorePotComeStringa_ING = "NONE"
                            End If
                            ctrl.ID = controlId

                            ' Provisional write order; it is replaced by the ControlTag field
                            ' further down.
                            ctrl.OrdineScritturaPerLogStoreEChart = controlId

                            ' Aggiungo i parametri relativi al database di continuo
                            ctrl.SmoothingLevel = smoothingLevel

                            ctrl.VarAddressAndSize.VarSource.StaticTableIndex = CInt(efiDb.EFIDtbTableRecordSet("TabAdr"))

                            ' canAddress is used only in the missing-device message and in
                            ' CurrentConfig. A CanAdr value that doesn't fit a Byte, for example
                            ' 300, or that is not numeric, is logged and leaves 0.
                            Dim canAddress As Byte
                            canAddress = 0
                            Try
                                canAddress = CByte(efiDb.EFIDtbTableRecordSet("CanAdr"))
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)

                            End Try

                            Dim ctrlDevice As String
                            ctrlDevice = AppContext.AppContext.DeviceCatalog.Xmlforce(UCase(ResolveDevicePath(efiDb.EFIDtbTableRecordSet("DBName"))))

                            Dim dbBase As String
                            Dim dbComplete As String
                            Dim dbDescription As String
                            dbBase = ""
                            dbComplete = ""
                            dbDescription = ""

                            ' Text controls skip the device lookup, so DbMis_set gets empty
                            ' strings and their base is cleared again just below.
                            If ctrl.tipo <> 1 Then
                                AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(ctrlDevice, dbBase, dbComplete, dbDescription)
                            End If

                            ctrl.DbMis_set(dbBase, dbComplete, dbDescription)

                            If ctrl.tipo <> 1 Then
                                ' Remembers the base of the first control that has a device; it is
                                ' overwritten whenever device properties are loaded further down.
                                If firstDeviceBase = "" Then
                                    firstDeviceBase = ctrl.DbMisBasePuro_get()
                                End If
                            End If

                            Select Case ctrl.tipo
                                Case 1
                                    ctrl.DbMisBasePuro_set("")
                                Case Else
                                    ' The control's device database file is missing. A replacement
                                    ' already chosen for the same complete path and base is reused
                                    ' from resolvedAliases. Otherwise the user is asked, with
                                    ' message 18, whether to pick one.
                                    If System.IO.File.Exists(AppContext.AppContext.DeviceCatalog.CleanMultiDeviceSuffix(ctrl.DbMisCompleto_get())) = False Then

                                        ' Il database del device non esiste: cerco un alias gia' risolto
                                        missingDeviceBase = ctrl.DbMisBasePuro_get()
                                        selectedDevicePath = ""

                                        For Each resolvedAlias As MelriZaCommonModule.NameValuePair In resolvedAliases
                                            If Trim(UCase(resolvedAlias.Key)) = Trim(UCase(ctrl.DbMisCompleto_get())) And resolvedAlias.Description = missingDeviceBase Then
                                                selectedDevicePath = UCase(resolvedAlias.Value)
                                                Exit For
                                            End If
                                        Next

                                        If selectedDevicePath = "" Then
                                            Dim messageArgs() As String

                                            messageArgs = {"[" & ctrl.DbMisCompleto_get() & " - EDI ID =" & Trim(CStr(canAddress)) & "]"}
                                            answer = MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.YesNo, 18, messageArgs)

                                            ' On Yes, CurrentConfig is prepared for the channel
                                            ' dialog. ChannelDialogMode is switched on around the
                                            ' modal dialog and restored afterwards. The chosen
                                            ' device is read back from
                                            ' InternalDescriptorENIDAndSuchlike and turned into a
                                            ' full path.
                                            If answer = MsgBoxResult.Yes Then
                                                MelriZaCommonModule.CurrentConfig.ProvenienzaDbDevice = ""
                                                MelriZaCommonModule.CurrentConfig.ResultCode = 0
                                                MelriZaCommonModule.CurrentConfig.BaseDb = missingDeviceBase
                                                MelriZaCommonModule.CurrentConfig.EDIID = canAddress
                                                MelriZaCommonModule.CurrentConfig.DevName = ""
                                                MelriZaCommonModule.CurrentConfig.IDTableName = ""
                                                MelriZaCommonModule.CurrentConfig.InternalDescriptorENIDAndSuchlike = ""
                                                MelriZaCommonModule.CurrentConfig.DbMultiDevice = False
                                                MelriZaCommonModule.CurrentConfig.SettedViaProgram = False
                                                MelriZaCommonModule.CurrentConfig.TableLabel = "Channels"
                                                MelriZaCommonModule.CurrentConfig.ControlloPuntaStatico = ctrl.tipo = 6
                                                Dim previousDialogMode As Boolean
                                                previousDialogMode = AppContext.AppContext.ChannelDialogMode
                                                AppContext.AppContext.ChannelDialogMode = True
                                                MelriZaCommonModule.DeviceChannelWindowIndex = winIndex

                                                My.Forms.frmDeviceChannel.ShowDialog(My.Forms.frmMDI)

                                                ' Dopo la chiusura del dialog i risultati sono nella configurazione corrente
                                                AppContext.AppContext.ChannelDialogMode = previousDialogMode
                                                MelriZaCommonModule.CurrentConfig.BaseDb = ""
                                                MelriZaCommonModule.CurrentConfig.EDIID = canAddress
                                                selectedDevicePath = AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(MelriZaCommonModule.CurrentConfig.InternalDescriptorENIDAndSuchlike)
                                                ' A replacement that exists marks the window as
                                                ' modified, is remembered in resolvedAliases for
                                                ' later controls, and has its properties loaded into
                                                ' the slot's dataset. A replacement that does not
                                                ' exist, or a No answer, leaves selectedDevicePath
                                                ' empty.
                                                If System.IO.File.Exists(AppContext.AppContext.DeviceCatalog.CleanMultiDeviceSuffix(selectedDevicePath)) Then

                                                    MelriZaCommonModule.FormStates(winIndex).StatoDatiModificati = True

                                                    selectedDevicePath = Trim(UCase(selectedDevicePath))

                                                    Dim newResolved As MelriZaCommonModule.NameValuePair
                                                    ' This entry is stored for the lookup above. Key is
                                                    ' the upper-cased missing complete path, Value is the
                                                    ' chosen path and Description is the missing base.
                                                    newResolved.Key = UCase(ctrl.DbMisCompleto_get())
                                                    newResolved.Value = UCase(selectedDevicePath)
                                                    newResolved.Description = missingDeviceBase
                                                    resolvedAliases.Add(newResolved)

                                                    If MelriZaCommonModule.FormStates(winIndex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, selectedDevicePath, AppContext.AppContext.DeviceCatalog) Then
                                                        Dim selectedLocked As Boolean
                                                        selectedLocked = False
                                                        DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, selectedLocked, True, True, MelriZaCommonModule.FormStates(winIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, MelriZaCommonModule.FormStates(winIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, selectedDevicePath, deviceBaseName)
                                                    End If

                                                Else
                                                    selectedDevicePath = ""
                                                End If
                                            Else
                                                selectedDevicePath = ""
                                            End If

                                        End If
                                        ' Without a usable device the load stops.
                                        ' RequestCalibrationIfConfigured is still called for every
                                        ' control built so far. Because ControlCache.Add is
                                        ' skipped, those controls never reach a window.
                                        If System.IO.File.Exists(AppContext.AppContext.DeviceCatalog.CleanMultiDeviceSuffix(selectedDevicePath)) = False Then
                                            For Each loadedCtrl As CtrlWinClass In controls.Values
                                                RequestCalibrationIfConfigured(loadedCtrl)
                                            Next
                                            MelriZaCommonModule.FormStates(winIndex).StatoDatiModificati = False
                                            MelriZaCommonModule.FormStates(winIndex).Loaded = False
                                            GoTo UscitaDalloAperturaDb
                                        End If

                                        Dim newBase As String
                                        Dim newComplete As String
                                        Dim newDescription As String
                                        newBase = ""
                                        newComplete = ""
                                        newDescription = ""
                                        AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(UCase(selectedDevicePath), newBase, newComplete, newDescription)
                                        ' The control keeps its original base form but takes the
                                        ' complete path and description of the replacement. Its
                                        ' properties are then loaded, and firstDeviceBase follows
                                        ' deviceBaseName.
                                        ctrl.DbMis_set(dbBase, newComplete, newDescription)

                                        If MelriZaCommonModule.FormStates(winIndex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, ctrl.DbMisCompleto_get(), AppContext.AppContext.DeviceCatalog) Then
                                            Dim newLocked As Boolean
                                            newLocked = False
                                            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, newLocked, True, True, MelriZaCommonModule.FormStates(winIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, MelriZaCommonModule.FormStates(winIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, ctrl.DbMisCompleto_get(), deviceBaseName)
                                            firstDeviceBase = deviceBaseName

                                        End If
                                    Else

                                        ' Device properties are reloaded only when the complete
                                        ' path differs from the previous control's. For example,
                                        ' three consecutive controls on the same device cause one
                                        ' setCurrentDtb call; a fourth on another device causes a
                                        ' second.
                                        If UCase(ctrl.DbMisCompleto_get()) <> lastDevicePath Then
                                            If MelriZaCommonModule.FormStates(winIndex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, ctrl.DbMisCompleto_get(), AppContext.AppContext.DeviceCatalog) Then
                                                Dim currentLocked As Boolean

                                                currentLocked = False

                                                deviceBaseName = ctrl.DbMisBasePuro_get()

                                                DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, currentLocked, True, True, MelriZaCommonModule.FormStates(winIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, MelriZaCommonModule.FormStates(winIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, ctrl.DbMisCompleto_get(), deviceBaseName)
                                                firstDeviceBase = deviceBaseName
                                            End If
                                            lastDevicePath = UCase(ctrl.DbMisCompleto_get())
                                        End If
                                    End If
                                    ' Every control with a device takes deviceBaseName as its pure
                                    ' base. That is the value from the last properties load, so
                                    ' consecutive controls on the same path share it.
                                    ctrl.DbMisBasePuro_set(deviceBaseName)
                            End Select

                            ' Each distinct (complete path, base) pair whose file exists is
                            ' recorded once in usedDevices; matching trims and upper-cases the
                            ' path.
                            If System.IO.File.Exists(AppContext.AppContext.DeviceCatalog.CleanMultiDeviceSuffix(ctrl.DbMisCompleto_get())) Then
                                Dim usedFound As Boolean
                                usedFound = False

                                For Each usedDevice As MelriZaCommonModule.NameValuePair In usedDevices
                                    If Trim(UCase(usedDevice.Value)) = Trim(UCase(ctrl.DbMisCompleto_get())) And usedDevice.Description = ctrl.DbMisBasePuro_get() Then
                                        usedFound = True
                                        Exit For
                                    End If
                                Next

                                If usedFound = False Then
                                    Dim newUsed As MelriZaCommonModule.NameValuePair
                                    newUsed.Value = Trim(UCase(ctrl.DbMisCompleto_get()))
                                    newUsed.Description = ctrl.DbMisBasePuro_get()
                                    newUsed.Key = ""
                                    usedDevices.Add(newUsed)
                                End If
                            End If

                            If hasAlignToDB = True Then
                                ctrl.AlignToDB = CBool(efiDb.EFIDtbTableRecordSet("AlignToDB"))
                            Else
                                ctrl.AlignToDB = False
                            End If
                            ' ControlTag sets the order used for log storage and the chart,
                            ' replacing the ID set earlier.
                            ctrl.OrdineScritturaPerLogStoreEChart = CShort(Val(efiDb.EFIDtbTableRecordSet("ControlTag")))
                            '--- carica coordinate controllo
                            Dim posX As Integer
                            Dim posY As Integer
                            ' Stored coordinates are divided by the scale factors, snapped by the
                            ' two snapping helpers, and multiplied back. Controls therefore land
                            ' on the snapped grid at the current scale.
                            posX = CInt(CDbl(efiDb.EFIDtbTableRecordSet("ControlPosX")) / AppContext.AppContext.ScaleX)
                            posY = CInt(CDbl(efiDb.EFIDtbTableRecordSet("ControlPosY")) / AppContext.AppContext.ScaleY)
                            posX = SnapToNearestEightMultiple(posX)
                            posY = SnapToNearestEightValue(posY)

                            ctrl.posx = posX * AppContext.AppContext.ScaleX
                            ctrl.posy = posY * AppContext.AppContext.ScaleY
                            ctrl.CustomTitle = efiDb.EFIDtbTableRecordSet("ControlText1") ' Titolo
                            ctrl.CustomAuxiliaryText = efiDb.EFIDtbTableRecordSet("ControlText2") ' Testo ausiliario

                            ' Each stored colour integer is converted to a .NET Color and back, so
                            ' the control keeps the integer form produced by GetIntColorFromNET
                            ' and not the raw stored value.
                            ctrl.CustomValueBackcolor = CInt(Val(efiDb.EFIDtbTableRecordSet("ControlBackColor"))) ' Back-color  Valore
                            netColor = GetNETColorFromInt(ctrl.CustomValueBackcolor)
                            ctrl.CustomValueBackcolor = GetIntColorFromNET(netColor)
                            ctrl.CustomValueForecolor = CInt(Val(efiDb.EFIDtbTableRecordSet("ControlForeColor"))) ' ForeColor Testo Valore
                            netColor = GetNETColorFromInt(ctrl.CustomValueForecolor)
                            ctrl.CustomValueForecolor = GetIntColorFromNET(netColor)
                            Dim fontName As String
                            Dim fontSize As Single
                            Dim fontBold As Boolean
                            Dim fontStrike As Boolean
                            Dim fontItalic As Boolean
                            Dim fontUnderline As Boolean
                            fontName = efiDb.EFIDtbTableRecordSet("ControlFontName") ' FontName Testo Valore
                            ' The default font size is used unless the stored size is greater than
                            ' zero; a stored 0 or negative value keeps the default.
                            fontSize = MelriZaCommonModule.DefaultFont.Size ' FontSize Testo Valore
                            If CSng(Val(efiDb.EFIDtbTableRecordSet("ControlFontSize"))) > 0 Then
                                fontSize = CSng(Val(efiDb.EFIDtbTableRecordSet("ControlFontSize"))) ' FontSize Testo Valore
                            End If
                            fontBold = CBool(efiDb.EFIDtbTableRecordSet("ControlFontBold"))
                            fontStrike = CBool(efiDb.EFIDtbTableRecordSet("ControlFontStrike"))
                            fontItalic = CBool(efiDb.EFIDtbTableRecordSet("ControlFontItalic"))
                            fontUnderline = CBool(efiDb.EFIDtbTableRecordSet("ControlFontUnderline"))
                            Dim fontStyleValue As FontStyle
                            fontStyleValue = Nothing
                            fontStyleValue = FontStyle.Regular
                            If fontBold Then
                                fontStyleValue = fontStyleValue Or FontStyle.Bold
                            End If
                            If fontItalic Then
                                fontStyleValue = fontStyleValue Or FontStyle.Italic
                            End If
                            If fontStrike Then
                                fontStyleValue = fontStyleValue Or FontStyle.Strikeout
                            End If
                            If fontUnderline Then
                                fontStyleValue = fontStyleValue Or FontStyle.Underline
                            End If

                            ctrl.Fonte = New Font(fontName, fontSize, fontStyleValue)

                            ' A negative ControlMax leaves the address in its initialized state; 0
                            ' or more is set as the absolute address.
                            Dim maxAddress As Long
                            maxAddress = CLng(Val(efiDb.EFIDtbTableRecordSet("ControlMax"))) ' IDVar
                            Dim CommandIngresso As New AddressS
                            CommandIngresso.Initialize()
                            If maxAddress < 0 Then
                                CommandIngresso.Initialize()
                            Else
                                CommandIngresso.SetAddress(CULng(maxAddress))
                            End If
                            ctrl.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible) = CommandIngresso

                            ' Memory value (11) and memory view (13) controls take their size as
                            ' the larger of ControlMin and ControlAlarm; every other type gets
                            ' size 0.
                            Select Case ctrl.tipo
                                Case 11, 13
                                    ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = MaxOfInt(CInt(Val(efiDb.EFIDtbTableRecordSet("ControlMin"))), CInt(Val(efiDb.EFIDtbTableRecordSet("ControlAlarm"))))
                                Case Else
                                    ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = 0
                            End Select

                            ctrl.EsponenteBase2NByteMemDumpRiga = CInt(Val(efiDb.EFIDtbTableRecordSet("ControlWarning")))

                            inputStep = CInt(Val(efiDb.EFIDtbTableRecordSet("ControlStep"))) ' Input step
                            ctrl.PotSliderOrientation = CShort(Val(efiDb.EFIDtbTableRecordSet("ControlGaugeType")))

                            ctrl.CtrlAggiornabile = True ' DA AGGIORNARE

                            ctrl.CustomTitlePosition = CShort(Val(efiDb.EFIDtbTableRecordSet("ControlPosTxt1"))) ' Posizione Testo 1
                            ctrl.CustomAuxiliaryTextPosition = CShort(Val(efiDb.EFIDtbTableRecordSet("ControlPosTxt2"))) ' Posizione Testo 2
                            ctrl.LarghezzaTesto1 = CInt(Val(efiDb.EFIDtbTableRecordSet("ControlWidthTxt1")))
                            ctrl.LarghezzaTesto2 = CInt(Val(efiDb.EFIDtbTableRecordSet("ControlWidthTxt2")))
                            ctrl.LarghezzaTestoV = CInt(Val(efiDb.EFIDtbTableRecordSet("ControlWidthTxtV")))
                            ctrl.CustomTitleForeColor = CInt(Val(efiDb.EFIDtbTableRecordSet("ControlNameForeColor"))) ' ForeColor Testo 1
                            netColor = GetNETColorFromInt(ctrl.CustomTitleForeColor)
                            ctrl.CustomTitleForeColor = GetIntColorFromNET(netColor)
                            ctrl.CustomTitleBackColor = CInt(Val(efiDb.EFIDtbTableRecordSet("ControlNameBackColor"))) ' BackColor Testo 1
                            netColor = GetNETColorFromInt(ctrl.CustomTitleBackColor)
                            ctrl.CustomTitleBackColor = GetIntColorFromNET(netColor)

                            ' Storing to calibration is enabled only when the store map number is
                            ' positive and the map is visible. A hidden map turns it off even when
                            ' a number is set.
                            ctrl.StoreToCalibration1Enable = CShort(Val(efiDb.EFIDtbTableRecordSet("ControlStoreMapNumber"))) > 0

                            ctrl.StoreDescriptorName = efiDb.EFIDtbTableRecordSet("ControlStoreDescriptorName")
                            ctrl.StoreMapVisibility = CBool(efiDb.EFIDtbTableRecordSet("ControlStoreMapVisibility"))
                            If ctrl.StoreMapVisibility = False Then
                                ctrl.StoreToCalibration1Enable = False
                            End If

                            ' Graph settings fall back to defaults when their columns are absent:
                            ' colour -1, both axes visible, automatic minimum and maximum off.
                            If efiDb.EFIDtbTableFieldExists("ControlGraphColor", 0) Then
                                ctrl.GraphColor = CInt(efiDb.EFIDtbTableRecordSet("ControlGraphColor"))
                            Else
                                ctrl.GraphColor = -1
                            End If

                            If efiDb.EFIDtbTableFieldExists("GraphRightAxisIsVisible", 0) Then
                                ctrl.RightAxisIsVisible = CBool(efiDb.EFIDtbTableRecordSet("GraphRightAxisIsVisible"))
                            Else
                                ctrl.RightAxisIsVisible = True
                            End If

                            If efiDb.EFIDtbTableFieldExists("GraphLeftAxisIsVisible", 0) Then
                                ctrl.LeftAxisIsVisible = CBool(efiDb.EFIDtbTableRecordSet("GraphLeftAxisIsVisible"))
                            Else
                                ctrl.LeftAxisIsVisible = True
                            End If

                            If efiDb.EFIDtbTableFieldExists("GraphAutomaticMinimum", 0) Then
                                ctrl.GraphAutomaticMinimum = CBool(efiDb.EFIDtbTableRecordSet("GraphAutomaticMinimum"))
                            Else
                                ctrl.GraphAutomaticMinimum = False
                            End If

                            If efiDb.EFIDtbTableFieldExists("GraphAutomaticMaximum", 0) Then
                                ctrl.GraphAutomaticMaximum = CBool(efiDb.EFIDtbTableRecordSet("GraphAutomaticMaximum"))
                            Else
                                ctrl.GraphAutomaticMaximum = False
                            End If

                            ctrl.VarAddressAndSize.VarSource.FactoryName = efiDb.EFIDtbTableRecordSet("Name")
                            ctrl.CustomDescription = efiDb.EFIDtbTableRecordSet("Desc") ' DESCRIPTION
                            Dim gain1 As Double
                            Dim offset1 As Double
                            Dim gain2 As Double
                            Dim offset2 As Double
                            Dim gain3 As Double
                            Dim offset3 As Double
                            ctrl.UMisEn = CByte(efiDb.EFIDtbTableRecordSet("UnitEn")) ' Abilitazione uso unita'

                            ' Four-stage scaling. The third stage defaults to gain 1 and offset 0
                            ' when its fields are absent. When both are stored as 0 it is also
                            ' reset to 1 and 0, so a zeroed stage never reduces every value to 0.
                            gain1 = ParseDouble(efiDb.EFIDtbTableRecordSet("G1"))
                            offset1 = ParseDouble(efiDb.EFIDtbTableRecordSet("O1"))
                            gain2 = ParseDouble(efiDb.EFIDtbTableRecordSet("G2"))
                            offset2 = ParseDouble(efiDb.EFIDtbTableRecordSet("O2"))
                            gain3 = 1
                            offset3 = 0

                            If efiDb.EFIDtbTableFieldExists("G3", 0) Then
                                gain3 = ParseDouble(efiDb.EFIDtbTableRecordSet("G3"))
                            End If

                            If efiDb.EFIDtbTableFieldExists("O3", 0) Then
                                offset3 = ParseDouble(efiDb.EFIDtbTableRecordSet("O3"))
                            End If

                            If gain3 = 0 And offset3 = 0 Then
                                gain3 = 1
                                offset3 = 0
                            End If

                            ctrl.CustomScaling = New ScaleConverter(gain1, offset1, gain2, offset2, gain3, offset3, 1, 0, 0, 0, 0)
                            ctrl.CustomDatoDefaultInBinario_positivo = CULng(efiDb.EFIDtbTableRecordSet("Default")) ' Dato Default
                            ctrl.CustomConversionANDType = CInt(efiDb.EFIDtbTableRecordSet("DataType")) ' Conversione in ingresso
                            If efiDb.EFIDtbTableFieldExists("SourceVarType", 0) Then
                                ctrl.DtbELFVarType = CByte(efiDb.EFIDtbTableRecordSet("SourceVarType"))
                            Else
                                ctrl.DtbELFVarType = 0
                            End If
                            ctrl.BitSequence = efiDb.EFIDtbTableRecordSet("BitSequence")
                            ' When EnsureGraphColumns has just added the BitIndex column, the new
                            ' column holds nothing useful, so the value is taken from the Default
                            ' field instead.
                            If addedColumns.Contains("BitIndex") Then
                                ctrl.BitIndex = CLng(ctrl.CustomDatoDefaultInBinario_positivo)
                            Else
                                ctrl.BitIndex = CLng(Val(efiDb.EFIDtbTableRecordSet("BitIndex")))
                            End If

                            Dim redRanges As String
                            Dim yellowRanges As String
                            Dim okRanges As String
                            redRanges = ""
                            yellowRanges = ""
                            okRanges = ""
                            If efiDb.EFIDtbTableFieldExists("RedAlertRanges", 0) Then
                                redRanges = efiDb.EFIDtbTableRecordSet("RedAlertRanges")
                            End If

                            If efiDb.EFIDtbTableFieldExists("YellowAlertRanges", 0) Then
                                yellowRanges = efiDb.EFIDtbTableRecordSet("YellowAlertRanges")
                            End If

                            If efiDb.EFIDtbTableFieldExists("OkRanges", 0) Then
                                okRanges = efiDb.EFIDtbTableRecordSet("OkRanges")
                            End If

                            ' Missing range columns are passed as empty strings.
                            ctrl.SetRangeValuesFromStrings(redRanges, yellowRanges, okRanges)

                            'COMMAND
                            If efiDb.EFIDtbTableFieldExists("CommandEnable", 0) Then
                                ctrl.CommandEnabled = CBool(efiDb.EFIDtbTableRecordSet("CommandEnable"))
                            Else
                                ctrl.CommandEnabled = False
                            End If
                            If efiDb.EFIDtbTableFieldExists("CommandValue_ON", 0) Then
                                ctrl.CommandValue_ON = efiDb.EFIDtbTableRecordSet("CommandValue_ON")
                            Else
                                ctrl.CommandValue_ON = ""
                            End If
                            If efiDb.EFIDtbTableFieldExists("CommandValue_OFF", 0) Then
                                ctrl.CommandValue_OFF = efiDb.EFIDtbTableRecordSet("CommandValue_OFF")
                            Else
                                ctrl.CommandValue_OFF = ""
                            End If
                            If efiDb.EFIDtbTableFieldExists("CommandImage_Type", 0) Then
                                ctrl.CommandImage_Type = CByte(efiDb.EFIDtbTableRecordSet("CommandImage_Type"))
                                ' CommandSizeIsDefined ends up False on both branches.
                                ctrl.CommandSizeIsDefined = False
                            Else
                                ctrl.CommandImage_Type = 0
                                ctrl.CommandSizeIsDefined = False
                            End If

                            If efiDb.EFIDtbTableFieldExists("CommandShortCut", 0) Then
                                ctrl.CommandShortCutIndex = CInt(Val(efiDb.EFIDtbTableRecordSet("CommandShortCut")))
                            Else
                                ctrl.CommandShortCutIndex = 0
                            End If

                            'Mantiene la compatibilita' all'indietro dei code di conversione
                            If ctrl.CustomConversionANDType Mod 256 = 1 Then
                                ctrl.CustomConversionANDType -= 1
                            End If
                            ' Memory views always use 512. Memory values choose from the inputStep
                            ' bits in priority order 64, 4, 32, 8, 16. For example, inputStep 40
                            ' (32+8) gives 1280, and bit 64 gives 0 for sizes 4 or 8 and 512
                            ' otherwise. With no bit set, ELF variable type 3 follows the size
                            ' rule, and other variables become 256 if signed or 0 if not.
                            Select Case ctrl.tipo
                                Case 13
                                    ctrl.CustomConversionANDType = 512
                                Case 11
                                    If (inputStep And 64) <> 0 Then
                                        Select Case ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)
                                            Case 4, 8
                                                ctrl.CustomConversionANDType = 0
                                            Case Else
                                                ctrl.CustomConversionANDType = 512
                                        End Select
                                    ElseIf (inputStep And 4) <> 0 Then
                                        ctrl.CustomConversionANDType = 512
                                    ElseIf (inputStep And 32) <> 0 Then
                                        ctrl.CustomConversionANDType = 1280
                                    ElseIf (inputStep And 8) <> 0 Then
                                        ctrl.CustomConversionANDType = 768
                                    ElseIf (inputStep And 16) <> 0 Then
                                        ctrl.CustomConversionANDType = 1024
                                    Else
                                        If ctrl.DtbELFVarType = 3 Then
                                            Select Case ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)
                                                Case 4, 8
                                                    ctrl.CustomConversionANDType = 0
                                                Case Else
                                                    ctrl.CustomConversionANDType = 512
                                            End Select
                                        Else
                                            If IsSigned(ctrl.CustomConversionANDType) Then
                                                ctrl.CustomConversionANDType = 256
                                            Else
                                                ctrl.CustomConversionANDType = 0
                                            End If
                                        End If
                                    End If
                                ' Other types keep their code unless IsSigned reports it as
                                ' signed, in which case it becomes 256.
                                Case Else 'Ridefinisco le code compatibili e le costringo nei code attuali
                                    If IsSigned(ctrl.CustomConversionANDType) Then
                                        ctrl.CustomConversionANDType = 256
                                    End If
                            End Select

                            ' Code 1536 is folded to 0 after all the rules above.
                            If ctrl.CustomConversionANDType = 1536 Then ctrl.CustomConversionANDType = 0

                            If efiDb.EFIDtbTableRecordSet("Format") <> "" Then
                                ctrl.CustomFormat = efiDb.EFIDtbTableRecordSet("Format") ' Formato
                            Else
                                ctrl.CustomFormat = "" ' Formato
                            End If

                            ' ++++++++++++  LIMITI  ++++++++++++++++++++++++++++++
                            Select Case ctrl.tipo
                                ' Slider limits go through CULng. A negative or too large value
                                ' throws, is logged, and leaves the control's previous limit. A
                                ' slider ID of 0 is replaced by 7.
                                Case 6
                                    Try
                                        ctrl.PotLimMaxCustom_NOT_scaled = CULng(ParseDouble(efiDb.EFIDtbTableRecordSet("LimMax")))

                                    Catch ex As Exception
                                        SuperDebugPrint(ex.Message)

                                    End Try
                                    Try
                                        ctrl.PotLimMinCustom_NOT_scaled = CULng(ParseDouble(efiDb.EFIDtbTableRecordSet("LimMin")))
                                    Catch ex As Exception
                                        SuperDebugPrint(ex.Message)

                                    End Try

                                    ctrl.PotSliderID = CShort(efiDb.EFIDtbTableRecordSet("Led"))
                                    If ctrl.PotSliderID = 0 Then
                                        ctrl.PotSliderID = 7
                                    End If

                                Case 4
                                    ctrl.LedLimMaxIng = ParseDouble(efiDb.EFIDtbTableRecordSet("LimMax")) 'Valore massimo in ingresso
                                    ctrl.LedLimMinIng = ParseDouble(efiDb.EFIDtbTableRecordSet("LimMin")) ' Valore minimo in ingresso
                                    ctrl.LowerBound = CBool(efiDb.EFIDtbTableRecordSet("LowerBound"))
                                    ctrl.UpperBound = CBool(efiDb.EFIDtbTableRecordSet("UpperBound"))
                                    ctrl.LedColorID = CShort(efiDb.EFIDtbTableRecordSet("Led"))
                                Case Else
                                    ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled = ParseDouble(efiDb.EFIDtbTableRecordSet("LimMax"))
                                    ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled = ParseDouble(efiDb.EFIDtbTableRecordSet("LimMin"))
                            End Select
                            ctrl.CustomPotSpedDefaultSeDisab = CShort(Val(efiDb.EFIDtbTableRecordSet("SendDefaultIfDis")))
                            If (ctrl.CustomPotSpedDefaultSeDisab = 0) And (CShort(Val(efiDb.EFIDtbTableRecordSet("SendDefaultIfDis"))) <> 0) Then
                                efiDb.EFIDtbTableRecordSet("SendDefaultIfDis") = CStr(CInt(ctrl.CustomPotSpedDefaultSeDisab))
                            End If

                            ' When MinimumSamplingInterval, SamplingType or LedSize were just
                            ' added to the table, the control gets a default (0, 0 or 27) and the
                            ' same default is written into the current record. The file then
                            ' carries real values once EFIDtbSave runs.
                            If hasMinimumSamplingInterval Then
                                ctrl.MinimumSamplingIntervalInSeconds = Val(efiDb.EFIDtbTableRecordSet("MinimumSamplingInterval"))
                            Else
                                ctrl.MinimumSamplingIntervalInSeconds = 0
                                efiDb.EFIDtbTableRecordSet("MinimumSamplingInterval") = NUM_to_STRINGA_decimali_significativi(ctrl.MinimumSamplingIntervalInSeconds, 10, ".")
                            End If

                            If hasSamplingType Then
                                ctrl.SamplingType = CType(CInt(Val(efiDb.EFIDtbTableRecordSet("SamplingType"))), ECTConst.SamplingTypes)
                            Else
                                ctrl.SamplingType = CType(0, ECTConst.SamplingTypes)
                                efiDb.EFIDtbTableRecordSet("SamplingType") = NUM_to_STRINGA_decimali_significativi(CDbl(CInt(ctrl.SamplingType)), 10, ".")
                            End If

                            If hasLedSize Then
                                ctrl.LedOrGaugeOrCustomControlSize = CInt(Val(efiDb.EFIDtbTableRecordSet("LedSize")))
                            Else
                                ctrl.LedOrGaugeOrCustomControlSize = 27
                                efiDb.EFIDtbTableRecordSet("LedSize") = NUM_to_STRINGA_decimali_significativi(ctrl.LedOrGaugeOrCustomControlSize, 10, ".")

                            End If

                            ' Optional slider settings are assigned only when their column exists;
                            ' otherwise the control keeps whatever CtrlWinClass already holds.
                            If efiDb.EFIDtbTableFieldExists("CustomSliderManagement", 0) Then
                                ctrl.CustomSliderManagement = CShort(Val(efiDb.EFIDtbTableRecordSet("CustomSliderManagement"))) <> 0
                            End If

                            If efiDb.EFIDtbTableFieldExists("SliderEnabled", 0) Then
                                ctrl.SliderEnabled = CShort(Val(efiDb.EFIDtbTableRecordSet("SliderEnabled"))) <> 0
                            End If

                            If efiDb.EFIDtbTableFieldExists("SliderManualDisabling", 0) Then
                                ctrl.SliderNonAutomaticDisabling = CShort(Val(efiDb.EFIDtbTableRecordSet("SliderManualDisabling"))) <> 0
                            End If

                            If efiDb.EFIDtbTableFieldExists("SliderMaximumPercentageChange", 0) Then
                                ctrl.SliderMaximumPercentageChange = CInt(Val(efiDb.EFIDtbTableRecordSet("SliderMaximumPercentageChange")))
                            End If

                            If efiDb.EFIDtbTableFieldExists("SliderChangeImmediatelyApplied", 0) Then
                                ctrl.SliderChangeInstantlyApplied = CShort(Val(efiDb.EFIDtbTableRecordSet("SliderChangeImmediatelyApplied"))) <> 0
                            End If

                            Select Case ctrl.tipo
                                Case 5
                                    ' Gauge settings in compact form: the Gauge field is Base64
                                    ' text of UTF-8 XML whose Gauge table must hold exactly one
                                    ' row giving size, divider, delay and major. Errors while
                                    ' parsing that XML are ignored and leave the values read
                                    ' earlier, such as the size from LedSize.
                                    If hasGauge Then

                                        'Se il campo compatto esiste leggo i valori del gauge da li'
                                        Dim gaugeText As String
                                        gaugeText = efiDb.EFIDtbTableRecordSet("Gauge")
                                        Dim gaugeBytes() As Byte
                                        gaugeBytes = System.Convert.FromBase64String(gaugeText)
                                        Dim gaugeXml As String = System.Text.Encoding.UTF8.GetString(gaugeBytes)

                                        Try
                                            Dim gaugeReader As StringReader
                                            Dim gaugeData As DataSet
                                            gaugeReader = New StringReader(gaugeXml)
                                            gaugeData = New DataSet
                                            gaugeData.ReadXml(gaugeReader)
                                            If gaugeData.Tables.Contains("Gauge") Then
                                                If gaugeData.Tables("Gauge").Rows.Count = 1 Then
                                                    ctrl.LedOrGaugeOrCustomControlSize = CInt(gaugeData.Tables("Gauge").Rows(0).Item("GaugeSize"))
                                                    ctrl.GaugeRequestedDivider = CInt(gaugeData.Tables("Gauge").Rows(0).Item("GaugeDivider"))
                                                    ctrl.GaugeDelay = ValVirgole(CStr(gaugeData.Tables("Gauge").Rows(0).Item("GaugeDelay")), False)
                                                    ctrl.GaugeMajor = ValVirgole(CStr(gaugeData.Tables("Gauge").Rows(0).Item("GaugeMajor")), False)
                                                End If
                                            End If
                                        Catch
                                        End Try

                                    Else

                                        ' Without the compact field, each gauge value comes from
                                        ' its own field, or 0 when that field is absent.
                                        If hasGaugeDivider Then
                                            ctrl.GaugeRequestedDivider = CInt(Val(efiDb.EFIDtbTableRecordSet("GaugeDivider")))
                                        Else
                                            ctrl.GaugeRequestedDivider = 0
                                        End If
                                        If hasGaugeDelay Then
                                            ctrl.GaugeDelay = ValVirgole(efiDb.EFIDtbTableRecordSet("GaugeDelay"), False)
                                        Else
                                            ctrl.GaugeDelay = 0
                                        End If
                                        If hasGaugeMajor Then
                                            ctrl.GaugeMajor = ValVirgole(efiDb.EFIDtbTableRecordSet("GaugeMajor"), False)
                                        Else
                                            ctrl.GaugeMajor = 0
                                        End If
                                    End If
                                Case Else
                            End Select
                            ' Sizes are clamped by type. Gauges take size 130..500 (600 becomes
                            ' 500), divider and major 0..10000000, and delay 0..1. Every other
                            ' type takes size 15..300, so 10 becomes 15.
                            Select Case ctrl.tipo
                                Case 5
                                    If ctrl.LedOrGaugeOrCustomControlSize < 130 Then
                                        ctrl.LedOrGaugeOrCustomControlSize = 130
                                    ElseIf ctrl.LedOrGaugeOrCustomControlSize > 500 Then
                                        ctrl.LedOrGaugeOrCustomControlSize = 500
                                    End If

                                    If ctrl.GaugeRequestedDivider < 0 Then
                                        ctrl.GaugeRequestedDivider = 0
                                    ElseIf ctrl.GaugeRequestedDivider > 10000000 Then
                                        ctrl.GaugeRequestedDivider = 10000000
                                    End If

                                    If ctrl.GaugeDelay < 0 Then
                                        ctrl.GaugeDelay = 0
                                    ElseIf ctrl.GaugeDelay > 1 Then
                                        ctrl.GaugeDelay = 1
                                    End If

                                    If ctrl.GaugeMajor < 0 Then
                                        ctrl.GaugeMajor = 0
                                    ElseIf ctrl.GaugeMajor > 10000000 Then
                                        ctrl.GaugeMajor = 10000000
                                    End If
                                Case Else

                                    If ctrl.LedOrGaugeOrCustomControlSize < 15 Then
                                        ctrl.LedOrGaugeOrCustomControlSize = 15
                                    ElseIf ctrl.LedOrGaugeOrCustomControlSize > 300 Then
                                        ctrl.LedOrGaugeOrCustomControlSize = 300
                                    End If
                            End Select
                            ' A newly added CommandSize field gives 50, written back to the
                            ' record. Any size is then clamped to 15..300.
                            If hasCommandSize Then

                                ctrl.CommandSize = CInt(Val(efiDb.EFIDtbTableRecordSet("CommandSize")))
                            Else

                                ctrl.CommandSize = 50
                                efiDb.EFIDtbTableRecordSet("CommandSize") = NUM_to_STRINGA_decimali_significativi(ctrl.CommandSize, 10, ".")
                            End If

                            If ctrl.CommandSize < 15 Then
                                ctrl.CommandSize = 15
                            ElseIf ctrl.CommandSize > 300 Then
                                ctrl.CommandSize = 300
                            End If

                            ' Command hue defaults to 0 when the field was just added and is
                            ' clamped to 0..360: 400 becomes 360, -5 becomes 0.
                            If hasCommandHue Then

                                ctrl.CommandHue = CInt(Val(efiDb.EFIDtbTableRecordSet("CommandHue")))
                            Else

                                ctrl.CommandHue = 0
                                efiDb.EFIDtbTableRecordSet("CommandHue") = NUM_to_STRINGA_decimali_significativi(ctrl.CommandHue, 10, ".")
                            End If

                            If ctrl.CommandHue < 0 Then
                                ctrl.CommandHue = 0
                            ElseIf ctrl.CommandHue > 360 Then
                                ctrl.CommandHue = 360
                            End If

                            ' Sets the address type of each control with a device. For memory
                            ' controls whose title starts with "0X", the text in parentheses
                            ' decides. Empty text gives an absolute address parsed from the title
                            ' by ValEsa. Text that is numeric once "*" is removed gives a static
                            ' table index (for example "*12" gives 12). Other text gives a factory
                            ' name on ELF-oriented devices and ParolaPura otherwise. Titles
                            ' without that form fall back to factory name (ELF only), then a
                            ' static index of 0 or more, then ParolaPura.
                            If ctrl.tipo <> 1 Then

                                Dim addressText As String
                                addressText = ExtractParenthesizedText(ctrl.CustomTitle).Trim
                                If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented Then
                                    If ctrl.CustomTitle.ToUpper.StartsWith("0X") And (ctrl.tipo = 11 Or ctrl.tipo = 13) Then
                                        If addressText = "" Then
                                            ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.AbsoluteFromELF
                                            ctrl.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).SetAddress(ValEsa(ctrl.CustomTitle))
                                        ElseIf IsNumeric(Replace(addressText, "*", "")) Then
                                            ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.StaticByFile
                                            ctrl.VarAddressAndSize.VarSource.StaticTableIndex = CInt(Replace(addressText, "*", ""))
                                        Else
                                            ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.FactoryNamed
                                            ctrl.VarAddressAndSize.VarSource.FactoryName = addressText
                                        End If
                                    ElseIf ctrl.VarAddressAndSize.VarSource.FactoryName <> "" Then
                                        ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.FactoryNamed
                                    ElseIf ctrl.VarAddressAndSize.VarSource.StaticTableIndex >= 0 Then
                                        ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.StaticByFile
                                    Else
                                        ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.ParolaPura
                                    End If
                                Else
                                    ' On devices that are not ELF-oriented, a title containing
                                    ' "H(*" and ending in ")" also triggers the title-based
                                    ' address rules.
                                    If (ctrl.CustomTitle.ToUpper.StartsWith("0X") Or ctrl.CustomTitle.ToUpper.Contains("H(*") And ctrl.CustomTitle.EndsWith(")")) And (ctrl.tipo = 11 Or ctrl.tipo = 13) Then
                                        If addressText = "" Then
                                            ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.AbsoluteFromELF
                                            ctrl.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).SetAddress(ValEsa(ctrl.CustomTitle))
                                        ElseIf IsNumeric(Replace(addressText, "*", "")) Then
                                            ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.StaticByFile
                                            ctrl.VarAddressAndSize.VarSource.StaticTableIndex = CInt(Replace(addressText, "*", ""))
                                        Else
                                            ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.ParolaPura
                                        End If
                                    ElseIf ctrl.VarAddressAndSize.VarSource.StaticTableIndex >= 0 Then
                                        ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.StaticByFile
                                    Else
                                        ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.ParolaPura
                                    End If
                                End If

                            End If

                            ' Same rule as the XML path: a third scaling stage that is not the
                            ' identity forces AlignToDB when no conversion formulas file exists.
                            If (gain3 <> 1 Or offset3 <> 0) And conversionFormulasExist = False Then
                                ctrl.AlignToDB = True
                            End If

                            ' The slot's object count rises by one per control added; it drives
                            ' the progress bar and the empty-window checks later. Disposing ctrl
                            ' after adding it leaves the dictionary holding that same object.
                            MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra = MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra + 1
                            controls.Add(ctrl.ID, ctrl)

                            ctrl.Dispose()

                    End Select

                    efiDb.EFIDtbTableRecordsMoveNext()

                Loop

            End If

        Else
            ' XML controls take sequential IDs across all tables in this order: Text, Value,
            ' MemoryAddress, MemoryView, Led, Gauge, Slider. For example, two text rows followed
            ' by three value rows give the values IDs 3, 4 and 5.
            Dim rowCount As Integer
            rowCount = 0
            ''''''''''''''''' TESTI
            For Each textRow As DataRow In xmlData.Tables("Text").Rows

                rowCount = rowCount + 1
                controlId = rowCount
                controlKey = BuildTimestampedId(winIndex, controlId)
                ' Text controls have no device, so their base is cleared and only position, title
                ' and value style are read.
                ctrl = New CtrlWinClass With {.MyKeyInCollection = controlKey, .windowindex = winIndex, .tipo = 1, .ID = controlId}
                ctrl.DbMisBasePuro_set("")

                ReadPositionValues(textRow, ctrl)

                ctrl.CustomTitle = CStr(textRow("CustomTitle"))
                ReadValueStyle(textRow, ctrl)
                ctrl.CtrlAggiornabile = True ' DA AGGIORNARE
                MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra = MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra + 1
                controls.Add(ctrl.ID, ctrl)
                ctrl.Dispose()

            Next
            ''''''''''''''''' VALORI
            For Each valueRow As DataRow In xmlData.Tables("Value").Rows

                rowCount = rowCount + 1
                controlId = rowCount
                controlKey = BuildTimestampedId(winIndex, controlId)
                ctrl = New CtrlWinClass With {.MyKeyInCollection = controlKey, .windowindex = winIndex, .tipo = 2, .ID = controlId, .SmoothingLevel = smoothingLevel}

                ' LoadDeviceFromRow resolves the row's device, possibly asking the user for a
                ' replacement, and shares resolvedAliases, usedDevices and lastDevicePath with
                ' every other table's rows. A False result stops the load.
                If LoadDeviceFromRow(valueRow, ctrl, resolvedAliases, usedDevices, winIndex, lastDevicePath, "Channels") = False Then
                    GoTo UscitaDalloAperturaDb
                End If

                ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = 0
                ctrl.AlignToDB = CBool(valueRow("AlignToDB"))

                ReadPositionValues(valueRow, ctrl)
                ReadValueStyle(valueRow, ctrl)
                ReadTitleColors(valueRow, ctrl)
                ReadTitleLayoutValues(valueRow, ctrl)
                ReadStripChartValues(valueRow, ctrl)
                ReadCustomValues(valueRow, ctrl)
                ReadCommandValues(valueRow, ctrl)
                ReadSliderValues(valueRow, ctrl)
                ctrl.CtrlAggiornabile = True ' DA AGGIORNARE (In Ing)

                ' Uses the scaling filled in by the row readers to apply the same AlignToDB rule
                ' as the .WDB path.
                If (ctrl.CustomScaling.G3 <> 1 Or ctrl.CustomScaling.O3 <> 0) And conversionFormulasExist = False Then
                    ctrl.AlignToDB = True
                End If

                MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra = MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra + 1
                controls.Add(ctrl.ID, ctrl)
                ctrl.Dispose()

            Next

            '''''''''            MEMORY VALUE            ''''''''''

            For Each memoryAddressRow As DataRow In xmlData.Tables("MemoryAddress").Rows

                rowCount = rowCount + 1
                controlId = rowCount
                controlKey = BuildTimestampedId(winIndex, controlId)
                ctrl = New CtrlWinClass With {.MyKeyInCollection = controlKey, .windowindex = winIndex, .tipo = 11, .ID = controlId, .SmoothingLevel = smoothingLevel}

                If LoadDeviceFromRow(memoryAddressRow, ctrl, resolvedAliases, usedDevices, winIndex, lastDevicePath, "Channels") = False Then
                    GoTo UscitaDalloAperturaDb
                End If

                ReadPositionValues(memoryAddressRow, ctrl)
                ReadValueStyle(memoryAddressRow, ctrl)
                ReadTitleColors(memoryAddressRow, ctrl)
                ReadTitleLayoutValues(memoryAddressRow, ctrl)
                ReadStripChartValues(memoryAddressRow, ctrl)
                ReadCustomValues(memoryAddressRow, ctrl)
                ReadCommandValues(memoryAddressRow, ctrl)
                ReadSliderValues(memoryAddressRow, ctrl)
                ctrl.CtrlAggiornabile = True

                If (ctrl.CustomScaling.G3 <> 1 Or ctrl.CustomScaling.O3 <> 0) And conversionFormulasExist = False Then
                    ctrl.AlignToDB = True
                End If

                MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra = MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra + 1
                controls.Add(ctrl.ID, ctrl)
                ctrl.Dispose()
            Next

            For Each memoryViewRow As DataRow In xmlData.Tables("MemoryView").Rows

                rowCount = rowCount + 1
                controlId = rowCount
                controlKey = BuildTimestampedId(winIndex, controlId)
                ctrl = New CtrlWinClass With {.MyKeyInCollection = controlKey, .windowindex = winIndex, .tipo = 13, .ID = controlId, .SmoothingLevel = smoothingLevel}

                If LoadDeviceFromRow(memoryViewRow, ctrl, resolvedAliases, usedDevices, winIndex, lastDevicePath, "Channels") = False Then
                    GoTo UscitaDalloAperturaDb
                End If

                ' The row byte count is stored as a power-of-two exponent: 16 gives 4, 8 gives 3,
                ' 4 gives 2, 2 gives 1 and 1 gives 0. Any other count leaves the current exponent.
                Select Case CInt(memoryViewRow("RowGroupByteCount"))
                    Case 16 : ctrl.EsponenteBase2NByteMemDumpRiga = 4
                    Case 8 : ctrl.EsponenteBase2NByteMemDumpRiga = 3
                    Case 4 : ctrl.EsponenteBase2NByteMemDumpRiga = 2
                    Case 2 : ctrl.EsponenteBase2NByteMemDumpRiga = 1
                    Case 1 : ctrl.EsponenteBase2NByteMemDumpRiga = 0 'Potrebbe non visualizzare una linea intera
                End Select

                ReadPositionValues(memoryViewRow, ctrl)
                ReadValueStyle(memoryViewRow, ctrl)
                ReadTitleColors(memoryViewRow, ctrl)

                ' Memory views always use conversion code 512, as in the .WDB path.
                ctrl.CustomConversionANDType = 512
                ctrl.CtrlAggiornabile = True 'DA AGGIORNARE (In Ing)

                If (ctrl.CustomScaling.G3 <> 1 Or ctrl.CustomScaling.O3 <> 0) And conversionFormulasExist = False Then
                    ctrl.AlignToDB = True
                End If

                MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra = MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra + 1
                controls.Add(ctrl.ID, ctrl)
                ctrl.Dispose()
            Next


            For Each ledRow As DataRow In xmlData.Tables("Led").Rows

                rowCount = rowCount + 1
                controlId = rowCount
                controlKey = BuildTimestampedId(winIndex, controlId)
                ctrl = New CtrlWinClass With {.MyKeyInCollection = controlKey, .windowindex = winIndex, .tipo = 4, .ID = controlId, .SmoothingLevel = smoothingLevel}

                If LoadDeviceFromRow(ledRow, ctrl, resolvedAliases, usedDevices, winIndex, lastDevicePath, "Channels") = False Then
                    GoTo UscitaDalloAperturaDb
                End If

                ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = 0
                ctrl.AlignToDB = CBool(ledRow("AlignToDB"))

                ReadPositionValues(ledRow, ctrl)
                ReadCustomValues(ledRow, ctrl)
                ReadLedValues(ledRow, ctrl)

                ' LED colours come from the device properties dataset held in the slot, which
                ' LoadDeviceFromRow has just filled for this row's device.
                ApplyMeasureColors(MelriZaCommonModule.FormStates(ctrl.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, ctrl)
                ApplyValueColors(MelriZaCommonModule.FormStates(ctrl.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, ctrl)

                ctrl.CtrlAggiornabile = True ' DA AGGIORNARE

                If (ctrl.CustomScaling.G3 <> 1 Or ctrl.CustomScaling.O3 <> 0) And conversionFormulasExist = False Then
                    ctrl.AlignToDB = True
                End If
                MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra = MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra + 1
                controls.Add(ctrl.ID, ctrl)
                ctrl.Dispose()
            Next

            For Each gaugeRow As DataRow In xmlData.Tables("Gauge").Rows

                rowCount = rowCount + 1
                controlId = rowCount
                controlKey = BuildTimestampedId(winIndex, controlId)
                ctrl = New CtrlWinClass With {.MyKeyInCollection = controlKey, .windowindex = winIndex, .tipo = 5, .ID = controlId, .SmoothingLevel = smoothingLevel}

                If LoadDeviceFromRow(gaugeRow, ctrl, resolvedAliases, usedDevices, winIndex, lastDevicePath, "Channels") = False Then
                    GoTo UscitaDalloAperturaDb
                End If

                ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = 0
                ctrl.AlignToDB = CBool(gaugeRow("AlignToDB"))

                ReadPositionValues(gaugeRow, ctrl)
                ReadCustomValues(gaugeRow, ctrl)
                ReadGaugeValues(gaugeRow, ctrl)

                ctrl.CtrlAggiornabile = True ' DA AGGIORNARE

                If (ctrl.CustomScaling.G3 <> 1 Or ctrl.CustomScaling.O3 <> 0) And conversionFormulasExist = False Then
                    ctrl.AlignToDB = True
                End If
                MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra = MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra + 1
                controls.Add(ctrl.ID, ctrl)
                ctrl.Dispose()
            Next

            For Each sliderRow As DataRow In xmlData.Tables("Slider").Rows

                rowCount = rowCount + 1
                controlId = rowCount
                controlKey = BuildTimestampedId(winIndex, controlId)
                ' Sliders start with LastF4ValorePotComeStringa_ING set to "NONE", as in the .WDB
                ' path.
                ctrl = New CtrlWinClass With {.MyKeyInCollection = controlKey, .windowindex = winIndex, .tipo = 6, .LastF4ValorePotComeStringa_ING = "NONE", .ID = controlId, .SmoothingLevel = smoothingLevel}

                If LoadDeviceFromRow(sliderRow, ctrl, resolvedAliases, usedDevices, winIndex, lastDevicePath, "Channels") = False Then
                    GoTo UscitaDalloAperturaDb
                End If

                ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = 0
                ctrl.AlignToDB = CBool(sliderRow("AlignToDB"))

                ReadPositionValues(sliderRow, ctrl)
                ReadValueStyle(sliderRow, ctrl)
                ReadTitleColors(sliderRow, ctrl)
                ReadCustomValues(sliderRow, ctrl)
                ReadPotSliderValues(sliderRow, ctrl)

                ctrl.CtrlAggiornabile = True ' DA AGGIORNARE

                If (ctrl.CustomScaling.G3 <> 1 Or ctrl.CustomScaling.O3 <> 0) And conversionFormulasExist = False Then
                    ctrl.AlignToDB = True
                End If
                MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra = MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra + 1
                controls.Add(ctrl.ID, ctrl)
                ctrl.Dispose()
            Next
        End If
        ' Hands the built controls to the shared cache under the slot index. CreateWindowForm and
        ' the layout loop below read them from there.
        MelriZaCommonModule.ControlCache.Add(winIndex, controls)

        ' Turns on Flag_disegna_puntini when no controls were loaded, or when
        ' stato_ultima_win_aperta is set and ultimo_dtb_aperto equals this file.
        If MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra = 0 Or (MelriZaCommonModule.FormStates(winIndex).stato_ultima_win_aperta And MelriZaCommonModule.FormStates(winIndex).ultimo_dtb_aperto = dbPath) Then
            MelriZaCommonModule.FormStates(winIndex).Flag_disegna_puntini = True
        End If

        SortWindowComponents(winIndex)
        ' Geometry is divided by the scale factors before the window is created. The window is
        ' shown only if creation succeeds; the rest of the method still runs either way.
        If CreateWindowForm(winIndex, CInt(winLeft / AppContext.AppContext.ScaleX), CInt(winTop / AppContext.AppContext.ScaleY), CInt(winWidth / AppContext.AppContext.ScaleX), CInt(winHeight / AppContext.AppContext.ScaleY), windowIcon, title, description, databaseFile, False, isRealChild) Then
            MelriZaCommonModule.ItemControllers(winIndex).ShowWindow()
        End If

        ' Once the window exists, communication, control refresh, device tables (only when the
        ' grid is visible), knob ranges, gauge channels and knob links are updated for it in this
        ' order.
        UpdateCommunicationEnabled(winIndex)
        RefreshWindowControls(winIndex)
        If MelriZaCommonModule.IsGridVisible Then
            PollingModule.RefreshEnabledDeviceTables()
        End If
        KnobController.RecalculateKnobRanges(winIndex)
        PollingModule.UpdateGaugeChannels(winIndex)
        KnobController.HandleKnobLinkState()

        ' The progress bar runs from 0 to the number of controls, with the busy indicator visible
        ' until layout ends.
        MainWindowModule.ResetProgressValue(0)
        MainWindowModule.ResetProgressMaximum(MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra)
        AppContext.AppContext.MainForm.pazienza.Visible = True

        ' Aggiorno i controlli realtime al momento della creazione della win
        Dim progress As Integer
        Dim lastProgressTick As Long

        progress = 0
        lastProgressTick = My.Computer.Clock.TickCount

        If MelriZaCommonModule.ControlCache.ContainsKey(winIndex) Then
            Dim cachedCtrl As CtrlWinClass
            Dim potControl As MelriZa.Controllo_tipo_potenziometro
            ' Lays out every cached control. Sliders are also connected to calibration data after
            ' their device becomes the current database.
            For Each cachedCtrl In MelriZaCommonModule.ControlCache(winIndex).Values
                ' Each control is placed and laid out on the window, as a calibration page's are
                ' (OpenDatabaseWindow): BuildControl leaves a measure hidden at 0,0.
                MelriZaCommonModule.ItemControllers(winIndex).LayoutDisplayControl(True, cachedCtrl, -1, False, True, True)

                Select Case cachedCtrl.tipo

                    Case 6

                        ' Sliders need more work once the window exists. Their potentiometer
                        ' control is fetched from the window, and calibration is loaded when the
                        ' control has a calibration password and a valid calibration type. The
                        ' knob is then bound to its channel.
                        potControl = MelriZaCommonModule.ItemControllers(cachedCtrl.windowindex).FindPotentiometer(cachedCtrl.MyKeyInCollection, isLocked)

                        If MelriZaCommonModule.FormStates(winIndex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, cachedCtrl.DbMisCompleto_get(), AppContext.AppContext.DeviceCatalog) Then
                            CalibrationTableTools.ResolveStoreDescriptor(winIndex, MelriZaCommonModule.FormStates(winIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, cachedCtrl)
                            If KnobController.HasCalibrationPassword(cachedCtrl) And CalibrationTableTools.HasValidCalibrationType(MelriZaCommonModule.FormStates(cachedCtrl.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, cachedCtrl) Then
                                CalibrationTableTools.LoadCalibrationFromDatabase(cachedCtrl.windowindex, cachedCtrl.DbMisCompleto_get(), cachedCtrl, potControl)

                                ' The calibration variable is named by its factory name on
                                ' ELF-oriented devices and by its static table index otherwise;
                                ' 1100 is passed unchanged to ReloadCalibrationControl.
                                Dim variableName As String = ""
                                If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(cachedCtrl.DbMisBasePuro_get()).ElfOriented Then
                                    variableName = cachedCtrl.VarAddressAndSize.VarSource.FactoryName
                                Else
                                    variableName = Trim(CStr(cachedCtrl.VarAddressAndSize.VarSource.StaticTableIndex))
                                End If

                                CalibrationTableTools.ReloadCalibrationControl(False, winIndex, MelriZaCommonModule.FormStates(cachedCtrl.windowindex).update_controllo_da_vettore_DbDeviceDiverso, Trim(cachedCtrl.StoreDescriptorName), variableName, 1100, potControl, cachedCtrl)
                            End If
                            cachedCtrl.CorrectionTypeDaDDBReadOnly = -1
                            KnobController.BindKnobToChannel(cachedCtrl, potControl)
                            CalibrationTableTools.ReadBreakPoint3Values(cachedCtrl)
                            potControl.bp_3d_corrente = CalibrationTableTools.FindBreakPoint3Index(cachedCtrl)
                        End If

                End Select

                ' progress never goes above the control count, and the bar is updated at most once
                ' every 200 ticks, so large windows don't repaint it for every control. It is set
                ' to its maximum once the loop ends.
                If progress < MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra Then
                    progress += 1
                End If

                Dim nowTick As Long
                nowTick = My.Computer.Clock.TickCount
                If (nowTick - lastProgressTick) > 200 Then
                    MainWindowModule.ResetProgressValue(progress)
                    lastProgressTick = nowTick
                End If

            Next
        End If
        MainWindowModule.ResetProgressValue(MainWindowModule.GetProgressMaximum())

        MelriZaCommonModule.ItemControllers(winIndex).SetWindowState(FormWindowState.Normal)
        MelriZaCommonModule.ItemControllers(winIndex).SetTitleSuffix(databaseFile)

        ApplyLogoAndRefresh(True)

        ' Edit mode starts off and is enabled only for an empty window or under the same condition
        ' as Flag_disegna_puntini. For a frozen window, or for a user who can't edit,
        ' ToggleEditMode is called only when that enabled state was set.
        MelriZaCommonModule.FormStates(winIndex).Modifica_Abilitata = False
        If MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra > 0 Then
            RefreshUpdatableState()
        End If

        MelriZaCommonModule.FormStates(winIndex).FormWineditorPrimoResize = True
        MelriZaCommonModule.ItemControllers(winIndex).SetStatusText("", False)

        MelriZaCommonModule.ItemControllers(winIndex).ContentEnabled = True

        If MelriZaCommonModule.FormStates(winIndex).QuantitaOggettiFinestra = 0 Or (MelriZaCommonModule.FormStates(winIndex).stato_ultima_win_aperta And MelriZaCommonModule.FormStates(winIndex).ultimo_dtb_aperto = dbPath) Then
            MelriZaCommonModule.FormStates(winIndex).Modifica_Abilitata = True
        End If

        ' Recorded only after the checks above, so they see the value set during slot
        ' initialization and not this file.
        MelriZaCommonModule.FormStates(winIndex).ultimo_dtb_aperto = dbPath

        If (EditPermissions.CanEdit = False) Or MelriZaCommonModule.FormStates(winIndex).Frozen Then
            If MelriZaCommonModule.FormStates(winIndex).Modifica_Abilitata Then
                MelriZaCommonModule.ItemControllers(winIndex).ToggleEditMode()
            End If
        End If

        SelectLearnDatabase()

        UpdateWindowMenu()

        ' Chart mode 1 builds the strip chart. Multiple tracks are used only when singleTrack is
        ' off and more than one channel is active, so two active channels with singleTrack False
        ' give multiple tracks and one channel gives a single track. The chart set-up clears
        ' StatoDatiModificati, including a mark set earlier by a device replacement.
        If chartMode = 1 Then

            MelriZaCommonModule.ItemControllers(winIndex).ChartPane.CreateChart()

            MelriZaCommonModule.FormStates(winIndex).Multiple_Track = (Not singleTrack) And MelriZaCommonModule.ItemControllers(winIndex).ChartPane.CountActiveChannels() > 1
            MelriZaCommonModule.ItemControllers(winIndex).ChartPane.EnterDisplayMode(False, MelriZaCommonModule.FormStates(winIndex).Multiple_Track)

            MelriZaCommonModule.FormStates(winIndex).StatoDatiModificati = False

            If legendPreference = 0 Then
                MelriZaCommonModule.ItemControllers(winIndex).ChartPane.SetLegendMode(0)
            End If

            MelriZaCommonModule.ItemControllers(winIndex).ChartPane.RefreshChannels()

        End If

        ' A window log starts only when logging is active in general and the slot's LogEnable is
        ' set.
        If LogService.IsLoggingActive Then
            If MelriZaCommonModule.FormStates(winIndex).LogEnable Then
                LogService.StartWindowLog()
            End If
        End If

        ' Saves the table database, which writes the fields added and the default values filled in
        ' during loading.
        If System.IO.Path.GetExtension(dbPath).ToUpper = ".WDB" Then
            efiDb.EFIDtbSave()
        End If
        ' While the window has not finished loading (NotLoaded or Loading), its layout is
        ' refreshed once more.
        Select Case MelriZaCommonModule.ItemControllers(winIndex).ResolveKind()
            Case LoadStatus.NotLoaded, LoadStatus.Loading
                MelriZaCommonModule.ItemControllers(winIndex).RefreshLayout(False, False)
        End Select

        ' Final bounds use winLeft, winTop, winWidth and winHeight as read, without the division
        ' by scale applied at creation.
        MelriZaCommonModule.ItemControllers(winIndex).ApplyWindowBounds(startMaximized, winLeft, winTop, winWidth, winHeight, True)

        AppContext.AppContext.MainForm.pazienza.Visible = False

        MelriZaCommonModule.ItemControllers(winIndex).UpdateStatusItems()
        ' The window's Modified flag mirrors StatoDatiModificati, which is True only when a
        ' missing device was replaced and no chart was created afterwards.
        MelriZaCommonModule.ItemControllers(winIndex).Modified = MelriZaCommonModule.FormStates(winIndex).StatoDatiModificati
        MelriZaCommonModule.FormStates(winIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True

        ' Only this success path sets the result to the slot index, after which the export
        ' workspace is rebuilt.
        OpenDeviceWindow = winIndex
        WorkspaceModule.BuildExportWorkspace()

' Shared exit for success and every GoTo failure: command visibility is refreshed and the database
' object or DataSet is released.
UscitaDalloAperturaDb:
        UpdateCommandVisibility()

        ' The .WDB object is always set here, because the failure paths that reach the label
        ' before opening also create an empty EFITBaseNET.
        If System.IO.Path.GetExtension(dbPath).ToUpper = ".WDB" Then
            efiDb.Dispose()
        Else
            xmlData = Nothing
        End If

        ' Restores the flags saved at the start so polling and updating resume as they were, then
        ' refreshes the log state and the cursor.
        MelriZaCommonModule.IsDefaultLayout = False
        AppContext.AppContext.PollingEnabled = wasPolling
        MainWindowModule.IsUpdating = wasUpdating

        LogService.RefreshLogState()

        Cursor.Current = Cursors.Default
    End Function


End Module
End Namespace
