' Manages the calibration editor windows kept in the shared CalibrationGlobals.Calibrations and
' CalibrationGlobals.CalibrationMenus arrays, where one slot index ties a calibration's data to
' its window. OpenCalibrationWindow claims the first slot not yet loaded and asks
' GetCalibrationHostControl where to dock the new window in the main form. It also restores the
' display flags that SaveWindowDisplaySettings writes, and routes the window's request for a
' reference calibration to OnLoadReferenceCalibration, which opens a second, read-only slot the
' same way. CambiaStatoOnOffLine paints the connection icon and keeps the last requested state and
' server flag in module fields. RefreshCommunicationHighlights reads that server flag to decide
' whether to query devices again for their static table start address.
Imports TalvaLor
Imports ECTCheckSumProvider
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports CalneZa
Imports DorroLio
Imports ECTTabOrder
Imports AppState

Namespace ApplicationState
Module CalibrationWindowModule

    Public IsCalibrationLocked As Boolean
    ''' <summary>
    ''' Selects the host in GetCalibrationHostControl: 0 docks windows in the CalibSplitter panels,
    ''' and any other value docks them in CalibTab pages.
    ''' </summary>
    Public CalibrationLayoutMode As Integer
    Public PendingCalibrationIndex As Integer
    Public ActiveWindowIndex As Integer = -1
    ''' <summary>
    ''' Requested connection state from the last CambiaStatoOnOffLine call that got past its early
    ''' exit, or the value set by SetConnectionState; the next call compares against it to skip
    ''' repeated repaints.
    ''' </summary>
    Public LastConnectionState As Integer
    ''' <summary>
    ''' Holds what SCO_ServerIsAccessible returned at the last repaint, or True when no device was
    ''' available; RefreshCommunicationHighlights only queries loaded devices again while it is
    ''' True.
    ''' </summary>
    Public LastServerAccessible As Boolean
    Public LoadedWindowCount As Integer

	''' <summary>
	''' Marks the first slot whose FormLoaded is False as loaded, runs its Initialize and returns
	''' its index; the scan stops there, so successive calls fill slots 0, 1, 2 in order. If every
	''' slot is loaded, nothing is assigned and the Integer default 0 comes back, so
	''' OpenCalibrationWindow checks for a free slot before calling.
	''' </summary>
	Function LoadNextUnloadedForm() As Integer
		Dim arraysize As Integer
		Dim j As Integer
		arraysize = UBound(CalibrationGlobals.Calibrations)
		For j = 0 To arraysize
			If Not CalibrationGlobals.Calibrations(j).FormLoaded Then
				'carica un nuovo form
                CalibrationGlobals.Calibrations(j).FormLoaded = True
                CalibrationGlobals.Calibrations(j).Initialize()
                'gestisco l'array delle classi delle form caricate
                LoadNextUnloadedForm = j
                Exit For
			End If
		Next
	End Function


    ''' <summary>
    ''' Walks every slot. For loaded windows whose BasicCalibrationInfo.TabelType is 1 and that have
    ''' a selected device key, it refreshes the device's static table start address and then redraws
    ''' the communication state in the window's info bar. Loaded windows of any other table type
    ''' only get the info bar redraw, and type 1 windows with an empty device key get neither.
    ''' </summary>
    Public Sub RefreshCommunicationHighlights()

        Dim i As Short, dataset As DataSet
        Dim ELFnameIsCryptedONECU As Boolean, ELFnameIsCrypted As Boolean
        Dim ok As Boolean
        For i = 0 To UBound(CalibrationGlobals.Calibrations)
            'gestione nuovo firmware ELF versione 25 gennaio 2018
            'se la calibrazione editata in questo momento non è quella legata al
            'device on line, leggo al tempo del refresh il nuovo indirizzo di inizio tabella statica

            'dati statici tutti salvati a livello di istanza di classe
            'classe varinfo non banalmente salvabile o recuperabile per device dalla finestra principale
            'ma comunque non servono più informazioni statiche (identiche) in piu' copie
            If CalibrationGlobals.Calibrations(i).FormLoaded Then
                If CalibrationGlobals.Calibrations(i).BasicCalibrationInfo.TabelType = 1 Then
                    'leggo l'indirizzo della tabella statica per tutte le form
                    If Not StringaNonNull(CalibrationGlobals.Calibrations(i).Device_selezionato_DeviceKey) = "" Then
                        ' The full path stored after each search acts as a cache key: a different
                        ' path (first refresh, or another device selected) takes the full reload
                        ' below, while an equal path only re-queries the address.
                        If CalibrationGlobals.Calibrations(i).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica <> CalibrationGlobals.Calibrations(i).Device_selezionato_fullPathDeviceName Then
                            ' A new DataSet is created for each reload and filled by
                            ' MyReadXML_device_MACRO with the device description.
                            dataset = New DataSet
                            ' Both flags are reset before GetDeviceIsEncrypted sets them by
                            ' reference, so a value from a previous slot in the loop cannot carry
                            ' over.
                            ELFnameIsCryptedONECU = False : ELFnameIsCrypted = False
                            CalibrationGlobals.Calibrations(i).CalibECTDevicesXMLClassObj.GetDeviceIsEncrypted(CalibrationGlobals.Calibrations(i).Device_selezionato_fullPathDeviceName, ELFnameIsCryptedONECU, ELFnameIsCrypted)
                            'caricamento del device senza sporcare il login in corso
                            If CalibrationGlobals.Calibrations(i).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(AppForms.AppRoot.MainForms.MainWindow, CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, dataset, CalibrationGlobals.Calibrations(i).Device_selezionato_fullPathDeviceName, ok, 0, False, False, 0, 0, Not CalibrationEditor.ApplicationModule.IsDirty, ELFnameIsCryptedONECU, False, False) Then
                                ' The tree is rebuilt only when the read succeeds and
                                ' IsVersionCompatible accepts the dataset; the address query below
                                ' runs either way.
                                If CalibrationFiles.CalibrationLoader.IsVersionCompatible(dataset, False) Then
                                    CalibrationFileWriter.AddressRangeResolver.PopolaEConfiguraTreeView_standard(i, dataset, ELFnameIsCryptedONECU, CalibrationGlobals.Calibrations(i).Device_selezionato_DeviceKey, CalibrationGlobals.Calibrations(i).Device_selezionato_fullPathDeviceName)
                                End If
                            End If
                            ' On a path change the last argument is always True, while the
                            ' same-path branch passes PostMarkErased instead.
                            CalibrationGlobals.Calibrations(i).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(i).Device_selezionato_DeviceKey).StaticTableStartAddress = CalibrationGlobals.Calibrations(i).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(AppState2.CalibrationEditorModule.IsOnline, CalibrationGlobals.Calibrations(i).Device_selezionato_DeviceKey, True, True)
                            ' Recording the path makes the next refresh of this slot skip the XML
                            ' reload unless the selected device changes again.
                            CalibrationGlobals.Calibrations(i).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = CalibrationGlobals.Calibrations(i).Device_selezionato_fullPathDeviceName
                        Else
                            'window per il device già caricata

                            Dim PostMarkErased As Boolean = False
                            'se il device è cancellato dal database, uso lo status già presente in memoria, e non reinterrogo il server !
                            If CalibrationGlobals.Calibrations(i).ECTCommObj.DevIDVAR.ContainsKey(CalibrationGlobals.Calibrations(i).Device_selezionato_DeviceKey) Then
                                ' An address that is not IsOK sets PostMarkErased, which is
                                ' forwarded to the server query below instead of asking with True.
                                If Not CalibrationGlobals.Calibrations(i).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(i).Device_selezionato_DeviceKey).StaticTableStartAddress.IsOK Then
                                    PostMarkErased = True
                                End If
                            Else
                                'device non presente in lista di acquisizione, perchè magari è stato cancellato
                            End If

                            ' When the last CambiaStatoOnOffLine stored a False server flag, the
                            ' stored address is left untouched and only the info bar is redrawn.
                            If LastServerAccessible Then
                                'cerco il device solo se il device è in fase acquisizione
                                If CalibrationGlobals.Calibrations(i).ECTCommObj.DevIDVAR.ContainsKey(CalibrationGlobals.Calibrations(i).Device_selezionato_DeviceKey) Then
                                    CalibrationGlobals.Calibrations(i).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(i).Device_selezionato_DeviceKey).StaticTableStartAddress = CalibrationGlobals.Calibrations(i).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(AppState2.CalibrationEditorModule.IsOnline, CalibrationGlobals.Calibrations(i).Device_selezionato_DeviceKey, True, PostMarkErased)
                                End If
                            End If
                        End If
                        ' Runs after both branches, so the info bar shows the address just
                        ' obtained.
                        CalibrationGlobals.CalibrationMenus(i).EvidenziaComunicazioneInInfoBar_finestra()
                    End If
                Else
                    'rinfresca lo status del collega anchese il device non è della bottiglia
                    CalibrationGlobals.CalibrationMenus(i).EvidenziaComunicazioneInInfoBar_finestra()
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Opens a new editor window in the first free slot and returns its index, or -1 when every
    ''' slot is loaded. With referencecalibration True the window gets no host control, is not added
    ''' to any container and is not counted by CountLoadedEditorWindows. Otherwise it is docked
    ''' where GetCalibrationHostControl decides.
    ''' </summary>
    Function OpenCalibrationWindow(ByVal currclass As Integer, ByVal referencecalibtype As Integer, ByVal referencecalibration As Boolean) As Integer
        Dim j As Integer
        Dim v As Integer
        Dim freeSlotFound As Boolean = False
        OpenCalibrationWindow = -1
        If AppState2.CalibrationEditorModule.IsOnline Then
            FeatureAccess.CursorManager.SetBusyCursor(False)
        End If
        freeSlotFound = False
        ' This scan only proves that a slot is free; LoadNextUnloadedForm repeats the same
        ' first-free search, so j ends up equal to v.
        For v = 0 To CShort(UBound(CalibrationGlobals.Calibrations))
            If Not CalibrationGlobals.Calibrations(v).FormLoaded Then
                freeSlotFound = True
                Exit For
            End If
        Next
        If Not freeSlotFound Then Exit Function

        AppForms.AppRoot.MainForms.MainWindow.Start1.SelectionLayout.Visible = False
        If referencecalibration = False Then AppForms.AppRoot.MainForms.MainWindow.PrepareCalibrationHost()
        ' Must run before GetCalibrationHostControl. Marking the slot loaded makes the count
        ' include the new window, so the first editor window counts 1 and gets Panel1 or tab page
        ' 0, and the second counts 2 and gets Panel2 or tab page 1.
        j = LoadNextUnloadedForm()
        ' The reference flag is set before the host is chosen, because CountLoadedEditorWindows
        ' skips slots where it is True.
        CalibrationGlobals.Calibrations(j).ReferenceCalibrationType = referencecalibration
        CalibrationGlobals.Calibrations(j).richiesta_esplicita_di_caricamento = True

        Dim ctrhostform As Control = Nothing
        If referencecalibration = False Then
            'selezione del control ospite della calibrazione
            ctrhostform = GetCalibrationHostControl()
        End If
        'crea una nuova form
        CalibrationGlobals.CalibrationMenus(j) = New DalmeTra.CalibC(j, ctrhostform)
        ' The window's request for a reference calibration goes to OnLoadReferenceCalibration,
        ' which opens the reference through this same function with referencecalibration True.
        AddHandler CalibrationGlobals.CalibrationMenus(j).LoadReferenceCalibrationEvent, AddressOf OnLoadReferenceCalibration
        'rendi questa form invisibile mentre lavora
        CalibrationGlobals.CalibrationMenus(j).Visible = False

        CalibrationGlobals.Calibrations(j).NomeInCalibrazione = "" 'nomefile ha già un valore, per creare un dummy

        If referencecalibration = False Then
            ctrhostform.Controls.Add(CalibrationGlobals.CalibrationMenus(j))
            ' Controls.Add appends, so the last control is the window just added. Dock Fill makes
            ' it cover the host, and with two or more editor windows that host is the same Panel2
            ' or tab page 1 for each of them.
            ctrhostform.Controls(ctrhostform.Controls.Count - 1).Dock = DockStyle.Fill
        End If
        'aggiungi la bottoniera sopra la calibrazione
        CalibrationGlobals.CalibrationMenus(j).ConfiguraBarra()


        CalibrationGlobals.Calibrations(j).Requested_Calibration_Type_assignment = referencecalibtype
        CalibrationGlobals.Calibrations(j).default_Calibration_Type = referencecalibtype

        'disabilita reload menù per uicode non ammesse in update
        CalibrationGlobals.CalibrationMenus(j).Reloadmenu.Enabled = CalibrationWorkspace.WorkspaceStorage.CountCalibrationsByCategory(CByte(referencecalibtype)) > 0

        ' Stays False for the whole set-up and turns True only after the status strip texts are
        ' set further down.
        CalibrationGlobals.Calibrations(j).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False
        CalibrationGlobals.Calibrations(j).FormWineditorPrimoResize = True
        CalibrationGlobals.Calibrations(j).GiaLettaTutta = False

        ' i  tab per i settaggi dei tre tipi di calibrazione
        If CInt(Val(CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ApplicationKey, "Editor", "MapNameVisible", False))) = 0 Then
            CalibrationGlobals.Calibrations(j).MapNameVisible = False
        Else
            CalibrationGlobals.Calibrations(j).MapNameVisible = True
        End If
        If CInt(Val(CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ApplicationKey, "Editor", "MapInfoVisible", False))) = 0 Then
            CalibrationGlobals.Calibrations(j).MapInfoVisible = False
        Else
            CalibrationGlobals.Calibrations(j).MapInfoVisible = True
        End If
        If CInt(Val(CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ApplicationKey, "Editor", "GroupsVisible", False))) = 0 Then
            CalibrationGlobals.Calibrations(j).GroupsVisible = False
        Else
            CalibrationGlobals.Calibrations(j).GroupsVisible = True
        End If

        CalibrationGlobals.Calibrations(j).finestra_confronto = -1

        CalibrationGlobals.CalibrationMenus(j).Visible = False

        Dim temporaryA$
        temporaryA = ""

        MainMenuUi.MainMenuManager.UpdateMainMenuState()
        MainMenuUi.MainMenuManager.LocalizeCalibrationMenu(j)
        MainMenuUi.MainMenuManager.UpdateCalibrationMenus()
        CalibrationGlobals.Calibrations(j).FormWineditorPrimoResize = True

        CalibrationGlobals.Calibrations(j).StatoDatiModificati = False
        ' A new window starts with TabelType 0, so RefreshCommunicationHighlights treats it as a
        ' non-type-1 window and only redraws its info bar.
        CalibrationGlobals.Calibrations(j).BasicCalibrationInfo.TabelType = 0
        CalibrationGlobals.Calibrations(j).device_selezionato_nomeELF = ""
        CalibrationGlobals.Calibrations(j).device_selezionato_descrizione_IDSymbol = ""
        CalibrationGlobals.Calibrations(j).MEMO_indice_oggetto_modificato = 0
        CalibrationFiles.CalibrationLoader.ResetCalibrationView(j)
        CalibrationFiles.CalibrationLoader.ApplyPreferredFonts(j)
        ' Layout mode is forced off for the new slot here and recomputed for every loaded window
        ' near the end.
        App.Calibration.CalibrationGridHelper.SetLayoutMode(j, False)
        App.Calibration.CalibrationGridHelper.ResetCorrectionInputs(j)

        CalibrationGlobals.CalibrationMenus(j).Visible = True
        ' Only default types 1, 2 and 3 have a label; any other type leaves the status strip text
        ' as it was.
        Select Case CalibrationGlobals.Calibrations(j).default_Calibration_Type
            Case 1
                CalibrationGlobals.CalibrationMenus(j).InfoStatusStrip_CalibrationType.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "CALIBRATION_MAIN", Nothing)
            Case 2
                CalibrationGlobals.CalibrationMenus(j).InfoStatusStrip_CalibrationType.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "CALIBRATION_LEARN", Nothing)
            Case 3
                CalibrationGlobals.CalibrationMenus(j).InfoStatusStrip_CalibrationType.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "CALIBRATION_SETUP", Nothing)
        End Select
        CalibrationGlobals.CalibrationMenus(j).InfoStatusStrip_ReferenceCalibrationLabel.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "REFERENCE_LASTCONFIRMEDSTEP", Nothing)
        CalibrationGlobals.CalibrationMenus(j).MainNavigationPane.Items.Item("ButtonItemDevice").Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "NAVIGATIONPANEBUTTON_DEVICE", Nothing)
        CalibrationGlobals.CalibrationMenus(j).MainNavigationPane.Items.Item("ButtonItemData").Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "NAVIGATIONPANEBUTTON_DATA", Nothing)

        CalibrationGlobals.Calibrations(j).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True

        OpenCalibrationWindow = j
        ' The explicit-load flag covers only the set-up above and is cleared once the return value
        ' is set.
        CalibrationGlobals.Calibrations(j).richiesta_esplicita_di_caricamento = False

        CalibrationEditor2.CalibrationFormHelper.AdjustFormMinimumWidth()

        ' Every loaded window, not only the new one, gets SetLayoutMode from its own
        ' IsVectorFlagSet, which can undo the False forced on the new slot earlier.
        For k As Integer = 0 To UBound(CalibrationGlobals.Calibrations)
            If CalibrationGlobals.Calibrations(k).FormLoaded Then App.Calibration.CalibrationGridHelper.SetLayoutMode(k, App.Calibration.CalibrationGridHelper.IsVectorFlagSet(k))
        Next

        ' The handler is attached only after set-up, so splitter moves made while configuring the
        ' window do not reach MainSplitContainer1_SplitterMoved.
        AddHandler CalibrationGlobals.CalibrationMenus(j).MainSplitContainer1.SplitterMoved, AddressOf CalibrationGlobals.CalibrationMenus(j).MainSplitContainer1_SplitterMoved
        'aggiunto 9 ottobre 2016
        CType(CalibrationGlobals.CalibrationMenus(j).MainNavigationPane.Items.Item("ButtonItemData"), DevComponents.DotNetBar.ButtonItem).Checked = True

    End Function

    'conta le finestre del tipo  CALIBRAZIONE PRINCIPALE
    Function CountLoadedEditorWindows() As Integer
        ' Counts slots that are both loaded and not reference windows; GetCalibrationHostControl
        ' uses the result to choose between single and split hosting.
        CountLoadedEditorWindows = 0
        Dim arraysize As Integer, i As Integer
        arraysize = UBound(CalibrationGlobals.Calibrations)
        For i = 0 To arraysize
            If CalibrationGlobals.Calibrations(i).ReferenceCalibrationType = False Then
                If CalibrationGlobals.Calibrations(i).FormLoaded Then
                    CountLoadedEditorWindows = CountLoadedEditorWindows + 1
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Writes the three display flags of one window through Salva_Settaggi as "0" or "1" under the
    ''' same Editor keys that OpenCalibrationWindow reads. The last window saved this way therefore
    ''' sets the defaults for the next window opened.
    ''' </summary>
    Sub SaveWindowDisplaySettings(ByVal index As Integer)
        Dim temp1 As EvmeLor
        Dim aq As String
        temp1 = CalibrationEditor.ApplicationModule.SharedData
        aq = FileChangeNotifier.AppSettingsKeys.ApplicationKey
        temp1.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, aq, "Editor", "MapNameVisible", CStr(BoolToInt01(CalibrationGlobals.Calibrations(index).MapNameVisible)), False, False)

        temp1 = CalibrationEditor.ApplicationModule.SharedData
        aq = FileChangeNotifier.AppSettingsKeys.ApplicationKey
        temp1.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, aq, "Editor", "MapInfoVisible", CStr(BoolToInt01(CalibrationGlobals.Calibrations(index).MapInfoVisible)), False, False)

        temp1 = CalibrationEditor.ApplicationModule.SharedData
        aq = FileChangeNotifier.AppSettingsKeys.ApplicationKey
        temp1.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, aq, "Editor", "GroupsVisible", CStr(BoolToInt01(CalibrationGlobals.Calibrations(index).GroupsVisible)), False, False)

    End Sub


    ''' <summary>
    ''' Repaints the icon and tooltip of the main window's Line item for the requested state 1, 2 or
    ''' 4. The result depends on the server flag from the first connectable device.
    ''' </summary>
    Sub CambiaStatoOnOffLine(ByRef CambioStatoOnOffline As Integer)
        Dim stato As Integer
        Dim temporaryA$ = ""
        Dim online As Integer
        Dim OFFLINE As Boolean

        ' A result of -1 means no device can connect: the status column collapses to width 0 and
        ' the server flag is taken as True.
        online = Calibration.Utilities.CalibrationUtilities.SCO_indice_primo_device_disponibile_per_connessione()
        If online > -1 Then
            OFFLINE = CalibrationGlobals.Calibrations(online).ECTCommObj.SCO_ServerIsAccessible()
            'OFFLINE indica lo stato del server
            AppForms.AppRoot.MainForms.MainWindow.MainBarLayout.ColumnStyles.Item(1).Width = 56
        Else
            AppForms.AppRoot.MainForms.MainWindow.MainBarLayout.ColumnStyles.Item(1).Width = 0
            OFFLINE = True
        End If

        ' Nothing is repainted when both the requested state and the server flag equal those of
        ' the previous call; for example, two calls with 1 while the flag stays True repaint only
        ' once.
        If LastConnectionState = CambioStatoOnOffline And LastServerAccessible = OFFLINE Then
            Exit Sub
        End If

        Dim i As Integer
        ' For state 1, a True server flag shows image 1. A False flag shows image 4 and resets
        ' every static table start address of loaded type 1 windows through Initialize.
        If CambioStatoOnOffline = 1 Then
            If OFFLINE Then
                stato = 1
            Else
                stato = 4
                Dim arraysize As Integer = CShort(UBound(CalibrationGlobals.Calibrations))

                For i = 0 To arraysize
                    If CalibrationGlobals.Calibrations(i).FormLoaded Then
                        If CalibrationGlobals.Calibrations(i).BasicCalibrationInfo.TabelType = 1 Then
                            'punti modificati pulito da ogni classe di forma
                            For Each temp As KeyValuePair(Of String, DeviceMapClass) In CalibrationGlobals.Calibrations(i).ECTCommObj.DevIDVAR
                                temp.Value.StaticTableStartAddress.Initialize()
                            Next
                        End If
                    End If
                Next
            End If

            temporaryA = Localization.LanguageStrings.GetLocalizedString("frmMDI", "BUTTON_ONLINE", Nothing)
        ElseIf CambioStatoOnOffline = 2 Then
            stato = 2

            temporaryA = Localization.LanguageStrings.GetLocalizedString("frmMDI", "BUTTON_HANDSHAKE", Nothing)
        ElseIf CambioStatoOnOffline = 4 Then
            ' Requested states map to images as 1 to 1 or 4, 2 to 2, and 4 to 3. Any other value
            ' leaves stato at 0, which GetStatusImage shows with its default image and an empty
            ' tooltip.
            stato = 3
            temporaryA = Localization.LanguageStrings.GetLocalizedString("frmMDI", "BUTTON_OFFLINE", Nothing)
        End If

        AppForms.AppRoot.MainForms.MainWindow.Line.Image = GetStatusImage(stato)
        AppForms.AppRoot.MainForms.MainWindow.Line.ToolTipText = temporaryA

        ' Both values are stored whatever stato was, so repeating the same call is skipped by the
        ' check above.
        LastConnectionState = CambioStatoOnOffline
        LastServerAccessible = OFFLINE
    End Sub
    ''' <summary>
    ''' Maps a stato code to a resource image: 1 to semaforoverde16x16, 2 to semaforogiallo16x16, 3
    ''' to semafororosso16x16 and 4 to orangelock. Any other code falls back to semaforogiallo16x16.
    ''' </summary>
    Function GetStatusImage(ByVal stato As Integer) As System.Drawing.Image
        Select Case stato
            Case 2
                Return My.Resources.semaforogiallo16x16
            Case 1
                Return My.Resources.semaforoverde16x16
            Case 3
                Return My.Resources.semafororosso16x16
            Case 4
                Return My.Resources.orangelock
            Case Else
                Return My.Resources.semaforogiallo16x16
        End Select
    End Function
    ''' <summary>
    ''' Returns False when the calibration has no device name. Otherwise it looks that name up in
    ''' DevIDVAR and returns DescriptorsAreValidated for an ElfOriented device, or True for any
    ''' other device.
    ''' </summary>
    Public Function ONECU_crypt(ByVal index As Integer) As Boolean
        ONECU_crypt = False
        If StringaNonNull(CalibrationGlobals.Calibrations(index).BasicCalibrationInfo.Devicename) <> "" Then
            If CalibrationGlobals.Calibrations(index).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(index).BasicCalibrationInfo.Devicename).ElfOriented Then
                ONECU_crypt = CalibrationGlobals.Calibrations(index).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(index).BasicCalibrationInfo.Devicename).DescriptorsAreValidated
            Else
                ONECU_crypt = True
            End If
        Else
            ONECU_crypt = False
        End If
    End Function

    ''' <summary>
    ''' Prepares and returns the container for a new editor window from CalibrationLayoutMode and
    ''' the number of loaded editor windows, the new one included. With layout 0, exactly one window
    ''' gets CalibSplitter.Panel1 with Panel2 collapsed, and any other count gets Panel2 with both
    ''' panels open. With another layout the splitter is hidden and CalibTab is used: tab page 0 for
    ''' one window, tab page 1 otherwise.
    ''' </summary>
    Public Function GetCalibrationHostControl() As Control
        If CountLoadedEditorWindows() = 1 Then
            'ho solo una form usata per fare modifiche agli oggetti
            If CalibrationLayoutMode = 0 Then
                'devo usare la tab Editor come host
                AppForms.AppRoot.MainForms.MainWindow.CalibTab.Visible = False
                GetCalibrationHostControl = AppForms.AppRoot.MainForms.MainWindow.CalibSplitter.Panel1
                AppForms.AppRoot.MainForms.MainWindow.CalibSplitter.Panel1Collapsed = False
                AppForms.AppRoot.MainForms.MainWindow.CalibSplitter.Panel2Collapsed = True
                AppForms.AppRoot.MainForms.MainWindow.CalibSplitter.Visible = True
            Else
                'devo usare la tab calibrator come host
                'splitter chiuso
                AppForms.AppRoot.MainForms.MainWindow.CalibSplitter.Visible = False
                ' A second page left from a multi-window layout is removed, so a single window
                ' shows only one tab.
                If AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages.Count = 2 Then
                    'Rimuove la tab aggiunta a runtime
                    AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages.RemoveAt(1)
                End If
                GetCalibrationHostControl = AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages(0)
                AppForms.AppRoot.MainForms.MainWindow.CalibTab.SelectedTab = AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages(0)
                AppForms.AppRoot.MainForms.MainWindow.CalibTab.Visible = True
            End If
        Else
            'stò lavorando su piu' form
            If CalibrationLayoutMode = 0 Then
                'splitter permette sceltà
                AppForms.AppRoot.MainForms.MainWindow.CalibTab.Visible = False

                GetCalibrationHostControl = AppForms.AppRoot.MainForms.MainWindow.CalibSplitter.Panel2
                AppForms.AppRoot.MainForms.MainWindow.CalibSplitter.Panel1Collapsed = False
                AppForms.AppRoot.MainForms.MainWindow.CalibSplitter.Panel2Collapsed = False
                ' Centres the divider: a splitter 800 wide with SplitterWidth 4 gets 400 + 2 =
                ' 402. The step is skipped while the main window is minimised.
                If Not AppForms.AppRoot.MainForms.MainWindow.WindowState = FormWindowState.Minimized Then AppForms.AppRoot.MainForms.MainWindow.CalibSplitter.SplitterDistance = CInt(AppForms.AppRoot.MainForms.MainWindow.CalibSplitter.Width / 2 + AppForms.AppRoot.MainForms.MainWindow.CalibSplitter.SplitterWidth / 2)
                AppForms.AppRoot.MainForms.MainWindow.CalibSplitter.Visible = True
            Else
                'host calibrator

                AppForms.AppRoot.MainForms.MainWindow.CalibSplitter.Visible = False
                ' The second page is added only once; every later window is docked into that same
                ' page.
                If AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages.Count = 1 Then
                    AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages.Add(New TabPage)
                End If
                GetCalibrationHostControl = AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages(1)
                AppForms.AppRoot.MainForms.MainWindow.CalibTab.SelectedTab = AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages(1)
                AppForms.AppRoot.MainForms.MainWindow.CalibTab.Visible = True

            End If

        End If
    End Function

    ''' <summary>
    ''' Sizes the navigation pane to the left part of the window's MainSplitContainer1 minus 5
    ''' pixels; a SplitterDistance of 250 gives 245, and with Panel2 collapsed the full container
    ''' width minus 5 is used. A minimised main window, a negative index or a missing window or
    ''' container leaves the width unchanged.
    ''' </summary>
    Sub ResizeNavigationPane(ByVal index As Integer)
        'se minimizzata non fare nulla
        If AppForms.AppRoot.MainForms.MainWindow.WindowState = FormWindowState.Minimized Then Exit Sub
        If index < 0 Then Exit Sub
        If CalibrationGlobals.CalibrationMenus(index) Is Nothing Then Exit Sub
        If CalibrationGlobals.CalibrationMenus(index).MainSplitContainer1 Is Nothing Then Exit Sub
        If CalibrationGlobals.CalibrationMenus(index).MainSplitContainer1.Panel2Collapsed Then
            CType(CalibrationGlobals.CalibrationMenus(index).MainNavigationPane, Control).Width = CalibrationGlobals.CalibrationMenus(index).MainSplitContainer1.Width - 5
        Else
            CType(CalibrationGlobals.CalibrationMenus(index).MainNavigationPane, Control).Width = CalibrationGlobals.CalibrationMenus(index).MainSplitContainer1.SplitterDistance - 5
        End If
    End Sub

    ''' <summary>
    ''' Selects the root node of the window's device tree, when there is one, before
    ''' svuotamentodimappa runs on it. Any exception is passed to SuperDebugPrint and not raised to
    ''' the caller.
    ''' </summary>
    Sub RefreshDeviceTree(ByVal i As Integer)
        Try
            If CalibrationGlobals.CalibrationMenus(i).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                CalibrationGlobals.CalibrationMenus(i).ElencoGruppiEOggettiTreeDEV.SelectedNode = CalibrationGlobals.CalibrationMenus(i).ElencoGruppiEOggettiTreeDEV.Nodes(0)
            End If
            CalibrationUi.CalibrationStateReset.svuotamentodimappa(CalibrationGlobals.CalibrationMenus(i).ElencoGruppiEOggettiTreeDEV)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the calibration type requested by window CalibrationIndex as a reference window and
    ''' copies the device, descriptor, table type and index fields across before loading it. On
    ''' success the source window records the new slot as its reference and swaps which of its load
    ''' and unload reference menu items is enabled; on failure the load item stays enabled.
    ''' </summary>
    Sub OnLoadReferenceCalibration(ByVal CalibrationIndex As Integer)
        'crea una nuova form di calibrazione
        'configurala come sola lettura

        Dim referencecalibtype As Integer, newindex As Integer

        Dim temporaryA$ = ""
        referencecalibtype = CalibrationGlobals.Calibrations(CalibrationIndex).Requested_Calibration_Type
        Select Case referencecalibtype
            Case 1
                newindex = OpenCalibrationWindow(400601, 1, True)
            Case 3
                newindex = OpenCalibrationWindow(400602, 3, True)
            Case 2
                newindex = OpenCalibrationWindow(400603, 2, True)
        End Select
        ' A result of -1 from OpenCalibrationWindow means no free slot, so nothing is copied or
        ' loaded.
        If newindex < 0 Then Exit Sub
        ' The new slot takes the source's selected device path both as its calibration device here
        ' and as its selected device further down.
        CalibrationGlobals.Calibrations(newindex).Device_della_calibrazione_fullPathDeviceName = CalibrationGlobals.Calibrations(CalibrationIndex).Device_selezionato_fullPathDeviceName
        CalibrationGlobals.Calibrations(newindex).nome_descrittore = CalibrationGlobals.Calibrations(CalibrationIndex).nome_descrittore
        CalibrationGlobals.Calibrations(newindex).Requested_Calibration_Type_assignment = CalibrationGlobals.Calibrations(CalibrationIndex).Requested_Calibration_Type
        CalibrationGlobals.Calibrations(newindex).device_selezionato_descrizione_IDSymbol = CalibrationGlobals.Calibrations(CalibrationIndex).device_selezionato_descrizione_IDSymbol
        CalibrationGlobals.Calibrations(newindex).BasicCalibrationInfo.TabelType = CalibrationGlobals.Calibrations(CalibrationIndex).BasicCalibrationInfo.TabelType

        CalibrationGlobals.Calibrations(newindex).BasicCalibrationInfo.Calibration1BasedIndex = CalibrationGlobals.Calibrations(CalibrationIndex).BasicCalibrationInfo.Calibration1BasedIndex
        CalibrationGlobals.Calibrations(newindex).Device_selezionato_fullPathDeviceName = CalibrationGlobals.Calibrations(CalibrationIndex).Device_selezionato_fullPathDeviceName
        ' LoadCalibration runs only after every field above has been copied into the new slot.
        If App.Calibration.CalibrationGridHelper.LoadCalibration(newindex, False) Then
            'dopo la lettura della calibrazione di riferimento è stata impostato come calibrazione di riferimento
            CalibrationGlobals.Calibrations(CalibrationIndex).ReferenceCalibrationIndex = newindex
            CalibrationGlobals.Calibrations(CalibrationIndex).ReferenceCalibrationLoaded = True
            CalibrationGlobals.CalibrationMenus(CalibrationIndex).loadreferencecalibrationmenu.Enabled = False
            CalibrationGlobals.CalibrationMenus(CalibrationIndex).unloadreferencecalibrationmenu.Enabled = True
        Else
            'problemi nella lettura e caricamentio dalla lettura
            CalibrationGlobals.Calibrations(CalibrationIndex).ReferenceCalibrationLoaded = False
            CalibrationGlobals.CalibrationMenus(CalibrationIndex).loadreferencecalibrationmenu.Enabled = True
            CalibrationGlobals.CalibrationMenus(CalibrationIndex).unloadreferencecalibrationmenu.Enabled = False
        End If
        ' attivare il menù relativo
        Calibration.Comparison.ComparisonHelpers.ReloadSelectedNode(CalibrationIndex)
        ' The comparison node, menus and reference label are refreshed whether or not the load
        ' succeeded.
        Calibration.Comparison.ComparisonHelpers.RefreshMenus(False)
        MainMenuUi.MainMenuManager.UpdateReferenceLabel(CalibrationIndex)
    End Sub
    ''' <summary>The connection state shown (4 off line), kept for the next change.</summary>
    Public Sub SetConnectionState(ByVal state As Integer)
        ' If the next CambiaStatoOnOffLine call passes this same value and the server flag is
        ' unchanged, that call returns without repainting.
        LastConnectionState = state
    End Sub

    ''' <summary>The windows on line show their communication state again.</summary>
    Public Sub RefreshOnlineWindows(ByVal mode As Integer)
        ' Refreshes all loaded windows through RefreshCommunicationHighlights, which uses the
        ' server flag stored by CambiaStatoOnOffLine.
        RefreshCommunicationHighlights()
    End Sub
End Module
End Namespace
