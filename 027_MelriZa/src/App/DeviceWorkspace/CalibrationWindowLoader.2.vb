' Opens a calibration window from a database file and returns the editor slot it fills, or -1 when
' nothing is opened. The file is read either as a .CDB table database through EFITBaseNET or, for
' any other extension, as an XML DataSet that is decrypted first when the file is frozen. Each
' calibration item becomes a CtrlWinClass added to the shared CtrlCollection and stamped with the
' slot index i_af, and then the child window is created, validated and drawn. Per-window data
' lives in EditorStates(i_af) and EditorForms(i_af), while MainForm, ProgressControl and
' DtbEditContext are process-wide state that the loader changes and partly restores. Every path,
' successful or not, ends at the fine label, which restores the cursor, the status bar,
' OpeningInProgress and InitialReadFromDevice.
Imports System.Xml
Imports MelriZa.DisplayFormStateClass
Imports TalvaLor, DorroLio
Imports AppData.ApplicationState
Imports AppConfig
Imports AppEnvironment
Imports Dialogs
Imports Features
Imports Messaging
Imports PostLoad
Imports UiHost

Namespace App.DeviceWorkspace
    Partial Module CalibrationWindowLoader


#Region "OPEN function def."
        ''' <summary>
        ''' The result is the slot index i_af on success and -1 otherwise. -1 is returned when
        ''' opening is blocked, when the file is already open and only activated, and when any load
        ''' step jumps to fine. Every failure first sets Loaded and StatoDatiModificati of the slot
        ''' to False and then uses GoTo fine rather than Return, so that the shared flags saved
        ''' below are put back. New exit paths should follow the same pattern.
        ''' </summary>
        Public Function LoadCalibrationWindow(ByVal fileName_Full As String, ByVal ContainerType As CONTAINER_TYPE, ByVal iconaNome As String, Optional ByVal iconaPath As String = "", Optional ByVal leftOfParent As Boolean = False) As Integer
            ' returns the index of the new EW

            'SONO DATI ORIGINATI DAL FILE DI WINCFG Dims needed for EW environment
            '-------------------------------------------------------------------------
            Dim window_top As Integer
            ' The window geometry comes from the WinCfgInfo table in the CDB branch, or from the
            ' first row of the Main table in the XML branch, where it is multiplied by the
            ' MainForm scale factors. It is divided by the same factors again when the child
            ' window is created.
            Dim window_left As Integer
            Dim window_width As Integer
            Dim window_height As Integer
            Dim LoggableOpen As Boolean
            '-------------------------------------------------------------------------
            Dim smoothing As Integer = 0
            '-------------------------------------------------------------------------


            Dim mainindex As Int32 = -1
            ' i_af is the slot index into EditorStates and EditorForms. It is also written as
            ' windowindex into every control built here, which is how the later loops over the
            ' shared CtrlCollection pick out this window's controls.
            Dim i_af As Int16
            Dim ctr As Integer
            ' indice is the row counter for the search through the Devices table.
            Dim indice As Int32
            Dim nome As String = ""
            Dim Pathdtb As String = ""
            Dim Estensionedtb As String = ""
            Dim s_String As String = ""

            ' Any pending display operation is completed, and pending mode is switched off, before
            ' CanOpenWindows is checked, so the check sees the state after that operation has
            ' finished.
            If DisplayMode.PendingOperation IsNot Nothing Then
                DisplayMode.CompletePendingOperation()
                DisplayMode.SetPendingMode(False)
            End If

            ' This early return comes before the cursor, the status bar or any progress flag has
            ' been touched, so there is nothing to restore and fine is not needed.
            If Not DisplayMode.CanOpenWindows Then
                Return mainindex
            End If

            'determino il path ed il nome
            fileName_Full = UCase(fileName_Full)
            ' The full name is upper-cased before it is split. As a result Pathdtb, nome and
            ' Estensionedtb are upper-case, and so are DatabaseName and the name passed to
            ' IsDatabaseFileLoaded.
            CalneZa.FileModule.dividi_nome_file(fileName_Full, _
                                                             Pathdtb, nome, Estensionedtb)

            'VERIFICO SE non è aperto e caso di selezionare automaticamente
            If IsDatabaseFileLoaded(fileName_Full) Then

                ' When the file is already loaded, its existing window is brought forward by name
                ' and -1 is returned. This is the same value that a failure returns.
                DisplayMode.ActivateWindow(nome)
                Return mainindex


            End If

            ' The icon is resolved from the container type and file name before any slot state
            ' exists. It is only used later, when CreateChildWindow builds the form.
            Dim iconaBMP As System.Drawing.Icon = GetContainerIcon(ContainerType, fileName_Full, False, False)

            ' When editing is enabled or there are unsaved changes, the pending state is reset
            ' before a new window takes over.
            If IsEnabled Or IsDirty Then
                ResetPendingState()

            End If

            ' The wait cursor stays on for the whole load and is set back to Default at fine.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim flaginizialogReadFromDevice As Boolean
            Dim visiblestate As Boolean
            ' InitialReadFromDevice is saved and forced to False during the load. The saved value
            ' goes back at fine, so a caller that had it True still has it True afterwards.
            flaginizialogReadFromDevice = ProgressControl.InitialReadFromDevice
            ProgressControl.InitialReadFromDevice = False

            ' Status visibility is saved and hidden in the same way, and it is restored from
            ' visiblestate at fine.
            visiblestate = MainForm.StatusVisible
            MainForm.StatusVisible = False

            CalneZa.TimeModule.msPause(10)

            ' The wait dialog is initialised here. It is refreshed again in StandardTimeMode just
            ' before the controls are drawn.
            WaitDialog.Initialize()

            'ottengo il primo indice libero per la nuova finestra aperta
            OpeningInProgress = True

            Dim frozen2 As Boolean


            ' frozen2 starts from IsFrozenFile. In the CDB branch it can then be forced to True by
            ' the string match below, and in the XML branch it is overwritten by TryReadFlags. The
            ' final value goes into EditorStates(i_af).Frozen and also chooses whether the XML
            ' file is decrypted.
            frozen2 = DorroLio.EFIDbModule.IsFrozenFile(fileName_Full)

            ' Every field of the new slot is assigned explicitly below, so the slot starts from
            ' known values whatever it held before. Fields that the rest of the method relies on
            ' include QuantitaOggettiFinestra, Loaded and StatoDatiModificati.
            i_af = GetFreeWindowIndex()

            EditorStates(i_af).Frozen = frozen2

            EditorStates(i_af).FormWineditorPrimoResize = True
            EditorStates(i_af).OperationCounter = 0
            EditorStates(i_af).OperationIndex = 0
            EditorStates(i_af).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False
            EditorStates(i_af).Flag_disegna_puntini = False
            ' QuantitaOggettiFinestra counts the controls added for this window, going up by one
            ' each time a control is added to CtrlCollection. It later sets the progress maximum,
            ' gates validation and learn availability, and decides Flag_disegna_puntini and
            ' Modifica_Abilitata when it is zero.
            EditorStates(i_af).QuantitaOggettiFinestra = 0

            EditorStates(i_af).CommIDListCount = 0

            EditorStates(i_af).ContainerType = ContainerType

            EditorStates(i_af).DatabaseName = UCase(nome)
            ' The extension is stored with its leading dot. For example, nome "PUMP" with
            ' Estensionedtb "CDB" gives DatabaseName "PUMP" and DatabaseExtension ".CDB".
            EditorStates(i_af).DatabaseExtension = "." & Estensionedtb

            ' The slot is put into the calibration communication sub-mode, with free editing
            ' switched off, before any control exists.
            EditorStates(i_af).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
            EditorStates(i_af).EditFreedomFlag = False

            EditorStates(i_af).Oggetto_focusato = 0

            'utilizati in frmWineditor_Activated Flag_disegna_puntini
            EditorStates(i_af).ultimo_dtb_aperto = ""
            ' ultimo_dtb_aperto and stato_ultima_win_aperta start empty and False here. They are
            ' read in the tests for Flag_disegna_puntini and Modifica_Abilitata, and
            ' ultimo_dtb_aperto is only written once drawing has finished.
            EditorStates(i_af).stato_ultima_win_aperta = False

            EditorStates(i_af).StatoDatiModificati = False

            ' The slot gets its own new DataSet and an empty database name for the
            ' alternate-device update data.
            EditorStates(i_af).update_controllo_da_vettore_DbDeviceDiverso.Dataset = New DataSet
            EditorStates(i_af).update_controllo_da_vettore_DbDeviceDiverso.DatabaseName = ""

            EditorStates(i_af).Databasepath = Pathdtb

            'carico shared var per device in questione
            Dim pathdtb_full As String = Pathdtb & "\" & nome & ".CDB"

            ' La reimposto nel caso in cui lo stub non sia utilizzato
            pathdtb_full = CalneZa.EvneZa.GetLastVersionDb(pathdtb_full)


            ' x_Dtb is created on both branches but is opened and disposed only when pathdtb_full
            ' ends in .CDB. pathdtb_full is Pathdtb, a backslash, nome and ".CDB", passed through
            ' GetLastVersionDb. For example, "C:\W" and "PUMP" give "C:\W\PUMP.CDB" before that
            ' call.
            Dim x_Dtb As New DorroLio.EFITBaseNET
            Dim DtbWin As DataSet = New DataSet
            Dim TableName As String = ""
            ' CDB_hasPasswordProtection and s_String are passed to EFIDbOpen, and s_String is
            ' compared right after the open succeeds.
            Dim CDB_hasPasswordProtection As Boolean

            ' The branch depends on the extension of the path that GetLastVersionDb returned, not
            ' on the extension of fileName_Full. Any result other than .CDB takes the XML path.
            If System.IO.Path.GetExtension(pathdtb_full).ToUpper = ".CDB" Then
                ' If the CDB database cannot be opened, the slot is marked unloaded and nothing
                ' else happens before fine.
                If DorroLio.EFIDbModule.EFIDbOpen(x_Dtb, pathdtb_full, CDB_hasPasswordProtection, _
                            s_String, False, False) = False Then
                    EditorStates(i_af).StatoDatiModificati = False
                    EditorStates(i_af).Loaded = False
                    GoTo fine
                End If
                ' The first 100 bytes returned by cooler() are read as ASCII and passed through
                ' PULISCI_STRINGA. When s_String equals that text, the window is marked frozen
                ' whatever IsFrozenFile said. The XML branch uses the same derived text as the
                ' passphrase for StringCipher.Decrypt.
                Dim tempByteArray As Byte() = CalneZa.BriraLix.cooler()

                If s_String = CalneZa.StringModule.PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(tempByteArray, 0, 100)) Then
                    frozen2 = True
                    EditorStates(i_af).Frozen = frozen2
                End If

                With x_Dtb

                    ' Window-level settings are read from the first record of table WinCfgInfo,
                    ' which is selected here and moved to before any field is read.
                    .EFIDtbSetActiveTable("WinCfgInfo", 0, False)


                    .EFIDtbTableRecordsMoveFirst()

                    ' Val yields 0 for text that is empty or not numeric, and a zero width or
                    ' height is replaced with 1000. For example, a blank Width field gives 0 and
                    ' then 1000. A zero top or left stays 0.
                    window_top = Val(.EFIDtbTableRecordSet("Top"))
                    window_left = Val(.EFIDtbTableRecordSet("Left"))
                    window_width = Val(.EFIDtbTableRecordSet("Width"))
                    window_height = Val(.EFIDtbTableRecordSet("Height"))


                    If window_width = 0 Then
                        window_width = 1000
                    End If
                    If window_height = 0 Then
                        window_height = 1000
                    End If


                    EditorStates(i_af).LogEnable = False
                    ' An older file without a Loggable column gets the column added, and the
                    ' current record is written with the default. Since CInt(False) is 0, Str
                    ' gives " 0" and Trim stores "0", so LogEnable stays False.
                    If .EFIDtbTableFieldExists("Loggable", 0) Then
                        EditorStates(i_af).LogEnable = CBool(.EFIDtbTableRecordSet("Loggable"))
                    Else
                        .EFIDtbTableAddField("Loggable", 1, 0)
                        .EFIDtbTableRecordSet("Loggable") = Trim(Str(CInt(EditorStates(i_af).LogEnable)))
                    End If

                    ' The List value chooses the calibration kind: 103 gives CalibrationValues,
                    ' 104 gives CalibrationCurves and 105 gives CalibrationMaps. Any other value
                    ' leaves TableName empty, so the item loop builds no controls and the error
                    ' messages fall through to the generic message 54.
                    Dim ListType As Int16 = CType(.EFIDtbTableRecordSet("List"), Int16)
                    Select Case ListType
                        Case 103
                            TableName = "CalibrationValues"
                        Case 104
                            TableName = "CalibrationCurves"
                        Case 105
                            TableName = "CalibrationMaps"
                        Case Else
                            TableName = ""
                    End Select

                    Dim Descriptor As String = .EFIDtbTableRecordSet("Descriptor")
                    Dim CalibrationNumber As Integer

                    ' A missing CalibrationNumber column is added and the number is taken as 0. It
                    ' is stored later as Calibration1BasedIndex, so 0 becomes 1.
                    If .EFIDtbTableFieldExists("CalibrationNumber", 0) Then
                        CalibrationNumber = CInt(.EFIDtbTableRecordSet("CalibrationNumber"))
                    Else
                        .EFIDtbTableAddField("CalibrationNumber", 4, 0)
                        CalibrationNumber = 0
                    End If

                    Dim Category As Integer
                    ' Category follows the same rule: the column is added when it is missing, and
                    ' the value defaults to 0.
                    If .EFIDtbTableFieldExists("Category", 0) Then
                        Category = CInt(.EFIDtbTableRecordSet("Category"))
                    Else
                        .EFIDtbTableAddField("Category", 4, 0)
                        Category = 0
                    End If

                    ' Dispositive is the device name stored with the window. When it is blank, no
                    ' device lookup or dialog happens, and DeviceBaseIndex and DeviceFullIndex
                    ' both stay -1.
                    Dim Dispositive As String = .EFIDtbTableRecordSet("Device")
                    Dim DeviceBaseIndex As Integer = -1
                    Dim DeviceFullIndex As Integer = -1
                    Dim DeviceFullPaht As String
                    If Trim(Dispositive) <> "" Then

                        'Get the index of the corresponding device
                        For indice = 0 To MainForm.DeviceTable.DevicesDataSet.Tables("Devices").Rows.Count - 1
                            ' The first row whose DeviceName equals Dispositive wins, and Exit For
                            ' stops the search there.
                            If CStr(MainForm.DeviceTable.DevicesDataSet.Tables("Devices").Rows(indice).Item("DeviceName")) = Dispositive Then
                                'Cerco la prima occorrenza del File dovuto all file system ( se CA sara' l'ultimo) 
                                If CBool(MainForm.DeviceTable.DevicesDataSet.Tables("Devices").Rows(indice).Item("Unsupported")) Then
                                    Dim Hardwares(0) As String
                                    Hardwares(0) = Dispositive

                                    MessageBoxHelper.ShowMessage(MainForm.MessageOwner, MainForm.MessageTitle, MainForm.MessageLanguage, GlobalMode, MsgBoxStyle.OkOnly, 147, Hardwares)

                                    EditorStates(i_af).StatoDatiModificati = False
                                    EditorStates(i_af).Loaded = False
                                    GoTo fine
                                End If

                                DeviceBaseIndex = indice
                                Exit For
                            End If
                        Next indice

                        'Se Index è -1 si chiede all user se vuole selezionare il device 
                        If DeviceBaseIndex = -1 Then
                            ' No matching device was found, so the user is asked, with message 18
                            ' and Yes/No buttons, whether to pick one by hand.
                            Dim Hardwares(0) As String
                            Hardwares(0) = Dispositive

                            Dim retmesgBok As MsgBoxResult

                            retmesgBok = MessageBoxHelper.ShowMessage(MainForm.MessageOwner, MainForm.MessageTitle, MainForm.MessageLanguage, GlobalMode, MsgBoxStyle.YesNo, 18, Hardwares)

                            If retmesgBok = MsgBoxResult.Yes Then
                                ' DtbEditContext is cleared and filled with calibration-mode
                                ' settings before the device/channel dialog is shown. Descriptor,
                                ' CalibrationNumber, Category and ListTableName come from
                                ' WinCfgInfo, channel selection is turned off, and
                                ' SelectedDeviceName and SelectedDeviceIndex are read back after
                                ' the dialog closes.
                                DtbEditContext.SelectedPath = ""
                                DtbEditContext.SelectedPathIndex = 0
                                DtbEditContext.ContainedDevices = "" 'stringa con i nomi dei contained devices del device primary
                                DtbEditContext.ContainedDevicesCount = 0
                                DtbEditContext.SelectedChannel = ""
                                DtbEditContext.SelectedDeviceName = ""
                                DtbEditContext.SelectedDeviceFile = ""
                                DtbEditContext.SelectedDeviceIndex = 0
                                DtbEditContext.SelectedChannelIndex = 0
                                DtbEditContext.AllowMultipleSelection = False
                                DtbEditContext.CalibrationMode = True
                                DtbEditContext.Descriptor = Descriptor
                                DtbEditContext.CalibrationNumber = CalibrationNumber
                                DtbEditContext.Category = Category

                                'Set the variable in dlg for List Type
                                DtbEditContext.ListTableName = TableName
                                DtbEditContext.ChannelSelectionEnabled = False

                                Dim previousDialogState As Boolean
                                ' ModalDialogActive is saved, set to True while the modal dialog
                                ' is open, and then restored. CurrentWindowIndex points at the new
                                ' slot before the dialog is shown.
                                previousDialogState = MainForm.ModalDialogActive
                                MainForm.ModalDialogActive = True
                                CurrentWindowIndex = i_af
                                Global.Application.AppHost.Forms.frmDeviceChannel.ShowDialog(Global.Application.AppHost.Forms.frmMDI)
                                MainForm.ModalDialogActive = previousDialogState

                                ' An empty SelectedDeviceName after the dialog means no device was
                                ' chosen, and the load is aborted.
                                If DtbEditContext.SelectedDeviceName = "" Then
                                    EditorStates(i_af).StatoDatiModificati = False
                                    EditorStates(i_af).Loaded = False
                                    GoTo fine
                                Else
                                    DtbEditContext.ContainedDevices = ""
                                    DtbEditContext.ContainedDevicesCount = 0
                                    ' The chosen device replaces the stored name and base index,
                                    ' so the window binds to the user's selection from here on.
                                    Dispositive = DtbEditContext.SelectedDeviceName
                                    DeviceBaseIndex = DtbEditContext.SelectedDeviceIndex
                                End If
                            Else
                                ' Answering No to the device question aborts the load.
                                EditorStates(i_af).StatoDatiModificati = False
                                EditorStates(i_af).Loaded = False
                                GoTo fine
                            End If
                        Else
                            'non è per forza quello a cui naviga il main
                        End If
                    End If
                    ' A valid base index is resolved in steps: base index, then path and base
                    ' name, then main index, then complete file name, whose name without extension
                    ' becomes DeviceShortName_full. With no device, these Base names are left
                    ' unset while the -1 indices are still stored.
                    If DeviceBaseIndex >= 0 Then
                        DeviceFullPaht = MainForm.DeviceTable.GetDevice_PathAndBaseName(DeviceBaseIndex)
                        DeviceFullIndex = MainForm.DeviceTable.GetDevice_MainIndex(DeviceFullPaht)
                        Dim DeviceFullFileName As String = MainForm.DeviceTable.GetDevice_PathAndCompleteName(DeviceFullIndex)
                        Dim DeviceFullShortName As String = System.IO.Path.GetFileNameWithoutExtension(DeviceFullFileName)

                        EditorStates(i_af).Base.DeviceShortName_base = Dispositive
                        EditorStates(i_af).Base.DeviceShortName_full = DeviceFullShortName
                        EditorStates(i_af).Base.DeviceCompleFileName_full = DeviceFullFileName
                    End If
                    EditorStates(i_af).Base.IndiceDevice_Base = DeviceBaseIndex
                    'mi serve x gesrione caratteri viaggianti
                    EditorStates(i_af).Base.IndiceDevice_full = DeviceFullIndex
                    EditorStates(i_af).Base.Descriptor = Descriptor
                    ' Calibration1BasedIndex is CalibrationNumber plus 1, so a stored 0 gives 1.
                    EditorStates(i_af).Base.Calibration1BasedIndex = CalibrationNumber + 1
                    EditorStates(i_af).Base.DescriptorCategory = Category
                    EditorStates(i_af).CalibrationListType = ListType

                    'Lettura delle variabili per ogni variabile 
                    '------------------------------------------------------------------
                    .EFIDtbSetActiveTable("CalibrationItems", 0, False)

                    ' ctr is the running control number for this window and is used as both ID and
                    ' key ordinal. It goes up before each use, so the first control is 1.
                    ctr = 0

                    Dim cal_ValuesTable_hasMinimumSamplingInterval As Boolean
                    Dim cal_ValuesTable_hasSamplingType As Boolean
                    Dim cal_ValuesTable_hasGridVisibility As Boolean
                    Dim cal_ValuesTable_hasThreeDChartVisibility As Boolean
                    Dim cal_ValuesTable_hasThreeDChartElevation As Boolean
                    Dim cal_ValuesTable_hasThreeDChartRotation As Boolean
                    Dim cal_ValuesTable_hasTwoDChartType As Boolean
                    Dim cal_ValuesTable_hasTwoDChartSingleCurve As Boolean


                    ' Each optional column of CalibrationItems is checked once before the loop. A
                    ' missing column is added, and its flag remembers that it was new, so each
                    ' record gets a per-kind default instead of reading the empty column. For
                    ' MinimumSamplingInterval and SamplingType, that default is also written back
                    ' into the record.
                    cal_ValuesTable_hasMinimumSamplingInterval = True
                    If Not .EFIDtbTableFieldExists("MinimumSamplingInterval", 0) Then
                        .EFIDtbTableAddField("MinimumSamplingInterval", 7, 0)
                        cal_ValuesTable_hasMinimumSamplingInterval = False
                    End If
                    cal_ValuesTable_hasSamplingType = True
                    If Not .EFIDtbTableFieldExists("SamplingType", 0) Then
                        .EFIDtbTableAddField("SamplingType", 4, 0)
                        cal_ValuesTable_hasSamplingType = False
                    End If
                    cal_ValuesTable_hasGridVisibility = True
                    If Not .EFIDtbTableFieldExists("GridIsVisible", 0) Then
                        .EFIDtbTableAddField("GridIsVisible", 1, 0)
                        cal_ValuesTable_hasGridVisibility = False
                    End If

                    cal_ValuesTable_hasThreeDChartVisibility = True
                    If Not .EFIDtbTableFieldExists("ThreeDChartIsVisible", 0) Then
                        .EFIDtbTableAddField("ThreeDChartIsVisible", 1, 0)
                        cal_ValuesTable_hasThreeDChartVisibility = False
                    End If
                    cal_ValuesTable_hasThreeDChartElevation = True
                    If Not .EFIDtbTableFieldExists("ThreeDChartElevation", 0) Then
                        .EFIDtbTableAddField("ThreeDChartElevation", 7, 0)
                        cal_ValuesTable_hasThreeDChartElevation = False
                    End If
                    cal_ValuesTable_hasThreeDChartRotation = True
                    If Not .EFIDtbTableFieldExists("ThreeDChartRotation", 0) Then
                        .EFIDtbTableAddField("ThreeDChartRotation", 7, 0)
                        cal_ValuesTable_hasThreeDChartRotation = False
                    End If
                    cal_ValuesTable_hasTwoDChartType = True
                    If Not .EFIDtbTableFieldExists("TwoDChartType", 0) Then
                        .EFIDtbTableAddField("TwoDChartType", 4, 0)
                        cal_ValuesTable_hasTwoDChartType = False
                    End If
                    cal_ValuesTable_hasTwoDChartSingleCurve = True
                    If Not .EFIDtbTableFieldExists("TwoDChartSingleCurve", 0) Then
                        .EFIDtbTableAddField("TwoDChartSingleCurve", 1, 0)
                        cal_ValuesTable_hasTwoDChartSingleCurve = False
                    End If


                    ' Only records of kinds 103, 104 and 105 produce controls. For any other
                    ' ListType the records are stepped over, and ctr and QuantitaOggettiFinestra
                    ' stay 0.
                    If .EFIDtbTableRecordsCount > 0 Then

                        'Ottengo il record che mi codifica la finestra
                        .EFIDtbTableRecordsMoveFirst()

                        Do While Not .EFIDtbTableRecordsEof

                            Select Case ListType
                                Case 103, 104, 105

                                    ctr = CShort(ctr + 1)

                                    ' The key from BuildTimestampedId(i_af, ctr) is both
                                    ' MyKeyInCollection and the key under which the control is
                                    ' added to CtrlCollection.
                                    Dim keys As String = BuildTimestampedId(i_af, ctr)
                                    '---------------------------------------------------------
                                    Dim objBr1 As New CtrlWinClass
                                    With objBr1
                                        .MyKeyInCollection = keys
                                        .windowindex = i_af
                                        .tipo = ListType

                                        .ID = ctr
                                        .OrdineScritturaPerLogStoreEChart = ctr

                                        'Non posso stoppare la lettura delle variabili:
                                        'qualche commid potrebbe essere in errore e non devo stoppare tutto
                                        .CtrlAggiornabile = True


                                        .VarAddressAndSize.VarSource.Type = CType(3, CalneZa.ECTConst.AddressType)

                                        ' Name from the item record becomes FactoryName, which
                                        ' identifies the variable of the calibration item.
                                        .VarAddressAndSize.VarSource.FactoryName = x_Dtb.EFIDtbTableRecordSet("Name")

                                        ' Offset and Size are copied only when those columns
                                        ' exist. Size is written to both the designed size and the
                                        ' custom size at index StandardTimeMode.
                                        If x_Dtb.EFIDtbTableFieldExists("Offset", 0) Then
                                            .VarAddressAndSize.VarSource.CalibrationOffset = CInt(x_Dtb.EFIDtbTableRecordSet("Offset"))
                                        End If
                                        If x_Dtb.EFIDtbTableFieldExists("Size", 0) Then
                                            .VarAddressAndSize.VarSource.VariableDesignedSize(StandardTimeMode) = CInt(x_Dtb.EFIDtbTableRecordSet("Size"))
                                            .VarAddressAndSize.VarSource.CustomSize(StandardTimeMode) = CInt(x_Dtb.EFIDtbTableRecordSet("Size"))
                                        End If


                                        ' The default sampling interval is 0 for values and 1 for
                                        ' curves and maps. It is written back through
                                        ' NUM_to_STRINGA_decimali_significativi with 8 and "." as
                                        ' the remaining arguments.
                                        If cal_ValuesTable_hasMinimumSamplingInterval Then
                                            .MinimumSamplingIntervalInSeconds = CDbl(Val(x_Dtb.EFIDtbTableRecordSet("MinimumSamplingInterval")))
                                        Else
                                            Select Case ListType
                                                Case 103
                                                    .MinimumSamplingIntervalInSeconds = 0
                                                Case 104, 105
                                                    .MinimumSamplingIntervalInSeconds = 1

                                            End Select
                                            x_Dtb.EFIDtbTableRecordSet("MinimumSamplingInterval") = CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(.MinimumSamplingIntervalInSeconds, 8, ".")

                                        End If

                                        ' The SamplingType default is 0 for values and -1 for
                                        ' curves and maps, and it is written back in the same
                                        ' format.
                                        If cal_ValuesTable_hasSamplingType Then
                                            .SamplingType = CInt(Val(x_Dtb.EFIDtbTableRecordSet("SamplingType")))
                                        Else
                                            Select Case ListType
                                                Case 103
                                                    .SamplingType = 0
                                                Case 104, 105
                                                    .SamplingType = -1 'mi sta bene percè i click non vanno a campionare
                                            End Select
                                            x_Dtb.EFIDtbTableRecordSet("SamplingType") = CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(.SamplingType, 8, ".")
                                        End If
                                        ' When the column is new, the grid default is off for
                                        ' values and on for curves and maps. Unlike the sampling
                                        ' settings, this default is not written back to the
                                        ' record.
                                        If cal_ValuesTable_hasGridVisibility Then
                                            .GridIsVisible = CBool(x_Dtb.EFIDtbTableRecordSet("GridIsVisible"))
                                        Else
                                            Select Case ListType
                                                Case 103
                                                    .GridIsVisible = False
                                                Case 104, 105
                                                    .GridIsVisible = True
                                            End Select
                                        End If
                                        If cal_ValuesTable_hasThreeDChartVisibility Then
                                            .ThreeDChartIsVisible = CBool(x_Dtb.EFIDtbTableRecordSet("ThreeDChartIsVisible"))
                                        Else
                                            .ThreeDChartIsVisible = False
                                        End If

                                        ' The 3D view defaults are elevation 38 and rotation -28
                                        ' for maps only. Values and curves get 0 for both.
                                        If cal_ValuesTable_hasThreeDChartElevation Then
                                            .ThreeDChartElevation = CSng(Val(x_Dtb.EFIDtbTableRecordSet("ThreeDChartElevation")))
                                        Else
                                            Select Case ListType
                                                Case 105
                                                    .ThreeDChartElevation = 38.0!
                                                Case Else
                                                    .ThreeDChartElevation = 0.0!
                                            End Select
                                        End If
                                        If cal_ValuesTable_hasThreeDChartRotation Then
                                            .ThreeDChartRotation = CSng(Val(x_Dtb.EFIDtbTableRecordSet("ThreeDChartRotation")))
                                        Else
                                            Select Case ListType
                                                Case 105
                                                    .ThreeDChartRotation = -28.0!
                                                Case Else
                                                    .ThreeDChartRotation = 0.0!
                                            End Select
                                        End If
                                        If cal_ValuesTable_hasTwoDChartType Then
                                            .TwoDChartType = CInt(x_Dtb.EFIDtbTableRecordSet("TwoDChartType"))
                                        Else
                                            .TwoDChartType = 0
                                        End If
                                        ' When TwoDChartSingleCurve is new, the property is left
                                        ' at whatever CtrlWinClass gives it on creation.
                                        If cal_ValuesTable_hasTwoDChartSingleCurve Then
                                            .TwoDChartSingleCurve = CBool(x_Dtb.EFIDtbTableRecordSet("TwoDChartSingleCurve"))
                                        End If


                                        ' Every new control starts with First_Run and Reset_Layout
                                        ' set, so its calibration array layout is rebuilt the
                                        ' first time it is used.
                                        .CalibrationArray_First_Run = True
                                        .CalibrationArray_Reset_Layout = True

                                        EditorStates(i_af).QuantitaOggettiFinestra = CType(EditorStates(i_af).QuantitaOggettiFinestra + 1, Short)


                                        ' The control goes into the shared CtrlCollection, which
                                        ' holds the controls of all windows. The windowindex set
                                        ' above is what separates this window's controls from the
                                        ' rest.
                                        CtrlCollection.Add(objBr1, keys, Nothing, Nothing)
                                    End With


                                    objBr1.Dispose()

                            End Select

                            ' The record pointer moves on for every record, including skipped
                            ' ones, so the Do loop always reaches EOF.
                            .EFIDtbTableRecordsMoveNext()
                        Loop
                    End If


                End With

            Else
                ' In the XML branch, the frozen and loggable flags come from TryReadFlags. If it
                ' fails, the load is aborted before the file is opened.
                If TryReadFlags(pathdtb_full, frozen2, LoggableOpen) = True Then
                    EditorStates(i_af).Frozen = frozen2
                    EditorStates(i_af).LogEnable = LoggableOpen
                Else
                    EditorStates(i_af).StatoDatiModificati = False
                    EditorStates(i_af).Loaded = False
                    GoTo fine

                End If

                '=============================================================
                Dim fileStream As System.IO.FileStream = Nothing
                Try
                    DtbWin = New DataSet
                    Dim serFlag As Boolean = False
                    Dim startTime As Long
                    startTime = Global.Application.AppHost.Computer.Clock.TickCount
                    ' The open is retried for as long as TryOpenFile returns True. If more than
                    ' 5000 ticks of the application clock pass since startTime, the locked file is
                    ' logged and the load is aborted.
                    Do While TryOpenFile(pathdtb_full, fileStream, IO.FileMode.Open, IO.FileAccess.Read) 'Incremento il numero in caso di rete lenta
                        If (Global.Application.AppHost.Computer.Clock.TickCount - startTime) > 5000 Then
                            'errore windows di bloccaggio di tutte le richieste successive
                            'devo uscire
                            CalneZa.EvneZa.InstantErrorLog("Device XML read - Can't open stream - file is locked:" & pathdtb_full, True)
                            serFlag = True
                            EditorStates(i_af).StatoDatiModificati = False
                            EditorStates(i_af).Loaded = False
                            GoTo fine
                        End If
                    Loop
                    Try
                        ' Setting Position to 0 serves as a check that the stream can be used. Any
                        ' exception closes the stream, with a close failure only logged, and
                        ' aborts the load.
                        fileStream.Position = 0
                    Catch ex As Exception
                        Try

                            fileStream.Close()
                        Catch ex1 As Exception

                            CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex1.Message)
                            CalneZa.EvneZa.InstantErrorLog("Device XML read - can't close stream:" & pathdtb_full, True)
                        End Try
                        EditorStates(i_af).StatoDatiModificati = False
                        EditorStates(i_af).Loaded = False
                        GoTo fine
                    End Try
                    Dim xmlDataString As String = ""
                    ' A frozen file is read as text with the default encoding and decrypted with
                    ' the same cleaned text from cooler() that the CDB branch compares against. A
                    ' file that is not frozen is read with code page 1252. Both reads use the path
                    ' itself, not the opened stream.
                    If frozen2 = True Then
                        xmlDataString = System.IO.File.ReadAllText(pathdtb_full)
                        Dim tempByteArray As Byte() = CalneZa.BriraLix.cooler()
                        xmlDataString = ECTSCLibrary.StringCipher.Decrypt(xmlDataString, CalneZa.StringModule.PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(tempByteArray, 0, 100)))

                    Else
                        xmlDataString = System.IO.File.ReadAllText(pathdtb_full, System.Text.Encoding.GetEncoding(1252))
                    End If


                    Dim doc As New XmlDocument() ' Load the XML in an XML Document.
                    Try
                        ' If the text does not parse as XML, the error is logged, the stream is
                        ' closed and the load is aborted.
                        doc.LoadXml(xmlDataString)
                    Catch ex As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                        CalneZa.EvneZa.InstantErrorLog("Device XML read - LoadXml - Can't read db:" & pathdtb_full, True)
                        Try
                            fileStream.Close()
                        Catch ex1 As Exception
                            CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex1.Message)
                            CalneZa.EvneZa.InstantErrorLog("Device XML read - can't close stream:" & pathdtb_full, True)
                        End Try
                        EditorStates(i_af).StatoDatiModificati = False
                        EditorStates(i_af).Loaded = False
                        GoTo fine
                    End Try
                    Try

                        ' ReadXml fills DtbWin with the tables from the document, including Main
                        ' and the three calibration tables. If it fails, DtbWin is cleared, the
                        ' stream is closed and the load is aborted.
                        DtbWin.ReadXml(New XmlNodeReader(doc))
                        Try
                            fileStream.Close()
                        Catch ex As Exception

                            CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                            CalneZa.EvneZa.InstantErrorLog("Device XML read - can't close stream:" & pathdtb_full, True)
                        End Try
                    Catch ex As Exception

                        DtbWin = Nothing
                        CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                        CalneZa.EvneZa.InstantErrorLog("Device XML read - Can't read device db - cripto - serflag=false  (funzione readXML):" & pathdtb_full, True)

                        Try
                            fileStream.Close()
                        Catch ex1 As Exception
                            CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex1.Message)
                            CalneZa.EvneZa.InstantErrorLog("Device XML read - can't close stream:" & pathdtb_full, True)
                        End Try
                        EditorStates(i_af).StatoDatiModificati = False
                        EditorStates(i_af).Loaded = False
                        GoTo fine
                    End Try

                Catch ex2 As Exception
                    ' Any other exception inside the XML read block closes the stream, if one was
                    ' opened, and aborts the load.
                    If fileStream IsNot Nothing Then
                        fileStream.Close()
                    End If
                    'risolvo acquisizione paroletta 
                    EditorStates(i_af).StatoDatiModificati = False
                    EditorStates(i_af).Loaded = False
                    GoTo fine
                End Try
                ' The geometry in the first row of Main is scaled up here and divided back for
                ' CreateChildWindow. For example, Width 800 with ScaleFactorX 1.25 gives 1000, and
                ' then 800 again.
                window_top = CInt(DtbWin.Tables("Main").Rows(0).Item("Top")) * MainForm.ScaleFactorY
                window_left = CInt(DtbWin.Tables("Main").Rows(0).Item("Left")) * MainForm.ScaleFactorX
                window_width = CInt(DtbWin.Tables("Main").Rows(0).Item("Width")) * MainForm.ScaleFactorX
                window_height = CInt(DtbWin.Tables("Main").Rows(0).Item("Height")) * MainForm.ScaleFactorY
                ' SmoothingLevel is read as is and clamped to the range 0 to 10 after both
                ' branches.
                smoothing = CInt(DtbWin.Tables("Main").Rows(0).Item("SmoothingLevel"))

                ' LoadCalibrationInfo takes the window-level calibration data from DtbWin into
                ' slot i_af, and a False result aborts the load.
                If Not LoadCalibrationInfo(DtbWin, i_af) Then
                    EditorStates(i_af).StatoDatiModificati = False
                    EditorStates(i_af).Loaded = False
                    GoTo fine
                End If
                ' FoundMaxSharedCommID is declared once and shared by all three table loops, so
                ' the comm ID search carries over from values to curves to maps.
                Dim FoundMaxSharedCommID As String = "" 'La metto qui senza ILNumberOfLoops perchè il counter deve ruotare su tutte le window
                'e non solo sulle logiche perchè potrei avere comm ihm senza logiche

                Dim ListaStringheVarNonPresenti As New List(Of DatabaseFileEntry)
                ' Both lists collect entries from all three tables through ApplyDeviceRow: one for
                ' variables not found and one for addresses found.
                Dim ListaAddressesVarPresenti As New List(Of DatabaseFileEntry)
                ' The counter is not reset between tables, so IDs are unique within the window.
                ' For example, 2 values, 3 curves and 1 map get IDs 1–2, 3–5 and 6.
                Dim overallControlsInWindowCounter As Integer = 0

                'Per values
                For Each CalibrationValuesRow As DataRow In DtbWin.Tables("CalibrationValues").Rows
                    overallControlsInWindowCounter = overallControlsInWindowCounter + 1
                    ctr = overallControlsInWindowCounter
                    Dim keys As String = BuildTimestampedId(i_af, ctr)
                    Dim objBr1 As New CtrlWinClass

                    With objBr1
                        .MyKeyInCollection = keys
                        .windowindex = i_af
                        .tipo = 103
                        .ID = ctr

                        'Non posso stoppare la lettura delle variabili: qualche commid potrebbe essere in errore e non devo stoppare tutto
                        .CtrlAggiornabile = True

                        ' ReadPlacement copies the control's placement from the row before
                        ' ApplyDeviceRow binds it to its device variable.
                        ReadPlacement(CalibrationValuesRow, objBr1)

                        'SEZIONE IN COMUNE CON device_Param e Diag BEGIN
                        'tutti attributi comuni alle 3 binding List
                        ApplyDeviceRow(CalibrationValuesRow, objBr1, ListaStringheVarNonPresenti, ListaAddressesVarPresenti, _
                                       i_af, FoundMaxSharedCommID, "CalibrationValues")

                        ' OffsetFromCalibrationStartAddress, MinimumSamplingInterval and
                        ' SamplingType are read without any check that the column exists. A
                        ' missing column or a null value throws here, outside the Try blocks
                        ' above.
                        .VarAddressAndSize.VarSource.CalibrationOffset = CInt(CalibrationValuesRow("OffsetFromCalibrationStartAddress"))


                        .MinimumSamplingIntervalInSeconds = CDbl(CalibrationValuesRow("MinimumSamplingInterval"))
                        .SamplingType = CInt(CalibrationValuesRow("SamplingType"))
                        ' Values have no charts, so the grid, the 3D chart and the 2D options are
                        ' forced off whatever the row holds.
                        .GridIsVisible = False
                        .ThreeDChartIsVisible = False
                        .ThreeDChartElevation = 0.0!
                        .TwoDChartType = 0
                        .TwoDChartSingleCurve = False

                        .CalibrationArray_First_Run = True
                        .CalibrationArray_Reset_Layout = True
                        EditorStates(i_af).QuantitaOggettiFinestra = CType(EditorStates(i_af).QuantitaOggettiFinestra + 1, Short)

                        CtrlCollection.Add(objBr1, keys, Nothing, Nothing)
                        .Dispose()
                    End With
                Next

                'Per curves
                For Each CalibrationCurvesRow As DataRow In DtbWin.Tables("CalibrationCurves").Rows
                    overallControlsInWindowCounter = overallControlsInWindowCounter + 1
                    ctr = overallControlsInWindowCounter
                    Dim keys As String = BuildTimestampedId(i_af, ctr)
                    Dim objBr1 As New CtrlWinClass

                    With objBr1
                        .MyKeyInCollection = keys
                        .windowindex = i_af
                        .tipo = 104
                        .ID = ctr

                        'Non posso stoppare la lettura delle variabili: qualche commid potrebbe essere in errore e non devo stoppare tutto
                        .CtrlAggiornabile = True

                        ReadPlacement(CalibrationCurvesRow, objBr1)

                        'SEZIONE IN COMUNE CON device_Param e Diag BEGIN
                        'tutti attributi comuni alle 3 binding List
                        ApplyDeviceRow(CalibrationCurvesRow, objBr1, ListaStringheVarNonPresenti, ListaAddressesVarPresenti, _
                                       i_af, FoundMaxSharedCommID, "CalibrationValues")

                        .VarAddressAndSize.VarSource.CalibrationOffset = CInt(CalibrationCurvesRow("OffsetFromCalibrationStartAddress"))


                        .MinimumSamplingIntervalInSeconds = CDbl(CalibrationCurvesRow("MinimumSamplingInterval"))
                        .SamplingType = CInt(CalibrationCurvesRow("SamplingType"))
                        ' Curves read the grid and 2D chart settings from the row. Their 3D
                        ' properties are left at the values the control is created with.
                        .GridIsVisible = CBool(CalibrationCurvesRow("GridIsVisible"))
                        .TwoDChartType = CInt(CalibrationCurvesRow("TwoDChartType"))
                        .TwoDChartSingleCurve = CBool(CalibrationCurvesRow("TwoDChartSingleCurve"))

                        .CalibrationArray_First_Run = True
                        .CalibrationArray_Reset_Layout = True
                        EditorStates(i_af).QuantitaOggettiFinestra = CType(EditorStates(i_af).QuantitaOggettiFinestra + 1, Short)

                        CtrlCollection.Add(objBr1, keys, Nothing, Nothing)
                        .Dispose()
                    End With
                Next

                'Per maps
                For Each CalibrationMapsRow As DataRow In DtbWin.Tables("CalibrationMaps").Rows
                    overallControlsInWindowCounter = overallControlsInWindowCounter + 1
                    ctr = overallControlsInWindowCounter
                    Dim keys As String = BuildTimestampedId(i_af, ctr)
                    Dim objBr1 As New CtrlWinClass

                    With objBr1
                        .MyKeyInCollection = keys
                        .windowindex = i_af
                        .tipo = 105
                        .ID = ctr

                        'Non posso stoppare la lettura delle variabili: qualche commid potrebbe essere in errore e non devo stoppare tutto
                        .CtrlAggiornabile = True

                        ReadPlacement(CalibrationMapsRow, objBr1)

                        'SEZIONE IN COMUNE CON device_Param e Diag BEGIN
                        'tutti attributi comuni alle 3 binding List
                        ApplyDeviceRow(CalibrationMapsRow, objBr1, ListaStringheVarNonPresenti, ListaAddressesVarPresenti, _
                                       i_af, FoundMaxSharedCommID, "CalibrationValues")

                        .VarAddressAndSize.VarSource.CalibrationOffset = CInt(CalibrationMapsRow("OffsetFromCalibrationStartAddress"))


                        .MinimumSamplingIntervalInSeconds = CDbl(CalibrationMapsRow("MinimumSamplingInterval"))
                        .SamplingType = CInt(CalibrationMapsRow("SamplingType"))
                        .GridIsVisible = CBool(CalibrationMapsRow("GridIsVisible"))
                        ' Maps read every chart setting, including 3D visibility, elevation and
                        ' rotation, from the row.
                        .ThreeDChartIsVisible = CBool(CalibrationMapsRow("ThreeDChartIsVisible"))
                        .ThreeDChartElevation = CSng(CalibrationMapsRow("ThreeDChartElevation"))
                        .ThreeDChartRotation = CSng(CalibrationMapsRow("ThreeDChartRotation"))
                        .TwoDChartType = CInt(CalibrationMapsRow("TwoDChartType"))
                        .TwoDChartSingleCurve = CBool(CalibrationMapsRow("TwoDChartSingleCurve"))

                        .CalibrationArray_First_Run = True
                        .CalibrationArray_Reset_Layout = True
                        EditorStates(i_af).QuantitaOggettiFinestra = CType(EditorStates(i_af).QuantitaOggettiFinestra + 1, Short)

                        CtrlCollection.Add(objBr1, keys, Nothing, Nothing)
                        .Dispose()
                    End With
                Next

            End If

            ' Clamping keeps the level between 0 and 10. For example, 14 becomes 10 and -3 becomes
            ' 0. On the CDB branch smoothing keeps its starting value of 0.
            If smoothing < 0 Then smoothing = 0
            If smoothing > 10 Then smoothing = 10
            EditorStates(i_af).SmoothingLevel = smoothing

            ' Flag_disegna_puntini is set when the window has no controls, or when the last window
            ' opened is marked open and its recorded database equals this path.
            If EditorStates(i_af).QuantitaOggettiFinestra = 0 Or (EditorStates(i_af).stato_ultima_win_aperta And EditorStates(i_af).ultimo_dtb_aperto = pathdtb_full) Then EditorStates(i_af).Flag_disegna_puntini = True

            ' The child window is created with the geometry divided back by the scale factors. Its
            ' colours are configured only when creation reports success.
            If CreateChildWindow(i_af, CInt(window_left / MainForm.ScaleFactorX), CInt(window_top / MainForm.ScaleFactorY), _
                                 CInt(window_width / MainForm.ScaleFactorX), CInt(window_height / MainForm.ScaleFactorY), _
                                 iconaBMP, iconaNome, iconaPath, fileName_Full, False) Then
                EditorForms(i_af).ColorConfig()
            End If


            ' Validation runs only when the window has controls. A False result shows the
            ' collected corrections under a message chosen by TableName (51 values, 52 curves, 53
            ' maps, 54 other), deletes this window's controls, closes the editor and aborts the
            ' load.
            If EditorStates(i_af).QuantitaOggettiFinestra > 0 Then
                Dim correctionMessages As New List(Of String)
                If Not EditorForms(i_af).ValidateControls(correctionMessages) Then
                    Dim correctionText As String = String.Join(vbCrLf, correctionMessages.ToArray())
                    Dim mittente() As String = {correctionText}
                    Select Case TableName
                        Case "CalibrationValues"
                            MessageBoxHelper.ShowMessage(MainForm.MessageOwner, MainForm.MessageTitle, MainForm.MessageLanguage, GlobalMode, MsgBoxStyle.OkOnly, 51, mittente)
                        Case "CalibrationCurves"
                            MessageBoxHelper.ShowMessage(MainForm.MessageOwner, MainForm.MessageTitle, MainForm.MessageLanguage, GlobalMode, MsgBoxStyle.OkOnly, 52, mittente)
                        Case "CalibrationMaps"
                            MessageBoxHelper.ShowMessage(MainForm.MessageOwner, MainForm.MessageTitle, MainForm.MessageLanguage, GlobalMode, MsgBoxStyle.OkOnly, 53, mittente)
                        Case Else
                            MessageBoxHelper.ShowMessage(MainForm.MessageOwner, MainForm.MessageTitle, MainForm.MessageLanguage, GlobalMode, MsgBoxStyle.OkOnly, 54, mittente)
                    End Select

                    ' Only controls whose windowindex equals i_af are marked Selected, so
                    ' DeleteSelectedControls removes this window's controls and none from other
                    ' windows.
                    For Each objBr1 As CtrlWinClass In CtrlCollection
                        If objBr1.windowindex = i_af Then
                            objBr1.Selected = True
                        End If
                    Next objBr1

                    EditorForms(i_af).DeleteSelectedControls()
                    EditorForms(i_af).CloseEditor()

                    EditorStates(i_af).StatoDatiModificati = False
                    EditorStates(i_af).Loaded = False
                    GoTo fine
                End If

                ' When validation passes but reports corrections, they are shown for information
                ' with message 51 whatever the table kind, and loading goes on.
                If correctionMessages.Count > 0 Then
                    Dim correctionText As String = String.Join(vbCrLf, correctionMessages.ToArray())
                    Dim mittente() As String = {correctionText}
                    MessageBoxHelper.ShowMessage(MainForm.MessageOwner, MainForm.MessageTitle, MainForm.MessageLanguage, GlobalMode, MsgBoxStyle.OkOnly, 51, mittente)
                End If
            End If


            ' Communication and the status bar items are set up for the slot before any control is
            ' drawn.
            SetCommunicationEnabled(i_af)
            RefreshStatusBarItems(i_af)
            'Disegno prima i controlli non agganciati ad un device presente
            If StandardTimeMode Then
                WaitDialog.UpdateDisplay()
            End If
            ProgressControl.SetProgressValue(0)

            ' The progress bar runs from 0 to the number of controls in this window.
            ProgressControl.SetProgressMaximum(EditorStates(i_af).QuantitaOggettiFinestra)
            ' Progress is updated at most once per 200 clock ticks, so a large window does not
            ' repaint the bar for every control.
            Const timeoutUpdate As Integer = 200

            MainForm.frmMain.pazienza.Visible = True


            Dim variableIndex As Integer = 0
            Dim startTime2 As Long = Global.Application.AppHost.Computer.Clock.TickCount


            'Finchè ci sono ctrl da leggere dal DB:
            For Each objBr1 As CtrlWinClass In CtrlCollection

                ' Each control of this window is drawn in turn. DrawControl is given
                ' varCalib_is_card and the flag is tested after the call. If it is True, the same
                ' message-by-table, delete, close and abort sequence used for failed validation
                ' follows.
                If objBr1.windowindex = i_af Then
                    'We check if there's a control not representing a VarDevice
                    Dim varCalib_is_card As Boolean = False
                    EditorForms(i_af).DrawControl(True, objBr1, -1, varCalib_is_card, True, True)

                    If varCalib_is_card Then
                        Dim sMsg() As String = {""}

                        Select Case TableName
                            Case "CalibrationValues"
                                MessageBoxHelper.ShowMessage(MainForm.MessageOwner, MainForm.MessageTitle, MainForm.MessageLanguage, GlobalMode, MsgBoxStyle.OkOnly, 51, sMsg)
                            Case "CalibrationCurves"
                                MessageBoxHelper.ShowMessage(MainForm.MessageOwner, MainForm.MessageTitle, MainForm.MessageLanguage, GlobalMode, MsgBoxStyle.OkOnly, 52, sMsg)
                            Case "CalibrationMaps"
                                MessageBoxHelper.ShowMessage(MainForm.MessageOwner, MainForm.MessageTitle, MainForm.MessageLanguage, GlobalMode, MsgBoxStyle.OkOnly, 53, sMsg)
                            Case Else
                                MessageBoxHelper.ShowMessage(MainForm.MessageOwner, MainForm.MessageTitle, MainForm.MessageLanguage, GlobalMode, MsgBoxStyle.OkOnly, 54, sMsg)
                        End Select

                        For Each selCtrl As CtrlWinClass In CtrlCollection
                            If selCtrl.windowindex = i_af Then
                                selCtrl.Selected = True
                            End If
                        Next selCtrl
                        EditorForms(i_af).DeleteSelectedControls()
                        EditorForms(i_af).CloseEditor()
                        EditorStates(i_af).StatoDatiModificati = False
                        EditorStates(i_af).Loaded = False
                        GoTo fine
                    End If
                End If

                'Devo verificare lo stato di caricamento della window 
                If variableIndex < EditorStates(i_af).QuantitaOggettiFinestra Then
                    variableIndex = variableIndex + 1
                End If
                Dim timeAppo As Long = Global.Application.AppHost.Computer.Clock.TickCount


                ' The bar is moved only when more than timeoutUpdate ticks have passed, and
                ' startTime2 then becomes the current tick.
                If (timeAppo - startTime2) > timeoutUpdate Then
                    ProgressControl.SetProgressValue(variableIndex)
                    startTime2 = timeAppo
                End If

            Next

            ' After the loop the bar is set to its maximum, whatever the last throttled update
            ' showed.
            ProgressControl.SetProgressValue(ProgressControl.GetProgressMaximum())

            'RESTORE dopo il ridimensionamento
            EditorForms(i_af).RestoreWindowState(FormWindowState.Normal)

            'tolgo un puntino
            EditorForms(i_af).RemoveLoadingDot(fileName_Full)

            'tolto legato al tolgo puntino su main
            ShowSplashLogo(True)

            ' Editing starts disabled. It is turned on below only for an empty window or a repeat
            ' of the last database.
            EditorStates(i_af).Modifica_Abilitata = False
            If EditorStates(i_af).QuantitaOggettiFinestra > 0 Then
                ' Learn availability is refreshed only when controls were loaded.
                UpdateLearnAvailability()
            End If


            EditorStates(i_af).FormWineditorPrimoResize = True

            If StandardTimeMode Then
                EditorForms(i_af).RefreshTimeMode("", False)
            End If

            ' ultimo_dtb_aperto is written after this test, so the test compares against the
            ' previously recorded database and not against this one.
            If EditorStates(i_af).QuantitaOggettiFinestra = 0 Or (EditorStates(i_af).stato_ultima_win_aperta And EditorStates(i_af).ultimo_dtb_aperto = pathdtb_full) Then EditorStates(i_af).Modifica_Abilitata = True
            EditorStates(i_af).ultimo_dtb_aperto = pathdtb_full

            ' EnableEditing is called only when Modifica_Abilitata is set and either the edit
            ' feature is off or the window is frozen.
            If Not FeatureFlags.EditEnabled Or EditorStates(i_af).Frozen Then
                If EditorStates(i_af).Modifica_Abilitata Then
                    EditorForms(i_af).EnableEditing()
                End If
            End If


            ' The .WDB save goes through x_Dtb, and the extension of pathdtb_full decides whether
            ' it happens.
            If System.IO.Path.GetExtension(pathdtb_full).ToUpper = ".WDB" Then
                x_Dtb.EFIDtbSave()
            End If

            EditorStates(i_af).StatoDatiModificati = False

            ' The window is placed with the geometry values as held at this point, which for the
            ' XML branch are the scaled ones, and leftOfParent passed through.
            EditorForms(i_af).PlaceWindow(leftOfParent, window_left, window_top, window_width, window_height, True)

            MainForm.frmMain.pazienza.Visible = False
            If Not EditorStates(i_af).Frozen And EditorForms(i_af).CheckLayout(True, False) Then
            End If


            ' The fully-loaded flag and mainindex are set only on this path. Every abort reaches
            ' fine with mainindex still -1.
            EditorStates(i_af).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True

            mainindex = i_af

            ' After the window is complete, the post-load handler runs, then the slot's
            ' calibration data is sent to the device, and then the form completes its own loading.
            PostLoadHandler.Execute()
            SendDeviceCalibrationData(i_af)

            EditorForms(i_af).CompleteLoading()


' fine is shared by the success path and by every abort after the slot was taken. Anything
' allocated or changed above must be released or restored here.
fine:

            'ad ogni documento devo sapere se ha finestre aperte oppure no

            'dispongo i ctrl del menu delle finestre 


            UpdateCommandVisibility()


            ' x_Dtb is disposed only when pathdtb_full ends in .CDB. On the other branch only the
            ' DtbWin reference is dropped.
            If System.IO.Path.GetExtension(pathdtb_full).ToUpper = ".CDB" Then
                x_Dtb.Dispose()
            Else
                DtbWin = Nothing
            End If
            ' OpeningInProgress, status visibility and InitialReadFromDevice are put back to the
            ' values saved before loading, on both success and failure.
            OpeningInProgress = False
            MainForm.StatusVisible = visiblestate

            ProgressControl.InitialReadFromDevice = flaginizialogReadFromDevice


            ' The cursor goes back to Default, and the slot index, or -1, is returned.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Return mainindex
        End Function
#End Region

    End Module
End Namespace
