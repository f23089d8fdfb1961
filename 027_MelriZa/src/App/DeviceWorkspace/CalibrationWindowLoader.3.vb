' Builds a device display window from a stored layout, either a .WDB database or an XML device
' file that may be encrypted, and registers one control object per stored item in
' ApplicationState.Controls under a newly allocated window index. LoadDisplayWindow does the whole
' job in order. It fills the window state and reads the window geometry and strip-chart settings.
' It then gathers the device databases the controls refer to and stops if any of them is flagged
' unsupported. Next it builds each control, asking the user to pick a device when a control's
' device file is missing. Once the controls exist it creates the child window, applies slider
' calibrations, sets up the strip chart and places the window. Every failure jumps to one exit
' label that restores the global flags saved at the start and releases the database object or
' dataset, and only a complete load returns the window index.
Imports CalneZa.ECTConst
Imports ECTSCLibrary
Imports System.IO
Imports System.Text
Imports System.Xml
Imports CalneZa
Imports TalvaLor, DorroLio
Imports AppConfig
Imports AppData
Imports AppEnvironment
Imports Communication
Imports Dialogs
Imports Features
Imports Messaging
Imports PostLoad
Imports PotentiometerCalibration
Imports SliderTools
Imports Tracing
Imports UiHost

Namespace App.DeviceWorkspace
Partial Module CalibrationWindowLoader

    ''' <summary>
    ''' Opening a form inside window, if the window is already opened just show it.
    ''' </summary>
    ''' <param name="dbPath">filename db</param>
    ''' <param name="containerType">window type</param>
    ''' <param name="FirstPath"></param>
    ''' <param name="SecondPath"></param>
    ''' <param name="ShortcutLinkMode"></param>
    ''' <returns>index of the opened window, -1 if no window was opened</returns>
    ''' <remarks></remarks>

    Public Function LoadDisplayWindow(ByVal dbPath As String, _
                                      ByVal containerType As MelriZa.DisplayFormStateClass.CONTAINER_TYPE, _
                                      ByVal FirstPath As String, _
                                      Optional ByVal SecondPath As String = "", _
                                      Optional ByVal ShortcutLinkMode As Boolean = False _
                                      ) As Integer

        ' Strip-chart settings read from whichever source is opened. After the source-specific
        ' branch, the sampling type, interval and smoothing are range-checked before they reach
        ' the window state, and the sampling and label modes decide at the end whether the
        ' StripChart object is configured.
        Dim chartSamplingType As Short
        Dim chartLabelMode As Short
        Dim chartSingleTrack As Boolean
        Dim chartSecondInterval As Integer
        Dim chartLegendDock As Integer

        Dim serflag As Boolean
        Dim logEnabled As Boolean
        Dim IsValid As Boolean
        Dim flagERRORE As Boolean
        Dim deviceLogEnabled As Boolean
        Dim flagAreaDatiModificati As Boolean

        ' Return value of the function. It stays -1 on every path except the successful end of the
        ' load, where it becomes the window index; the early return for an already-open database
        ' also returns this -1.
        Dim motoreRisultati As Integer = -1
        Dim dbg_DeviceName As String = ""

        Dim SelectedControlIndex As Integer
        Dim winState As Short
        Dim calibrationApplied As Boolean
        Dim msgbtnRis As MsgBoxResult

        Dim winTop As Integer
        Dim winLeft As Integer
        Dim winHeight As Integer
        Dim winWidth As Integer
        Dim idevice As Integer
        Dim chartSmoothing As Integer

        Dim smoothingLevel As Integer = 0

        Dim path_str As String = ""
        Dim fn_single_str As String = ""
        Dim ext_str As String = ""
        Dim dbg_NomeDb_2_Read_completo As String = ""

        ' ListaDBaggiuntivi gathers each distinct device database referenced by the layout, only
        ' for the unsupported-device check. linkedDevices records device files the user picked in
        ' place of missing ones. loadedDevices records each distinct pair of file path and device
        ' name already bound to a control.
        Dim ListaDBaggiuntivi As New List(Of ApplicationState.DatabaseFileEntry)
        Dim linkedDevices As New List(Of ApplicationState.DatabaseFileEntry)
        Dim loadedDevices As New List(Of ApplicationState.DatabaseFileEntry)

        Dim defpsw As String = ""
        Dim dbg_DirName As String = ""
        Dim dbg_ActualBase As String = ""
        Dim dbg_NomeDb_2_Read_puro As String = ""

        Dim descr_key As String
        Dim wGroup As TalvaLor.CtrlWinClass
        Dim coloreTmp As System.Drawing.Color
        Dim gsize_extDB As Integer
        Dim objDBa As DorroLio.EFITBaseNET
        Dim wds As DataSet
        Dim wcontrol As TalvaLor.CtrlWinClass

        ' One flag per optional .WDB column. Each is set True before the columns are checked and
        ' cleared when its column is missing. In the control loop a cleared flag selects a default
        ' value, and for the columns added on the spot that default is also written into the
        ' record.
        Dim flagGaugeSizeIsDefined As Boolean
        Dim flagGaugeDividerIsDefined As Boolean
        Dim flagGaugeDelayIsDefined As Boolean
        Dim flagGaugeMajorIsDefined As Boolean
        Dim flagSamplingIsDefined As Boolean
        Dim flagSamplingTypeIsDefined As Boolean
        Dim flagLedSizeIsDefined As Boolean
        Dim flagCommandSizeIsDefined As Boolean
        Dim flagAlignToDBIsDefined As Boolean

        Dim writingWinInitFlag As Boolean
        Dim old_enable_number_value As Boolean
        Dim old_serversal As Boolean

        Dim myxmlstring As String
        Dim myXmlStringReader As System.IO.StringReader

        ' The tick count is taken once here; `started` is reused later as the start of the
        ' five-second wait for a locked XML file.
        Dim started As Long = My.Computer.Clock.TickCount
        Dim startedAtStart As Long = started
        Dim startedAtStart_forOpenDisplayTrace As Long = started


        ' A pending review portion is hidden and its counters reset before a new window is built,
        ' so the review display does not remain over the window being loaded.
        If Not IsNothing(DisplayMode.ReviewPortionObject) Then
            DisplayMode.HideReviewInformationWin()
            DisplayMode.ResetPortionCounters(False)
        End If


        '********************************************************************
        '*   split the complete path in its components                      *
        '********************************************************************
        dbPath = CalneZa.EvneZa.GetLastVersionDb(dbPath).ToUpper

        ' Splits the normalized path into folder, bare file name and extension; the file name is
        ' used to find an already-open window, and the three parts fill the window state below.
        FileModule.dividi_nome_file(dbPath, path_str, fn_single_str, ext_str)

        ' the database is already open: just show its window
        If IsDatabaseFileLoaded(dbPath) Then
            DisplayMode.ShowOpenedWindow(fn_single_str)
            Return motoreRisultati
        End If

        '
        ' retrieving the associated icon
        '
        Dim PicControl As System.Drawing.Icon = GetContainerIcon(containerType, dbPath, False, False)

        ' Any pending state from earlier work is reset before this window takes over the shared
        ' application state.
        If IsEnabled Or IsDirty Then
            ResetPendingState()
        End If
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' These two global values are saved and switched off for the duration of the load and put
        ' back at the exit label. Each jump to that label happens after this point, so the restore
        ' always has a saved value to use.
        Dim oldUpdatesEnabled As Boolean = ProgressControl.UpdatesEnabled
        ProgressControl.UpdatesEnabled = False

        Dim old_GlobalFieldPasswordLoaded As Boolean = MainForm.GlobalFieldPasswordLoaded
        MainForm.GlobalFieldPasswordLoaded = False

        CalneZa.TimeModule.msPause(10)

        ' The wait dialog stays up during the load; it is closed here only in simulation mode and
        ' otherwise attached to the new window once that window exists.
        WaitDialog.ShowWaiting()

        SelectedControlIndex = 3022

        ' Marks that a window is being built; the exit label clears it on every path, including
        ' failures.
        ApplicationState.LoadingWindow = True

        'program initialization if new window index
        winState = AllocateWindowIndex()

        ' If the flags cannot be read, the window is marked unloaded and the load is abandoned. A
        ' fresh database object is created first so that, for a .WDB path, the Dispose call at the
        ' exit label has an object to release.
        If Not TryReadFlags(dbPath, IsValid, logEnabled) Then

            ApplicationState.WindowStates(winState).StatoDatiModificati = False
            ApplicationState.WindowStates(winState).Loaded = False

            objDBa = New DorroLio.EFITBaseNET
            GoTo ARRIVED_HERE

        End If
        ' Frozen and LogEnable come from the flags just read. The counters, focus and completion
        ' flags are reset so that nothing left in a reused window state leaks into the new window.
        ApplicationState.WindowStates(winState).Frozen = IsValid
        ApplicationState.WindowStates(winState).LogEnable = logEnabled
        ApplicationState.WindowStates(winState).FormWineditorPrimoResize = True
        ApplicationState.WindowStates(winState).OperationCounter = 0
        ApplicationState.WindowStates(winState).OperationIndex = 0

        ApplicationState.WindowStates(winState).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False

        ApplicationState.WindowStates(winState).Flag_disegna_puntini = False

        ApplicationState.WindowStates(winState).QuantitaOggettiFinestra = 0
        ApplicationState.WindowStates(winState).CommIDListCount = 0

        ' Records what was opened: container type, upper-case file name, extension with a leading
        ' dot added here, and the communication sub-mode for display.
        ApplicationState.WindowStates(winState).ContainerType = containerType
        ApplicationState.WindowStates(winState).DatabaseName = UCase(fn_single_str)
        ApplicationState.WindowStates(winState).DatabaseExtension = "." & ext_str
        ApplicationState.WindowStates(winState).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
        ApplicationState.WindowStates(winState).EditFreedomFlag = False
        ApplicationState.WindowStates(winState).Oggetto_focusato = 0

        ApplicationState.WindowStates(winState).ultimo_dtb_aperto = ""
        ApplicationState.WindowStates(winState).stato_ultima_win_aperta = False

        ApplicationState.WindowStates(winState).StatoDatiModificati = False

        ' A fresh dataset receives the device properties loaded later by
        ' GetMainDevicePropertiesByDeviceIndex. LED and title colors and slider calibration are
        ' later read from this dataset.
        ApplicationState.WindowStates(winState).update_controllo_da_vettore_DbDeviceDiverso.Dataset = New DataSet
        ApplicationState.WindowStates(winState).update_controllo_da_vettore_DbDeviceDiverso.DatabaseName = ""

        ApplicationState.WindowStates(winState).Databasepath = path_str

        '
        ' setting the fields in the window state from the database settings
        '
        objDBa = Nothing
        ' Exactly one of these is filled below, chosen by the file extension. Every later
        ' extension test picks the matching one, so those tests must stay in agreement with this
        ' branch.
        wds = Nothing

        ' A .WDB layout is read through the table-based database object; any other extension is
        ' treated as an XML device file.
        If Path.GetExtension(dbPath).ToUpper = ".WDB" Then ' APRI UNA NORMALE FINESTRA WINDOWS =============================
            objDBa = New DorroLio.EFITBaseNET

            ' If the database cannot be opened the window is marked unloaded and the load stops.
            ' objDBa is already set, so the exit label can dispose it.
            If Not DorroLio.EFIDbModule.EFIDbOpen(objDBa, dbPath, serflag, defpsw, False, False) Then

                ApplicationState.WindowStates(winState).StatoDatiModificati = False
                ApplicationState.WindowStates(winState).Loaded = False

                GoTo ARRIVED_HERE

            End If

            ' When the defpsw value left by the open equals the string built from the first 100
            ' bytes of the byte array (cleaned by PULISCI_STRINGA), the window is marked Frozen.
            ' This overrides the value set from TryReadFlags.
            If defpsw = CalneZa.StringModule.PULISCI_STRINGA(Text.Encoding.ASCII.GetString(CalneZa.BriraLix.cooler(), 0, 100)) Then
                IsValid = True
                ApplicationState.WindowStates(winState).Frozen = IsValid
            End If


            With objDBa
                ' An empty WinCfgInfo table receives one record at 0,0 with size 1000 by 1000. The
                ' record pointer is then moved to the first record, so the geometry below is
                ' always read from an existing record.
                .EFIDtbSetActiveTable("WinCfgInfo")
                If .EFIDtbTableRecordsCount = 0 Then
                    .EFIDtbTableAddRecord(0)
                    .EFIDtbTableRecordSet("Top") = "0"
                    .EFIDtbTableRecordSet("Left") = "0"
                    .EFIDtbTableRecordSet("Width") = "1000"
                    .EFIDtbTableRecordSet("Height") = "1000"

                End If
                .EFIDtbTableRecordsMoveFirst()

                ' Val turns a missing or non-numeric field into 0. These values are in the units
                ' that are later divided by TwipsPerPixel when the child window is created.
                winTop = Val(.EFIDtbTableRecordSet("Top"))
                winLeft = Val(.EFIDtbTableRecordSet("Left"))
                winWidth = Val(.EFIDtbTableRecordSet("Width"))
                winHeight = Val(.EFIDtbTableRecordSet("Height"))

                ' LogEnable is reset here, so for .WDB files the Loggable column decides logging
                ' rather than the flag read earlier.
                ApplicationState.WindowStates(winState).LogEnable = False
                If .EFIDtbTableFieldExists("Loggable") Then
                    ApplicationState.WindowStates(winState).LogEnable = .EFIDtbTableRecordSet("Loggable")
                Else
                    ' Older databases without the column get it added and set from the current
                    ' LogEnable, which is False at this point. CInt(False) is 0, Str(0) gives " 0"
                    ' and Trim leaves "0".
                    .EFIDtbTableAddField("Loggable", 1, 0)
                    .EFIDtbTableRecordSet("Loggable") = Trim(Str(CInt(ApplicationState.WindowStates(winState).LogEnable)))
                End If


                ' The interval and legend dock are seeded before LoadStripChartSettings, so they
                ' keep these defaults (8 and 5) if that call does not set them. chartSmoothing is
                ' reset to 0 here.
                chartSmoothing = 0
                chartSecondInterval = 8
                chartLegendDock = 5

                LoadStripChartSettings(objDBa, winState, chartSamplingType, chartLabelMode, chartSingleTrack, _
                                       chartSecondInterval, chartLegendDock)

                ' The smoothing level comes from its own column; when the column is absent it is
                ' created with 0 so the saved database carries it from now on.
                If .EFIDtbTableFieldExists("StripChartSmoothingLevel") Then
                    smoothingLevel = .EFIDtbTableRecordSet("StripChartSmoothingLevel")
                Else
                    smoothingLevel = 0
                    .EFIDtbTableAddField("StripChartSmoothingLevel", 3, 0)
                    .EFIDtbTableRecordSet("StripChartSmoothingLevel") = smoothingLevel
                End If

            End With

        Else ' APRI DEVICE  XML desktop / tablet / web / plcweb  =============================

            ' XML files get their flags read again here; failure marks the window unloaded and
            ' abandons the load.
            If TryReadFlags(dbPath, IsValid, deviceLogEnabled) Then

                ApplicationState.WindowStates(winState).Frozen = IsValid
                ApplicationState.WindowStates(winState).LogEnable = deviceLogEnabled
            Else

                ApplicationState.WindowStates(winState).StatoDatiModificati = False
                ApplicationState.WindowStates(winState).Loaded = False


                GoTo ARRIVED_HERE

            End If

            ' Declared outside the Try so the outer Catch can still close it if something after
            ' the open throws.
            Dim lowestStream As FileStream = Nothing

            Try

                wds = New DataSet()

                Dim streamProblem As Boolean = False

                started = My.Computer.Clock.TickCount

                ' TryOpenFile is retried for as long as it returns True. Once more than 5000 ms
                ' have passed since `started`, the file is logged as locked and the load is
                ' abandoned.
                Do While TryOpenFile(dbPath, lowestStream, FileMode.Open, FileAccess.Read)
                    If (My.Computer.Clock.TickCount - started) > 5000 Then
                        CalneZa.EvneZa.InstantErrorLog("Device XML read - Can't open stream - file is locked:" & dbPath, True)
                        streamProblem = True

                        ApplicationState.WindowStates(winState).StatoDatiModificati = False
                        ApplicationState.WindowStates(winState).Loaded = False


                        GoTo ARRIVED_HERE

                    End If
                Loop

                Try
                    ' Setting Position checks that the opened stream is usable. If that fails the
                    ' stream is closed, logging any close error, and the load is abandoned.
                    lowestStream.Position = 0
                Catch ex As Exception
                    Try
                        lowestStream.Close()
                    Catch ex2 As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex2.Message)
                        CalneZa.EvneZa.InstantErrorLog("Device XML read - can't close stream:" & dbPath, True)
                    End Try

                    ApplicationState.WindowStates(winState).StatoDatiModificati = False
                    ApplicationState.WindowStates(winState).Loaded = False
                    GoTo ARRIVED_HERE
                End Try

                Dim objXmlString As String = ""

                ' The content is read from the path as a whole. A Frozen file is decrypted with
                ' StringCipher using the same 100-byte-derived string as the .WDB check; otherwise
                ' the text is decoded with Windows code page 1252.
                If IsValid Then

                    Dim myTempStore As Byte() = CalneZa.BriraLix.cooler
                    objXmlString = System.IO.File.ReadAllText(dbPath)
                    objXmlString = ECTSCLibrary.StringCipher.Decrypt(objXmlString, CalneZa.StringModule.PULISCI_STRINGA(Text.Encoding.ASCII.GetString(myTempStore, 0, 100)))

                Else
                    objXmlString = System.IO.File.ReadAllText(dbPath, Encoding.GetEncoding(1252))

                End If

                Dim objXmlDoc As XmlDocument = New XmlDocument()

                Try
                    ' Parsing errors, including text left unreadable because decryption did not
                    ' produce XML, are logged; the stream is closed and the load stops with the
                    ' window unloaded.
                    objXmlDoc.LoadXml(objXmlString)
                Catch ex As Exception
                    CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                    CalneZa.EvneZa.InstantErrorLog("Device XML read - LoadXml - Can't read db:" & dbPath, True)
                    Try
                        lowestStream.Close()
                    Catch ex2 As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex2.Message)
                        CalneZa.EvneZa.InstantErrorLog("Device XML read - can't close stream:" & dbPath, True)
                    End Try

                    ApplicationState.WindowStates(winState).StatoDatiModificati = False
                    ApplicationState.WindowStates(winState).Loaded = False
                    GoTo ARRIVED_HERE
                End Try


                Try
                    ' The parsed document is turned into DataSet tables (Main, Texts, Values and
                    ' the other control tables). The stream is closed only after this succeeds; on
                    ' failure wds is dropped, the stream is closed and the load stops.
                    wds.ReadXml(New XmlNodeReader(objXmlDoc))
                    Try
                        lowestStream.Close()
                    Catch ex As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                        CalneZa.EvneZa.InstantErrorLog("Device XML read - can't close stream:" & dbPath, True)
                    End Try
                Catch ex2 As Exception
                    wds = Nothing
                    CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex2.Message)
                    CalneZa.EvneZa.InstantErrorLog("Device XML read - Can't read device db - cripto - serflag=false  (funzione readXML):" & dbPath, True)
                    Try
                        lowestStream.Close()
                    Catch ex3 As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex3.Message)
                        CalneZa.EvneZa.InstantErrorLog("Device XML read - can't close stream:" & dbPath, True)
                    End Try


                    ApplicationState.WindowStates(winState).StatoDatiModificati = False
                    ApplicationState.WindowStates(winState).Loaded = False
                    GoTo ARRIVED_HERE
                End Try


            Catch ex As Exception
                ' Any other exception in the XML read closes the stream if it was opened and
                ' abandons the load with the window marked unloaded.
                If lowestStream IsNot Nothing Then
                    Try
                        lowestStream.Close()
                    Catch ex2 As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex2.Message)
                        CalneZa.EvneZa.InstantErrorLog("Device XML read - can't close stream:" & dbPath, True)
                    End Try
                End If
                ApplicationState.WindowStates(winState).StatoDatiModificati = False
                ApplicationState.WindowStates(winState).Loaded = False

                GoTo ARRIVED_HERE

            End Try

            ' XML layouts store geometry in pixels and .WDB layouts in twips, so this converts to
            ' twips to match the .WDB branch. For example, Left = 100 with 15 twips per pixel
            ' gives 1500; the child window later divides by TwipsPerPixel again.
            winTop = CInt(wds.Tables("Main").Rows(0)("Top")) * MainForm.TwipsPerPixelY
            winLeft = CInt(wds.Tables("Main").Rows(0)("Left")) * MainForm.TwipsPerPixelX
            winWidth = CInt(wds.Tables("Main").Rows(0)("Width")) * MainForm.TwipsPerPixelX
            winHeight = CInt(wds.Tables("Main").Rows(0)("Height")) * MainForm.TwipsPerPixelY

            ' Fills the strip-chart settings from the dataset. The smoothing level passed here is
            ' then replaced by the value read on the next line.
            ReadStripChartSettingsFromDataSet(wds, winState, _
                                              chartSamplingType, _
                                              chartLabelMode, _
                                              chartSingleTrack, _
                                              chartSecondInterval, _
                                              chartLegendDock, _
                                              smoothingLevel)


            ' The Main row's SmoothingLevel is what the window uses; it is range-limited after the
            ' branch like the .WDB value.
            smoothingLevel = wds.Tables("Main").Rows(0)("SmoothingLevel")

        End If


        ' Only sampling types 0, 1 and 3 are kept; any other stored value becomes 0. Only type 1
        ' configures the strip chart at the end.
        Select Case chartSamplingType
            Case 0, 1, 3

            Case Else
                chartSamplingType = 0
        End Select

        ' Intervals outside 2..256 are ignored, leaving the window state's existing
        ' ChartSecondInterval in place. For example, 1 or 300 changes nothing, while 16 is stored.
        If chartSecondInterval >= 2 And chartSecondInterval <= 256 Then
            ApplicationState.WindowStates(winState).ChartSecondInterval = chartSecondInterval
        End If
        ApplicationState.WindowStates(winState).ChartLegendDockMode = chartLegendDock

        ' The smoothing level is limited to 0..10 before it reaches the window state and every
        ' control; a stored 15 becomes 10 and -3 becomes 0.
        If smoothingLevel < 0 Then
            smoothingLevel = 0
        End If
        If smoothingLevel > 10 Then
            smoothingLevel = 10
        End If

        ApplicationState.WindowStates(winState).SmoothingLevel = smoothingLevel


        ' seleziono la tabella dei controlli

        Dim field_list_appo As New List(Of String)
        ' Control records live in the WinCfg table. EnsureGraphFields receives the list later
        ' tested for "BitIndex". When it returns True, WinCfg is made active again so the loops
        ' below read the right table.
        If Path.GetExtension(dbPath).ToUpper = ".WDB" Then
            With objDBa
                .EFIDtbSetActiveTable("WinCfg")


                If EnsureGraphFields(objDBa, field_list_appo) Then
                    .EFIDtbSetActiveTable("WinCfg")
                End If

            End With
        End If

        ' Names of unsupported devices found below, each listed once, for the error message.
        Dim lastMotoreNames As New List(Of String)

        'lettura dei dtb aggiuntivi
        If Path.GetExtension(dbPath).ToUpper = ".WDB" Then
            With objDBa
                ' First pass over the control records only collects the device databases
                ' referenced, before any control is built, so an unsupported device stops the load
                ' before any control is created.
                If .EFIDtbTableRecordsCount > 0 Then


                    .EFIDtbTableRecordsMoveFirst()

                    Do While (Not .EFIDtbTableRecordsEof())
                        Dim ControlType As Short

                        ControlType = .EFIDtbTableRecordSet("ControlType")

                        ' Type 1 records carry no device, so they add nothing to the list.
                        If Not ControlType = 1 Then
                            '******** INSERISCO IL DTB AGGIUNTIVO
                            Dim DB_ECT_da As String = .EFIDtbTableRecordSet("DBName")
                            ' The stored DBName is resolved to a device path, upper-cased and
                            ' passed through DeviceTable.xmlforce. That result is the key used for
                            ' duplicates, and the device name is taken from the base path that
                            ' follows.
                            Dim percorsoDb_da_Gruppo As String = MainForm.DeviceTable.xmlforce(UCase(ResolveDevicePath(DB_ECT_da)))

                            Dim base_path As String = ""
                            Dim base_fname As String = ""
                            Dim completoNodo As String = ""

                            MainForm.DeviceTable.GetBaseAndCompletoFromUnknown(percorsoDb_da_Gruppo, base_path, base_fname, completoNodo)

                            ' extract the device name from the link:
                            Dim DbNameNoExt As String = Path.GetFileNameWithoutExtension(base_path)

                            'caricamento dtb aggiuntivi
                            Dim dbTrovato As Boolean = False
                            ' A database is added once. The comparison trims and upper-cases both
                            ' sides, so "a.xml" and " A.XML" count as the same entry.
                            For Each Atype_array As ApplicationState.DatabaseFileEntry In ListaDBaggiuntivi
                                If Trim(UCase(Atype_array.FullPath)) = Trim(percorsoDb_da_Gruppo.ToUpper) Then
                                    dbTrovato = True
                                    Exit For
                                End If
                            Next
                            If dbTrovato = False Then
                                Dim newtype_array As ApplicationState.DatabaseFileEntry
                                newtype_array.FullPath = percorsoDb_da_Gruppo.ToUpper
                                newtype_array.DeviceName = DbNameNoExt
                                newtype_array.LinkedPath = ""
                                ListaDBaggiuntivi.Add(newtype_array)

                            End If

                        End If
                        .EFIDtbTableRecordsMoveNext()
                    Loop
                End If
            End With
        Else
            ' XML layouts name their device per row. Distinct DeviceName values are gathered from
            ' the Values, MemoryViews, Leds, Sliders and Gauges tables, in that order.
            Dim InstrList As New List(Of String)

            For Each rControl As DataRow In wds.Tables("Values").Rows
                If Not InstrList.Contains(CStr(rControl("DeviceName"))) Then
                    InstrList.Add(CStr(rControl("DeviceName")))
                End If
            Next
            For Each rControl As DataRow In wds.Tables("MemoryViews").Rows
                If Not InstrList.Contains(CStr(rControl("DeviceName"))) Then
                    InstrList.Add(CStr(rControl("DeviceName")))
                End If
            Next
            For Each rControl As DataRow In wds.Tables("Leds").Rows
                If Not InstrList.Contains(CStr(rControl("DeviceName"))) Then
                    InstrList.Add(CStr(rControl("DeviceName")))
                End If
            Next
            For Each rControl As DataRow In wds.Tables("Sliders").Rows
                If Not InstrList.Contains(CStr(rControl("DeviceName"))) Then
                    InstrList.Add(CStr(rControl("DeviceName")))
                End If
            Next
            For Each rControl As DataRow In wds.Tables("Gauges").Rows
                If Not InstrList.Contains(CStr(rControl("DeviceName"))) Then
                    InstrList.Add(CStr(rControl("DeviceName")))
                End If
            Next
            '
            For Each Instrument As String In InstrList

                ' Each instrument name is split into base path, bare database name and complete
                ' path. The bare name becomes FullPath in the list, and the device name is the
                ' base path without its extension.
                Dim dbPnt As String = "" ' path of DB name BASE
                Dim dbPuroPnt As String = "" ' file db com the input type
                Dim dbCompletoPnt As String = "" ' PATH + DB name BASE
                MainForm.DeviceTable.GetBaseAndCompletoFromUnknown(Instrument, dbPnt, dbPuroPnt, dbCompletoPnt)

                ' extract the device name from the Instrument Name :
                Dim DbNameNoExt As String = Path.GetFileNameWithoutExtension(dbPnt)

                'caricamento dtb aggiuntivi
                Dim dbTrovato As Boolean = False
                ' Same duplicate rule as the .WDB branch: trimmed, upper-case comparison on
                ' FullPath.
                For Each Atype_array As ApplicationState.DatabaseFileEntry In ListaDBaggiuntivi
                    If Trim(UCase(Atype_array.FullPath)) = Trim(dbPuroPnt.ToUpper) Then
                        dbTrovato = True
                        Exit For
                    End If
                Next
                If dbTrovato = False Then
                    Dim newtype_array As ApplicationState.DatabaseFileEntry
                    newtype_array.FullPath = dbPuroPnt.ToUpper
                    newtype_array.DeviceName = DbNameNoExt
                    newtype_array.LinkedPath = ""
                    ListaDBaggiuntivi.Add(newtype_array)

                End If
            Next
        End If

        ' Each collected device is looked up by name in the Devices table. Rows with a negative
        ' ChildrenCount are ignored, and the first matching row ends the search; if that row is
        ' marked Unsupported the load will fail.
        For Each ltypbasearray As ApplicationState.DatabaseFileEntry In ListaDBaggiuntivi
            Dim ifind As Integer = MainForm.DeviceTable.DevicesDataSet.Tables("Devices").Rows.Count - 1
            For iiii As Integer = 0 To ifind
                If CInt(MainForm.DeviceTable.DevicesDataSet.Tables("Devices").Rows(iiii)("ChildrenCount")) < 0 Then
                    'Skip the device if has a negative sign children count
                Else
                    If CStr(MainForm.DeviceTable.DevicesDataSet.Tables("Devices").Rows(iiii)("DeviceName")) = ltypbasearray.DeviceName Then
                        If CBool(MainForm.DeviceTable.DevicesDataSet.Tables("Devices").Rows(iiii)("Unsupported")) Then
                            flagERRORE = True
                            If Not lastMotoreNames.Contains(ltypbasearray.DeviceName) Then
                                lastMotoreNames.Add(ltypbasearray.DeviceName)
                            End If
                        End If
                        ' Only the first matching row is checked, so a later duplicate row with a
                        ' different Unsupported value has no effect.
                        Exit For
                    End If
                End If
            Next
        Next
        ' Message 147 is shown with the list of unsupported device names, then the window is
        ' marked unloaded and the load stops before any control exists.
        If flagERRORE Then
            Dim vecOpen As String() = lastMotoreNames.ToArray
            MessageBoxHelper.MsgBoxCustom(MainForm.LanguageCode, _
                                          MainForm.MessageCatalog, _
                                          MainForm.MessageCaption, _
                                          ApplicationState.OwnerForm, _
                                          MsgBoxStyle.OkOnly, _
                                          147, _
                                          vecOpen)
            ApplicationState.WindowStates(winState).StatoDatiModificati = False
            ApplicationState.WindowStates(winState).Loaded = False


            GoTo ARRIVED_HERE

        End If

        ' The flags are set True for every source; only the .WDB check below can clear them, so
        ' XML layouts never use these defaults.
        flagSamplingIsDefined = True
        flagSamplingTypeIsDefined = True
        flagLedSizeIsDefined = True
        flagGaugeDividerIsDefined = True
        flagGaugeDelayIsDefined = True
        flagGaugeMajorIsDefined = True
        flagGaugeSizeIsDefined = True
        flagCommandSizeIsDefined = True
        flagAlignToDBIsDefined = True

        If Path.GetExtension(dbPath).ToUpper = ".WDB" Then
            With objDBa

                ' Missing columns are added to the table now, so the per-record defaults assigned
                ' in the control loop can be written into them and saved when the file is saved at
                ' the end.
                If .EFIDtbTableFieldExists("MinimumSamplingInterval") = False Then
                    .EFIDtbTableAddField("MinimumSamplingInterval", 7, 0)
                    flagSamplingIsDefined = False
                End If

                If .EFIDtbTableFieldExists("SamplingType") = False Then
                    .EFIDtbTableAddField("SamplingType", 4, 0)
                    flagSamplingTypeIsDefined = False
                End If

                If .EFIDtbTableFieldExists("LedSize") = False Then
                    .EFIDtbTableAddField("LedSize", 4, 0)
                    flagLedSizeIsDefined = False
                End If

                If .EFIDtbTableFieldExists("CommandSize") = False Then
                    .EFIDtbTableAddField("CommandSize", 4, 0)
                    flagCommandSizeIsDefined = False
                End If

                If .EFIDtbTableFieldExists("AlignToDB") = False Then
                    .EFIDtbTableAddField("AlignToDB", 1, 0)
                    flagAlignToDBIsDefined = False
                End If

                ' The gauge columns are not added; a cleared flag only makes gauges fall back to 0
                ' for divider, delay and major, or skip the encoded gauge block.
                If .EFIDtbTableFieldExists("GaugeDivider") = False Then

                    flagGaugeDividerIsDefined = False

                End If

                If .EFIDtbTableFieldExists("GaugeDelay") = False Then

                    flagGaugeDelayIsDefined = False

                End If

                If .EFIDtbTableFieldExists("GaugeMajor") = False Then

                    flagGaugeMajorIsDefined = False

                End If

                If .EFIDtbTableFieldExists("Gauge") = False Then
                    flagGaugeSizeIsDefined = False
                End If


            End With
        End If

        ' Second pass over the WinCfg records: each supported record becomes one control object
        ' registered under this window.
        If Path.GetExtension(dbPath).ToUpper = ".WDB" Then
            With objDBa
                Dim ControlType As Short

                Dim false_edi_id As Byte
                Dim false_db_name As String

                Dim false_base_path As String = ""
                Dim false_base_fname As String = ""
                Dim false_completoNodo As String = ""

                If .EFIDtbTableRecordsCount > 0 Then

                    Dim gridX As Integer
                    Dim gridY As Integer

                    .EFIDtbTableRecordsMoveFirst()

                    Do While (Not .EFIDtbTableRecordsEof())

                        ControlType = .EFIDtbTableRecordSet("ControlType")
                        Select Case ControlType
                            ' Types 1, 2, 4, 5, 6, 11 and 13 become controls; records of any other
                            ' type are skipped without error.
                            Case 1, 2, 4, 5, 6, 11, 13

                                ' The record ID becomes both the control ID and part of the
                                ' collection key built by BuildTimestampedId, together with the
                                ' window index.
                                idevice = CShort(Val(.EFIDtbTableRecordSet("ID")))

                                descr_key = BuildTimestampedId(winState, idevice)

                                wGroup = New TalvaLor.CtrlWinClass
                                wGroup.MyKeyInCollection = descr_key
                                wGroup.windowindex = winState

                                wGroup.tipo = ControlType

                                ' Slider controls start with "NONE" as their last value text.
                                If wGroup.tipo = 6 Then
                                    wGroup.LastF4ValoreBinarioPotComeStringa = "NONE"
                                End If
                                wGroup.ID = idevice

                                wGroup.OrdineScritturaPerLogStoreEChart = idevice

                                wGroup.SmoothingLevel = smoothingLevel

                                ' The table index comes from TabAdr. CanAdr is read under a Try so
                                ' that a record where it cannot be read keeps 0; the value is only
                                ' used in the missing-device message and dialog.
                                wGroup.VarAddressAndSize.VarSource.StaticTableIndex = .EFIDtbTableRecordSet("TabAdr")
                                false_edi_id = 0
                                Try
                                    false_edi_id = .EFIDtbTableRecordSet("CanAdr")
                                Catch ex As Exception
                                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try


                                false_db_name = .EFIDtbTableRecordSet("DBName")
                                false_base_path = ""
                                false_base_fname = ""
                                false_completoNodo = ""

                                ' Only non-text controls resolve their device. Text controls keep
                                ' the empty base, file and complete paths set just above.
                                If Not wGroup.tipo = 1 Then
                                    '******** INSERISCO IL DTB AGGIUNTIVO

                                    MainForm.DeviceTable.GetBaseAndCompletoFromUnknown(MainForm.DeviceTable.xmlforce(UCase(ResolveDevicePath(false_db_name))), false_base_path, false_base_fname, false_completoNodo)

                                End If

                                wGroup.DbMis_set(false_base_path, false_base_fname, false_completoNodo)


                                ' The first non-text control's base name becomes dbg_DirName;
                                ' later device loads overwrite it with the loaded device name.
                                If Not wGroup.tipo = 1 Then
                                    If dbg_DirName = "" Then
                                        dbg_DirName = wGroup.DbMisBasePuro_get
                                    End If
                                End If

                                Select Case wGroup.tipo

                                    Case 1
                                        wGroup.DbMisBasePuro_set("")

                                    Case Else

                                        ' When the control's device file does not exist, the code
                                        ' first looks for an earlier replacement in linkedDevices
                                        ' whose LinkedPath matches the control's complete path and
                                        ' whose device name matches.
                                        If Not System.IO.File.Exists(wGroup.DbMisCompleto_get) Then
                                            ' cerca il db relativo al nome esterno
                                            dbg_NomeDb_2_Read_puro = wGroup.DbMisBasePuro_get
                                            dbg_NomeDb_2_Read_completo = ""
                                            For Each itype_array As ApplicationState.DatabaseFileEntry In linkedDevices
                                                If Trim(UCase(itype_array.LinkedPath)) = Trim(UCase(wGroup.DbMisCompleto_get)) And itype_array.DeviceName = dbg_NomeDb_2_Read_puro Then
                                                    dbg_NomeDb_2_Read_completo = UCase(itype_array.FullPath)
                                                    Exit For
                                                End If
                                            Next

                                            ' With no earlier replacement, message 18 asks whether
                                            ' to pick a device, showing the missing path and the
                                            ' CanAdr value. Answering No leaves the path empty,
                                            ' which aborts the load below.
                                            If dbg_NomeDb_2_Read_completo = "" Then
                                                'errore non trovato: chiede di selezionare il device
                                                Dim o05 As String() = {"[" & wGroup.DbMisCompleto_get & " - EDI ID =" & Trim(false_edi_id) & "]"}
                                                msgbtnRis = MessageBoxHelper.MsgBoxCustom(MainForm.LanguageCode, _
                                                                                          MainForm.MessageCatalog, _
                                                                                          MainForm.MessageCaption, _
                                                                                          ApplicationState.OwnerForm, _
                                                                                          MsgBoxStyle.YesNo, 18, o05)

                                                If msgbtnRis = MsgBoxResult.Yes Then
                                                    ' DtbEditContext is the shared input and output of
                                                    ' the device-channel dialog: it is primed with the
                                                    ' device name, the CanAdr value and the Channels
                                                    ' table, and SelectedDevice holds the user's choice
                                                    ' afterwards.
                                                    With ApplicationState.DtbEditContext
                                                        .ChannelName = ""
                                                        .ChannelIndex = 0
                                                        .DeviceName = dbg_NomeDb_2_Read_puro
                                                        .EdiId = false_edi_id
                                                        .FieldName = ""
                                                        .FieldValue = ""
                                                        .SelectedDevice = ""
                                                        .RowIndex = 0
                                                        .ColumnIndex = 0
                                                        .IsReadOnly = False
                                                        .IsModified = False
                                                        .TableName = "Channels"
                                                        .IsSlider = wGroup.tipo = 6
                                                    End With
                                                    ' The dialog-open flag is saved, set for the modal
                                                    ' dialog and restored afterwards. CallerWindowIndex
                                                    ' tells the dialog which window asked.
                                                    Dim frmDeviceChannel_bkp As Boolean = MainForm.DeviceChannelDialogOpen
                                                    MainForm.DeviceChannelDialogOpen = True
                                                    ApplicationState.CallerWindowIndex = winState
                                                    My.Forms.frmDeviceChannel.ShowDialog(My.Forms.frmMDI)
                                                    MainForm.DeviceChannelDialogOpen = frmDeviceChannel_bkp

                                                    With ApplicationState.DtbEditContext
                                                        .DeviceName = ""
                                                        .EdiId = false_edi_id
                                                    End With
                                                    ' The chosen device name is turned into a full path;
                                                    ' an empty or unknown choice gives a path that fails
                                                    ' the existence test.
                                                    dbg_NomeDb_2_Read_completo = MainForm.DeviceTable.GetDevice_PathAndBaseName_DaStringa(ApplicationState.DtbEditContext.SelectedDevice)
                                                    ' A valid choice marks the window's data as
                                                    ' modified, records the replacement in linkedDevices
                                                    ' and loads that device's properties into the
                                                    ' window's device dataset.
                                                    If System.IO.File.Exists(dbg_NomeDb_2_Read_completo) Then
                                                        ApplicationState.WindowStates(winState).StatoDatiModificati = True
                                                        dbg_NomeDb_2_Read_completo = Trim(UCase(dbg_NomeDb_2_Read_completo))

                                                        Dim newLinkedDevice As ApplicationState.DatabaseFileEntry
                                                        newLinkedDevice.LinkedPath = UCase(wGroup.DbMisBase_get)
                                                        newLinkedDevice.FullPath = UCase(dbg_NomeDb_2_Read_completo)
                                                        newLinkedDevice.DeviceName = dbg_NomeDb_2_Read_puro
                                                        linkedDevices.Add(newLinkedDevice)
                                                        If ApplicationState.WindowStates(winState).setCurrentDtb(MainForm.LanguageCode, MainForm.DevicesFolder, dbg_NomeDb_2_Read_completo, MainForm.DeviceTable) Then
                                                            writingWinInitFlag = False

                                                            TalvaLor.DeviceProperties.GetMainDevicePropertiesByDeviceIndex(
                                                                MainForm.DeviceTable,
                                                                MainForm.CommChannels(0).ECTCommObj,
                                                                CommModes.Offline,
                                                                ApplicationState.SimulationMode,
                                                                writingWinInitFlag,
                                                                True,
                                                                True,
                                                                ApplicationState.WindowStates(winState).update_controllo_da_vettore_DbDeviceDiverso.Dataset,
                                                                ApplicationState.WindowStates(winState).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted,
                                                                dbg_DeviceName,
                                                                MainForm.DeviceTable.GetDevice_MainIndex(dbg_NomeDb_2_Read_completo))
                                                        End If
                                                    Else
                                                        dbg_NomeDb_2_Read_completo = ""
                                                    End If


                                                Else
                                                    dbg_NomeDb_2_Read_completo = ""
                                                End If

                                            End If

                                            ' If there is still no device file, every control
                                            ' already registered for this window is closed and the
                                            ' load stops with the window unloaded.
                                            If Not System.IO.File.Exists(dbg_NomeDb_2_Read_completo) Then

                                                For Each MyCtrlgrp As TalvaLor.CtrlWinClass In ApplicationState.Controls
                                                    If MyCtrlgrp.windowindex = winState Then
                                                        CloseControl(MyCtrlgrp)
                                                    End If
                                                Next

                                                ApplicationState.WindowStates(winState).StatoDatiModificati = False
                                                ApplicationState.WindowStates(winState).Loaded = False
                                                GoTo ARRIVED_HERE
                                            End If


                                            ' The control is bound to the chosen file, and that
                                            ' device becomes the current database, with its
                                            ' properties loaded and its name kept in
                                            ' dbg_DeviceName.
                                            false_base_path = ""
                                            false_base_fname = ""
                                            false_completoNodo = ""
                                            MainForm.DeviceTable.GetBaseAndCompletoFromUnknown(UCase(dbg_NomeDb_2_Read_completo), false_base_path, false_base_fname, false_completoNodo)
                                            wGroup.DbMis_set(false_base_path, false_base_fname, false_completoNodo)

                                            If ApplicationState.WindowStates(winState).setCurrentDtb(MainForm.LanguageCode, MainForm.DevicesFolder, wGroup.DbMisCompleto_get, MainForm.DeviceTable) Then

                                                writingWinInitFlag = False

                                                TalvaLor.DeviceProperties.GetMainDevicePropertiesByDeviceIndex(
                                                    MainForm.DeviceTable,
                                                    MainForm.CommChannels(0).ECTCommObj,
                                                    CommModes.Offline,
                                                    ApplicationState.SimulationMode,
                                                    writingWinInitFlag,
                                                    True,
                                                    True,
                                                    ApplicationState.WindowStates(winState).update_controllo_da_vettore_DbDeviceDiverso.Dataset,
                                                    ApplicationState.WindowStates(winState).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted,
                                                    dbg_DeviceName,
                                                    MainForm.DeviceTable.GetDevice_Index(wGroup.DbMisCompleto_get))

                                                dbg_DirName = dbg_DeviceName
                                            End If

                                        Else
                                            ' dbg_ActualBase remembers the last device whose
                                            ' properties were loaded, so consecutive controls on
                                            ' the same device skip the reload. It is updated even
                                            ' when setCurrentDtb fails.
                                            If UCase(wGroup.DbMisCompleto_get) <> dbg_ActualBase Then
                                                If ApplicationState.WindowStates(winState).setCurrentDtb(MainForm.LanguageCode, MainForm.DevicesFolder, wGroup.DbMisCompleto_get, MainForm.DeviceTable) Then

                                                    old_enable_number_value = False

                                                    dbg_DeviceName = wGroup.DbMisBasePuro_get

                                                    TalvaLor.DeviceProperties.GetMainDevicePropertiesByDeviceIndex(
                                                        MainForm.DeviceTable,
                                                        MainForm.CommChannels(0).ECTCommObj,
                                                        CommModes.Offline,
                                                        ApplicationState.SimulationMode,
                                                        old_enable_number_value,
                                                        True,
                                                        True,
                                                        ApplicationState.WindowStates(winState).update_controllo_da_vettore_DbDeviceDiverso.Dataset,
                                                        ApplicationState.WindowStates(winState).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted,
                                                        dbg_DeviceName,
                                                        MainForm.DeviceTable.GetDevice_Index(wGroup.DbMisCompleto_get))
                                                    dbg_DirName = dbg_DeviceName
                                                End If

                                                dbg_ActualBase = UCase(wGroup.DbMisCompleto_get)
                                            End If
                                        End If

                                        ' The control's device name is set from dbg_DeviceName,
                                        ' which may still hold the name from an earlier control
                                        ' when the device was not reloaded for this one.
                                        wGroup.DbMisBasePuro_set(dbg_DeviceName)
                                End Select

                                ' Each distinct pair of file path and device name is recorded once
                                ' in loadedDevices.
                                If System.IO.File.Exists(wGroup.DbMisCompleto_get) Then
                                    old_serversal = False

                                    For Each itype_array As ApplicationState.DatabaseFileEntry In loadedDevices
                                        If Trim(UCase(itype_array.FullPath)) = Trim(UCase(wGroup.DbMisCompleto_get)) And itype_array.DeviceName = wGroup.DbMisBasePuro_get Then
                                            old_serversal = True
                                            Exit For
                                        End If

                                    Next

                                    If Not old_serversal Then

                                        ' aggiunge nell'array di lavoro un nuovo device
                                        Dim newLoadedDevice As ApplicationState.DatabaseFileEntry
                                        With newLoadedDevice
                                            .FullPath = Trim(UCase(wGroup.DbMisCompleto_get))
                                            .DeviceName = wGroup.DbMisBasePuro_get
                                            .LinkedPath = ""
                                        End With

                                        loadedDevices.Add(newLoadedDevice)

                                    End If
                                End If

                                ' Without the AlignToDB column every control starts unaligned.
                                If flagAlignToDBIsDefined Then
                                    wGroup.AlignToDB = .EFIDtbTableRecordSet("AlignToDB")
                                Else
                                    wGroup.AlignToDB = False
                                End If


                                ' The ControlTag value replaces the ID assigned to the same
                                ' property above.
                                wGroup.OrdineScritturaPerLogStoreEChart = Val(.EFIDtbTableRecordSet("ControlTag"))

                                ' Positions are stored in twips. They are converted to pixels,
                                ' snapped by the two helpers and converted back. For example, 1530
                                ' twips at 15 twips per pixel is 102 pixels before snapping, and
                                ' the snapped value times 15 is stored.
                                gridX = .EFIDtbTableRecordSet("ControlPosX") / MainForm.TwipsPerPixelX
                                gridY = .EFIDtbTableRecordSet("ControlPosY") / MainForm.TwipsPerPixelY

                                gridX = RoundToNearestMultipleOf8(gridX)
                                gridY = SnapToMultipleOf8(gridY)

                                wGroup.posx = gridX * MainForm.TwipsPerPixelX
                                wGroup.posy = gridY * MainForm.TwipsPerPixelY

                                wGroup.CustomTitle = .EFIDtbTableRecordSet("ControlText1")
                                wGroup.CustomAuxiliaryText = .EFIDtbTableRecordSet("ControlText2")

                                ' Each stored color integer is converted to a .NET Color and back,
                                ' so the control keeps the value produced by that pair of helpers
                                ' rather than the raw field.
                                wGroup.CustomValueBackcolor = Val(.EFIDtbTableRecordSet("ControlBackColor"))
                                coloreTmp = CalneZa.FormAndControlModule.GetNETColorFromInt(wGroup.CustomValueBackcolor)
                                wGroup.CustomValueBackcolor = CalneZa.FormAndControlModule.GetIntColorFromNET(coloreTmp)

                                wGroup.CustomValueForecolor = Val(.EFIDtbTableRecordSet("ControlForeColor"))
                                coloreTmp = CalneZa.FormAndControlModule.GetNETColorFromInt(wGroup.CustomValueForecolor)
                                wGroup.CustomValueForecolor = CalneZa.FormAndControlModule.GetIntColorFromNET(coloreTmp)


                                ' The font size falls back to the application default when the
                                ' stored size is zero, negative or non-numeric, because Val
                                ' returns 0 for text. Style flags are combined with Or, so bold
                                ' plus underline gives Bold Or Underline.
                                Dim fn_read As String = .EFIDtbTableRecordSet("ControlFontName")
                                Dim fs_read As Single = ApplicationState.DefaultFont.Size
                                If CSng(Val(.EFIDtbTableRecordSet("ControlFontSize"))) > 0 Then
                                    fs_read = Val(.EFIDtbTableRecordSet("ControlFontSize"))
                                End If

                                Dim fb_read As Boolean = .EFIDtbTableRecordSet("ControlFontBold")
                                Dim fst_read As Boolean = .EFIDtbTableRecordSet("ControlFontStrike")
                                Dim fi_read As Boolean = .EFIDtbTableRecordSet("ControlFontItalic")
                                Dim fu_read As Boolean = .EFIDtbTableRecordSet("ControlFontUnderline")

                                Dim fstyle_read As FontStyle = New FontStyle
                                fstyle_read = FontStyle.Regular
                                If fb_read Then
                                    fstyle_read = fstyle_read Or FontStyle.Bold
                                End If
                                If fi_read Then
                                    fstyle_read = fstyle_read Or FontStyle.Italic
                                End If
                                If fst_read Then
                                    fstyle_read = fstyle_read Or FontStyle.Strikeout
                                End If
                                If fu_read Then
                                    fstyle_read = fstyle_read Or FontStyle.Underline
                                End If


                                wGroup.Fonte = New Font(fn_read, fs_read, fstyle_read)

                                ' ControlMax holds the variable address. A negative value leaves
                                ' the address initialized with no address set; zero or more is set
                                ' as the address.
                                Dim new_addr As Long = Val(.EFIDtbTableRecordSet("ControlMax"))

                                Dim new_addr_dl As New CalneZa.AddressS

                                new_addr_dl.Initialize()
                                If new_addr < 0 Then
                                    new_addr_dl.Initialize()
                                Else
                                    new_addr_dl.SetAddress(new_addr)
                                End If
                                wGroup.VarAddressAndSize.VarSource.FullAddressProperty(ApplicationState.SimulationMode) = new_addr_dl

                                ' Address and memory-view controls take the larger of ControlMin
                                ' and ControlAlarm as their size, so 4 and 8 give 8; all other
                                ' types use size 0.
                                Select Case wGroup.tipo
                                    Case 11, 13
                                        wGroup.VarAddressAndSize.VarSource.CustomSize(ApplicationState.SimulationMode) = CalneZa.MathModule.MaxOfInt(Val(.EFIDtbTableRecordSet("ControlMin")), Val(.EFIDtbTableRecordSet("ControlAlarm")))
                                    Case Else
                                        wGroup.VarAddressAndSize.VarSource.CustomSize(ApplicationState.SimulationMode) = 0
                                End Select


                                ' ControlWarning gives the row-size exponent, and ControlStep
                                ' gives the bit flags that choose the display conversion for type
                                ' 11 further on.
                                wGroup.EsponenteBase2NByteMemDumpRiga = Val(.EFIDtbTableRecordSet("ControlWarning"))

                                gsize_extDB = Val(.EFIDtbTableRecordSet("ControlStep"))

                                wGroup.SliderOrientation = Val(.EFIDtbTableRecordSet("ControlGaugeType"))

                                wGroup.CtrlAggiornabile = True

                                wGroup.CustomTitlePosition = Val(.EFIDtbTableRecordSet("ControlPosTxt1"))
                                wGroup.CustomAuxiliaryTextPosition = Val(.EFIDtbTableRecordSet("ControlPosTxt2"))

                                wGroup.LarghezzaTesto1 = Val(.EFIDtbTableRecordSet("ControlWidthTxt1"))
                                wGroup.LarghezzaTesto2 = Val(.EFIDtbTableRecordSet("ControlWidthTxt2"))
                                wGroup.LarghezzaTestoV = Val(.EFIDtbTableRecordSet("ControlWidthTxtV"))

                                wGroup.CustomTitleForeColor = Val(.EFIDtbTableRecordSet("ControlNameForeColor"))
                                coloreTmp = CalneZa.FormAndControlModule.GetNETColorFromInt(wGroup.CustomTitleForeColor)
                                wGroup.CustomTitleForeColor = CalneZa.FormAndControlModule.GetIntColorFromNET(coloreTmp)

                                wGroup.CustomTitleBackColor = Val(.EFIDtbTableRecordSet("ControlNameBackColor"))
                                coloreTmp = CalneZa.FormAndControlModule.GetNETColorFromInt(wGroup.CustomTitleBackColor)
                                wGroup.CustomTitleBackColor = CalneZa.FormAndControlModule.GetIntColorFromNET(coloreTmp)


                                ' Storing to calibration is enabled only when the map number is
                                ' above 0 and the map is visible; a hidden map turns it off
                                ' regardless of the number.
                                wGroup.StoreToCalibration1Enable = (CShort(Val(.EFIDtbTableRecordSet("ControlStoreMapNumber"))) > 0)

                                wGroup.StoreDescriptorName = .EFIDtbTableRecordSet("ControlStoreDescriptorName")
                                wGroup.StoreMapVisibility = .EFIDtbTableRecordSet("ControlStoreMapVisibility")
                                If wGroup.StoreMapVisibility = False Then
                                    wGroup.StoreToCalibration1Enable = False
                                End If


                                '<---------- GRAPH COLOR COMPATIBILITY CODE
                                If .EFIDtbTableFieldExists("ControlGraphColor") Then
                                    ' Graph settings are optional columns; absent ones fall back
                                    ' to color -1, both axes visible and no automatic minimum or
                                    ' maximum.
                                    wGroup.GraphColor = .EFIDtbTableRecordSet("ControlGraphColor")
                                Else
                                    wGroup.GraphColor = -1
                                End If

                                If .EFIDtbTableFieldExists("GraphRightAxisIsVisible") Then
                                    wGroup.RightAxisIsVisible = .EFIDtbTableRecordSet("GraphRightAxisIsVisible")
                                Else
                                    wGroup.RightAxisIsVisible = True
                                End If

                                If .EFIDtbTableFieldExists("GraphLeftAxisIsVisible") Then
                                    wGroup.LeftAxisIsVisible = .EFIDtbTableRecordSet("GraphLeftAxisIsVisible")
                                Else
                                    wGroup.LeftAxisIsVisible = True
                                End If

                                If .EFIDtbTableFieldExists("GraphAutomaticMinimum") Then
                                    wGroup.GraphAutomaticMinimum = .EFIDtbTableRecordSet("GraphAutomaticMinimum")
                                Else
                                    wGroup.GraphAutomaticMinimum = False
                                End If

                                If .EFIDtbTableFieldExists("GraphAutomaticMaximum") Then
                                    wGroup.GraphAutomaticMaximum = .EFIDtbTableRecordSet("GraphAutomaticMaximum")
                                Else
                                    wGroup.GraphAutomaticMaximum = False
                                End If
                                '<---------- END OF GRAPH COLOR COMPATIBILITY CODE


                                wGroup.VarAddressAndSize.VarSource.FactoryName = .EFIDtbTableRecordSet("Name")

                                wGroup.CustomDescription = .EFIDtbTableRecordSet("Desc")

                                wGroup.UMisEn = .EFIDtbTableRecordSet("UnitEn")
                                ' Gains and offsets go through ParseLegacyNumber rather than Val,
                                ' so the stored text is read by that helper's rules.
                                wGroup.CustomG1 = ParseLegacyNumber(.EFIDtbTableRecordSet("G1"))
                                wGroup.CustomO1 = ParseLegacyNumber(.EFIDtbTableRecordSet("O1"))

                                wGroup.CustomG2 = ParseLegacyNumber(.EFIDtbTableRecordSet("G2"))
                                wGroup.CustomO2 = ParseLegacyNumber(.EFIDtbTableRecordSet("O2"))

                                wGroup.CustomDatoDefaultInBinario_positivo = .EFIDtbTableRecordSet("Default")

                                wGroup.CustomConversionANDType = .EFIDtbTableRecordSet("DataType")

                                ' SourceVarType defaults to 0 when the column is absent; for type
                                ' 11 with no size flags, the value 3 selects the size-based
                                ' conversion below.
                                If .EFIDtbTableFieldExists("SourceVarType") Then
                                    wGroup.DtbELFVarType = .EFIDtbTableRecordSet("SourceVarType")
                                Else
                                    wGroup.DtbELFVarType = 0
                                End If


                                wGroup.BitSequence = .EFIDtbTableRecordSet("BitSequence")

                                ' When field_list_appo contains "BitIndex", the bit index is taken
                                ' from the default value rather than from the column.
                                If field_list_appo.Contains("BitIndex") Then
                                    wGroup.BitIndex = wGroup.CustomDatoDefaultInBinario_positivo
                                Else
                                    wGroup.BitIndex = Val(.EFIDtbTableRecordSet("BitIndex"))
                                End If


                                ' ripristino dalla stringa semicolon delimited dei colori da applicare ai ranges dei controlli
                                Dim redStr As String = ""
                                Dim yellowStr As String = ""
                                Dim okStr As String = ""

                                ' Each range string is read only if its column exists; missing
                                ' ones stay empty when passed to SetRangeValuesFromStrings.
                                If .EFIDtbTableFieldExists("RedAlertRanges") Then
                                    redStr = .EFIDtbTableRecordSet("RedAlertRanges")
                                End If

                                If .EFIDtbTableFieldExists("YellowAlertRanges") Then
                                    yellowStr = .EFIDtbTableRecordSet("YellowAlertRanges")
                                End If

                                If .EFIDtbTableFieldExists("OkRanges") Then
                                    okStr = .EFIDtbTableRecordSet("OkRanges")
                                End If

                                wGroup.SetRangeValuesFromStrings(redStr, yellowStr, okStr)

                                ' Comando associato allo switch
                                If .EFIDtbTableFieldExists("CommandEnable") Then
                                    ' Command settings are optional columns; without them the
                                    ' command is disabled with empty ON and OFF values, image type
                                    ' 0 and shortcut 0.
                                    wGroup.CommandEnabled = .EFIDtbTableRecordSet("CommandEnable")
                                Else
                                    wGroup.CommandEnabled = False
                                End If

                                If .EFIDtbTableFieldExists("CommandValue_ON") Then
                                    wGroup.CommandValue_ON = .EFIDtbTableRecordSet("CommandValue_ON")
                                Else
                                    wGroup.CommandValue_ON = ""
                                End If

                                If .EFIDtbTableFieldExists("CommandValue_OFF") Then
                                    wGroup.CommandValue_OFF = .EFIDtbTableRecordSet("CommandValue_OFF")
                                Else
                                    wGroup.CommandValue_OFF = ""
                                End If

                                If .EFIDtbTableFieldExists("CommandImage_Type") Then
                                    wGroup.CommandImage_Type = .EFIDtbTableRecordSet("CommandImage_Type")
                                    wGroup.CommandSizeIsDefined = False
                                Else
                                    wGroup.CommandImage_Type = 0
                                    wGroup.CommandSizeIsDefined = False
                                End If

                                If .EFIDtbTableFieldExists("CommandShortCut") Then
                                    wGroup.CommandShortCutIndex = Val(.EFIDtbTableRecordSet("CommandShortCut"))
                                Else
                                    wGroup.CommandShortCutIndex = 0
                                End If

                                ' A conversion type whose low byte is exactly 1 has that 1 removed
                                ' before the type-specific rules below, so &H101 becomes &H100.
                                If (wGroup.CustomConversionANDType) Mod &H100 = 1 Then
                                    wGroup.CustomConversionANDType -= 1
                                End If
                                ' Memory views always get &H200; address controls choose from the
                                ' ControlStep flags; every other type is only changed when
                                ' IsSigned reports the current value as signed.
                                Select Case wGroup.tipo
                                    Case 13
                                        wGroup.CustomConversionANDType = &H200   ' NUMERO HEX 8 bytes

                                    Case 11
                                        ' The ControlStep bits are tested in the order 64, 4, 32,
                                        ' 8, 16, and the first one set wins. For example, 12 (4 +
                                        ' 8) gives &H200 and 40 (32 + 8) gives &H500. With bit 64,
                                        ' sizes 4 and 8 give 0 and other sizes give &H200.
                                        If (gsize_extDB And 64L) <> 0 Then
                                            Select Case wGroup.VarAddressAndSize.VarSource.CustomSize(ApplicationState.SimulationMode)
                                                Case 4, 8
                                                    wGroup.CustomConversionANDType = &H0
                                                Case Else
                                                    wGroup.CustomConversionANDType = &H200   ' NUMERO HEX 8 bytes

                                            End Select

                                        ElseIf (gsize_extDB And 4L) <> 0 Then
                                            wGroup.CustomConversionANDType = &H200

                                        ElseIf (gsize_extDB And 32L) <> 0 Then
                                            wGroup.CustomConversionANDType = &H500

                                        ElseIf (gsize_extDB And 8L) <> 0 Then
                                            wGroup.CustomConversionANDType = &H300

                                        ElseIf (gsize_extDB And 16L) <> 0 Then
                                            wGroup.CustomConversionANDType = &H400

                                        Else
                                            ' With none of those bits set, source variable type 3
                                            ' repeats the size rule of bit 64. Otherwise a type
                                            ' that IsSigned reports as signed becomes &H100 and
                                            ' any other becomes 0.
                                            If wGroup.DtbELFVarType = 3 Then
                                                Select Case wGroup.VarAddressAndSize.VarSource.CustomSize(ApplicationState.SimulationMode)
                                                    Case 4, 8
                                                        wGroup.CustomConversionANDType = &H0
                                                    Case Else
                                                        wGroup.CustomConversionANDType = &H200   ' NUMERO HEX 8 bytes

                                                End Select
                                            Else
                                                If CalneZa.EvneZa.IsSigned(wGroup.CustomConversionANDType) Then
                                                    wGroup.CustomConversionANDType = &H100  ' NUMERO DECIMALE
                                                Else
                                                    wGroup.CustomConversionANDType = 0  ' NUMERO HEX N BYTES
                                                End If


                                            End If

                                        End If


                                    Case Else

                                        ' For the other control types only a type that IsSigned
                                        ' reports as signed is replaced, by &H100; other values
                                        ' are kept.
                                        If CalneZa.EvneZa.IsSigned(wGroup.CustomConversionANDType) Then
                                            wGroup.CustomConversionANDType = &H100  ' NUMERO DECIMALE
                                        End If

                                End Select

                                ' &H600 is not kept as a conversion type; after every rule above
                                ' it is turned into 0.
                                If wGroup.CustomConversionANDType = &H600 Then
                                    wGroup.CustomConversionANDType = 0
                                End If

                                ' An empty Format field gives an empty custom format.
                                If .EFIDtbTableRecordSet("Format") <> "" Then
                                    wGroup.CustomFormat = .EFIDtbTableRecordSet("Format")
                                Else
                                    wGroup.CustomFormat = ""
                                End If

                                Select Case wGroup.tipo

                                    ' Slider limits are parsed under separate Try blocks, so a bad
                                    ' LimMax does not stop LimMin from being read. A slider ID of
                                    ' 0 becomes 7.
                                    Case 6

                                        Try
                                            wGroup.PotLimMaxBinario_positivo = ParseLegacyNumber(.EFIDtbTableRecordSet("LimMax"))
                                        Catch e As Exception
                                            CalneZa.CommonModuleAC.SuperDebugPrint(e.Message)
                                        End Try

                                        Try
                                            wGroup.PotLimMinBinario_positivo = ParseLegacyNumber(.EFIDtbTableRecordSet("LimMin"))
                                        Catch e As Exception
                                            CalneZa.CommonModuleAC.SuperDebugPrint(e.Message)

                                        End Try

                                        wGroup.SliderID = .EFIDtbTableRecordSet("Led")

                                        If wGroup.SliderID = 0 Then
                                            wGroup.SliderID = 7
                                        End If

                                    ' LED controls read their engineering limits, their bounds and
                                    ' the LED color ID from the shared Led column.
                                    Case 4

                                        wGroup.LedLimMaxIng = ParseLegacyNumber(.EFIDtbTableRecordSet("LimMax"))
                                        wGroup.LedLimMinIng = ParseLegacyNumber(.EFIDtbTableRecordSet("LimMin"))
                                        wGroup.LowerBound = .EFIDtbTableRecordSet("LowerBound")
                                        wGroup.UpperBound = .EFIDtbTableRecordSet("UpperBound")

                                        wGroup.LedColorID = .EFIDtbTableRecordSet("Led")

                                    ' All remaining types store LimMax and LimMin as their
                                    ' engineering limits.
                                    Case Else
                                        wGroup.CustomLimMaximumIng = ParseLegacyNumber(.EFIDtbTableRecordSet("LimMax"))
                                        wGroup.CustomLimMinimumIng = ParseLegacyNumber(.EFIDtbTableRecordSet("LimMin"))
                                End Select

                                wGroup.CustomSpedDefaultSeDisab = Val(.EFIDtbTableRecordSet("SendDefaultIfDis"))
                                If wGroup.CustomSpedDefaultSeDisab = 0 And Not CShort(Val(.EFIDtbTableRecordSet("SendDefaultIfDis"))) = 0 Then
                                    .EFIDtbTableRecordSet("SendDefaultIfDis") = wGroup.CustomSpedDefaultSeDisab
                                End If

                                ' Without the column (flag cleared) the interval becomes 0 and is
                                ' written into the newly added column as a string, so the later
                                ' save stores the default.
                                If flagSamplingIsDefined Then
                                    wGroup.MinimumSamplingIntervalInSeconds = Val(.EFIDtbTableRecordSet("MinimumSamplingInterval"))
                                Else
                                    wGroup.MinimumSamplingIntervalInSeconds = 0
                                    .EFIDtbTableRecordSet("MinimumSamplingInterval") = CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(wGroup.MinimumSamplingIntervalInSeconds, 8, ".")
                                End If

                                If flagSamplingTypeIsDefined Then
                                    wGroup.SamplingType = Val(.EFIDtbTableRecordSet("SamplingType"))
                                Else
                                    wGroup.SamplingType = 0
                                    .EFIDtbTableRecordSet("SamplingType") = CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(wGroup.SamplingType, 8, ".")
                                End If

                                ' LEDs and other controls get size 27 when the column is new, and
                                ' that default is written back; gauges may replace the size from
                                ' their gauge data just below.
                                If flagLedSizeIsDefined Then
                                    wGroup.LedOrGaugeSize = Val(.EFIDtbTableRecordSet("LedSize"))
                                Else
                                    wGroup.LedOrGaugeSize = 27
                                    .EFIDtbTableRecordSet("LedSize") = CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(wGroup.LedOrGaugeSize, 8, ".")
                                End If

                                Select Case wGroup.tipo
                                    Case 5

                                        ' Gauge settings are stored as Base64 text of XML in
                                        ' UTF-8. Only a single-row Gauge table supplies size,
                                        ' divider, delay and major, and any decoding or read error
                                        ' inside the Try leaves the values already set.
                                        If flagGaugeSizeIsDefined Then
                                            Dim appoDS As DataSet

                                            myxmlstring = .EFIDtbTableRecordSet("Gauge")
                                            Dim encodedInput As Byte() = Convert.FromBase64String(myxmlstring)
                                            Dim decodedStr As String = System.Text.Encoding.UTF8.GetString(encodedInput)

                                            Try
                                                myXmlStringReader = New StringReader(decodedStr)
                                                appoDS = New DataSet
                                                appoDS.ReadXml(myXmlStringReader)

                                                If appoDS.Tables.Contains("Gauge") Then
                                                    If appoDS.Tables("Gauge").Rows.Count = 1 Then
                                                        wGroup.LedOrGaugeSize = appoDS.Tables("Gauge").Rows(0)("GaugeSize")
                                                        wGroup.GaugeRequestedDivider = appoDS.Tables("Gauge").Rows(0)("GaugeDivider")
                                                        wGroup.GaugeDelay = CalneZa.StringModule.ValVirgole(appoDS.Tables("Gauge").Rows(0)("GaugeDelay"), False)
                                                        wGroup.GaugeMajor = CalneZa.StringModule.ValVirgole(appoDS.Tables("Gauge").Rows(0)("GaugeMajor"), False)
                                                    End If
                                                End If
                                            Catch
                                            End Try

                                        Else
                                            ' Without the encoded gauge column, divider, delay and
                                            ' major come from separate columns, each falling back
                                            ' to 0 when absent.
                                            If flagGaugeDividerIsDefined Then
                                                wGroup.GaugeRequestedDivider = Val(.EFIDtbTableRecordSet("GaugeDivider"))
                                            Else
                                                wGroup.GaugeRequestedDivider = 0
                                            End If

                                            If flagGaugeDelayIsDefined Then
                                                wGroup.GaugeDelay = CalneZa.StringModule.ValVirgole(.EFIDtbTableRecordSet("GaugeDelay"), False)
                                            Else
                                                wGroup.GaugeDelay = 0
                                            End If

                                            If flagGaugeMajorIsDefined Then
                                                wGroup.GaugeMajor = CalneZa.StringModule.ValVirgole(.EFIDtbTableRecordSet("GaugeMajor"), False)
                                            Else
                                                wGroup.GaugeMajor = 0
                                            End If

                                        End If

                                End Select

                                ' limiti delle dimensioni
                                Select Case wGroup.tipo

                                    Case 5

                                        ' Gauges are held to 130..500 in size, divider and major
                                        ' to 0..10000000 and delay to 0..1. For example, size 600
                                        ' becomes 500 and delay 2.5 becomes 1.
                                        If wGroup.LedOrGaugeSize < 130 Then
                                            wGroup.LedOrGaugeSize = 130
                                        Else
                                            If wGroup.LedOrGaugeSize > 500 Then
                                                wGroup.LedOrGaugeSize = 500
                                            End If
                                        End If

                                        If wGroup.GaugeRequestedDivider < 0 Then
                                            wGroup.GaugeRequestedDivider = 0
                                        Else
                                            If wGroup.GaugeRequestedDivider > 10000000 Then
                                                wGroup.GaugeRequestedDivider = 10000000
                                            End If
                                        End If

                                        If wGroup.GaugeDelay < 0 Then
                                            wGroup.GaugeDelay = 0
                                        Else
                                            If wGroup.GaugeDelay > 1 Then
                                                wGroup.GaugeDelay = 1
                                            End If
                                        End If

                                        If wGroup.GaugeMajor < 0 Then
                                            wGroup.GaugeMajor = 0
                                        Else
                                            If wGroup.GaugeMajor > 10000000 Then
                                                wGroup.GaugeMajor = 10000000
                                            End If
                                        End If

                                    Case Else

                                        ' All non-gauge controls are held to sizes 15..300; the
                                        ' default 27 passes unchanged and 10 becomes 15.
                                        If wGroup.LedOrGaugeSize < 15 Then
                                            wGroup.LedOrGaugeSize = 15
                                        Else
                                            If wGroup.LedOrGaugeSize > 300 Then
                                                wGroup.LedOrGaugeSize = 300
                                            End If
                                        End If

                                End Select

                                ' Command size defaults to 50 when the column is new, is written
                                ' back, and is held to 15..300.
                                If flagCommandSizeIsDefined Then
                                    wGroup.CommandSize = Val(.EFIDtbTableRecordSet("CommandSize"))
                                Else
                                    wGroup.CommandSize = 50
                                    .EFIDtbTableRecordSet("CommandSize") = CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(wGroup.CommandSize, 8, ".")
                                End If

                                If wGroup.CommandSize < 15 Then
                                    wGroup.CommandSize = 15
                                ElseIf wGroup.CommandSize > 300 Then
                                    wGroup.CommandSize = 300
                                End If

                                Select Case wGroup.tipo
                                    Case 1

                                    Case Else
                                        ' Text controls keep no variable source. Every other
                                        ' control takes the parenthesised part of its title,
                                        ' trimmed, to decide how its variable is addressed.
                                        Dim variabileResu As String = ExtractParenthesizedText(wGroup.CustomTitle)
                                        variabileResu = variabileResu.Trim

                                        ' se è un programma di tipo ELF le variabili vengono recuperate dal file elf altrimenti, anche se fra quotes vengono mantenute

                                        If MainForm.CommChannels(0).ECTCommObj.DevIDVAR(wGroup.DbMisBasePuro_get).ElfOriented Then
                                            ' For an ELF-oriented device, an address or
                                            ' memory-view title starting with "0X" selects the
                                            ' source. An empty parenthesised part uses the hex
                                            ' address in the title, a number once "*" is removed
                                            ' becomes a table index (for example "*12" gives 12),
                                            ' and any other text becomes a factory name.
                                            If wGroup.CustomTitle.ToUpper.StartsWith("0X") And (wGroup.tipo = 11 Or wGroup.tipo = 13) Then
                                                If variabileResu = "" Then
                                                    wGroup.VarAddressAndSize.VarSource.Type = AddressType.OPSTACK
                                                    wGroup.VarAddressAndSize.VarSource.FullAddressProperty(ApplicationState.SimulationMode).SetAddress(CalneZa.StringModule.ValEsa(wGroup.CustomTitle))
                                                ElseIf IsNumeric(Replace(variabileResu, "*", "")) Then
                                                    wGroup.VarAddressAndSize.VarSource.Type = AddressType.TABADR
                                                    wGroup.VarAddressAndSize.VarSource.StaticTableIndex = CInt(Replace(variabileResu, "*", ""))
                                                Else
                                                    wGroup.VarAddressAndSize.VarSource.Type = AddressType.FACTORY_NAME
                                                    wGroup.VarAddressAndSize.VarSource.FactoryName = variabileResu
                                                End If
                                            Else
                                                ' Other ELF controls use their factory name if one
                                                ' is set, else a table index of 0 or more, else no
                                                ' source.
                                                If wGroup.VarAddressAndSize.VarSource.FactoryName <> "" Then
                                                    wGroup.VarAddressAndSize.VarSource.Type = AddressType.FACTORY_NAME
                                                ElseIf wGroup.VarAddressAndSize.VarSource.StaticTableIndex >= 0 Then
                                                    wGroup.VarAddressAndSize.VarSource.Type = AddressType.TABADR
                                                Else
                                                    wGroup.VarAddressAndSize.VarSource.Type = AddressType.VOID
                                                End If
                                            End If
                                        Else
                                            ' And binds tighter than Or, so the title must start
                                            ' with "0X" or both contain "H(*" and end with ")",
                                            ' and the control must be type 11 or 13. Non-ELF
                                            ' devices then have no factory-name option.
                                            If (wGroup.CustomTitle.ToUpper.StartsWith("0X") Or wGroup.CustomTitle.ToUpper.Contains("H(*") And wGroup.CustomTitle.EndsWith(")")) And (wGroup.tipo = 11 Or wGroup.tipo = 13) Then
                                                If variabileResu = "" Then
                                                    wGroup.VarAddressAndSize.VarSource.Type = AddressType.OPSTACK
                                                    wGroup.VarAddressAndSize.VarSource.FullAddressProperty(ApplicationState.SimulationMode).SetAddress(CalneZa.StringModule.ValEsa(wGroup.CustomTitle))
                                                ElseIf IsNumeric(Replace(variabileResu, "*", "")) Then
                                                    wGroup.VarAddressAndSize.VarSource.Type = AddressType.TABADR
                                                    wGroup.VarAddressAndSize.VarSource.StaticTableIndex = CInt(Replace(variabileResu, "*", ""))
                                                Else
                                                    wGroup.VarAddressAndSize.VarSource.Type = AddressType.VOID
                                                End If
                                            Else
                                                ' Other non-ELF controls use a table index of 0 or
                                                ' more, or no source at all.
                                                If wGroup.VarAddressAndSize.VarSource.StaticTableIndex >= 0 Then
                                                    wGroup.VarAddressAndSize.VarSource.Type = AddressType.TABADR
                                                Else
                                                    wGroup.VarAddressAndSize.VarSource.Type = AddressType.VOID
                                                End If
                                            End If
                                        End If

                                End Select

                                ' Counting each control here gives the progress maximum and the
                                ' empty-window test later on.
                                ApplicationState.WindowStates(winState).QuantitaOggettiFinestra = ApplicationState.WindowStates(winState).QuantitaOggettiFinestra + 1
                                ApplicationState.Controls.Add(wGroup, descr_key, Nothing, Nothing)
                                wGroup.Dispose()

                        End Select

                        .EFIDtbTableRecordsMoveNext()

                    Loop
                End If
            End With
        Else
            ' IDs for XML controls are a running count across all tables in a fixed order: Texts,
            ' Values, MemoryAddresses, MemoryViews, Leds, Gauges and Sliders. With 2 texts and 3
            ' values, the values get IDs 3, 4 and 5.
            Dim indiceApoggio As Integer = 0
            ' lettura per tipo oggetto
            For Each rControl As DataRow In wds.Tables("Texts").Rows
                indiceApoggio += 1
                idevice = indiceApoggio
                descr_key = BuildTimestampedId(winState, idevice)

                wGroup = New TalvaLor.CtrlWinClass
                wGroup.MyKeyInCollection = descr_key
                wGroup.windowindex = winState

                ' Text items have no device, so their device base is cleared and only placement,
                ' title and value colors are read.
                wGroup.tipo = 1
                wGroup.ID = idevice

                wGroup.DbMisBasePuro_set("")
                ReadPlacement(rControl, wGroup)

                wGroup.CustomTitle = rControl("CustomTitle")


                ReadValueColors(rControl, wGroup)

                wGroup.CtrlAggiornabile = True

                ApplicationState.WindowStates(winState).QuantitaOggettiFinestra = ApplicationState.WindowStates(winState).QuantitaOggettiFinestra + 1
                ApplicationState.Controls.Add(wGroup, descr_key, Nothing, Nothing)
                wGroup.Dispose()
            Next

            ' leggo valore
            For Each rControl As DataRow In wds.Tables("Values").Rows
                indiceApoggio += 1
                idevice = indiceApoggio
                descr_key = BuildTimestampedId(winState, idevice)

                wGroup = New TalvaLor.CtrlWinClass
                wGroup.MyKeyInCollection = descr_key
                wGroup.windowindex = winState

                ' Value controls use size 0 and read placement, colors, text widths, strip-chart
                ' options, scaling and command settings through the shared row helpers.
                wGroup.tipo = 2

                wGroup.ID = idevice
                wGroup.SmoothingLevel = smoothingLevel

                ' A row whose device cannot be applied abandons the whole load. ApplyDeviceRow has
                ' then already removed the controls added for this window and marked it unloaded.
                If ApplyDeviceRow(rControl, wGroup, linkedDevices, loadedDevices, winState, dbg_ActualBase, "Channels") = False Then
                    GoTo ARRIVED_HERE
                End If


                ' Size 0 is set after ApplyDeviceRow, so it replaces any size that call may have
                ' set.
                wGroup.VarAddressAndSize.VarSource.CustomSize(ApplicationState.SimulationMode) = 0

                wGroup.AlignToDB = rControl("AlignToDB")

                ReadPlacement(rControl, wGroup)
                ReadValueColors(rControl, wGroup)
                ReadTitleColors(rControl, wGroup)
                ReadTextWidths(rControl, wGroup)
                ReadStripChart(rControl, wGroup)

                ReadCustomScaling(rControl, wGroup)


                ReadCommand(rControl, wGroup)

                wGroup.CtrlAggiornabile = True

                ApplicationState.WindowStates(winState).QuantitaOggettiFinestra = ApplicationState.WindowStates(winState).QuantitaOggettiFinestra + 1
                ApplicationState.Controls.Add(wGroup, descr_key, Nothing, Nothing)
                wGroup.Dispose()
            Next


            ' leggo indirizzi
            For Each rControl As DataRow In wds.Tables("MemoryAddresses").Rows
                indiceApoggio += 1
                idevice = indiceApoggio
                descr_key = BuildTimestampedId(winState, idevice)

                wGroup = New TalvaLor.CtrlWinClass
                wGroup.MyKeyInCollection = descr_key
                wGroup.windowindex = winState

                ' Memory-address controls follow the same steps as values but without the size and
                ' AlignToDB assignments.
                wGroup.tipo = 11

                wGroup.ID = idevice
                wGroup.SmoothingLevel = smoothingLevel

                If ApplyDeviceRow(rControl, wGroup, linkedDevices, loadedDevices, winState, dbg_ActualBase, "Channels") = False Then
                    GoTo ARRIVED_HERE
                End If


                ReadPlacement(rControl, wGroup)
                ReadValueColors(rControl, wGroup)
                ReadTitleColors(rControl, wGroup)
                ReadTextWidths(rControl, wGroup)
                ReadStripChart(rControl, wGroup)

                ReadCustomScaling(rControl, wGroup)
                ReadCommand(rControl, wGroup)


                wGroup.CtrlAggiornabile = True

                ApplicationState.WindowStates(winState).QuantitaOggettiFinestra = ApplicationState.WindowStates(winState).QuantitaOggettiFinestra + 1
                ApplicationState.Controls.Add(wGroup, descr_key, Nothing, Nothing)
                wGroup.Dispose()
            Next

            ' leggo viste
            For Each rControl As DataRow In wds.Tables("MemoryViews").Rows
                indiceApoggio += 1
                idevice = indiceApoggio
                descr_key = BuildTimestampedId(winState, idevice)

                wGroup = New TalvaLor.CtrlWinClass
                wGroup.MyKeyInCollection = descr_key
                wGroup.windowindex = winState

                ' Memory views take their bytes-per-row group from RowGroupByteCount, stored as a
                ' base-2 exponent.
                wGroup.tipo = 13

                wGroup.ID = idevice
                wGroup.SmoothingLevel = smoothingLevel

                If ApplyDeviceRow(rControl, wGroup, linkedDevices, loadedDevices, winState, dbg_ActualBase, "Channels") = False Then
                    GoTo ARRIVED_HERE
                End If


                ' The byte count becomes its power of two, so 16 gives 4 and 1 gives 0. A count of
                ' 3, or any value not listed, leaves the exponent as it was.
                Select Case CInt(rControl("RowGroupByteCount"))
                    Case 16
                        wGroup.EsponenteBase2NByteMemDumpRiga = 4
                    Case 8
                        wGroup.EsponenteBase2NByteMemDumpRiga = 3
                    Case 4
                        wGroup.EsponenteBase2NByteMemDumpRiga = 2
                    Case 2
                        wGroup.EsponenteBase2NByteMemDumpRiga = 1
                    Case 1
                        wGroup.EsponenteBase2NByteMemDumpRiga = 0
                    Case 3
                End Select


                ReadPlacement(rControl, wGroup)
                ReadValueColors(rControl, wGroup)
                ReadTitleColors(rControl, wGroup)

                ' Memory views always display with conversion type &H200.
                wGroup.CustomConversionANDType = &H200

                wGroup.CtrlAggiornabile = True

                ApplicationState.WindowStates(winState).QuantitaOggettiFinestra = ApplicationState.WindowStates(winState).QuantitaOggettiFinestra + 1
                ApplicationState.Controls.Add(wGroup, descr_key, Nothing, Nothing)
                wGroup.Dispose()
            Next

            'leggo leds
            For Each rControl As DataRow In wds.Tables("Leds").Rows
                indiceApoggio += 1
                idevice = indiceApoggio
                descr_key = BuildTimestampedId(winState, idevice)

                wGroup = New TalvaLor.CtrlWinClass
                wGroup.MyKeyInCollection = descr_key
                wGroup.windowindex = winState

                ' LEDs read placement, scaling and LED settings from the row. Their title and LED
                ' colors come from the device dataset held in the window state rather than from
                ' the row.
                wGroup.tipo = 4
                wGroup.ID = idevice
                wGroup.SmoothingLevel = smoothingLevel

                If ApplyDeviceRow(rControl, wGroup, linkedDevices, loadedDevices, winState, dbg_ActualBase, "Channels") = False Then
                    GoTo ARRIVED_HERE
                End If


                wGroup.VarAddressAndSize.VarSource.CustomSize(ApplicationState.SimulationMode) = 0
                wGroup.AlignToDB = rControl("AlignToDB")

                ReadPlacement(rControl, wGroup)
                ReadCustomScaling(rControl, wGroup)
                ReadLed(rControl, wGroup)

                ' The window state's device dataset is the one left by the latest device load,
                ' which is why this follows ApplyDeviceRow for this row.
                ApplyTitleColors(ApplicationState.WindowStates(wGroup.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, wGroup)
                ApplyLedColors(ApplicationState.WindowStates(wGroup.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, wGroup)

                wGroup.CtrlAggiornabile = True

                ApplicationState.WindowStates(winState).QuantitaOggettiFinestra = ApplicationState.WindowStates(winState).QuantitaOggettiFinestra + 1
                ApplicationState.Controls.Add(wGroup, descr_key, Nothing, Nothing)
                wGroup.Dispose()
            Next

            ' leggo Gauges
            For Each rControl As DataRow In wds.Tables("Gauges").Rows
                indiceApoggio += 1
                idevice = indiceApoggio
                descr_key = BuildTimestampedId(winState, idevice)

                wGroup = New TalvaLor.CtrlWinClass
                wGroup.MyKeyInCollection = descr_key
                wGroup.windowindex = winState

                ' Gauges read placement, scaling and gauge settings; their size limits are applied
                ' inside ReadGauge, not by the .WDB clamps above.
                wGroup.tipo = 5
                wGroup.ID = idevice
                wGroup.SmoothingLevel = smoothingLevel

                If ApplyDeviceRow(rControl, wGroup, linkedDevices, loadedDevices, winState, dbg_ActualBase, "Channels") = False Then
                    GoTo ARRIVED_HERE
                End If
                wGroup.VarAddressAndSize.VarSource.CustomSize(ApplicationState.SimulationMode) = 0

                wGroup.AlignToDB = rControl("AlignToDB")

                ReadPlacement(rControl, wGroup)

                ReadCustomScaling(rControl, wGroup)
                ReadGauge(rControl, wGroup)


                wGroup.CtrlAggiornabile = True

                ApplicationState.WindowStates(winState).QuantitaOggettiFinestra = ApplicationState.WindowStates(winState).QuantitaOggettiFinestra + 1
                ApplicationState.Controls.Add(wGroup, descr_key, Nothing, Nothing)
                wGroup.Dispose()
            Next

            ' leggo sliders
            For Each rControl As DataRow In wds.Tables("Sliders").Rows
                indiceApoggio += 1
                idevice = indiceApoggio
                descr_key = BuildTimestampedId(winState, idevice)

                wGroup = New TalvaLor.CtrlWinClass
                wGroup.MyKeyInCollection = descr_key
                wGroup.windowindex = winState

                ' Sliders start with "NONE" as the last value text, as in the .WDB branch, and
                ' read colors, scaling and slider settings.
                wGroup.tipo = 6
                wGroup.LastF4ValoreBinarioPotComeStringa = "NONE"

                wGroup.ID = idevice
                wGroup.SmoothingLevel = smoothingLevel

                If ApplyDeviceRow(rControl, wGroup, linkedDevices, loadedDevices, winState, dbg_ActualBase, "Channels") = False Then
                    GoTo ARRIVED_HERE
                End If

                wGroup.VarAddressAndSize.VarSource.CustomSize(ApplicationState.SimulationMode) = 0

                wGroup.AlignToDB = rControl("AlignToDB")

                ReadPlacement(rControl, wGroup)
                ReadValueColors(rControl, wGroup)
                ReadTitleColors(rControl, wGroup)

                ReadCustomScaling(rControl, wGroup)

                ReadSlider(rControl, wGroup)

                wGroup.CtrlAggiornabile = True

                ApplicationState.WindowStates(winState).QuantitaOggettiFinestra = ApplicationState.WindowStates(winState).QuantitaOggettiFinestra + 1
                ApplicationState.Controls.Add(wGroup, descr_key, Nothing, Nothing)
                wGroup.Dispose()
            Next


        End If


        ' refresh del pulpito dopo avere caricato i controlli
        If (ApplicationState.WindowStates(winState).QuantitaOggettiFinestra = 0) Or (ApplicationState.WindowStates(winState).stato_ultima_win_aperta And ApplicationState.WindowStates(winState).ultimo_dtb_aperto = dbPath) Then
            ' A window with no controls shows its grid dots so the user can start placing
            ' controls.
            ApplicationState.WindowStates(winState).Flag_disegna_puntini = True
        End If
        ' The controls are put into order before the child window is created and draws them.
        SortWindowControls(winState)

        ' The child window is created in pixels, so the twip geometry is divided back. For
        ' example, 1500 twips at 15 twips per pixel gives 100. The icon is refreshed only when
        ' creation reports success.
        If CreateChildWindow(winState, (winLeft / MainForm.TwipsPerPixelX), (winTop / MainForm.TwipsPerPixelY), (winWidth / MainForm.TwipsPerPixelX), (winHeight / MainForm.TwipsPerPixelY), PicControl, FirstPath, SecondPath, dbPath, False) Then
            ApplicationState.ChildWindows(winState).RefreshIcon() ' Aggiorno l'icona sulla finestrina
        End If
        ' Communication and the status bar are set up for the new window before sliders are
        ' prepared.
        SetCommunicationEnabled(winState)
        RefreshStatusBarItems(winState)

        ' In simulation mode the wait dialog is closed here; otherwise it stays up and is attached
        ' to the new window below.
        If ApplicationState.SimulationMode Then
            WaitDialog.CloseWaiting()
        End If

        SliderModule.PrepareWindow(winState)

        WaitDialog.AttachToWindow(winState)

        SliderModule.ClearCaches()

        ' Progress runs from 0 to the number of controls counted for this window.
        ProgressControl.SetValue(0)
        ProgressControl.SetMaximum(ApplicationState.WindowStates(winState).QuantitaOggettiFinestra)

        MainForm.StatusBar.pazienza.Visible = True

        Dim counter As Integer = 0
        Dim clock As Long = My.Computer.Clock.TickCount

        ' The loop visits every control in the application but only works on sliders of this
        ' window. For each one it makes the slider's device current, resolves its calibration type
        ' and, where a calibration exists, loads and applies the table.
        For Each wcontrol In ApplicationState.Controls
            If wcontrol.windowindex = winState Then

                Select Case wcontrol.tipo

                    Case 6

                        ' The on-screen slider object is fetched by the control's key; it receives
                        ' the calibration table, the correction and the nearest breakpoint index.
                        Dim sl_appo As MelriZa.Controllo_tipo_potenziometro = ApplicationState.ChildWindows(wcontrol.windowindex).GetSlider(wcontrol.MyKeyInCollection, flagAreaDatiModificati)
                        If ApplicationState.WindowStates(winState).setCurrentDtb(
                            MainForm.LanguageCode,
                            MainForm.DevicesFolder,
                            wcontrol.DbMisCompleto_get,
                            MainForm.DeviceTable) Then
                            TableDisplayModule.ResolveCalibrationType(winState, ApplicationState.WindowStates(winState).update_controllo_da_vettore_DbDeviceDiverso.Dataset, wcontrol)


                            If SliderModule.HasCalibration(wcontrol) And TableDisplayModule.HasValidCalibrationType(ApplicationState.WindowStates(wcontrol.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, wcontrol) Then
                                TableDisplayModule.LoadCalibrationTable(wcontrol.windowindex, wcontrol.DbMisCompleto_get, wcontrol, sl_appo)

                                Dim dbg_appoValue As String = ""
                                ' The calibration lookup uses the factory name on ELF-oriented
                                ' devices and the trimmed table index otherwise.
                                If MainForm.CommChannels(0).ECTCommObj.DevIDVAR(wcontrol.DbMisBasePuro_get()).ElfOriented Then
                                    dbg_appoValue = wcontrol.VarAddressAndSize.VarSource.FactoryName
                                Else
                                    dbg_appoValue = Trim(wcontrol.VarAddressAndSize.VarSource.StaticTableIndex)
                                End If

                                calibrationApplied = TableDisplayModule.TryApplyCalibration(False, winState, ApplicationState.WindowStates(wcontrol.windowindex).update_controllo_da_vettore_DbDeviceDiverso, Trim(wcontrol.StoreDescriptorName), dbg_appoValue, 1100, sl_appo, wcontrol)

                            End If


                            ' The correction type is reset to -1 before ApplyCorrection, and the
                            ' breakpoint values are read again so the slider starts at the
                            ' breakpoint closest to the current value.
                            wcontrol.CorrectionTypeDaDDBReadOnly = -1
                            SliderModule.ApplyCorrection(wcontrol, sl_appo)

                            ' Rileggo il valore attuale:

                            TableDisplayModule.RefreshBreakPoint3Values(wcontrol)
                            sl_appo.bp_3d_corrente = TableDisplayModule.FindNearestBreakPoint3Index(wcontrol)
                        End If

                End Select
            End If


            ' The counter advances for every control visited, including other windows' controls,
            ' but stops at this window's count, so the bar never goes past its maximum.
            If counter < ApplicationState.WindowStates(winState).QuantitaOggettiFinestra Then
                counter += 1
            End If

            Dim mmclock As Long = My.Computer.Clock.TickCount
            ' The progress bar is updated at most once every 200 ms; 50 quick iterations within
            ' that time cause no update. The bar is set to its maximum after the loop.
            If (mmclock - clock) > 200 Then
                ProgressControl.SetValue(counter)
                clock = mmclock
            End If
        Next

        ProgressControl.SetValue(ProgressControl.GetMaximum())

        ' The window is set to normal state and titled with the upper-cased path.
        ApplicationState.ChildWindows(winState).SetWindowState(FormWindowState.Normal)

        'setta il titolo della winform associata
        ApplicationState.ChildWindows(winState).SetWindowTitle(dbPath)

        ShowSplashLogo(True)

        ' Editing starts off and is turned on only for a window with no controls; learn
        ' availability is updated only when controls exist.
        ApplicationState.WindowStates(winState).Modifica_Abilitata = False
        If ApplicationState.WindowStates(winState).QuantitaOggettiFinestra > 0 Then
            UpdateLearnAvailability()
        End If

        ApplicationState.WindowStates(winState).FormWineditorPrimoResize = True

        ApplicationState.ChildWindows(winState).SetStatusText("", False)
        ApplicationState.ChildWindows(winState).DrawGridDots() ' disegna tutti i puntini

        'setta il comando modifica per permettere l'edit

        If ApplicationState.WindowStates(winState).QuantitaOggettiFinestra = 0 Or (ApplicationState.WindowStates(winState).stato_ultima_win_aperta And ApplicationState.WindowStates(winState).ultimo_dtb_aperto = dbPath) Then
            ApplicationState.WindowStates(winState).Modifica_Abilitata = True
        End If

        ApplicationState.WindowStates(winState).ultimo_dtb_aperto = dbPath

        ' Editing is enabled when edit restrictions are off, or when the window is Frozen, and
        ' only if it was turned on above.
        If Not FeatureFlags.EditRestricted Or ApplicationState.WindowStates(winState).Frozen Then
            If ApplicationState.WindowStates(winState).Modifica_Abilitata Then
                ApplicationState.ChildWindows(winState).EnableEditing()
            End If
        End If

        FindLearnDatabase()

        SelectDatabaseFile()

        startedAtStart = started

        ' Only sampling type 1 sets up the strip chart. Multiple tracks are used when the
        ' single-track option is off and there is more than one track; with single-track False and
        ' 3 tracks the window uses multiple tracks.
        If chartSamplingType = 1 Then

            ApplicationState.ChildWindows(winState).StripChart.Initialize()

            ApplicationState.WindowStates(winState).Multiple_Track = Not chartSingleTrack And (ApplicationState.ChildWindows(winState).StripChart.TrackCount() > 1)

            ApplicationState.ChildWindows(winState).StripChart.ConfigureTracks(False, ApplicationState.WindowStates(winState).Multiple_Track)

            ' Clears the modified flag that choosing a replacement device may have set during the
            ' load, so strip-chart windows open unmodified.
            ApplicationState.WindowStates(winState).StatoDatiModificati = False

            If chartLabelMode = 0 Then
                ApplicationState.ChildWindows(winState).StripChart.SetLegendMode(0)
            End If

            ApplicationState.ChildWindows(winState).StripChart.Recalculate() ' forzo il calcolo anche al minimo refresh

        End If


        ' Logging starts only when debug logging is on globally and this window has logging
        ' enabled.
        If DebugFlags.LoggingEnabled Then
            If ApplicationState.WindowStates(winState).LogEnable Then
                DebugFlags.StartLogging()
            End If
        End If

        ' Saving the .WDB stores the columns added during the load and the defaults written into
        ' them.
        If Path.GetExtension(dbPath).ToUpper = ".WDB" Then
            objDBa.EFIDtbSave()
        End If

        '***************************************************************************
        '*  dispone la finestra dei controlli nella posizione giusta               *
        '***************************************************************************

        Select Case ApplicationState.ChildWindows(winState).GetDisplayState()
            ' A closed or minimized window has its layout restored before it is placed.
            Case DisplayState.Closed, DisplayState.Minimized
                ApplicationState.ChildWindows(winState).RestoreLayout(False, False)
        End Select

        ' Placement receives the geometry in the units read from the source; ShortcutLinkMode is
        ' passed on to PlaceWindow.
        ApplicationState.ChildWindows(winState).PlaceWindow(ShortcutLinkMode, winLeft, winTop, winWidth, winHeight, True)

        MainForm.StatusBar.pazienza.Visible = False

        ApplicationState.ChildWindows(winState).ActivateWindow(False, True)

        ' Only here is the window marked fully loaded and the index returned; every jump to the
        ' exit label skips both and leaves the result at -1.
        ApplicationState.WindowStates(winState).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True

        motoreRisultati = winState

        ' Post-load actions run only after a complete load.
        PostLoadHandler.Execute()

ARRIVED_HERE:

        ' Common exit for success and every failure: it updates command visibility, releases the
        ' source data, clears the loading flag and restores the values saved at the start.
        UpdateCommandVisibility()

        ' The extension test again picks which source to release. The .WDB path always has an
        ' object here, because both early failures on that path assign one before jumping.
        If Path.GetExtension(dbPath).ToUpper = ".WDB" Then
            objDBa.Dispose()
        Else
            wds = Nothing
        End If

        ' LoadingWindow and the two saved flags are restored on every exit, and consumption
        ' counters are reset.
        ApplicationState.LoadingWindow = False

        MainForm.GlobalFieldPasswordLoaded = old_GlobalFieldPasswordLoaded
        ProgressControl.UpdatesEnabled = oldUpdatesEnabled

        'Store Programming: Reset Consumption

        DebugFlags.ResetConsumption()

        ' The default cursor comes back last, just before the result (the window index or -1) is
        ' returned.
        Cursor.Current = System.Windows.Forms.Cursors.Default

        Return motoreRisultati

    End Function


End Module
End Namespace
