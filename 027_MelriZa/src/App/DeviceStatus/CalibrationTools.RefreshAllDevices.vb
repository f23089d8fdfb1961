' Rebuilds every open window's link to the device databases after the device list has been
' reloaded. It first reallocates the three polling address tables and reloads the device catalog.
' It then resets each loaded window's database binding and re-resolves the device names stored on
' cached updatable controls. Next it walks each loaded window that holds items and re-binds it
' according to its communication submode. Calibration windows reload their description, parameters
' and calibration controls, and are closed if that load fails. Submode 0 and 1 windows look up
' each eligible control's channel row again and recompute its address and size. The work is shared
' through PollingModule, the FormStates/ItemControllers/ControlCache collections and
' AppContext.Devices(0).ECTCommObj.DevIDVAR, and it runs with the update timer off and a wait
' cursor shown.
Imports GallaNor
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports CalneZa.ECTConst
Imports CalneZa.EvneZa
Imports TalvaLor
Imports MelriZa
Imports MelriZaCommon

Namespace App.DeviceStatus
Partial Module CalibrationTools
    ''' <summary>
    ''' Works only on shared module and application state and takes no arguments. The flags declared
    ''' below live for the whole call, so each keeps the value from the most recent database load
    ''' until a later load in any window replaces it.
    ''' </summary>
    Sub RefreshAllDevices()
        Dim readOk As Boolean
        ' True when the last loaded device's DevIDVAR entry is ElfOriented. It picks FactoryName
        ' as the lookup key when true and TabAdr when false, and it also chooses the row filters
        ' used to build the views.
        Dim ElfOrPrg As Boolean
        ' Output flag from GetCalibrationArray. The calibration array is refreshed only when it is
        ' True.
        Dim calibrationArrayFound As Boolean
        ' These column-presence flags are set once per database load at 298–301. Rows are then
        ' read for the optional MaxGraph, MinGraph and ELFVarType columns only when the Channels
        ' table actually has them.
        Dim ColCanaliNonSonoTUTTe1_maxGraph As Boolean
        Dim ColCanaliNonSonoTUTTe1_minGraph As Boolean
        Dim ColCanaliNonSonoTUTTe1_elfVarType As Boolean
        ' Output flag from FindPotentiometer. The found structure is reinitialised only when it is
        ' True.
        Dim ControlloTrovato As Boolean

        ' Called before any address table, catalog or window state is touched.
        FormController.HideForm(True)

        ApplicationRuntime.PollingModule.ResetCalibrationPassages()

        Dim myCursor As Cursor
        Dim PrecDbMisBasePuro As String
        ' Loop counter shared by the three address-table loops. Each loop runs from 0 to UBound
        ' inclusive, so a one-element array gets exactly one AllocateAddresses call.
        Dim nw As Integer

        ' Device, secondary and tertiary tables are each reallocated in full before the catalog
        ' reload and before any window is re-bound.
        For nw = 0 To UBound(ApplicationRuntime.PollingModule.DeviceAddressTables)

            ApplicationRuntime.PollingModule.DeviceAddressTables(nw).AllocateAddresses()

        Next
        For nw = 0 To UBound(ApplicationRuntime.PollingModule.SecondaryAddressTables)

            ApplicationRuntime.PollingModule.SecondaryAddressTables(nw).AllocateAddresses()

        Next nw

        For nw = 0 To UBound(ApplicationRuntime.PollingModule.TertiaryAddressTables)

            ApplicationRuntime.PollingModule.TertiaryAddressTables(nw).AllocateAddresses()

        Next nw

        ' The catalog is reloaded here, before the per-window loops. The GetDevice_…_FromUnknown
        ' lookups and setCurrentDtb calls that follow therefore resolve against the refreshed
        ' list.
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, CalibrationMessaging.CalibrationNotifier.GetDisplayManagerWindowName(), False, True, False)

        ' Turned off for the whole rebuild. It is turned back on only by the method's last
        ' statement, after the cursor is restored.
        MainWindow.MainWindowModule.UpdateTimer.Enabled = False

        ' The current cursor is saved so the same cursor can be put back at the end in place of
        ' the wait cursor.
        myCursor = System.Windows.Forms.Cursor.Current
        Cursor.Current = Windows.Forms.Cursors.WaitCursor

        ' azzeramento puntatori strutture comunicazione mappe vettoriali
        For j As Integer = 0 To UBound(MelriZaCommonModule.FormStates)

            ' Only loaded window slots are reset. Unloaded entries in FormStates are skipped in
            ' this loop and in the main loop at 120.
            If MelriZaCommonModule.FormStates(j).Loaded Then

                Dim corrDBNonEncrypted As String
                ' An empty path means the window has no alternate device database bound, so its
                ' reset, setCurrentDtb and XML read are all skipped.
                corrDBNonEncrypted = MelriZaCommonModule.FormStates(j).update_controllo_da_vettore_DbDeviceDiverso.FullPathDatabaseName

                If corrDBNonEncrypted <> "" Then

                    ' The three names start as empty strings and are filled ByRef by the lookup
                    ' from the uppercased full path.
                    Dim deviceNameLocal As String = ""
                    Dim deviceNameBaseLocal As String = ""
                    Dim deviceDescriptionLocal As String = ""

                    AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(UCase(MelriZaCommonModule.FormStates(j).update_controllo_da_vettore_DbDeviceDiverso.FullPathDatabaseName), deviceNameLocal, deviceNameBaseLocal, deviceDescriptionLocal)

                    ' Runs after the lookup, which read the path from this same structure. Moving
                    ' the reset above the lookup would change what the lookup receives.
                    MelriZaCommonModule.FormStates(j).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()

                    ' The return value is ignored here. This differs from 288, where a False
                    ' result blanks the views and skips the row lookups.
                    MelriZaCommonModule.FormStates(j).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, deviceNameBaseLocal, AppContext.AppContext.DeviceCatalog)

                    ' Reads the device XML into the window structure's Dataset using the resolved
                    ' base name; readOk receives the read result. This Dataset is what the submode
                    ' 0/1 branch later reads its Channels and CalibrationScalings tables from.
                    AppContext.AppContext.DeviceCatalog.MyReadXML_device_MACRO(AppContext.AppContext.MainForm,
                                                       AppContext.AppContext.RemoteDeviceManager,
                                                       AppContext.AppContext.AlterDeviceMode,
                                                       MelriZaCommonModule.FormStates(j).update_controllo_da_vettore_DbDeviceDiverso.Dataset,
                                                       deviceNameBaseLocal,
                                                       readOk,
                                                       0,
                                                       False,
                                                       False,
                                                       0,
                                                       0,
                                                       True,
                                                       False,
                                                       False,
                                                       False)


                End If
            End If

        Next

        ' ControlCache maps a window index to that window's controls keyed by Integer. This pass
        ' covers every cached window, loaded or not, and touches only updatable controls.
        For Each dicImap As Dictionary(Of Integer, CtrlWinClass) In MelriZaCommonModule.ControlCache.Values
            For Each CtrImap As CtrlWinClass In dicImap.Values

                If CtrImap.CtrlAggiornabile Then

                    ' Uppercasing does not change whether the string is empty, so this test only
                    ' skips controls that have no database path.
                    If CtrImap.DbMisCompleto_get.ToUpper <> "" Then

                        Dim deviceNameLocal As String = ""
                        Dim deviceNameBaseLocal As String = ""
                        Dim deviceDescriptionLocal As String = ""

                        ' Re-resolves the control's device, base and description names from its
                        ' uppercased full path against the freshly loaded catalog, then stores all
                        ' three on the control with DbMis_set.
                        AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(CtrImap.DbMisCompleto_get.ToUpper, deviceNameLocal, deviceNameBaseLocal, deviceDescriptionLocal)

                        CtrImap.DbMis_set(deviceNameLocal, deviceNameBaseLocal, deviceDescriptionLocal)

                    End If

                End If

            Next
        Next

        ' Set once, outside the window loop. It carries the last loaded base name from one control
        ' to the next and is assigned to each control at 329, including controls whose path
        ' matched the previous one.
        PrecDbMisBasePuro = ""

        For j As Integer = 0 To UBound(MelriZaCommonModule.FormStates)

            ' Reset for each window, so the first control with a database in every window always
            ' triggers a fresh load. For example, controls with paths A, A, B, A load A, skip,
            ' load B, then load A again, because only the immediately preceding path is compared.
            Dim PrecDbMisCompleto_Scorre As String = ""

            If MelriZaCommonModule.FormStates(j).Loaded Then

                ' Windows with no items are skipped entirely, including the
                ' ApplyChangesToSelection call at 549.
                If MelriZaCommonModule.FormStates(j).QuantitaOggettiFinestra > 0 Then

                    ' Calibration windows and submodes 0 and 1 are re-bound. Any other submode
                    ' only reaches ApplyChangesToSelection at 549.
                    Select Case MelriZaCommonModule.FormStates(j).Sottomodalita_comunicazione

                        Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

                            ' ECTObjectGUID is a character array turned into a trimmed string.
                            ' When it is not blank, the passage is sent to the main menu with code
                            ' 1150 and then re-initialised, so this pass sends it at most once.
                            If New String(MelriZaCommonModule.FormStates(j).CalibrazionePassaggio.ECTObjectGUID).Trim() <> "" Then
                                CalibrationMessaging.CalibrationNotifier.SendCalibrationDataToMainMenu(MelriZaCommonModule.FormStates(j).CalibrazionePassaggio, 1150, Nothing)
                                MelriZaCommonModule.FormStates(j).CalibrazionePassaggio.Initialize()
                            End If

                            ' Starts True and is cleared only by the failure branch at 225. It
                            ' decides whether the calibration entry is rebuilt at 231.
                            Dim ReLoadCalibrationA As Boolean
                            ReLoadCalibrationA = True
                            ' DeviceParametersOk is cleared before the description and parameters
                            ' are reloaded. The parameters use the device name returned by
                            ' GetDeviceName(j).
                            MelriZaCommonModule.FormStates(j).Base.DeviceParametersOk = False
                            ApplicationRuntime.PollingModule.LoadDeviceDescription(j)
                            ApplicationRuntime.PollingModule.LoadDeviceParameters(j, AppContext.AppContext.GetDeviceName(j))

                            ' Collects the messages that LoadCalibrationControls reports. They are
                            ' shown joined one per line, on success only if any exist and on
                            ' failure always.
                            Dim stringa_segnalazioni_da_chk_frm_generic As New List(Of String)

                            ' A True result keeps the window and refreshes its calibration
                            ' controls. A False result shows an error, closes the window and skips
                            ' the rebuild.
                            If MelriZaCommonModule.ItemControllers(j).LoadCalibrationControls(stringa_segnalazioni_da_chk_frm_generic) Then
                                ' The guard is needed because a window can have items yet no entry
                                ' in ControlCache. Indexing ControlCache(j) directly would then
                                ' fail.
                                If MelriZaCommonModule.ControlCache.ContainsKey(j) Then
                                    For Each ctr1 As CtrlWinClass In MelriZaCommonModule.ControlCache(j).Values
                                        If ctr1.CtrlAggiornabile Then
                                            ' Only the four type codes listed are refreshed here.
                                            ' Other updatable controls in a calibration window are
                                            ' left to RefreshWindowControls and the window-level
                                            ' calls below.
                                            Select Case ctr1.tipo
                                                Case 104, 105
                                                    ' The controller is picked by the control's own
                                                    ' windowindex, not by the loop index j.
                                                    MelriZaCommonModule.ItemControllers(ctr1.windowindex).LayoutDisplayControl(True, ctr1, -1, False, True, True)
                                                    Dim stabilita As Boolean
                                                    Dim collezioneDati As Controllo_tipo_CalibrationArray
                                                    ' Looks up the control's calibration array by its
                                                    ' collection key. The result is used only when
                                                    ' calibrationArrayFound comes back True.
                                                    collezioneDati = MelriZaCommonModule.ItemControllers(ctr1.windowindex).GetCalibrationArray(ctr1.MyKeyInCollection, calibrationArrayFound)
                                                    If calibrationArrayFound Then

                                                        Dim stringa As String
                                                        ' Before refreshing, stability is forced to
                                                        ' Array_Valid_None, the first-run flag is set and
                                                        ' layout reset is turned off. The refresh from the
                                                        ' device therefore starts from a known state, with
                                                        ' the window title passed in and stabilita filled
                                                        ' ByRef.
                                                        stabilita = False
                                                        ctr1.CalibrationArray_First_Run = True
                                                        ctr1.CalibrationArray_Reset_Layout = False
                                                        collezioneDati.Stability = ArrayStabilitylevels.Array_Valid_None
                                                        stringa = GetWindowTitle(ctr1)
                                                        collezioneDati.refreshdacentralina(stringa, stabilita)
                                                        ' LatestReadTime is stamped only when the refresh
                                                        ' left the array at Array_Valid_Total.
                                                        ' Environment.TickCount is milliseconds since system
                                                        ' start, so a partial result leaves the previous
                                                        ' time in place.
                                                        If collezioneDati.Stability = ArrayStabilitylevels.Array_Valid_Total Then

                                                            ctr1.LatestReadTime = Environment.TickCount

                                                        End If


                                                    End If

                                                Case 103, 110

                                                    ' All three text widths are cleared before
                                                    ' LayoutDisplayControl runs for these control types.
                                                    ctr1.LarghezzaTesto1 = 0
                                                    ctr1.LarghezzaTesto2 = 0
                                                    ctr1.LarghezzaTestoV = 0

                                                    MelriZaCommonModule.ItemControllers(ctr1.windowindex).LayoutDisplayControl(True, ctr1, -1, False, True, True)

                                                    ' After layout, continuous reading is switched on
                                                    ' and the last read result is marked False.
                                                    ctr1.SettaLetturaContinua()
                                                    ctr1.RisultatoUltimaLettura = False

                                            End Select
                                        End If
                                    Next
                                End If

                                ' Messages are joined with CRLF into the single argument of
                                ' message 51. For example, the entries "a" and "b" give "a" &
                                ' vbCrLf & "b".
                                If stringa_segnalazioni_da_chk_frm_generic.Count > 0 Then
                                    Dim stringa_da_visualizzare_chk_frm_generic As String
                                    stringa_da_visualizzare_chk_frm_generic = String.Join(vbCrLf, stringa_segnalazioni_da_chk_frm_generic.ToArray)
                                    Dim myArgs_check_Trend(0) As String
                                    myArgs_check_Trend(0) = stringa_da_visualizzare_chk_frm_generic
                                    DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 51, myArgs_check_Trend)
                                End If

                                ' After the controls are refreshed, every control is read again
                                ' only when the grid is visible. Submode 0/1 windows read
                                ' unconditionally at 541.
                                RefreshWindowControls(j)

                                If MelriZaCommonModule.IsGridVisible Then
                                    MelriZaCommonModule.ItemControllers(j).ReadAllControls("", False)
                                End If
                                ' Selection is cleared, the active control is dropped and pending
                                ' items are emptied before the selection is refreshed with mode 3.
                                ' The submode 0/1 branch repeats the same sequence at 542–545.
                                MelriZaCommonModule.ItemControllers(j).DeselectAll()
                                FormController.ActiveControl = Nothing
                                MelriZaCommonModule.ItemControllers(j).PendingItems.Clear()
                                MelriZaCommonModule.ItemControllers(j).RefreshSelection(3, False)

                            Else

                                ' On failure the messages are always joined, even when the list is
                                ' empty. The message number then follows CalibrationListType: 104
                                ' shows 52, 105 shows 53, and any other value shows 54.
                                Dim stringa_da_visualizzare_chk_frm_generic As String
                                stringa_da_visualizzare_chk_frm_generic = String.Join(vbCrLf, stringa_segnalazioni_da_chk_frm_generic.ToArray)
                                Dim myArgs_check_Trend(0) As String
                                myArgs_check_Trend(0) = stringa_da_visualizzare_chk_frm_generic
                                Select Case MelriZaCommonModule.FormStates(j).CalibrationListType

                                    Case 104
                                        DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 52, myArgs_check_Trend)
                                    Case 105
                                        DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 53, myArgs_check_Trend)
                                    Case Else
                                        DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 54, myArgs_check_Trend)
                                End Select


                                ' The window is closed after the message. Clearing
                                ' ReLoadCalibrationA stops the entry rebuild at 231 from running
                                ' for a closed window.
                                MelriZaCommonModule.ItemControllers(j).CloseWindow()
                                ReLoadCalibrationA = False

                            End If



                            ' Only a successfully loaded calibration window reloads its
                            ' description a second time, rebuilds its calibration entry and
                            ' re-arranges its calibration items, in that order.
                            If ReLoadCalibrationA Then
                                ApplicationRuntime.PollingModule.LoadDeviceDescription(j)

                                BuildCalibrationEntry(j)

                                MelriZaCommonModule.ItemControllers(j).ArrangeCalibrationItems()

                            End If

                        Case 0, 1

                            ' The tables and views are created fresh for each window as Nothing.
                            ' Until a database loads, dvw stays Nothing and the row lookup guarded
                            ' below is skipped.
                            Dim dtb As DataTable = Nothing
                            Dim dtbMaster As DataTable = Nothing
                            Dim dtbRef As DataTable = Nothing
                            Dim dvw As DataView = Nothing
                            Dim dvwRef As DataView = Nothing

                            If MelriZaCommonModule.ControlCache.ContainsKey(j) Then

                                For Each ctr As CtrlWinClass In MelriZaCommonModule.ControlCache(j).Values

                                    Dim ColQualeSegnoOestPartePruneOpposti_validated As Boolean

                                    ' A control must be both enabled for communication and
                                    ' updatable. Anything else keeps its current database fields,
                                    ' address and layout.
                                    If ctr.AbilitatoAllaComunicazione Then

                                        If ctr.CtrlAggiornabile Then

                                            Select Case ctr.tipo

                                                ' Only these six type codes are re-bound. Codes 11
                                                ' and 13 get their row fields refreshed but skip the
                                                ' size and custom-setting comparisons further down.
                                                Case 2, 4, 5, 6, 11, 13

                                                    ' CondizioneRispettoADatabase is reset to 0 here. It
                                                    ' becomes 1 when a single matched row disagrees with
                                                    ' the control's custom settings, and 2 when the
                                                    ' lookup finds zero rows or more than one. DtbNByte
                                                    ' is also zeroed and stays 0 when no row matches.
                                                    ctr.CondizioneRispettoADatabase = 0

                                                    ctr.DtbNByte = 0

                                                    ' For type 6 controls the structure returned by
                                                    ' FindPotentiometer is reinitialised and its
                                                    ' linked-table flag cleared, before the row lookup
                                                    ' and ResolveStoreDescriptor run.
                                                    If ctr.tipo = 6 Then
                                                        Dim myStruct As Controllo_tipo_potenziometro
                                                        myStruct = MelriZaCommonModule.ItemControllers(ctr.windowindex).FindPotentiometer(ctr.MyKeyInCollection, ControlloTrovato)
                                                        If ControlloTrovato Then
                                                            myStruct.Inizializza()
                                                            myStruct.tabellaCollegatacaricataCorrettamente = False
                                                        End If
                                                    End If

                                                    ' A control with a blank database path skips the
                                                    ' lookup, the address recalculation and the layout
                                                    ' call below.
                                                    If Trim(ctr.DbMisCompleto_get) <> "" Then


                                                        ' Comparison is case-insensitive because both sides
                                                        ' are uppercased. Consecutive controls on the same
                                                        ' database reuse the views built for the first one.
                                                        If UCase(ctr.DbMisCompleto_get) <> PrecDbMisCompleto_Scorre Then
                                                            PrecDbMisBasePuro = ctr.DbMisBasePuro_get
                                                            Dim strutt1 As DeviceMapClass
                                                            ' DevIDVAR is keyed by base name. A missing entry is
                                                            ' created with its StaticTableStartAddress
                                                            ' initialised before the properties call fills it,
                                                            ' so the keyed reads at 289 and 291 find an entry.
                                                            If Not AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.ContainsKey(PrecDbMisBasePuro) Then
                                                                strutt1 = New DeviceMapClass
                                                                AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Add(PrecDbMisBasePuro, strutt1)
                                                                AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(PrecDbMisBasePuro).StaticTableStartAddress.Initialize()
                                                            End If


                                                            ' If setCurrentDtb fails, both views are set to
                                                            ' Nothing. Every following control on the same path
                                                            ' then skips the row lookup but still gets its
                                                            ' address recalculated.
                                                            If MelriZaCommonModule.FormStates(ctr.windowindex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, ctr.DbMisCompleto_get, AppContext.AppContext.DeviceCatalog) Then
                                                                ' SourceName is cleared before the main-device
                                                                ' properties are read into the same DevIDVAR entry,
                                                                ' together with the window's Dataset and encryption
                                                                ' flag.
                                                                AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(PrecDbMisBasePuro).SourceName = ""
                                                                DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientHelpers.ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, False, True, True, MelriZaCommonModule.FormStates(ctr.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, MelriZaCommonModule.FormStates(ctr.windowindex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, ctr.DbMisCompleto_get, PrecDbMisBasePuro)
                                                                ElfOrPrg = (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctr.DbMisBasePuro_get)).ElfOriented
                                                                ' Channels is the table both views are built from.
                                                                ' The encryption flag adds " AND (Open = True)" to
                                                                ' every filter.
                                                                dtbMaster = MelriZaCommonModule.FormStates(ctr.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels")
                                                                Dim myEncryptString As String
                                                                myEncryptString = ""
                                                                If MelriZaCommonModule.FormStates(ctr.windowindex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
                                                                    myEncryptString = " AND (Open = True)"
                                                                End If
                                                                ' Column presence is checked once per load, so the
                                                                ' row reads at 399–425 and 475–495 touch optional
                                                                ' columns only when they exist.
                                                                ColCanaliNonSonoTUTTe1_maxGraph = dtbMaster.Columns.Contains("MaxGraph")
                                                                ColCanaliNonSonoTUTTe1_minGraph = dtbMaster.Columns.Contains("MinGraph")
                                                                ColQualeSegnoOestPartePruneOpposti_validated = dtbMaster.Columns.Contains("Validated")
                                                                ColCanaliNonSonoTUTTe1_elfVarType = dtbMaster.Columns.Contains("ELFVarType")

                                                                ' Both views split rows by parity of Type, with even
                                                                ' types going to dtbRef and odd types to dtb. For
                                                                ' example, Type 4 gives 4 % 2 = 0 and lands in the
                                                                ' reference view, while Type 3 gives 1 and lands in
                                                                ' the working view. ELF devices also require
                                                                ' Validated = True and sort by FactoryName. Other
                                                                ' devices have no Validated condition and sort by
                                                                ' TabAdr.
                                                                If ElfOrPrg Then
                                                                    dtbRef = dtbMaster.Copy
                                                                    CopyTables(dtbMaster, dtbRef, "(Validated = True) AND ((Type % 2 = 0))" & myEncryptString)
                                                                    dvwRef = New DataView(dtbRef, "", "FactoryName", DataViewRowState.CurrentRows)

                                                                    dtb = dtbMaster.Copy()
                                                                    CopyTables(dtbMaster, dtb, "(Validated = True) AND (Type % 2 = 1)" & myEncryptString)
                                                                    dvw = New DataView(dtb, "", "FactoryName", DataViewRowState.CurrentRows)
                                                                Else
                                                                    dtbRef = dtbMaster.Copy
                                                                    CopyTables(dtbMaster, dtbRef, "((Type % 2 = 0))" & myEncryptString)
                                                                    dvwRef = New DataView(dtbRef, "", "TabAdr", DataViewRowState.CurrentRows)

                                                                    dtb = dtbMaster.Copy()
                                                                    CopyTables(dtbMaster, dtb, "(Type % 2 = 1)" & myEncryptString)
                                                                    dvw = New DataView(dtb, "", "TabAdr", DataViewRowState.CurrentRows)
                                                                End If

                                                            Else
                                                                dvw = Nothing
                                                                dvwRef = Nothing
                                                            End If

                                                            ' The path is recorded even when setCurrentDtb
                                                            ' failed. A failed load is therefore not retried for
                                                            ' the following controls on the same database.
                                                            PrecDbMisCompleto_Scorre = UCase(ctr.DbMisCompleto_get)
                                                        End If

                                                        ' The control receives the base name of the last
                                                        ' database loaded in this window, which matches its
                                                        ' own path because of the comparison at 278.
                                                        ctr.DbMisBasePuro_set(PrecDbMisBasePuro)

                                                        ' Only controls whose database loaded and whose
                                                        ' address source matches the device kind are looked
                                                        ' up: ELF fixed for ELF-oriented devices, PRG fixed
                                                        ' otherwise. The rest keep their Dtb fields and go
                                                        ' straight to the address recalculation and binding
                                                        ' below.
                                                        If dvw IsNot Nothing AndAlso ((ElfOrPrg And ctr.VarAddressAndSize.VarSource.Type = AddressType.ELF_fixedAddress) Or (Not ElfOrPrg And ctr.VarAddressAndSize.VarSource.Type = AddressType.PRG_fixedAddress)) Then
                                                            With MelriZaCommonModule.FormStates(ctr.windowindex).update_controllo_da_vettore_DbDeviceDiverso

                                                                Dim dvwSorted() As DataRowView

                                                                ' ELF devices match the control's FactoryName, and
                                                                ' other devices match its StaticTableIndex against
                                                                ' TabAdr. Type 6 controls search the odd-Type view
                                                                ' dvw, and all other types search the even-Type view
                                                                ' dvwRef. Only the FactoryName path passes the found
                                                                ' rows to RiduciRigheInBaseACase2.
                                                                If ElfOrPrg Then

                                                                    Dim myArg As String
                                                                    myArg = ""

                                                                    ' RowFilter narrows the view to the key and Sort
                                                                    ' makes that key the column FindRows searches. Both
                                                                    ' are set on the shared view before each control's
                                                                    ' search because the key differs per control.
                                                                    If ctr.tipo = 6 Then
                                                                        myArg = "(FactoryName = '" & ctr.VarAddressAndSize.VarSource.FactoryName & "')"
                                                                        dvw.RowFilter = myArg
                                                                        dvw.Sort = "FactoryName"
                                                                        dvwSorted = dvw.FindRows(ctr.VarAddressAndSize.VarSource.FactoryName)
                                                                    Else
                                                                        myArg = "(FactoryName = '" & ctr.VarAddressAndSize.VarSource.FactoryName & "')"
                                                                        dvwRef.RowFilter = myArg
                                                                        dvwRef.Sort = "FactoryName"
                                                                        dvwSorted = dvwRef.FindRows(ctr.VarAddressAndSize.VarSource.FactoryName)
                                                                    End If

                                                                    RiduciRigheInBaseACase2(dvwSorted, "FactoryName", ctr.VarAddressAndSize.VarSource.FactoryName, False)

                                                                Else

                                                                    Dim myArg As String
                                                                    myArg = ""

                                                                    If ctr.tipo = 6 Then
                                                                        myArg = "(TabAdr = " & ctr.VarAddressAndSize.VarSource.StaticTableIndex & ")"
                                                                        dvw.RowFilter = myArg
                                                                        dvw.Sort = "TabAdr"
                                                                        dvwSorted = dvw.FindRows(ctr.VarAddressAndSize.VarSource.StaticTableIndex)
                                                                    Else
                                                                        myArg = "(TabAdr = " & ctr.VarAddressAndSize.VarSource.StaticTableIndex & ")"
                                                                        dvwRef.RowFilter = myArg
                                                                        dvwRef.Sort = "TabAdr"
                                                                        dvwSorted = dvwRef.FindRows(ctr.VarAddressAndSize.VarSource.StaticTableIndex)
                                                                    End If

                                                                End If

                                                                ' The number of matched rows picks the branch.
                                                                ' Exactly one row copies every field and compares
                                                                ' against the custom settings. Zero rows clears the
                                                                ' text fields. Two or more rows use the first row
                                                                ' and always mark the control with condition 2.
                                                                If dvwSorted.Length = 1 Then
                                                                    ' Str(0) returns " 0" with a leading sign space,
                                                                    ' which Trim removes, so the columns read are
                                                                    ' VarNameL0 and VarNameL1, then DescL0 and DescL1.
                                                                    ctr.DtbTitle(0) = dvwSorted(0).Item("VarNameL" & Trim(Str(0)))
                                                                    ctr.DtbTitle(1) = dvwSorted(0).Item("VarNameL" & Trim(Str(1)))
                                                                    ctr.DtbDescription(0) = dvwSorted(0).Item("DescL" & Trim(Str(0)))
                                                                    ctr.DtbDescription(1) = dvwSorted(0).Item("DescL" & Trim(Str(1)))
                                                                    ' TabAdr and NByte are copied from the row. NByte
                                                                    ' then also sets the designed size on ELF-oriented
                                                                    ' devices, indexed by the grid-visibility flag.
                                                                    ctr.DtbChannelIndex = dvwSorted(0).Item("TabAdr") ' parte prima
                                                                    ctr.DtbNByte = dvwSorted(0).Item("NByte")
                                                                    ' For ELF-oriented devices the control's source type
                                                                    ' is forced to ELF_fixedAddress even if it had
                                                                    ' another type.
                                                                    If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctr.DbMisBasePuro_get)).ElfOriented Then
                                                                        ctr.VarAddressAndSize.VarSource.Type = AddressType.ELF_fixedAddress
                                                                        ctr.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) = ctr.DtbNByte
                                                                    End If
                                                                    ctr.DtbFormat = dvwSorted(0).Item("Format")
                                                                    ctr.DtbAuxiliaryText = dvwSorted(0).Item("Unit")

                                                                    ' The converter starts from the literal defaults
                                                                    ' shown. It is then filled from the
                                                                    ' CalibrationScalings row that the channel's
                                                                    ' Channel_ScalingID refers to, and its Clone is
                                                                    ' stored on the control.
                                                                    Dim ds As New ScaleConverter(0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 1, 0, 0, 0, 0)
                                                                    EvneZa.GetScalingParameters(dvwSorted(0), MelriZaCommonModule.FormStates(ctr.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationScalings"), "Channel_ScalingID", ds)

                                                                    ctr.DtbScaling = ds.Clone

                                                                    ' A missing column or a DBNull value leaves the
                                                                    ' previous limit on the control unchanged.
                                                                    If ColCanaliNonSonoTUTTe1_maxGraph Then
                                                                        If Not IsDBNull(dvwSorted(0).Item("MaxGraph")) Then
                                                                            ctr.DtbLimMaximum_ING_scaled = dvwSorted(0).Item("MaxGraph")
                                                                        End If
                                                                    End If
                                                                    If ColCanaliNonSonoTUTTe1_minGraph Then
                                                                        If Not IsDBNull(dvwSorted(0).Item("MinGraph")) Then
                                                                            ctr.DtbLimMinimum_ING_scaled = dvwSorted(0).Item("MinGraph")
                                                                        End If
                                                                    End If

                                                                    ctr.DtbDatoDefaultInBinario_positivo = dvwSorted(0).Item("Default")

                                                                    ' WriteDefaultValueIfDisabled is read as False when
                                                                    ' the column is absent, then stored as an integer
                                                                    ' through BoolToInt01.
                                                                    ctr.DtbPotSpedDefaultSeDisab = BoolToInt01(BoolFieldIfExists(dvwSorted(0), "WriteDefaultValueIfDisabled", False))

                                                                    ' Type 1 is turned into 0 before the signed test.
                                                                    ' Any type that IsSigned accepts is then replaced by
                                                                    ' 256, so DtbConversionANDType ends up holding
                                                                    ' either a non-signed type code or 256.
                                                                    ctr.DtbConversionANDType = dvwSorted(0).Item("Type")
                                                                    If ctr.DtbConversionANDType = 1 Then
                                                                        ctr.DtbConversionANDType = 0
                                                                    End If
                                                                    If IsSigned(ctr.DtbConversionANDType) Then
                                                                        ctr.DtbConversionANDType = 256
                                                                    End If

                                                                    ' DtbELFVarType falls back to 0 when the Channels
                                                                    ' table has no ELFVarType column.
                                                                    If ColCanaliNonSonoTUTTe1_elfVarType Then
                                                                        ctr.DtbELFVarType = dvwSorted(0).Item("ELFVarType")
                                                                    Else
                                                                        ctr.DtbELFVarType = 0
                                                                    End If
                                                                    ' Codes 11 and 13 skip the custom size and any
                                                                    ' comparison. Type 6 compares scaling, unit text,
                                                                    ' signedness, default value and the write-default
                                                                    ' flag. Other types compare only the first three,
                                                                    ' and any difference sets condition 1.
                                                                    Select Case ctr.tipo
                                                                        Case 11, 13 ' IMAP ESCLUSI

                                                                        Case 6
                                                                            If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctr.DbMisBasePuro_get)).ElfOriented Then
                                                                                ctr.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = ctr.DtbNByte
                                                                            End If

                                                                            ' Unit texts are compared after Trim and UCase, so
                                                                            ' "mV " and "MV" count as equal. Signedness is
                                                                            ' compared through IsSigned, not by raw type code.
                                                                            If Not ctr.DtbScaling.IsEqual(ctr.CustomScaling) Or (Trim(UCase(ctr.DtbAuxiliaryText)) <> Trim(UCase(ctr.CustomAuxiliaryText))) Or Not (IsSigned(ctr.DtbConversionANDType) = IsSigned(ctr.CustomConversionANDType)) Or Not (ctr.DtbDatoDefaultInBinario_positivo = ctr.CustomDatoDefaultInBinario_positivo) Or Not (ctr.DtbPotSpedDefaultSeDisab = ctr.CustomPotSpedDefaultSeDisab) Then
                                                                                ctr.CondizioneRispettoADatabase = 1
                                                                            End If

                                                                        Case Else

                                                                            If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctr.DbMisBasePuro_get)).ElfOriented Then
                                                                                ctr.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = ctr.DtbNByte
                                                                            End If
                                                                            If Not ctr.DtbScaling.IsEqual(ctr.CustomScaling) Or (Trim(UCase(ctr.DtbAuxiliaryText)) <> Trim(UCase(ctr.CustomAuxiliaryText))) Or Not (IsSigned(ctr.DtbConversionANDType) = IsSigned(ctr.CustomConversionANDType)) Then
                                                                                ctr.CondizioneRispettoADatabase = 1
                                                                            End If

                                                                    End Select

                                                                    ' Only type 6 controls resolve their store
                                                                    ' descriptor, using the window's Dataset after all
                                                                    ' row fields are set.
                                                                    If ctr.tipo = 6 Then
                                                                        PotentiometerCalibration.CalibrationTableTools.ResolveStoreDescriptor(ctr.windowindex, MelriZaCommonModule.FormStates(ctr.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, ctr)
                                                                    End If

                                                                Else

                                                                    ' With no matching row, only titles, descriptions,
                                                                    ' format and unit are blanked. Scaling, limits and
                                                                    ' type keep their previous values, and DtbNByte
                                                                    ' keeps the 0 set at 264.
                                                                    If dvwSorted.Length = 0 Then
                                                                        ctr.DtbTitle(0) = ""
                                                                        ctr.DtbTitle(1) = ""
                                                                        ctr.DtbDescription(0) = ""
                                                                        ctr.DtbDescription(1) = ""
                                                                        ctr.DtbFormat = ""
                                                                        ctr.DtbAuxiliaryText = ""
                                                                        ctr.CondizioneRispettoADatabase = 2
                                                                    Else

                                                                        ' With several matches, the first row's FactoryName
                                                                        ' is written back onto the control's source. A later
                                                                        ' refresh therefore searches with that name.
                                                                        ctr.VarAddressAndSize.VarSource.FactoryName = dvwSorted(0).Item("FactoryName")
                                                                        ctr.DtbTitle(0) = dvwSorted(0).Item("VarNameL" & Trim(Str(0)))
                                                                        ctr.DtbDescription(0) = dvwSorted(0).Item("DescL" & Trim(Str(0)))
                                                                        ctr.DtbTitle(1) = dvwSorted(0).Item("VarNameL" & Trim(Str(1)))
                                                                        ctr.DtbDescription(1) = dvwSorted(0).Item("DescL" & Trim(Str(1)))

                                                                        ' This branch converts the limits with Val and trims
                                                                        ' the unit. It reads neither Default nor the
                                                                        ' write-default flag and does not map signed types
                                                                        ' to 256.
                                                                        Dim ds As New ScaleConverter(0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 1, 0, 0, 0, 0)
                                                                        EvneZa.GetScalingParameters(dvwSorted(0), MelriZaCommonModule.FormStates(ctr.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationScalings"), "Channel_ScalingID", ds)
                                                                        ctr.DtbScaling = ds.Clone
                                                                        If ColCanaliNonSonoTUTTe1_minGraph Then
                                                                            If Not IsDBNull(dvwSorted(0).Item("MinGraph")) Then
                                                                                ctr.DtbLimMinimum_ING_scaled = Val(dvwSorted(0).Item("MinGraph"))
                                                                            End If
                                                                        End If
                                                                        If ColCanaliNonSonoTUTTe1_maxGraph Then
                                                                            If Not IsDBNull(dvwSorted(0).Item("MaxGraph")) Then
                                                                                ctr.DtbLimMaximum_ING_scaled = Val(dvwSorted(0).Item("MaxGraph"))
                                                                            End If
                                                                        End If
                                                                        ctr.DtbAuxiliaryText = Trim(dvwSorted(0).Item("Unit"))

                                                                        ctr.DtbConversionANDType = dvwSorted(0).Item("Type")
                                                                        If ctr.DtbConversionANDType = 1 Then
                                                                            ctr.DtbConversionANDType = 0
                                                                        End If
                                                                        If ColCanaliNonSonoTUTTe1_elfVarType Then
                                                                            ctr.DtbELFVarType = dvwSorted(0).Item("ELFVarType")
                                                                        Else
                                                                            ctr.DtbELFVarType = 0
                                                                        End If
                                                                        ctr.DtbFormat = dvwSorted(0).Item("Format")
                                                                        ctr.DtbChannelIndex = dvwSorted(0).Item("TabAdr") ' parte prima
                                                                        ctr.DtbNByte = dvwSorted(0).Item("NByte")
                                                                        If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctr.DbMisBasePuro_get)).ElfOriented Then
                                                                            ctr.VarAddressAndSize.VarSource.Type = AddressType.ELF_fixedAddress
                                                                            ctr.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) = ctr.DtbNByte
                                                                        End If
                                                                        Select Case ctr.tipo
                                                                            Case 11, 13

                                                                            Case Else

                                                                                If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctr.DbMisBasePuro_get)).ElfOriented Then
                                                                                    ctr.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = ctr.DtbNByte
                                                                                End If

                                                                        End Select

                                                                        ' Condition 2 is set after every field is filled,
                                                                        ' with no comparison against the custom settings.
                                                                        ctr.CondizioneRispettoADatabase = 2

                                                                    End If
                                                                End If

                                                            End With

                                                            ' Si riapplica l indirizzo se alcune grandezze discordano
                                                        End If

                                                        ' Runs for every control that has a database path,
                                                        ' whether or not its row was found. Address and size
                                                        ' are recalculated from ECTCommObj and the control's
                                                        ' base name.
                                                        ctr.VarAddressAndSize.RicalcolaIndirizzoASize(AppContext.AppContext.Devices(0).ECTCommObj, ctr.DbMisBasePuro_get, MelriZaCommonModule.IsGridVisible)

                                                        ' The control is laid out again after the address
                                                        ' recalculation, through the controller of its own
                                                        ' window.
                                                        MelriZaCommonModule.ItemControllers(ctr.windowindex).LayoutDisplayControl(True, ctr, -1, False, False, True)
                                                    End If

                                            End Select

                                        End If
                                    End If

                                Next
                            End If

                            ' The selection is refreshed both before and after the controls are
                            ' re-read. Unlike the calibration branch, every control is read
                            ' regardless of grid visibility.
                            MelriZaCommonModule.ItemControllers(j).RefreshSelection(3, False)

                            RefreshWindowControls(j)

                            MelriZaCommonModule.ItemControllers(j).ReadAllControls("", False)
                            MelriZaCommonModule.ItemControllers(j).DeselectAll()
                            FormController.ActiveControl = Nothing
                            MelriZaCommonModule.ItemControllers(j).PendingItems.Clear()
                            MelriZaCommonModule.ItemControllers(j).RefreshSelection(3, False)

                    End Select

                    ' Runs for every loaded window with items whatever its submode, after that
                    ' submode's branch has finished.
                    MelriZaCommonModule.ItemControllers(j).ApplyChangesToSelection(False, True)

                End If

            End If

        Next

        ' After all windows are done, the window layouts are cleared, the potentiometer tables are
        ' set with code 1150, the learn database is selected and the window menu is rebuilt, in
        ' that order.
        ApplicationRuntime.PollingModule.ClearAllWindowLayouts()

        ApplicationRuntime.PollingModule.SetPotentiometerTables(1150)

        SelectLearnDatabase()

        UpdateWindowMenu()

        ' The pending hide is applied before the pending show. When both flags are set, the grids
        ' end up visible.
        If LogService.HideGridsPending Then

            LogService.SetGridsVisible(False)
        End If
        If LogService.ShowGridsPending Then

            LogService.SetGridsVisible(True)
        End If

        ' The cursor saved at 51 is restored before the update timer is switched back on.
        Cursor.Current = myCursor

        MainWindow.MainWindowModule.UpdateTimer.Enabled = True
    End Sub
End Module
End Namespace
