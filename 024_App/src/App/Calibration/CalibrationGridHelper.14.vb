' Reads a device's memory-map dataset and turns it into calibration address ranges, descriptions
' and a calibration-set table name for the device at a given index. ChooseCalibrationAddressRange
' and LoadCalibrationDescriptions follow the same order of calls: load the map with
' MyReadXML_device_MACRO, check it with IsVersionCompatible, resolve the address source with
' ResolveAddressSource, then split the MemoryMap rows with
' RicavaInsiemi_download_upload_editable_exportable. ChooseCalibrationAddressRange returns one
' start/end/fill range, either picked automatically or chosen by the user in a list dialog.
' LoadCalibrationDescriptions fills the per-device 1-based description array and calls
' ReadCalibrationSetTableName, which reads the table name from the device. Both work on the shared
' AppState.CalibrationGlobals.Calibrations(deviceIndex) entry, and LoadCalibrationDescriptions
' also uses DeviceCalibrationFlags.
Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' Returns True only when exactly one range is settled, either automatically or from the
    ''' dialog. startAddress and endAddress are also used as scratch values while the areas are
    ''' built, so they can change even when the result is False. cancelled is set only when the
    ''' dialog closes without a selection; it is never reset here. With useMaxSize and
    ''' useDescriptorSize both set, each editable row yields two areas that share the same ID.
    ''' </summary>
    Public Function ChooseCalibrationAddressRange(ByVal deviceIndex As Integer, ByVal title As String, ByVal calibrationType As Integer, ByRef selectedId As Integer, ByRef startAddress As ULong, ByRef endAddress As ULong, ByRef fillByte As Byte, ByRef cancelled As Boolean, ByVal startAddressOnly As Boolean, ByVal useMaxSize As Boolean, ByVal useDescriptorSize As Boolean) As Boolean
        Dim bNotUpdateOriginalDataSet As Boolean
        Dim bMapReadedForShowChanged As Boolean
        Dim sDeviceName As String
        Dim bVersionOk As Boolean
        Dim oDataSet As DataSet
        Dim oSharedData As DorroLio.EvmeLor
        Dim frmParent As System.Windows.Forms.Form
        Dim oRemoteDeviceMgt As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
        Dim eAlterDevice As DorroLio.EvmeLor.AlterDeviceEnum
        Dim sFullPathDeviceName As String
        Dim iIterationNumber As Integer
        Dim bOnFromXMLFile As Boolean
        Dim bOnFromXMLFileLocal As Boolean
        Dim byteArg1 As Byte
        Dim byteArg2 As Byte
        Dim bNotDirty As Boolean
        Dim bReadFlag As Boolean
        Dim dtMemoryMap As DataTable
        Dim drCalibrationType As DataRow()
        Dim drDownloadable As DataRow()
        Dim drUploadable As DataRow()
        Dim drEditable As DataRow()
        Dim drExportable As DataRow()
        Dim lstAreas As List(Of CalneZa.EvneZa.CalibraType)
        Dim oArea As CalneZa.EvneZa.CalibraType
        Dim iAreasCount As Integer
        Dim iRow As Integer
        Dim frmList As CalneZa.FrmListaStringhePlain
        Dim bFileDialogOpen As Boolean

        ' False is the default result for every path that does not reach one of the explicit True
        ' assignments below.
        ChooseCalibrationAddressRange = False
        '   si recupera la mappa dei file
        sDeviceName = AppState.CalibrationGlobals.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName
        oDataSet = New DataSet
        oSharedData = AppState.CalibrationGlobals.Calibrations(deviceIndex).CalibECTDevicesXMLClassObj
        frmParent = My.Forms.MainForm
        oRemoteDeviceMgt = CalibrationEditor.ApplicationModule.RemoteDeviceManagement
        eAlterDevice = CalibrationEditor.ApplicationModule.CurrentAlterDevice
        sFullPathDeviceName = sDeviceName
        iIterationNumber = 0
        bOnFromXMLFile = False
        bOnFromXMLFileLocal = False
        byteArg1 = 0
        byteArg2 = 0
        ' The dirty state is read once here and passed to the map reader. The selection logic
        ' below reads IsDirty again.
        bNotDirty = Not CalibrationEditor.ApplicationModule.IsDirty
        bReadFlag = False
        ' Every later step needs the dataset loaded here. bMapReadedForShowChanged is filled by
        ' this call and then passed on to ResolveAddressSource.
        If oSharedData.MyReadXML_device_MACRO(frmParent, oRemoteDeviceMgt, eAlterDevice, oDataSet, sFullPathDeviceName, bNotUpdateOriginalDataSet, iIterationNumber, bOnFromXMLFile, bOnFromXMLFileLocal, byteArg1, byteArg2, bNotDirty, bMapReadedForShowChanged, bReadFlag, False) Then
            ' An incompatible map version skips all range building, so the function returns False
            ' without showing a dialog.
            bVersionOk = CalibrationFiles.CalibrationLoader.IsVersionCompatible(oDataSet, False)
            If bVersionOk Then

                Dim sAddressSource As String
                sAddressSource = ""
                ' sAddressSource must be resolved before the loop, because each start-address
                ' lookup below passes it to Get_XA_AMMStartAddress.
                CalibrationFileWriter.AddressRangeResolver.ResolveAddressSource(deviceIndex, oDataSet, bMapReadedForShowChanged, sAddressSource, AppState.CalibrationGlobals.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName)

                '   get tabella memory map complessiva
                dtMemoryMap = oDataSet.Tables("MemoryMap")

                '   si costruiscono gli elenchi degli indirizzi da utilizzare    '    20140729
                drCalibrationType = oDataSet.Tables("MemoryMap").Select("CalibrationType=" & Str(calibrationType), "Counter ASC")
                ' Starts the four output arrays empty (upper bound -1) before the call fills them.
                ' Only drEditable is used afterwards.
                ReDim drDownloadable(-1)
                ReDim drUploadable(-1)
                ReDim drEditable(-1)
                ReDim drExportable(-1)
                AppState.CalibrationGlobals.Calibrations(deviceIndex).CalibECTDevicesXMLClassObj.RicavaInsiemi_download_upload_editable_exportable(drCalibrationType, calibrationType, drDownloadable, drUploadable, drEditable, drExportable)

                lstAreas = New List(Of CalneZa.EvneZa.CalibraType)
                Dim bInvalidArea As Boolean

                bInvalidArea = False
                ' With no editable rows, or any of the three S-record columns absent from the
                ' table, nothing is built: the result stays False and no dialog appears.
                If drEditable.Length = 0 Or dtMemoryMap.Columns.Contains("SRecordStartAddress") = False Or dtMemoryMap.Columns.Contains("SRecordMaxSize") = False Or dtMemoryMap.Columns.Contains("SRecordFill") = False Then
                    '   niente
                Else
                    iAreasCount = 0
                    ' Each editable row must have a valid start address, a max size and a fill
                    ' byte. One bad row sets bInvalidArea, and that blocks any result for the
                    ' whole call, not just for that row.
                    For iRow = 0 To drEditable.Length - 1
                        Dim oStartAddress As CalneZa.AddressS
                        Dim ulMaxSize As ULong

                        ' The start address comes from the row's SRecordStartAddress column,
                        ' interpreted through the address source resolved above.
                        oStartAddress = AppState.CalibrationGlobals.Calibrations(deviceIndex).ECTCommObj.Get_XA_AMMStartAddress(AppState2.CalibrationEditorModule.IsOnline, sAddressSource, drEditable(iRow), "SRecordStartAddress")
                        Dim sSRecordMaxSize As String
                        Dim sSRecordFillByte As String
                        Dim sRecordDesc As String

                        sSRecordMaxSize = CalneZa.StringModule.StringaNonNull(drEditable(iRow), "SRecordMaxSize")
                        sSRecordFillByte = CalneZa.StringModule.StringaNonNull(drEditable(iRow), "SRecordFill")
                        ' The description column depends on the language, e.g. LanguageId 2 gives
                        ' "DescL2".
                        sRecordDesc = CalneZa.StringModule.StringaNonNull(drEditable(iRow), "DescL" & Trim(Str(AppState.CalibrationGlobals.LanguageId)))
                        If oStartAddress.IsOK() And sSRecordMaxSize <> "" And sSRecordFillByte <> "" Then
                            startAddress = oStartAddress.ReadOnlyAddressValue
                            ulMaxSize = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(sSRecordMaxSize)
                            If startAddress >= 0 And ulMaxSize > 0 Then
                                If useMaxSize And ulMaxSize > 0 Then
                                    ' The end address is inclusive. For example, start 0x1000 with
                                    ' max size 0x200 gives end 0x11FF.
                                    endAddress = startAddress + (ulMaxSize - 1) 'il fine area
                                    ' ID is the 1-based position of the row in drEditable. The
                                    ' fill byte is kept as text in fbs and is parsed only once an
                                    ' area is chosen.
                                    oArea = New CalneZa.EvneZa.CalibraType With {.ID = iRow + 1, .Partenza = startAddress, .Arrivo = endAddress, .fbs = sSRecordFillByte, .source = Localization.LanguageStrings.GetLocalizedString("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_ADDRESSSOURCE_MAXSIZE", Nothing), .Description = sRecordDesc}
                                    iAreasCount = iAreasCount + 1
                                    lstAreas.Add(oArea)
                                End If
                                If useDescriptorSize Then
                                    ' Descriptor-sized range: with num_bytes_descrittore = 16 and
                                    ' start 0x1000, the end is 0x100F.
                                    endAddress = startAddress + (AppState.CalibrationGlobals.Calibrations(deviceIndex).BasicCalibrationInfo.num_bytes_descrittore - 1) 'per poter leggere anche il descrittore
                                    oArea = New CalneZa.EvneZa.CalibraType With {.ID = iRow + 1, .Partenza = startAddress, .Arrivo = endAddress, .fbs = sSRecordFillByte, .source = Localization.LanguageStrings.GetLocalizedString("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_ADDRESSSOURCE_DESCRIPTOR", Nothing), .Description = sRecordDesc}
                                    iAreasCount = iAreasCount + 1
                                    lstAreas.Add(oArea)
                                End If
                            Else
                                bInvalidArea = True
                            End If
                        Else
                            bInvalidArea = True
                        End If
                    Next
                    ' A result is possible only when every row was valid. An empty list while the
                    ' editor is dirty produces no result.
                    If bInvalidArea = False And Not (lstAreas.Count = 0 And CalibrationEditor.ApplicationModule.IsDirty = True) Then
                        ' A single area, or any area list while the editor is dirty, takes the
                        ' first area without asking the user.
                        If lstAreas.Count = 1 Or CalibrationEditor.ApplicationModule.IsDirty = True Then
                            selectedId = lstAreas.Item(0).ID
                            '   l'area completa.
                            startAddress = lstAreas.Item(0).Partenza
                            endAddress = lstAreas.Item(0).Arrivo
                            ' The fill byte is parsed from the fbs text of the chosen area.
                            fillByte = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(lstAreas.Item(0).fbs)
                            ChooseCalibrationAddressRange = True
                        Else
                            ' With several areas and a clean editor, the user picks one from a
                            ' single-select list built from lstAreas.
                            frmList = New CalneZa.FrmListaStringhePlain
                            Call CalneZa.EvneZa.Carico_lingua_form(CalibrationEditor.ApplicationModule.SettingsDataSet, AppState.CalibrationGlobals.LanguageCode, frmList, "frmListaStringhePlain", False)
                            frmList.SearchVisible = False
                            frmList.My_MultiSelectFlag = False
                            frmList.My_RecordsCount = 0
                            ' My_Record is cleared before the dialog opens, so only a row picked
                            ' in the dialog makes it non-Nothing. The test after ShowDialog
                            ' depends on this.
                            frmList.My_Record = Nothing
                            frmList.My_List = New DataTable
                            frmList.My_Rowfilter = ""
                            frmList.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ID", 3, Nothing))
                            frmList.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Description", 10, Nothing))
                            frmList.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Start", 10, Nothing))
                            frmList.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("End", 10, Nothing))
                            frmList.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Source", 10, Nothing))
                            frmList.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("FillByte", 10, Nothing))
                            frmList.Text = title
                            For iListRow As Integer = 0 To lstAreas.Count - 1
                                Dim dRow As DataRow
                                dRow = frmList.My_List.NewRow
                                dRow.Item("ID") = lstAreas.Item(iListRow).ID
                                dRow.Item("Description") = lstAreas.Item(iListRow).Description
                                ' Start and End are shown as "0x"-prefixed hexadecimal text. The
                                ' values returned after selection are parsed back from this text,
                                ' not taken from lstAreas.
                                dRow.Item("Start") = "0x" & Hex(lstAreas.Item(iListRow).Partenza)
                                dRow.Item("End") = "0x" & Hex(lstAreas.Item(iListRow).Arrivo)
                                dRow.Item("FillByte") = lstAreas.Item(iListRow).fbs
                                dRow.Item("Source") = lstAreas.Item(iListRow).source
                                frmList.My_List.Rows.Add(dRow)
                            Next

                            ' The first dimension sets how many columns are displayed. Bounds
                            ' (2,1) show ID, Description and Start, and bounds (4,1) add End and
                            ' Source. FillByte is stored in every row but never displayed.
                            If startAddressOnly Then
                                ReDim frmList.My_ColumnNamesToShowInTheVariableList(2, 1)
                            Else
                                ReDim frmList.My_ColumnNamesToShowInTheVariableList(4, 1)
                            End If
                            frmList.My_ColumnNamesToShowInTheVariableList(0, 0) = "ID"
                            frmList.My_ColumnNamesToShowInTheVariableList(0, 1) = Localization.LanguageStrings.GetLocalizedString("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_ID", Nothing)
                            frmList.My_ColumnNamesToShowInTheVariableList(1, 0) = "Description"
                            frmList.My_ColumnNamesToShowInTheVariableList(1, 1) = Localization.LanguageStrings.GetLocalizedString("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_DESCRIPTION", Nothing)
                            frmList.My_ColumnNamesToShowInTheVariableList(2, 0) = "Start"
                            frmList.My_ColumnNamesToShowInTheVariableList(2, 1) = Localization.LanguageStrings.GetLocalizedString("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_STARTADDRESS", Nothing)
                            If startAddressOnly = False Then
                                frmList.My_ColumnNamesToShowInTheVariableList(3, 0) = "End"
                                frmList.My_ColumnNamesToShowInTheVariableList(3, 1) = Localization.LanguageStrings.GetLocalizedString("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_ENDADDRESS", Nothing)
                                frmList.My_ColumnNamesToShowInTheVariableList(4, 0) = "Source"
                                frmList.My_ColumnNamesToShowInTheVariableList(4, 1) = Localization.LanguageStrings.GetLocalizedString("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_ADDRESSSOURCE", Nothing)
                            End If
                            frmList.CaricaValori()
                            ' The previous IsFileDialogOpen value is saved and restored around the
                            ' modal dialog, so a caller that had already set it keeps its value.
                            bFileDialogOpen = Global.Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen
                            Global.Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen = True
                            frmList.ShowDialog(My.Forms.MainForm)
                            Global.Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen = bFileDialogOpen
                            ' Closing without a selection leaves My_Record as Nothing. That case
                            ' is reported through cancelled and a False result.
                            If frmList.My_Record Is Nothing Then
                                cancelled = True
                                ChooseCalibrationAddressRange = False
                                frmList.Dispose()
                            Else
                                ' Only the first record is read, since multi-selection was
                                ' disabled above.
                                selectedId = Val(frmList.My_Record(0).Item("ID"))
                                startAddress = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(frmList.My_Record(0).Item("Start"))
                                endAddress = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(frmList.My_Record(0).Item("End"))
                                fillByte = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(frmList.My_Record(0).Item("FillByte"))
                                ChooseCalibrationAddressRange = True
                                frmList.Dispose()
                            End If
                        End If
                    End If

                End If
            End If
        End If
        ' The dataset is disposed on every path that reaches the end, because the function has no
        ' early exit.
        oDataSet.Dispose()
    End Function

    ''' <summary>
    ''' Returns True when there are no editable type-3 areas, or when the device flag is set after
    ''' this call. tableNames is always cleared and gets at most one entry. The calibration menu is
    ''' disabled while the map and the device are read.
    ''' </summary>
    Public Function LoadCalibrationDescriptions(ByVal deviceIndex As Integer, ByRef tableNames As List(Of String)) As Boolean
        LoadCalibrationDescriptions = False
        Dim m_sTabellaMemoryMapConta As String
        Dim m_oIndirizzoDatasetInizio As CalneZa.AddressS
        Dim m_s1Based As String
        Dim m_sDestName As String
        Dim m_sStaticTablesNameDim As String
        Dim m_bCalibrationFromFile As Boolean

        m_sTabellaMemoryMapConta = ""
        m_oIndirizzoDatasetInizio = New CalneZa.AddressS
        m_s1Based = ""
        m_sDestName = ""
        m_sStaticTablesNameDim = ""
        m_bCalibrationFromFile = False
        ' The list is cleared before the early exit, so a caller never sees names left over from
        ' an earlier call.
        tableNames.Clear()
        'Prima controllo se è abilitata la calibrazione a fieldbus (almeno la statica).
        'Per quanto  riguarda quella dinamica,  questa può esistere solo se esiste quella statica.
        If AppState2.CalibrationEditorModule.IsOnline = False Or AppState.CalibrationGlobals.Calibrations(deviceIndex).BasicCalibrationInfo.TabelType = 0 Then
            ' When offline or when TabelType is 0, the function returns False before the menu is
            ' disabled or the map is loaded.
            Exit Function
        End If
        AppState.CalibrationGlobals.CalibrationMenus(deviceIndex).Enabled = False
        Dim m_oDataSet As New DataSet
        Dim m_bError As Boolean
        Dim m_oEvmeLorLocal As DorroLio.EvmeLor
        Dim m_frmParentLocal As System.Windows.Forms.Form
        Dim m_oRemoteDeviceMgt As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
        Dim m_AlterDevice_EnumLocal As DorroLio.EvmeLor.AlterDeviceEnum
        Dim m_sFullPathDeviceName As String
        Dim m_bMyIsMapReadedForShowChanged As Boolean
        Dim m_bOnFromXMLFile As Boolean
        Dim m_iIterationNumberLocal As Integer
        Dim m_bNotUpdateOriginalDataSetLocal As Boolean
        Dim m_bOnFromXMLFileLocal As Boolean

        m_sFullPathDeviceName = ""
        m_iIterationNumberLocal = 0
        m_bOnFromXMLFileLocal = False
        m_bMyIsMapReadedForShowChanged = False
        m_bOnFromXMLFile = False
        m_bNotUpdateOriginalDataSetLocal = False
        m_bError = False
        'Carica la mappa per ottenere il Device_id per la sua interpretazione.
        m_oEvmeLorLocal = AppState.CalibrationGlobals.Calibrations(deviceIndex).CalibECTDevicesXMLClassObj
        m_frmParentLocal = My.Forms.MainForm
        m_oRemoteDeviceMgt = CalibrationEditor.ApplicationModule.RemoteDeviceManagement
        m_AlterDevice_EnumLocal = CalibrationEditor.ApplicationModule.CurrentAlterDevice
        m_sFullPathDeviceName = AppState.CalibrationGlobals.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName
        ' Same loading step as in ChooseCalibrationAddressRange. m_bMyIsMapReadedForShowChanged is
        ' filled here and passed on to ResolveAddressSource.
        If m_oEvmeLorLocal.MyReadXML_device_MACRO(m_frmParentLocal, m_oRemoteDeviceMgt, m_AlterDevice_EnumLocal, m_oDataSet, m_sFullPathDeviceName, m_bNotUpdateOriginalDataSetLocal, m_iIterationNumberLocal, m_bOnFromXMLFile, False, 0, 0, (Not CalibrationEditor.ApplicationModule.IsDirty), m_bMyIsMapReadedForShowChanged, m_bOnFromXMLFileLocal, False) Then
            ' Despite its name, m_bError holds the compatibility result: True means the map can be
            ' used.
            m_bError = CalibrationFiles.CalibrationLoader.IsVersionCompatible(m_oDataSet, False)
            If m_bError Then
                CalibrationFileWriter.AddressRangeResolver.ResolveAddressSource(deviceIndex, m_oDataSet, m_bMyIsMapReadedForShowChanged, m_sTabellaMemoryMapConta, AppState.CalibrationGlobals.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName)
                ' Only TabelType 1 reaches the device read. Any other non-zero type skips to the
                ' end, where the stored per-device flag decides the result.
                If AppState2.CalibrationEditorModule.IsOnline And AppState.CalibrationGlobals.Calibrations(deviceIndex).BasicCalibrationInfo.TabelType = 1 Then
                    ' Records which device path was used for this start-of-static-table lookup.
                    ' The path is stored whether or not the address turns out valid.
                    m_oIndirizzoDatasetInizio = AppState.CalibrationGlobals.Calibrations(deviceIndex).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(AppState2.CalibrationEditorModule.IsOnline, m_sTabellaMemoryMapConta, False, True)
                    AppState.CalibrationGlobals.Calibrations(deviceIndex).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = AppState.CalibrationGlobals.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName
                    If Not m_oIndirizzoDatasetInizio.IsOK() Then
                        ' A failed address lookup is reported through the communication-problem
                        ' message, and nothing else is filled in.
                        AppState.CalibrationGlobals.Calibrations(deviceIndex).ECTCommObj.MessaggioProblemaComunicazione(m_sTabellaMemoryMapConta, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageId, "", False)
                    Else
                        'cerco la calibration map default..
                        Dim m_dtFrom As DataTable
                        m_dtFrom = m_oDataSet.Tables("MemoryMap")
                        Dim m_drTipiAreaDownloadable(-1) As DataRow
                        Dim m_drTipiAreaUploadable(-1) As DataRow
                        Dim m_drTipiAreaEditable(-1) As DataRow
                        Dim m_drTipiAreaExportable(-1) As DataRow

                        ' Calibration type 3 is fixed here, and the split is done on the rows of
                        ' that type only.
                        AppState.CalibrationGlobals.Calibrations(deviceIndex).CalibECTDevicesXMLClassObj.RicavaInsiemi_download_upload_editable_exportable(m_oDataSet.Tables("MemoryMap").Select("CalibrationType=" & Str(CByte(3)), "Counter ASC"), 3, m_drTipiAreaDownloadable, m_drTipiAreaUploadable, m_drTipiAreaEditable, m_drTipiAreaExportable)

                        ' No editable type-3 area is treated as success, with no description and
                        ' no table name.
                        If m_drTipiAreaEditable.Length = 0 Then
                            LoadCalibrationDescriptions = True
                        Else
                            'sono dinamiche.
                            For m_i1Based As Integer = 1 To m_drTipiAreaEditable.Length

                                ' Grows the shared array only when index m_i1Based does not exist
                                ' yet. For example, with length 2 and m_i1Based = 2, ReDim
                                ' Preserve sets the upper bound to 3, and index 0 stays unused.
                                If AppState.CalibrationGlobals.Calibrations(deviceIndex).CalibrationDescription1Based.Length > m_i1Based Then
                                    'OK
                                Else
                                    ReDim Preserve AppState.CalibrationGlobals.Calibrations(deviceIndex).CalibrationDescription1Based(m_i1Based + 1) 'spazio solo in lunghezza non zero based..
                                End If
                                ' If the language column is missing from MemoryMap, the slot gets
                                ' an empty string, so the array still has one slot per editable
                                ' area.
                                If m_oDataSet.Tables("MemoryMap").Columns.Contains("DescL" & Trim(Str(AppState.CalibrationGlobals.LanguageId))) Then
                                    AppState.CalibrationGlobals.Calibrations(deviceIndex).CalibrationDescription1Based(m_i1Based) = m_drTipiAreaEditable(m_i1Based - 1)("DescL" & Trim(Str(AppState.CalibrationGlobals.LanguageId)))
                                Else
                                    AppState.CalibrationGlobals.Calibrations(deviceIndex).CalibrationDescription1Based(m_i1Based) = ""
                                End If
                            Next
                            Dim m_sTabellaDefaultDescription As String

                            m_s1Based = ""
                            m_sTabellaDefaultDescription = ""
                            ' The table name is read for the first editable area only. A False
                            ' return marks the calibration as coming from a file, and that clears
                            ' the device flag at the end.
                            If ReadCalibrationSetTableName(m_oDataSet, m_drTipiAreaEditable(0), deviceIndex, m_sTabellaMemoryMapConta, m_s1Based, m_sDestName, m_sStaticTablesNameDim, m_sTabellaDefaultDescription) = False Then
                                m_bCalibrationFromFile = True
                            End If
                            ' A non-empty 1-based part sets the stored device flag. The check
                            ' after disposal runs later and can still clear it.
                            If Not m_s1Based = "" Then
                                DeviceCalibrationFlags(deviceIndex) = True
                            End If
                            ' The full table name is preferred. The 1-based part is used only when
                            ' the full name is empty.
                            If Not m_sTabellaDefaultDescription = "" Then
                                tableNames.Add(m_sTabellaDefaultDescription)
                            Else
                                If Not m_s1Based = "" Then
                                    tableNames.Add(m_s1Based)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        m_oDataSet.Dispose()
        ' This runs after the flag may have been set above, so a failed name read always leaves
        ' the device flag False.
        If m_bCalibrationFromFile = True Then
            DeviceCalibrationFlags(deviceIndex) = False
        End If
        ' The result is True when set earlier in this call, otherwise the stored per-device flag.
        ' When nothing in this call sets or clears it, the value from an earlier call is returned.
        LoadCalibrationDescriptions = LoadCalibrationDescriptions Or DeviceCalibrationFlags(deviceIndex)
        ' Re-enabled only on the path that disabled it. The early exit above returns before the
        ' menu is touched.
        AppState.CalibrationGlobals.CalibrationMenus(deviceIndex).Enabled = True
    End Function

    ''' <summary>
    ''' tiene conto del default calibration set in ambito di edit calibration
    ''' </summary>
    Public Function ReadCalibrationSetTableName(ByRef oDataSet As DataSet, ByVal drRowUploadable As DataRow, ByVal iDeviceIndex As Integer, ByVal sMemoryFileMap As String, ByRef s1Based As String, ByRef sDestName As String, ByRef sStaticTablesNameDim As String, ByRef sCalibrationSetTableName As String) As Boolean
        ' The caller passes the first editable row as drRowUploadable. If its start address is not
        ' valid, the function returns False and sCalibrationSetTableName stays empty.
        Dim m_dtFrom As DataTable
        Dim m_oIndirizzoDataset As New CalneZa.AddressS
        Dim m_oTabellaStatica As CalneZa.OggettoDescrittoreClass
        Dim m_bNonTrovaTabella As Boolean
        Dim m_iLunghezzaStaticTableFromDb As Integer

        ReadCalibrationSetTableName = False
        sCalibrationSetTableName = ""
        m_dtFrom = oDataSet.Tables("MemoryMap")
        '    si cerca la tabella di memory map 1 o maggiore di 1 a livello della quale si tenta di rilevare il numero di record in download.
        m_oIndirizzoDataset = AppState.CalibrationGlobals.Calibrations(iDeviceIndex).ECTCommObj.Get_XA_AMMStartAddress(AppState2.CalibrationEditorModule.IsOnline, sMemoryFileMap, drRowUploadable, "XA_AMMStartAddress")
        If m_oIndirizzoDataset.IsOK Then
            '    si tenta di rilevare la tabella statica 3 (imput/output monitor)
            m_oTabellaStatica = New CalneZa.OggettoDescrittoreClass
            ' A successful lookup moves the address forward by the table's starting byte, e.g.
            ' base 0x2000 plus offset 0x40 gives 0x2040. The name length is taken from the table's
            ' byte length.
            If DescriptorReader.DescriptorLookup.GetDBTable(oDataSet, 3, iDeviceIndex, m_oIndirizzoDataset, m_oTabellaStatica, m_bNonTrovaTabella) Then
                m_oIndirizzoDataset.SetAddress(m_oIndirizzoDataset.ReadOnlyAddressValue + m_oTabellaStatica.byte_inizio.QByte)
                m_iLunghezzaStaticTableFromDb = m_oTabellaStatica.lunghezza_in_bytes.QByte
            Else
                m_iLunghezzaStaticTableFromDb = 0
            End If
            ' When GetDBTable reports the table as not found, the result is False whatever the
            ' length is.
            If m_bNonTrovaTabella Then
                'niente non so leggerne il DB
                ReadCalibrationSetTableName = False
            Else
                'va cercato sul PLC il nome della tabella dal suo indirizzoPartenzaTabella + m_oTabellaStatica.byte_inizio.QByte
                ' m_oTabellaStatica.byte_inizio.QByte = indirizzo partenza tabella statica.
                If m_iLunghezzaStaticTableFromDb > 0 Then
                    ' The result and the name both come from the device read at the offset
                    ' address. The name is then split into its parts through the ByRef outputs.
                    ReadCalibrationSetTableName = AppState.CalibrationGlobals.Calibrations(iDeviceIndex).ECTCommObj.SCO_ReadSWNAmeString(AppState2.CalibrationEditorModule.IsOnline, sMemoryFileMap, m_oIndirizzoDataset.ReadOnlyAddressValue, m_iLunghezzaStaticTableFromDb, sCalibrationSetTableName) 'ONE BASED!!!
                    Call CalneZa.BriraLix.IsolaPartiNomeTabella(sCalibrationSetTableName, s1Based, sDestName, sStaticTablesNameDim)
                Else
                    ' When the table has no length, the name falls back to "1" (Trim removes the
                    ' leading space Str adds), and the result is True without reading the device.
                    ReadCalibrationSetTableName = True
                    Dim iStaticTableIndex As Integer
                    iStaticTableIndex = 1
                    sCalibrationSetTableName = Trim(Str(iStaticTableIndex))
                    Call CalneZa.BriraLix.IsolaPartiNomeTabella(sCalibrationSetTableName, s1Based, sDestName, sStaticTablesNameDim)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Turns an index into trimmed text, e.g. 5 becomes "5", and splits it with
    ''' IsolaPartiNomeTabella. sTableName receives that text, and the result is always True.
    ''' </summary>
    Public Function SplitNumberedTableName(ByVal tableIndex As Integer, ByRef s1Based As String, ByRef sDestName As String, ByRef sStaticTablesNameDim As String, ByRef sTableName As String) As Boolean
        SplitNumberedTableName = False
        Dim m_i1Based As Integer
        m_i1Based = tableIndex
        sTableName = Trim(Str(m_i1Based))
        CalneZa.BriraLix.IsolaPartiNomeTabella(sTableName, s1Based, sDestName, sStaticTablesNameDim)
        SplitNumberedTableName = True
    End Function

End Module
End Namespace
