' Opens a calibration window for a device database file and returns its display slot index, or -1
' when no window is opened. OpenDatabaseWindow resolves the newest version of the file. It then
' reads window geometry, flags and calibration items from either an EFIDB .CDB store or XML device
' data, and builds one CtrlWinClass per item into a dictionary that ControlCache holds under the
' slot. After that it creates the form, checks communication priorities, lays out each control
' with a progress bar and completes the slot state in FormStates and ItemControllers.
#Region "IMPORTS"

Imports System.Math
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DevComponents.DotNetBar
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Data
Imports System.Globalization.NumberFormatInfo
Imports System.Globalization.NumberStyles
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports DorroLio.EFIDbModule
Imports TalvaLor.ECTBaseModule
Imports CalneZa.StringModule
Imports CalneZa.TimeModule
Imports GallaNor.SerializzazioneModule
Imports GallaNor.CNumModule
Imports DorroLio.ECTDbGlobalModule
Imports CalneZa.FileModule
Imports GallaNor.BoxPrecompilazioneModule
Imports TalvaLor.CtrlWinClass
Imports DevComponents.DotNetBar.SuperGrid
Imports TalvaLor.ObjectElement
Imports GallaNor.ObjectElementModule
Imports DorroLio.ECTDbCalibrationModule
Imports CalneZa.EvneZa
Imports DevComponents.DotNetBar.Controls
Imports CalneZa.ECTConst
Imports DorroLio
Imports RemoteDeviceManagementStartStop
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.BriraLix
Imports MelriZaCommon

#End Region

Namespace App.DeviceStatus
Partial Module CalibrationTools

#Region "FUNCTION CREAZIONE NUOVA FINESTRA "

    ''' <summary>Crea la nuova finestra WinEditor associata al database in oggetto 
    ''' </summary>
    ''' <param name="fullPath">The full path.</param>
    ''' <param name="realChild">if set to <c>true</c> [real child].</param>
    ''' <param name="whatType">Type of the what.</param>
    ''' <param name="callerform">The callerform.</param>
    ''' <param name="uniqueid">The uniqueid.</param>
    ''' <param name="isinternalform">if set to <c>true</c> [isinternalform].</param>
    ''' <returns>int.</returns>

    Public Function OpenDatabaseWindow(ByVal fullPath As String,
                                       ByVal realChild As Boolean,
                                       ByVal whatType As MelriZa.DisplayFormStateClass.CONTAINER_TYPE,
                                       ByVal callerform As String,
                                       Optional ByVal uniqueid As String = "",
                                       Optional ByVal isinternalform As Boolean = False) As Integer

        ' stato_modificato becomes True only when the user picks a replacement device in the
        ' selection dialog. It is copied into StatoDatiModificati near the end, so that window
        ' opens marked as changed.
        Dim stato_modificato As Boolean = False
        Dim newFormIndex As Short
        Dim total_available_win_number As Integer
        Dim SmoothingLevel As Integer = 0
        Dim prova As MsgBoxResult
        Dim topwin As Integer
        Dim leftwin As Integer
        Dim heigthwin As Integer
        Dim widthWin As Integer
        Dim auto As Integer
        Dim WinIniDtbFilePath As String
        Dim orientation As Integer
        Dim filepath As String = ""
        Dim filenome As String = ""
        Dim ext As String = ""
        Dim dbOpenFlag As Boolean
        Dim DBFrozen As Boolean
        Dim dbPassword As String = ""
        Dim LogEnable As Boolean

        Dim EFIDB As EFITBaseNET
        Dim MyWinIniDTS As System.Data.DataSet
        Dim listaoggetti As String = ""
        Dim Win_Device_Location As String
        ' listaoggettiTipoEa is the element type read from the List field of the EFIDB store. It
        ' chooses the list name in listaoggetti and decides which CalibrationItems records become
        ' controls.
        Dim listaoggettiTipoEa As Short
        Dim calibrationNumber0Based As Integer
        Dim Category As Integer
        Dim DeviceName As String
        Dim Device_Location As String
        Dim Device_Location_final As String

        ' CalibDictionary maps the running item number (1, 2, 3, …) to its control description.
        ' The whole dictionary is handed to ControlCache for the slot, so its keys must stay
        ' unique within the window.
        Dim CalibDictionary As New Dictionary(Of Integer, TalvaLor.CtrlWinClass)
        Dim tmpCtrlWinClass As TalvaLor.CtrlWinClass
        Dim loadedCtrl As TalvaLor.CtrlWinClass
        Dim index As String
        Dim loadedCount As Integer
        ' lastProgressTick holds the TickCount of the last progress-bar update. It limits updates
        ' during layout to one every 200 ms at most.
        Dim lastProgressTick As Long

        '
        OpenDatabaseWindow = -1
        '
        ' Chiude lo stato della finestra attiva
        '
        If ActiveWindowProvider.ActiveWindow IsNot Nothing Then
            ' The return value starts at -1 and is set to the slot index only after a full load,
            ' so every early exit and every jump to the exit label reports -1. Any active window
            ' is closed and hidden before the checks that may still refuse to open a new one.
            ActiveWindowProvider.CloseActiveWindow()
            ActiveWindowProvider.SetWindowVisible(False)
        End If

        ' When no new window can be opened the function returns -1 at once. No global flag has
        ' been changed yet, so the exit label is not needed here.
        If Not ActiveWindowProvider.CanOpenWindow Then Exit Function

        ' Upper-casing the path makes the already-loaded check and the stored database name
        ' case-insensitive. dividi_nome_file then splits the path into folder, bare name and
        ' extension through its ByRef arguments.
        fullPath = UCase(fullPath)
        dividi_nome_file(fullPath, filepath, filenome, ext)
        '
        ' Controlla gia' se win e' aperta
        '
        If IsDatabaseFileLoaded(fullPath) Then
            ' A file that is already open only brings its existing window forward by name. The
            ' result stays -1 even though a window is shown.
            ActiveWindowProvider.ActivateWindow(filenome)
            Exit Function
        End If

        Dim myicon As Icon = GetContainerIcon(whatType, fullPath, False, False)
        ResetUpdateState()
        '
        ' Window - Imposta il mouse a clessidra
        '
        Cursor.Current = Cursors.WaitCursor
        Dim PreviousStateOfUpdating As Boolean
        Dim PreviousStateOfControlForColorChangeManagement As Boolean

        ' IsUpdating and the color-change management flag are saved and cleared for the whole
        ' load, and the exit label puts both back. Any new exit placed after this point must jump
        ' to uscita_da_crea_win rather than use Exit Function, or these flags stay off.
        PreviousStateOfUpdating = MainWindow.MainWindowModule.IsUpdating
        MainWindow.MainWindowModule.IsUpdating = False

        PreviousStateOfControlForColorChangeManagement = AppContext.AppContext.Enable_disable_ControlForColorChangeManagement
        AppContext.AppContext.Enable_disable_ControlForColorChangeManagement = False

        ' A 10 ms pause and a wait on the polling module's pending worker come before the slot is
        ' allocated and filled.
        msPause(10)

        ApplicationRuntime.PollingModule.WaitForPendingWorker()
        '
        ' Crea la nuova finestra
        '
        total_available_win_number = 3022
        ' IsDefaultLayout is True only while this window is being built. The exit label resets it
        ' to False on every outcome.
        IsDefaultLayout = True
        '
        ' mette se DB e' frozen
        '
        DBFrozen = DorroLio.EFIDbModule.IsFrozenFile(fullPath)
        ' AllocateDisplaySlot gives the index shared by FormStates, ItemControllers and
        ' ControlCache. The fields below are set explicitly so the new window starts from known
        ' counters, flags and an empty comparison DataSet.
        newFormIndex = AllocateDisplaySlot()
        FormStates(newFormIndex).RealChild = realChild
        FormStates(newFormIndex).Frozen = DBFrozen
        '
        FormStates(newFormIndex).FormWineditorPrimoResize = True
        FormStates(newFormIndex).OperationCounter = 0
        FormStates(newFormIndex).OperationIndex = 0
        FormStates(newFormIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False
        FormStates(newFormIndex).Flag_disegna_puntini = False
        FormStates(newFormIndex).QuantitaOggettiFinestra = 0
        FormStates(newFormIndex).CommIDListCount = 0
        ' ContainerType keeps whatType, the same value that chose the icon above.
        FormStates(newFormIndex).ContainerType = whatType
        FormStates(newFormIndex).DatabaseName = UCase(filenome)
        ' DatabaseExtension is set to .CDB in both the EFIDB path and the XML path.
        FormStates(newFormIndex).DatabaseExtension = ".CDB"
        FormStates(newFormIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
        FormStates(newFormIndex).Oggetto_focusato = 0
        FormStates(newFormIndex).ultimo_dtb_aperto = ""
        FormStates(newFormIndex).stato_ultima_win_aperta = False
        FormStates(newFormIndex).StatoDatiModificati = False
        FormStates(newFormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset = New DataSet()
        FormStates(newFormIndex).update_controllo_da_vettore_DbDeviceDiverso.FullPathDatabaseName = ""
        '
        FormStates(newFormIndex).Databasepath = filepath
        ' The path is rebuilt from folder and name with a .CDB extension and passed to
        ' GetLastVersionDb. The extension of the returned path decides the branch below: .CDB
        ' opens the EFIDB store and anything else is read as XML device data. The .WDB checks at
        ' the end compare that same returned path.
        WinIniDtbFilePath = filepath & "\" & filenome & ".CDB"

        WinIniDtbFilePath = GetLastVersionDb(WinIniDtbFilePath)
        '
        ' Inizializza il dato EFIDB di W0 dal proprio database associato
        '
        EFIDB = New DorroLio.EFITBaseNET()
        MyWinIniDTS = New DataSet

        ' ToUpper makes the extension test case-insensitive.
        If Path.GetExtension(WinIniDtbFilePath).ToUpper = ".CDB" Then
            '
            ' Inizializza il dato EFIDB di W0 dal proprio database associato
            '
            If Not EFIDbOpen(EFIDB, WinIniDtbFilePath, dbOpenFlag, dbPassword, False, False) Then
                ' Non è possibile aprire il database
                FormStates(newFormIndex).StatoDatiModificati = False
                FormStates(newFormIndex).Loaded = False
                GoTo uscita_da_crea_win
            End If
            '
            ' Database protetto: viene aperto in sola lettura
            '
            Dim tmppwdCdb As Byte() = cooler()
            ' The password reported by EFIDbOpen is compared with a string built from the first
            ' 100 bytes of cooler(), decoded as ASCII and passed through PULISCI_STRINGA. On a
            ' match the window becomes frozen. Otherwise Frozen keeps the value from IsFrozenFile.
            If dbPassword = PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(tmppwdCdb, 0, 100), False) Then
                DBFrozen = True
                FormStates(newFormIndex).Frozen = DBFrozen
            End If
            '
            ' Titolo della finestra
            '
            EFIDB.EFIDtbSetActiveTable("WinCfgInfo", 0, False)

            EFIDB.EFIDtbTableRecordsMoveFirst()

            ' Val turns the stored text into numbers and yields 0 for empty or non-numeric text.
            ' The checks below catch that 0 for width and height only.
            topwin = Val(EFIDB.EFIDtbTableRecordSet("Top"))
            leftwin = Val(EFIDB.EFIDtbTableRecordSet("Left"))
            widthWin = Val(EFIDB.EFIDtbTableRecordSet("Width"))
            heigthwin = Val(EFIDB.EFIDtbTableRecordSet("Height"))

            ' A zero width or height falls back to 1000; for example Width 0 and Height 480 become
            ' 1000 by 480. A Top or Left of 0 is kept as it is.
            If widthWin = 0 Then
                widthWin = 1000
            End If

            If heigthwin = 0 Then
                heigthwin = 1000
            End If

            orientation = 0
            '
            ' Gestione periodo logging
            '
            FormStates(newFormIndex).LogEnable = False
            ' Files without the Loggable column get it added and filled with the default False,
            ' written as text. CInt(False) is 0, Str gives " 0" and Trim leaves "0".
            If EFIDB.EFIDtbTableFieldExists("Loggable", 0) Then
                FormStates(newFormIndex).LogEnable = EFIDB.EFIDtbTableRecordSet("Loggable")
            Else
                EFIDB.EFIDtbTableAddField("Loggable", TalvaLor.ECTBaseModule.EFIDTBFieldType.eFRC_DbTypeBool, 0)
                EFIDB.EFIDtbTableRecordSet("Loggable") = Trim(Str(CInt(FormStates(newFormIndex).LogEnable)))
            End If
            '
            ' Gestione livello smoothing
            '
            If EFIDB.EFIDtbTableFieldExists("SmoothingLevel", 0) Then
                ' SmoothingLevel follows the same pattern: it is read when present, otherwise the
                ' column is added and 0 is stored. The value is clamped to 0..10 only after both
                ' branches have run.
                SmoothingLevel = EFIDB.EFIDtbTableRecordSet("SmoothingLevel")
            Else
                SmoothingLevel = 0
                EFIDB.EFIDtbTableAddField("SmoothingLevel", TalvaLor.ECTBaseModule.EFIDTBFieldType.eFRC_DbTypeInt16, 0)
                EFIDB.EFIDtbTableRecordSet("SmoothingLevel") = SmoothingLevel
            End If
            '
            ' Window - Letture delle variabili comprese nella win
            '
            listaoggettiTipoEa = CShort(EFIDB.EFIDtbTableRecordSet("List"))
            Select Case listaoggettiTipoEa
                Case ECTConst.ObjectElementTipoElementoApplicativo.eTEA_520_Calibrazioni

                    listaoggetti = "CalibrationValues"

                Case ECTConst.ObjectElementTipoElementoApplicativo.eTEA_530_Curve_Calibrate

                    listaoggetti = "CalibrationCurves"

                Case ECTConst.ObjectElementTipoElementoApplicativo.eTEA_540_Mappe_Calibrate

                    listaoggetti = "CalibrationMaps"

                Case Else
                    listaoggetti = ""
            End Select
            '

            Device_Location = EFIDB.EFIDtbTableRecordSet("Descriptor")
            '
            ' Aggiorna il campo CalibrationNumber se la tabella non lo contiene
            '
            If EFIDB.EFIDtbTableFieldExists("CalibrationNumber", 0) Then
                ' CalibrationNumber and Category are added with 0 when missing, so such files read
                ' as calibration 0 in category 0.
                calibrationNumber0Based = EFIDB.EFIDtbTableRecordSet("CalibrationNumber")
            Else
                EFIDB.EFIDtbTableAddField("CalibrationNumber", TalvaLor.ECTBaseModule.EFIDTBFieldType.eFRC_DbTypeInt32, 0)
                calibrationNumber0Based = 0
            End If
            '
            ' Aggiorna il campo Category se la tabella non lo contiene
            '
            If EFIDB.EFIDtbTableFieldExists("Category", 0) Then
                Category = EFIDB.EFIDtbTableRecordSet("Category")
            Else
                EFIDB.EFIDtbTableAddField("Category", TalvaLor.ECTBaseModule.EFIDTBFieldType.eFRC_DbTypeInt32, 0)
                Category = 0
            End If
            '
            ' Verifica se il file esiste
            '
            DeviceName = EFIDB.EFIDtbTableRecordSet("Device").Trim

            ' An empty Device field skips every device check, and the load continues with the
            ' empty name.
            If Trim(DeviceName) <> "" Then
                ' The device name is resolved to its main form file path. GetDevice_Index then
                ' looks that path up in the device catalog, and -1 means it is not listed.
                Win_Device_Location = AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(DeviceName)
                '
                ' Verifica se il dispositivo corrispondente è presente nel device manager
                '
                Dim index_dev As Integer = AppContext.AppContext.DeviceCatalog.GetDevice_Index(Win_Device_Location)
                '
                ' Se il dispositivo è presente nel device manager
                '
                If index_dev > -1 Then
                    ' A listed device flagged Unsupported in the Devices table shows message 147
                    ' with the device name, then aborts the load.
                    If CType(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(index_dev).Item("Unsupported"), Boolean) Then
                        DialogService.MessageBoxHelper.ShowResourceMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.OkOnly, 147, {DeviceName})
                        '
                        ' dispositivo non supportato: si esce
                        '
                        FormStates(newFormIndex).StatoDatiModificati = False
                        FormStates(newFormIndex).Loaded = False
                        GoTo uscita_da_crea_win
                    End If
                Else
                    ' An unlisted device shows message 18 as a Yes/No question about picking
                    ' another device. No aborts the load.
                    prova = DialogService.MessageBoxHelper.ShowResourceMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.YesNo, 18, {DeviceName})

                    If prova = MsgBoxResult.Yes Then

                        ' The selection dialog repeats until the chosen device's main file, after
                        ' CleanMultiDeviceSuffix, exists on disk. A missing file shows message 14
                        ' and opens the dialog again.
                        Dim Win_Device_Location_try As String = ""
                        '
                        ' Controllo se il file window esiste
                        '
                        Do
                            '
                            ' Appare la schermata di selezione del dispositivo
                            '
                            ' NOTA: Imposta le variabili temporanee da utilizzare per la selezione
                            '
                            CurrentConfig.UserDefinedDevice = ""
                            ' These CurrentConfig fields serve as both input and output of
                            ' frmDeviceChannel. They are reset on each pass and pre-filled with
                            ' this window's descriptor, calibration number, category and list
                            ' name.
                            CurrentConfig.SelectedObjectIndex = 0
                            CurrentConfig.SelectedObjectType = ""
                            CurrentConfig.SelectedObjectId = 0
                            CurrentConfig.StructuredVariableDescription = ""
                            CurrentConfig.SelectedDeviceName = ""
                            CurrentConfig.StructuredVariable = ""
                            CurrentConfig.OutOfDisplay = False
                            CurrentConfig.LocalLanguageActive = True
                            CurrentConfig.NewName = Device_Location
                            CurrentConfig.NewNumber = calibrationNumber0Based
                            CurrentConfig.NewCategory = Category
                            CurrentConfig.NewObjType = listaoggetti
                            CurrentConfig.KeepVariableColumnValues = False

                            ' ActiveMdiChildLocked is held True while the modal dialog is open and
                            ' then restored to its earlier value. ClockIconIndex points at the new
                            ' slot during the dialog.
                            Dim ActiveMdiChildOldState As Boolean = AppContext.AppContext.ActiveMdiChildLocked
                            AppContext.AppContext.ActiveMdiChildLocked = True
                            ClockIconIndex = newFormIndex

                            My.Forms.frmDeviceChannel.ShowDialog(My.Forms.frmMDI)

                            AppContext.AppContext.ActiveMdiChildLocked = ActiveMdiChildOldState

                            ' An empty selected device name means the dialog closed without a
                            ' choice, so the load aborts.
                            If CurrentConfig.SelectedDeviceName = "" Then
                                FormStates(newFormIndex).StatoDatiModificati = False
                                FormStates(newFormIndex).Loaded = False
                                GoTo uscita_da_crea_win
                            End If

                            ' Choosing a device changes the stored association, so the window will
                            ' open marked as modified.
                            stato_modificato = True
                            '
                            ' Legge il file principale
                            '
                            CurrentConfig.SelectedObjectType = ""
                            CurrentConfig.SelectedObjectId = 0
                            DeviceName = CurrentConfig.SelectedDeviceName
                            Win_Device_Location_try = AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(DeviceName)

                            If File.Exists(AppContext.AppContext.DeviceCatalog.CleanMultiDeviceSuffix(Win_Device_Location_try)) = False Then
                                DialogService.MessageBoxHelper.ShowResourceMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.OkOnly, 14, {})
                            End If
                        Loop Until (File.Exists(AppContext.AppContext.DeviceCatalog.CleanMultiDeviceSuffix(Win_Device_Location_try)))
                    Else
                        FormStates(newFormIndex).StatoDatiModificati = False
                        FormStates(newFormIndex).Loaded = False
                        '
                        ' in caso non sia presente un file win. del dispositivo associato alla finestra si esce
                        '
                        GoTo uscita_da_crea_win
                    End If
                End If
            End If
            '
            ' Assegna comunque la categoria
            '
            Device_Location_final = AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(DeviceName)

            ' The final device path is resolved from DeviceName again, so it reflects a device
            ' picked in the dialog.
            FormStates(newFormIndex).Base.DeviceShortName_base = DeviceName
            FormStates(newFormIndex).Base.DeviceCompleFileName_full = Device_Location_final
            FormStates(newFormIndex).Base.Descriptor = Device_Location
            ' The slot keeps the calibration number one-based: a stored 0 becomes 1 and a stored 2
            ' becomes 3.
            FormStates(newFormIndex).Base.Calibration1BasedIndex = calibrationNumber0Based + 1
            FormStates(newFormIndex).Base.DescriptorCategory = Category

            FormStates(newFormIndex).CalibrationListType = listaoggettiTipoEa

            ' Item rows come from CalibrationItems. Each optional column below is checked once,
            ' before the record loop, and any missing one is added to the table.
            EFIDB.EFIDtbSetActiveTable("CalibrationItems", 0, False)

            auto = 0

            'Minimum sampling time in seconds
            Dim minimumsamplingtimeok As Boolean = True
            ' Each ok/Optional flag records whether its column existed before this load. If it did
            ' not, every record gets a type-dependent default instead of the empty new field. For
            ' MinimumSamplingInterval and SamplingType that default is also written back into each
            ' record.
            If EFIDB.EFIDtbTableFieldExists("MinimumSamplingInterval", 0) = False Then
                EFIDB.EFIDtbTableAddField("MinimumSamplingInterval", TalvaLor.ECTBaseModule.EFIDTBFieldType.eFRC_DbTypeDouble, 0)
                minimumsamplingtimeok = False
            End If

            'Sampling Type
            Dim samplingtypeok As Boolean = True
            If EFIDB.EFIDtbTableFieldExists("SamplingType", 0) = False Then
                EFIDB.EFIDtbTableAddField("SamplingType", TalvaLor.ECTBaseModule.EFIDTBFieldType.eFRC_DbTypeInt32, 0)
                samplingtypeok = False
            End If

            Dim gridvisibleok As Boolean = True
            'Grid Visible
            If EFIDB.EFIDtbTableFieldExists("GridIsVisible", 0) = False Then
                EFIDB.EFIDtbTableAddField("GridIsVisible", TalvaLor.ECTBaseModule.EFIDTBFieldType.eFRC_DbTypeBool, 0)
                gridvisibleok = False
            End If

            Dim ThreeDVisible0base As Boolean = False
            Dim ThreeDchartOK As Boolean = True
            'ThreeDChart Visible
            If EFIDB.EFIDtbTableFieldExists("ThreeDChartIsVisible", 0) = False Then
                EFIDB.EFIDtbTableAddField("ThreeDChartIsVisible", TalvaLor.ECTBaseModule.EFIDTBFieldType.eFRC_DbTypeBool, 0)
                ThreeDchartOK = False
            End If

            Dim ThreeDChartElevationOptional As Single = 0
            Dim Optional_ThreeDElevation As Boolean = True
            'ThreeDChart Elevation
            If EFIDB.EFIDtbTableFieldExists("ThreeDChartElevation", 0) = False Then
                EFIDB.EFIDtbTableAddField("ThreeDChartElevation", TalvaLor.ECTBaseModule.EFIDTBFieldType.eFRC_DbTypeDouble, 0)
                Optional_ThreeDElevation = False
            End If

            Dim ThreeDChartRotationOptional As Single = 0
            Dim Optional_ThreeDRotation As Boolean = True
            'ThreeDChart Rotation
            If EFIDB.EFIDtbTableFieldExists("ThreeDChartRotation", 0) = False Then
                EFIDB.EFIDtbTableAddField("ThreeDChartRotation", TalvaLor.ECTBaseModule.EFIDTBFieldType.eFRC_DbTypeDouble, 0)
                Optional_ThreeDRotation = False
            End If

            Dim TwoDChartTypeOptional As Integer = 0
            Dim Optional_TwoDType As Boolean = True
            'TwoDChart Type
            If EFIDB.EFIDtbTableFieldExists("TwoDChartType", 0) = False Then
                EFIDB.EFIDtbTableAddField("TwoDChartType", TalvaLor.ECTBaseModule.EFIDTBFieldType.eFRC_DbTypeInt32, 0)
                Optional_TwoDType = False
            End If

            Dim TwoDChartMultiSingleCurveOptional As Boolean = False
            Dim Optional_TwoDMultiSingleCurve As Boolean = True
            'TwoDChart Single Curve
            If EFIDB.EFIDtbTableFieldExists("TwoDChartSingleCurve", 0) = False Then
                EFIDB.EFIDtbTableAddField("TwoDChartSingleCurve", TalvaLor.ECTBaseModule.EFIDTBFieldType.eFRC_DbTypeBool, 0)
                Optional_TwoDMultiSingleCurve = False
            End If

            ' An empty table skips the loop and leaves the window with no items.
            If EFIDB.EFIDtbTableRecordsCount > 0 Then

                EFIDB.EFIDtbTableRecordsMoveFirst()

                Do While EFIDB.EFIDtbTableRecordsEof = False

                    ' A record becomes a control only when the window's type is one of the three
                    ' calibration types. Otherwise each record is skipped, but the cursor still
                    ' advances.
                    Select Case CType(listaoggettiTipoEa, CalneZa.ECTConst.ObjectElementTipoElementoApplicativo)
                        Case ECTConst.ObjectElementTipoElementoApplicativo.eTEA_520_Calibrazioni, ECTConst.ObjectElementTipoElementoApplicativo.eTEA_530_Curve_Calibrate, ECTConst.ObjectElementTipoElementoApplicativo.eTEA_540_Mappe_Calibrate

                            ' auto numbers the created controls from 1 upward. The same number
                            ' serves as the control ID, its write order for log store and chart,
                            ' the dictionary key and part of the collection key from
                            ' BuildTimestampedId.
                            auto = auto + 1

                            index = BuildTimestampedId(newFormIndex, auto)
                            tmpCtrlWinClass = New TalvaLor.CtrlWinClass

                            tmpCtrlWinClass.MyKeyInCollection = index
                            tmpCtrlWinClass.windowindex = newFormIndex
                            tmpCtrlWinClass.tipo = listaoggettiTipoEa
                            tmpCtrlWinClass.ID = auto
                            tmpCtrlWinClass.OrdineScritturaPerLogStoreEChart = auto
                            tmpCtrlWinClass.CtrlAggiornabile = True

                            ' Variable Info
                            With tmpCtrlWinClass.VarAddressAndSize

                                ' *** Tipo di variabile

                                With .VarSource

                                    ' Every item is addressed as a calibration item by its factory
                                    ' name. Offset and Size are copied only when those columns
                                    ' exist; otherwise the CtrlWinClass defaults stay.
                                    .Type = ECTConst.AddressType.eCT_CalibrationItem

                                    .FactoryName = EFIDB.EFIDtbTableRecordSet("Name")

                                    If EFIDB.EFIDtbTableFieldExists("Offset", 0) Then
                                        .CalibrationOffset = CInt(EFIDB.EFIDtbTableRecordSet("Offset"))
                                    End If
                                    If EFIDB.EFIDtbTableFieldExists("Size", 0) Then
                                        ' Size sets both the designed and the custom size, each
                                        ' indexed by the current IsGridVisible value.
                                        .VariableDesignedSize(IsGridVisible) = EFIDB.EFIDtbTableRecordSet("Size")
                                        .CustomSize(IsGridVisible) = EFIDB.EFIDtbTableRecordSet("Size")
                                    End If

                                End With

                            End With

                            ' A missing MinimumSamplingInterval defaults to 0.0 seconds for
                            ' calibration values and 1.0 for curves and maps. The value is written
                            ' back as text with at most 10 significant decimals and a dot
                            ' separator.
                            If Not minimumsamplingtimeok Then
                                Select Case CType(listaoggettiTipoEa, CalneZa.ECTConst.ObjectElementTipoElementoApplicativo)
                                    Case ECTConst.ObjectElementTipoElementoApplicativo.eTEA_520_Calibrazioni
                                        'Nel caso in cui il campo non esista, attiva comunque la casella di spunta
                                        tmpCtrlWinClass.MinimumSamplingIntervalInSeconds = 0.0
                                    Case ECTConst.ObjectElementTipoElementoApplicativo.eTEA_530_Curve_Calibrate, ECTConst.ObjectElementTipoElementoApplicativo.eTEA_540_Mappe_Calibrate
                                        tmpCtrlWinClass.MinimumSamplingIntervalInSeconds = 1.0
                                    Case Else

                                End Select
                                EFIDB.EFIDtbTableRecordSet("MinimumSamplingInterval") = NUM_to_STRINGA_decimali_significativi(tmpCtrlWinClass.MinimumSamplingIntervalInSeconds, 10, ".")
                            Else
                                ' Val parses the stored text with a dot as decimal separator
                                ' whatever the culture, which matches how the value is written
                                ' above.
                                tmpCtrlWinClass.MinimumSamplingIntervalInSeconds = Val(EFIDB.EFIDtbTableRecordSet("MinimumSamplingInterval"))
                            End If

                            ' A missing SamplingType defaults to eST_UserDefined for values and to
                            ' eST_AdimitOnlyEngineeringRel for curves and maps. It is stored back
                            ' as its numeric value.
                            If Not samplingtypeok Then
                                Select Case CType(listaoggettiTipoEa, CalneZa.ECTConst.ObjectElementTipoElementoApplicativo)
                                    Case ECTConst.ObjectElementTipoElementoApplicativo.eTEA_520_Calibrazioni
                                        tmpCtrlWinClass.SamplingType = ECTConst.SamplingTypes.eST_UserDefined
                                    Case ECTConst.ObjectElementTipoElementoApplicativo.eTEA_530_Curve_Calibrate, ECTConst.ObjectElementTipoElementoApplicativo.eTEA_540_Mappe_Calibrate
                                        tmpCtrlWinClass.SamplingType = ECTConst.SamplingTypes.eST_AdimitOnlyEngineeringRel
                                    Case Else

                                End Select
                                EFIDB.EFIDtbTableRecordSet("SamplingType") = NUM_to_STRINGA_decimali_significativi(tmpCtrlWinClass.SamplingType, 10, ".")
                            Else
                                tmpCtrlWinClass.SamplingType = Val(EFIDB.EFIDtbTableRecordSet("SamplingType"))
                            End If

                            ' A missing GridIsVisible hides the grid for values and shows it for
                            ' curves and maps. Unlike the two fields above, this default is not
                            ' written back to the record.
                            If Not gridvisibleok Then
                                Select Case CType(listaoggettiTipoEa, CalneZa.ECTConst.ObjectElementTipoElementoApplicativo)
                                    Case ECTConst.ObjectElementTipoElementoApplicativo.eTEA_520_Calibrazioni
                                        'Nel caso in cui il campo non esista, disabilita la griglia per i valori
                                        tmpCtrlWinClass.GridIsVisible = False
                                    Case ECTConst.ObjectElementTipoElementoApplicativo.eTEA_530_Curve_Calibrate, ECTConst.ObjectElementTipoElementoApplicativo.eTEA_540_Mappe_Calibrate
                                        tmpCtrlWinClass.GridIsVisible = True
                                    Case Else

                                End Select
                            Else
                                tmpCtrlWinClass.GridIsVisible = EFIDB.EFIDtbTableRecordSet("GridIsVisible")
                            End If


                            ' For every type, the 3D view defaults to hidden when its column is
                            ' missing.
                            If ThreeDchartOK Then
                                tmpCtrlWinClass.ThreeDChartIsVisible = EFIDB.EFIDtbTableRecordSet("ThreeDChartIsVisible")
                            Else
                                tmpCtrlWinClass.ThreeDChartIsVisible = False
                            End If

                            ' Missing elevation and rotation give maps a default view of 38 and
                            ' -28 degrees. Other types get 0 for both.
                            If Optional_ThreeDElevation Then
                                tmpCtrlWinClass.ThreeDChartElevation = Val(EFIDB.EFIDtbTableRecordSet("ThreeDChartElevation"))
                            Else
                                Select Case CType(listaoggettiTipoEa, CalneZa.ECTConst.ObjectElementTipoElementoApplicativo)
                                    Case ECTConst.ObjectElementTipoElementoApplicativo.eTEA_540_Mappe_Calibrate
                                        'Defaults to 38 degrees elevation
                                        tmpCtrlWinClass.ThreeDChartElevation = 38.0

                                    Case Else

                                        tmpCtrlWinClass.ThreeDChartElevation = 0.0

                                End Select

                            End If

                            If Optional_ThreeDRotation Then
                                tmpCtrlWinClass.ThreeDChartRotation = Val(EFIDB.EFIDtbTableRecordSet("ThreeDChartRotation"))
                            Else

                                Select Case CType(listaoggettiTipoEa, CalneZa.ECTConst.ObjectElementTipoElementoApplicativo)
                                    Case ECTConst.ObjectElementTipoElementoApplicativo.eTEA_540_Mappe_Calibrate
                                        'Defaults to -28 degrees rotation
                                        tmpCtrlWinClass.ThreeDChartRotation = -28.0

                                    Case Else

                                        tmpCtrlWinClass.ThreeDChartRotation = 0.0

                                End Select

                            End If


                            ' A missing TwoDChartType gives 0. A missing TwoDChartSingleCurve
                            ' leaves the CtrlWinClass default untouched.
                            If Optional_TwoDType Then
                                tmpCtrlWinClass.TwoDChartType = EFIDB.EFIDtbTableRecordSet("TwoDChartType")
                            Else

                                tmpCtrlWinClass.TwoDChartType = 0
                            End If

                            If Optional_TwoDMultiSingleCurve Then
                                tmpCtrlWinClass.TwoDChartSingleCurve = EFIDB.EFIDtbTableRecordSet("TwoDChartSingleCurve")
                            End If

                            ' Both array flags are set True on every new control, in this branch
                            ' and in the XML branch.
                            tmpCtrlWinClass.CalibrationArray_First_Run = True
                            tmpCtrlWinClass.CalibrationArray_Reset_Layout = True

                            ' QuantitaOggettiFinestra counts the created controls. It sizes the
                            ' progress bar and decides whether the duplicate check runs and
                            ' whether editing starts enabled.
                            FormStates(newFormIndex).QuantitaOggettiFinestra = FormStates(newFormIndex).QuantitaOggettiFinestra + 1

                            ' Dictionary.Add throws on a repeated key. auto grows by one per
                            ' created control, so the keys stay unique.
                            CalibDictionary.Add(auto, tmpCtrlWinClass)

                            tmpCtrlWinClass.Dispose()

                    End Select

                    ' The cursor advances for every record, skipped ones included, so the loop
                    ' always reaches EOF.
                    EFIDB.EFIDtbTableRecordsMoveNext()

                Loop

            End If

        Else
            '
            ' File XML: legge lo stato di protezione e di logging
            '
            If ReadDeviceFlags(WinIniDtbFilePath, DBFrozen, LogEnable) Then
                FormStates(newFormIndex).Frozen = DBFrozen
                FormStates(newFormIndex).LogEnable = LogEnable
            Else
                FormStates(newFormIndex).StatoDatiModificati = False
                FormStates(newFormIndex).Loaded = False
                GoTo uscita_da_crea_win
            End If

            Dim fastxmldoc As XmlDocument
            Dim arstream As FileStream = Nothing

            ' The outer Try catches any failure not handled below. It closes the stream if one was
            ' set, then aborts.
            Try
                MyWinIniDTS = New DataSet

                Dim Fail As Boolean = False

                Dim ChrononOfStartingOfSerialReading As Long
                Dim ChrononNow As Long
                ChrononOfStartingOfSerialReading = My.Computer.Clock.TickCount

                ' The loop repeats while TryOpenFileStream returns True and leaves normally once
                ' the call returns False. If more than 5000 ms of TickCount pass since the first
                ' try, it logs that the file is locked and aborts.
                Do While TryOpenFileStream(WinIniDtbFilePath, arstream, FileMode.Open, FileAccess.Read)
                    ChrononNow = My.Computer.Clock.TickCount
                    If (ChrononNow - ChrononOfStartingOfSerialReading) > 5000 Then
                        InstantErrorLog("Device XML read - Can't open stream - file is locked:" & WinIniDtbFilePath, True)

                        Fail = True
                        FormStates(newFormIndex).StatoDatiModificati = False
                        FormStates(newFormIndex).Loaded = False
                        GoTo uscita_da_crea_win
                    End If
                Loop

                Try
                    ' Setting Position checks that arstream is usable. If it throws, the stream is
                    ' closed and the load aborts.
                    arstream.Position = 0
                Catch ex As Exception
                    Try
                        arstream.Close()
                    Catch ex_ As Exception
                        SuperDebugPrint("catch: " & ex_.Message)
                        InstantErrorLog("Device XML read - can't close stream:" & WinIniDtbFilePath, True)
                    End Try
                    FormStates(newFormIndex).StatoDatiModificati = False
                    FormStates(newFormIndex).Loaded = False
                    GoTo uscita_da_crea_win
                End Try

                '
                ' Lettura stream e decript
                '
                Dim MyXMLstringaDTXxxx As String = ""

                ' The text is read by path with File.ReadAllText, not from arstream. A frozen file
                ' is decrypted with StringCipher.DecryptUTF8, using the same cooler()-based key as
                ' the password check. A file that is not frozen is read as Windows-1252 text.
                If DBFrozen Then

                    MyXMLstringaDTXxxx = File.ReadAllText(WinIniDtbFilePath)

                    Dim tmppwd As Byte() = cooler()
                    MyXMLstringaDTXxxx = ECTSCLibrary.StringCipher.DecryptUTF8(MyXMLstringaDTXxxx, PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(tmppwd, 0, 100), False))

                Else
                    MyXMLstringaDTXxxx = File.ReadAllText(WinIniDtbFilePath, System.Text.Encoding.GetEncoding(1252))

                End If
                '
                ' xmldoc dataset
                '
                fastxmldoc = New XmlDocument

                Try
                    ' LoadXml fails on text that is not well-formed XML, including decrypted text
                    ' that is not XML. In that case the stream is closed and the load aborts.
                    fastxmldoc.LoadXml(MyXMLstringaDTXxxx)
                Catch exf As Exception
                    SuperDebugPrint("catch: " & exf.Message)
                    InstantErrorLog("Device XML read - LoadXml - Can't read db:" & WinIniDtbFilePath, True)
                    Try
                        arstream.Close()
                    Catch ex_ As Exception
                        SuperDebugPrint("catch: " & ex_.Message)
                        InstantErrorLog("Device XML read - can't close stream:" & WinIniDtbFilePath, True)
                    End Try
                    FormStates(newFormIndex).StatoDatiModificati = False
                    FormStates(newFormIndex).Loaded = False
                    GoTo uscita_da_crea_win

                End Try
                Try
                    ' ReadXml infers the DataSet tables from the document. The code below expects
                    ' the Main, CalibrationValue, CalibrationCurve and CalibrationMap tables. The
                    ' stream is closed whether reading succeeds or fails.
                    MyWinIniDTS.ReadXml(New XmlNodeReader(fastxmldoc))
                    Try
                        arstream.Close()
                    Catch ex_ As Exception
                        SuperDebugPrint("catch: " & ex_.Message)
                        InstantErrorLog("Device XML read - can't close stream:" & WinIniDtbFilePath, True)
                    End Try
                Catch ex As Exception
                    MyWinIniDTS = Nothing
                    SuperDebugPrint("catch: " & ex.Message)
                    InstantErrorLog("Device XML read - Can't read device db - cripto - serflag=false  (funzione readXML):" & WinIniDtbFilePath, True)
                    Try
                        arstream.Close()
                    Catch ex_ As Exception
                        SuperDebugPrint("catch: " & ex_.Message)
                        InstantErrorLog("Device XML read - can't close stream:" & WinIniDtbFilePath, True)
                    End Try
                    FormStates(newFormIndex).StatoDatiModificati = False
                    FormStates(newFormIndex).Loaded = False
                    GoTo uscita_da_crea_win
                End Try


            Catch exf As Exception
                If arstream IsNot Nothing Then arstream.Close()

                FormStates(newFormIndex).StatoDatiModificati = False
                FormStates(newFormIndex).Loaded = False
                GoTo uscita_da_crea_win
            End Try

            '
            ' Titolo della finestra
            '

            topwin = CInt(MyWinIniDTS.Tables("Main").Rows(0)("Top")) * AppContext.AppContext.ScaleY
            ' Stored geometry is multiplied by the display scale here, and CreateWindowForm
            ' divides it back. For example, Left 100 with ScaleX 1.25 becomes 125 here and 100
            ' again in that call.
            leftwin = CInt(MyWinIniDTS.Tables("Main").Rows(0)("Left")) * AppContext.AppContext.ScaleX
            widthWin = CInt(MyWinIniDTS.Tables("Main").Rows(0)("Width")) * AppContext.AppContext.ScaleX
            heigthwin = CInt(MyWinIniDTS.Tables("Main").Rows(0)("Height")) * AppContext.AppContext.ScaleY

            '
            ' Gestione livello smoothing
            '
            SmoothingLevel = CInt(MyWinIniDTS.Tables("Main").Rows(0)("SmoothingLevel"))
            ' LoadCalibrationRecord receives the whole DataSet and the slot. A False result aborts
            ' the load.
            If Not LoadCalibrationRecord(MyWinIniDTS, newFormIndex) Then
                FormStates(newFormIndex).StatoDatiModificati = False
                FormStates(newFormIndex).Loaded = False
                GoTo uscita_da_crea_win
            End If

            ' ApplicationName and the two NameValuePair lists are shared by every
            ' LoadDeviceFromRow call across all three tables, so they build up over the whole
            ' file.
            Dim ApplicationName As String = ""
            Dim CalibrationList As List(Of NameValuePair) = New List(Of NameValuePair)()
            Dim CalibrationList_vect As List(Of NameValuePair) = New List(Of NameValuePair)()
            ' Counter keeps running across the three tables so that dictionary keys and IDs stay
            ' unique. With 3 values, 2 curves and 1 map, the keys are 1 to 3, 4 to 5 and 6.
            Dim Counter As Integer = 0
            '
            ' Per ogni riga di CalibrationValue, creare un tmpControlloWin
            '
            For Each CalibrationValue As DataRow In MyWinIniDTS.Tables("CalibrationValue").Rows

                Counter = Counter + 1

                auto = Counter

                index = BuildTimestampedId(newFormIndex, auto)
                tmpCtrlWinClass = New TalvaLor.CtrlWinClass

                tmpCtrlWinClass.MyKeyInCollection = index
                tmpCtrlWinClass.windowindex = newFormIndex
                tmpCtrlWinClass.tipo = ECTConst.ObjectElementTipoElementoApplicativo.eTEA_520_Calibrazioni
                tmpCtrlWinClass.ID = auto
                tmpCtrlWinClass.CtrlAggiornabile = True

                ' ReadPositionValues and LoadDeviceFromRow fill position and device data from the
                ' row before the calibration-specific fields are set.
                ReadPositionValues(CalibrationValue, tmpCtrlWinClass)

                LoadDeviceFromRow(CalibrationValue, tmpCtrlWinClass, CalibrationList, CalibrationList_vect, newFormIndex, ApplicationName, "CalibrationValues")

                ' Every row must hold OffsetFromCalibrationStartAddress, MinimumSamplingInterval
                ' and SamplingType. The conversions throw on a missing column or a DBNull value.
                tmpCtrlWinClass.VarAddressAndSize.VarSource.CalibrationOffset = CInt(CalibrationValue("OffsetFromCalibrationStartAddress"))

                tmpCtrlWinClass.MinimumSamplingIntervalInSeconds = CalibrationValue("MinimumSamplingInterval")

                tmpCtrlWinClass.SamplingType = CalibrationValue("SamplingType")
                tmpCtrlWinClass.GridIsVisible = False
                tmpCtrlWinClass.ThreeDChartIsVisible = False
                tmpCtrlWinClass.ThreeDChartElevation = 0.0
                tmpCtrlWinClass.TwoDChartType = 0
                tmpCtrlWinClass.TwoDChartSingleCurve = False
                tmpCtrlWinClass.CalibrationArray_First_Run = True
                tmpCtrlWinClass.CalibrationArray_Reset_Layout = True
                FormStates(newFormIndex).QuantitaOggettiFinestra = FormStates(newFormIndex).QuantitaOggettiFinestra + 1
                CalibDictionary.Add(Counter, tmpCtrlWinClass)
                tmpCtrlWinClass.Dispose()

            Next
            '
            ' Per ogni riga di CalibrationCurve, creare un tmpControlloWin
            '
            For Each CalibrationValue As DataRow In MyWinIniDTS.Tables("CalibrationCurve").Rows

                Counter = Counter + 1

                auto = Counter

                index = BuildTimestampedId(newFormIndex, auto)
                tmpCtrlWinClass = New TalvaLor.CtrlWinClass

                tmpCtrlWinClass.MyKeyInCollection = index
                tmpCtrlWinClass.windowindex = newFormIndex
                ' Curve rows read grid and 2D settings from the row. Their 3D fields are not read
                ' and keep the CtrlWinClass defaults.
                tmpCtrlWinClass.tipo = ECTConst.ObjectElementTipoElementoApplicativo.eTEA_530_Curve_Calibrate
                tmpCtrlWinClass.ID = auto
                tmpCtrlWinClass.CtrlAggiornabile = True

                ReadPositionValues(CalibrationValue, tmpCtrlWinClass)

                LoadDeviceFromRow(CalibrationValue, tmpCtrlWinClass, CalibrationList, CalibrationList_vect, newFormIndex, ApplicationName, "CalibrationValues")

                tmpCtrlWinClass.VarAddressAndSize.VarSource.CalibrationOffset = CInt(CalibrationValue("OffsetFromCalibrationStartAddress"))

                tmpCtrlWinClass.MinimumSamplingIntervalInSeconds = CalibrationValue("MinimumSamplingInterval")

                tmpCtrlWinClass.SamplingType = CalibrationValue("SamplingType")
                tmpCtrlWinClass.GridIsVisible = CalibrationValue("GridIsVisible")
                tmpCtrlWinClass.TwoDChartType = CalibrationValue("TwoDChartType")
                tmpCtrlWinClass.TwoDChartSingleCurve = CalibrationValue("TwoDChartSingleCurve")

                tmpCtrlWinClass.CalibrationArray_First_Run = True
                tmpCtrlWinClass.CalibrationArray_Reset_Layout = True
                FormStates(newFormIndex).QuantitaOggettiFinestra = FormStates(newFormIndex).QuantitaOggettiFinestra + 1

                CalibDictionary.Add(Counter, tmpCtrlWinClass)
                tmpCtrlWinClass.Dispose()

            Next
            '
            ' Per ogni riga di CalibrationMap, creare un tmpControlloWin
            '
            For Each CalibrationValue As DataRow In MyWinIniDTS.Tables("CalibrationMap").Rows

                Counter = Counter + 1

                auto = Counter

                index = BuildTimestampedId(newFormIndex, auto)
                tmpCtrlWinClass = New TalvaLor.CtrlWinClass

                tmpCtrlWinClass.MyKeyInCollection = index
                tmpCtrlWinClass.windowindex = newFormIndex
                ' Map rows read every chart setting from the row, the 3D view included.
                tmpCtrlWinClass.tipo = ECTConst.ObjectElementTipoElementoApplicativo.eTEA_540_Mappe_Calibrate
                tmpCtrlWinClass.ID = auto
                tmpCtrlWinClass.CtrlAggiornabile = True

                ReadPositionValues(CalibrationValue, tmpCtrlWinClass)

                LoadDeviceFromRow(CalibrationValue, tmpCtrlWinClass, CalibrationList, CalibrationList_vect, newFormIndex, ApplicationName, "CalibrationValues")

                tmpCtrlWinClass.VarAddressAndSize.VarSource.CalibrationOffset = CInt(CalibrationValue("OffsetFromCalibrationStartAddress"))

                tmpCtrlWinClass.MinimumSamplingIntervalInSeconds = CalibrationValue("MinimumSamplingInterval")

                tmpCtrlWinClass.SamplingType = CalibrationValue("SamplingType")
                tmpCtrlWinClass.GridIsVisible = CalibrationValue("GridIsVisible")
                tmpCtrlWinClass.ThreeDChartIsVisible = CalibrationValue("ThreeDChartIsVisible")
                tmpCtrlWinClass.ThreeDChartElevation = CalibrationValue("ThreeDChartElevation")
                tmpCtrlWinClass.ThreeDChartRotation = CalibrationValue("ThreeDChartRotation")
                tmpCtrlWinClass.TwoDChartType = CalibrationValue("TwoDChartType")
                tmpCtrlWinClass.TwoDChartSingleCurve = CalibrationValue("TwoDChartSingleCurve")

                tmpCtrlWinClass.CalibrationArray_First_Run = True
                tmpCtrlWinClass.CalibrationArray_Reset_Layout = True
                FormStates(newFormIndex).QuantitaOggettiFinestra = FormStates(newFormIndex).QuantitaOggettiFinestra + 1

                CalibDictionary.Add(Counter, tmpCtrlWinClass)
                tmpCtrlWinClass.Dispose()

            Next

        End If

        '
        ' Registra le variabili della finestra
        '
        ControlCache.Add(newFormIndex, CalibDictionary)

        ' The smoothing level is clamped to 0..10 for both branches: -3 becomes 0, 15 becomes 10
        ' and 4 stays 4.
        If SmoothingLevel < 0 Then
            SmoothingLevel = 0
        End If

        If SmoothingLevel > 10 Then
            SmoothingLevel = 10
        End If

        FormStates(newFormIndex).SmoothingLevel = SmoothingLevel
        '
        ' Inizializza le finestre per lo scorrimento dei valori delle variabili
        '
        If FormStates(newFormIndex).QuantitaOggettiFinestra = 0 Or
            (FormStates(newFormIndex).stato_ultima_win_aperta And FormStates(newFormIndex).ultimo_dtb_aperto = WinIniDtbFilePath) Then
            'Attivare di default i puntini
            FormStates(newFormIndex).Flag_disegna_puntini = True
        End If

        ' Geometry is divided by the display scale before the form is created. When creation
        ' succeeds, the movement array is set up before the calibration controls are loaded.
        If CreateWindowForm(newFormIndex,
                            CInt(leftwin / AppContext.AppContext.ScaleX),
                            CInt(topwin / AppContext.AppContext.ScaleY),
                            CInt(widthWin / AppContext.AppContext.ScaleX),
                            CInt(heigthwin / AppContext.AppContext.ScaleY),
                            myicon,
                            callerform,
                            uniqueid,
                            fullPath,
                            False,
                            realChild) Then

            ItemControllers(newFormIndex).SetArrayMovimento()
            ' The objects read from their device's calibration tables (as the polling reads them once a
            ' window), so that an array has its table when it is laid out below.
            ItemControllers(newFormIndex).LoadCalibrationControls(New List(Of String))

        End If

        '****************************************************************

        If FormStates(newFormIndex).QuantitaOggettiFinestra > 0 Then

            ' CtrlListHasCommPriorityDuplicates fills differences. A False result is fatal, while
            ' a True result with entries only shows them.
            Dim differences As List(Of String) = New List(Of String)

            ' On a False result the entries, joined by line breaks, go into the message for the
            ' list type: 51 values, 52 curves, 53 maps, 54 otherwise. In the XML path listaoggetti
            ' is empty, so 54 is used. Every cached control is then selected and removed, and the
            ' window is closed before aborting.
            If ItemControllers(newFormIndex).CtrlListHasCommPriorityDuplicates(differences) = False Then
                Dim fulltext As String = String.Join(vbCrLf, differences.ToArray())
                Select Case listaoggetti
                    Case "CalibrationValues"
                        DialogService.MessageBoxHelper.ShowResourceMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.OkOnly, 51, {fulltext})
                    Case "CalibrationCurves"
                        DialogService.MessageBoxHelper.ShowResourceMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.OkOnly, 52, {fulltext})
                    Case "CalibrationMaps"
                        DialogService.MessageBoxHelper.ShowResourceMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.OkOnly, 53, {fulltext})
                    Case Else
                        DialogService.MessageBoxHelper.ShowResourceMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.OkOnly, 54, {fulltext})
                End Select
                If ControlCache.ContainsKey(newFormIndex) Then
                    For Each tmpctrlwin As TalvaLor.CtrlWinClass In ControlCache(newFormIndex).Values
                        tmpctrlwin.Selected = True
                    Next
                End If
                ItemControllers(newFormIndex).RemoveSelectedControls()
                ItemControllers(newFormIndex).DeselectAll()
                ItemControllers(newFormIndex).CloseWindow()
                '
                ' Lo stato viene messo non modificato prima di uscire
                '
                FormStates(newFormIndex).StatoDatiModificati = False
                FormStates(newFormIndex).Loaded = False

                GoTo uscita_da_crea_win
            Else
                ' A True result with entries shows them with message 51 whatever the list type,
                ' and the load continues.
                If differences.Count > 0 Then
                    Dim fulltext As String = String.Join(vbCrLf, differences.ToArray())
                    DialogService.MessageBoxHelper.ShowResourceMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.OkOnly, 51, {fulltext})
                End If
            End If

        End If

        ' Communication state and control refresh run before layout. With the grid visible, the
        ' polling module also refreshes its enabled device tables.
        UpdateCommunicationEnabled(newFormIndex)
        RefreshWindowControls(newFormIndex)

        If IsGridVisible Then
            ApplicationRuntime.PollingModule.RefreshEnabledDeviceTables()
        End If
        '
        ' Caricamento degli oggetti nella finestra con avanzamento
        '
        MainWindow.MainWindowModule.ResetProgressValue(0)
        ' The progress bar runs from 0 to the number of created controls. pazienza stays visible
        ' during layout and is hidden just before the first value read.
        MainWindow.MainWindowModule.ResetProgressMaximum(FormStates(newFormIndex).QuantitaOggettiFinestra)
        AppContext.AppContext.MainForm.pazienza.Visible = True

        loadedCount = 0
        lastProgressTick = My.Computer.Clock.TickCount

        If ControlCache.ContainsKey(newFormIndex) Then
            ' Each cached control is laid out in turn, and LayoutDisplayControl reports a failure
            ' through addFailed. A single failure shows the list-type message with an empty
            ' detail, removes every control, closes the window and aborts.
            For Each loadedCtrl In ControlCache(newFormIndex).Values
                Dim addFailed As Boolean = False
                ItemControllers(newFormIndex).LayoutDisplayControl(True, loadedCtrl, -1, addFailed, True, True)
                Dim nowTick As Long
                If addFailed Then
                    Select Case listaoggetti
                        Case "CalibrationValues"
                            DialogService.MessageBoxHelper.ShowResourceMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.OkOnly, 51, {""})
                        Case "CalibrationCurves"
                            DialogService.MessageBoxHelper.ShowResourceMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.OkOnly, 52, {""})
                        Case "CalibrationMaps"
                            DialogService.MessageBoxHelper.ShowResourceMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.OkOnly, 53, {""})
                        Case Else
                            DialogService.MessageBoxHelper.ShowResourceMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.OkOnly, 54, {""})
                    End Select
                    If ControlCache.ContainsKey(newFormIndex) Then
                        For Each tmpctrlwin As TalvaLor.CtrlWinClass In ControlCache(newFormIndex).Values
                            tmpctrlwin.Selected = True
                        Next
                    End If
                    ItemControllers(newFormIndex).RemoveSelectedControls()
                    ItemControllers(newFormIndex).CloseWindow()
                    FormStates(newFormIndex).StatoDatiModificati = False
                    FormStates(newFormIndex).Loaded = False
                    GoTo uscita_da_crea_win
                End If

                ' loadedCount never goes past the control count. The bar is refreshed only when
                ' more than 200 ms have passed since the last update, so a layout lasting one
                ' second moves it about five times. After the loop it is set to its maximum so it
                ' always ends full.
                If loadedCount < FormStates(newFormIndex).QuantitaOggettiFinestra Then
                    loadedCount = loadedCount + 1
                End If
                nowTick = My.Computer.Clock.TickCount
                If nowTick - lastProgressTick > 200 Then
                    MainWindow.MainWindowModule.ResetProgressValue(loadedCount)
                    lastProgressTick = nowTick
                End If
            Next
        End If

        MainWindow.MainWindowModule.ResetProgressValue(MainWindow.MainWindowModule.GetProgressMaximum())

        ItemControllers(newFormIndex).SetWindowState(FormWindowState.Normal)
        ItemControllers(newFormIndex).SetTitleSuffix(fullPath)

        ApplyLogoAndRefresh(True)

        ' Editing starts disabled. It is enabled only for a window with no items, or when the slot
        ' records that this same file was the last one opened.
        FormStates(newFormIndex).Modifica_Abilitata = False

        If FormStates(newFormIndex).QuantitaOggettiFinestra > 0 Then
            RefreshUpdatableState()
        End If

        FormStates(newFormIndex).FormWineditorPrimoResize = True

        '
        ' Aggiorna l'immagine visualizzata
        '
        If IsGridVisible Then
            ItemControllers(newFormIndex).UpdateBackground()
        End If

        '
        ' Modifica abilitata: Lo rende ora attivo
        '
        If FormStates(newFormIndex).QuantitaOggettiFinestra = 0 Or
              (FormStates(newFormIndex).stato_ultima_win_aperta And FormStates(newFormIndex).ultimo_dtb_aperto = WinIniDtbFilePath) Then

            FormStates(newFormIndex).Modifica_Abilitata = True
        End If

        ' ultimo_dtb_aperto is set after the comparison above, so that check sees the value from
        ' before this load.
        FormStates(newFormIndex).ultimo_dtb_aperto = WinIniDtbFilePath

        ' When editing from communication is not allowed or the window is frozen, a window with
        ' editing enabled refreshes its calibration graphs.
        If Not AccessControl.EditPermissions.EditFromCommunicationEnabled Or FormStates(newFormIndex).Frozen Then
            If FormStates(newFormIndex).Modifica_Abilitata Then
                '
                ' Mette nello stato in cui il valore del punto lampeggiante è quello attuale
                '
                ItemControllers(newFormIndex).RefreshCalibrationGraphs()
            End If
        End If


        ' The EFIDB store is saved only when the resolved file has a .WDB extension, compared in
        ' upper case.
        If Path.GetExtension(WinIniDtbFilePath).ToUpper = ".WDB" Then
            EFIDB.EFIDtbSave()
        End If

        '
        ' Aggiorna stato modificato della win
        '
        FormStates(newFormIndex).StatoDatiModificati = stato_modificato

        ' FileInitialization receives the geometry held in the local variables, which for XML data
        ' is the scaled value, not the divided values given to CreateWindowForm.
        ItemControllers(newFormIndex).FileInitialization(isinternalform,
                                                         leftwin,
                                                         topwin,
                                                         widthWin,
                                                         heigthwin,
                                                         True)

        '
        ' Legge le variabili per la prima volta e visualizza la finestra
        '
        AppContext.AppContext.MainForm.pazienza.Visible = False

        ' VB's And evaluates both sides, so SchedaPrincipaleSbloccaCaricaLetturaValori also runs
        ' for frozen windows. The If body is empty, so only the call's own effects matter.
        If Not FormStates(newFormIndex).Frozen And ItemControllers(newFormIndex).SchedaPrincipaleSbloccaCaricaLetturaValori(True, False) Then
        End If

        ' The controller's Modified flag mirrors StatoDatiModificati, which is True only after a
        ' device was picked in the dialog.
        ItemControllers(newFormIndex).Modified = FormStates(newFormIndex).StatoDatiModificati

        ' The fully-loaded flag and the return value are set only on this path, after every check
        ' has passed.
        FormStates(newFormIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True

        '
        ' Restituisce l'indice quando crea la win
        '
        OpenDatabaseWindow = newFormIndex

        ' The export workspace, the calibration entry and the child bounds are updated only for a
        ' window that loaded completely.
        DisplayWorkspace.WorkspaceModule.BuildExportWorkspace()
        BuildCalibrationEntry(newFormIndex)
        ItemControllers(newFormIndex).SyncChildBounds()
uscita_da_crea_win:
        ' Every path that runs after the global flags were saved ends here. Command visibility is
        ' updated, the EFIDB store is disposed only for a .WDB file, and otherwise the DataSet
        ' reference is dropped.
        UpdateCommandVisibility()
        If Path.GetExtension(WinIniDtbFilePath).ToUpper = ".WDB" Then
            EFIDB.Dispose()
        Else
            MyWinIniDTS = Nothing
        End If

        ' IsDefaultLayout, the color-change flag and IsUpdating go back to their state before the
        ' load whatever the outcome, and the cursor returns to the default.
        IsDefaultLayout = False
        AppContext.AppContext.Enable_disable_ControlForColorChangeManagement = PreviousStateOfControlForColorChangeManagement
        MainWindow.MainWindowModule.IsUpdating = PreviousStateOfUpdating

        Cursor.Current = Cursors.Default

    End Function

#End Region


End Module
End Namespace
