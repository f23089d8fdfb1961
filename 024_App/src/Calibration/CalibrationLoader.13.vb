' Loads a calibration group's per-row descriptions and table name from the device's XML memory map
' and the device, and switches a group's editor into and out of breakpoint editing. Every routine
' works on one group through the same index into the shared arrays GridStates, CalibEditors,
' CalibrationParams and ByteReadFlags. LoadCalibrationDescriptions2 calls ReadTableName for the
' first calibration row, and ByteReadFlags carries the outcome. ApplyToolbarState checks
' IsVectorSynchronized before entering the edit phase, and uses SetCorrectionControlsVisible to
' hide or show the correction inputs on the way in or out.
Imports AppContext.AppState
Imports AppConstants.VectorDisplayHost
Imports ToolStripHelper.ToolbarItemHelper
Imports CalibrationGrid.CalibrationGridCommands
Imports CalibrationViewService.CalibrationTreeBuilder

Namespace Calibration
Partial Module CalibrationLoader


    'lettura della tabella
    Function LoadCalibrationDescriptions2(ByVal IndiceGruppo As Integer, ByRef TableNameList As List(Of String)) As Boolean

        Dim retVal As Boolean
        Dim displayerror As Boolean

        Dim XMLPathandFileName As String = ""
        Dim indirizzo_inizio_tabella As CalneZa.AddressS = New CalneZa.AddressS()

        Dim DevicePathandFileName As String = ""
        Dim Calibration_TableName2 As String = ""
        Dim Calibration_TableName3 As String = ""
        Dim TableNameReadFailed As Boolean = False

        'controllo se devo leggere
        TableNameList.Clear()

        ' Not binds to the comparison, so this exits when the readable-rows setting is off or the
        ' table type is 0. The function name is never assigned on this path, so the result is the
        ' Boolean default False. The editor has not been disabled yet, so nothing needs restoring.
        If Not AppConfig.AppConfiguration.righe_rid_leggibili = True Or GridStates(IndiceGruppo).Base.TabelType = 0 Then
            retVal = False
            Exit Function
        End If


        ' Stays disabled until the fine label, which every later branch reaches through GoTo or by
        ' falling through.
        CalibEditors(IndiceGruppo).Enabled = False

        DevicePathandFileName = CalibEditors(IndiceGruppo).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(GridStates(IndiceGruppo).device_selezionato_indiceDevice)


        Dim m_xmlTDS As DataSet = New DataSet()

        Dim ItemIndex As Integer
        Dim ForceLocalRead As Boolean
        Dim bforcedreadFromLocal As Boolean
        Dim ReadParameterEcuCalIdFromLocal As Byte
        Dim ParameterEcuCalIdOnDevice As Byte
        Dim displaymessage As Boolean = Not SuppressMessages
        Dim searchsubdirectories As Boolean
        Dim m_Sourcebackgroundciclicthread As Boolean = False

        ' Loads the selected device's XML into m_xmlTDS. If this or the memory-map check fails,
        ' control drops to fine and the result is just the current ByteReadFlags entry.
        If CalibEditors(IndiceGruppo).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(MainApp.AppShell.MainWindowHolder.frmMDI, DeviceManager, m_xmlTDS, GridStates(IndiceGruppo).device_selezionato_indiceDevice, displayerror, ItemIndex, ForceLocalRead, bforcedreadFromLocal, ReadParameterEcuCalIdFromLocal, ParameterEcuCalIdOnDevice, displaymessage, searchsubdirectories, m_Sourcebackgroundciclicthread, False) Then
            If CalibrationIO.TableSession.IsMemoryMapValid(m_xmlTDS, False) Then

                ' Sets XMLPathandFileName, which the following address lookup and the
                ' ReadTableName call then pass on.
                CanDeviceMap.DeviceTableSetup.ConfigureCanDevice(IndiceGruppo, m_xmlTDS, searchsubdirectories, XMLPathandFileName, GridStates(IndiceGruppo).device_selezionato_indiceDevice)


                ' The setting is already known to be on, so in effect only table type 1 continues.
                ' Any other non-zero type skips straight to fine.
                If AppConfig.AppConfiguration.righe_rid_leggibili And GridStates(IndiceGruppo).Base.TabelType = 1 Then
                    indirizzo_inizio_tabella = CalibEditors(IndiceGruppo).servernodeslist(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(AppConfig.AppConfiguration.righe_rid_leggibili, XMLPathandFileName, False)
                    ' Records which device this static-table start search was done for.
                    GridStates(IndiceGruppo).device_selezionato_indiceDevice_durante_ultima_ricerca_inizio_tabella_statica = GridStates(IndiceGruppo).device_selezionato_indiceDevice

                    If Not indirizzo_inizio_tabella.IsOK() Then
                        CalibEditors(IndiceGruppo).servernodeslist(0).ECTCommObj.MessaggioProblemaComunicazione(XMLPathandFileName, AddressError, LanguageIndex, "", False)
                        GoTo fine
                    End If

                Else
                    GoTo fine
                End If

                Dim mlocalTDS As DataTable = m_xmlTDS.Tables("MemoryMap")

                ' Str of a positive number adds a leading space, which the filter expression
                ' accepts. Rows come back in ascending Counter order, so description slot 1
                ' matches the lowest Counter.
                Dim calibrationTypeRows As DataRow() = m_xmlTDS.Tables("MemoryMap").Select("CalibrationType=" & Str(EnuCalibrationType.All), "Counter ASC")
                Dim exportable As DataRow() = New DataRow() {}
                Dim bothcalibrable As DataRow() = New DataRow() {}
                Dim dataRow_Calibration As DataRow() = New DataRow() {}
                Dim orderedTDSForImport_calibration As DataRow() = New DataRow() {}

                CalibEditors(IndiceGruppo).CalibECTDevicesXMLClassObj.ricavaInsiemi_download_upload_editable_exportable(calibrationTypeRows, EnuCalibrationType.All, exportable, bothcalibrable, dataRow_Calibration, orderedTDSForImport_calibration)

                ' The final result is still taken from ByteReadFlags after fine, so an empty
                ' calibration set leaves that flag as it was.
                If dataRow_Calibration.Length = 0 Then

                    retVal = True
                Else

                    For Ibx As Integer = 1 To dataRow_Calibration.Length

                        ' The array grows only when slot Ibx is missing. For example, if the
                        ' length is 3 (slots 0 to 2), Ibx = 3 gives ReDim to 4, so the length is
                        ' 5, one spare slot beyond Ibx. Slot 0 is never written here.
                        If Not GridStates(IndiceGruppo).CalibrationDescription1Based.Length > Ibx Then ReDim Preserve GridStates(IndiceGruppo).CalibrationDescription1Based(Ibx + 1)
                        ' The column name is built from the language index with the Str space
                        ' trimmed: index 2 gives "DescL2". If that column is missing, every
                        ' description becomes an empty string.
                        If m_xmlTDS.Tables("MemoryMap").Columns.Contains("DescL" & Trim(Str(LanguageIndex))) Then
                            GridStates(IndiceGruppo).CalibrationDescription1Based(Ibx) = CalneZa.StringModule.StringaNonNull(dataRow_Calibration(Ibx - 1), "DescL" & Trim(Str(LanguageIndex)))
                        Else
                            GridStates(IndiceGruppo).CalibrationDescription1Based(Ibx) = ""
                        End If

                    Next


                    Dim Calibration_TableName1 As String = ""
                    Dim tableNameText As String = ""

                    ' Only the first calibration row's table name is read. A False here marks the
                    ' load as failed even if names were partly filled.
                    If Not ReadTableName(m_xmlTDS, dataRow_Calibration(0), IndiceGruppo, XMLPathandFileName, Calibration_TableName1, Calibration_TableName2, Calibration_TableName3, tableNameText) Then

                        TableNameReadFailed = True

                    End If

                    ' A non-empty first name part is the only thing that sets the flag True.
                    ' Otherwise the flag keeps its previous value.
                    If Calibration_TableName1 <> "" Then
                        ByteReadFlags(IndiceGruppo) = True
                    End If

                    ' The full text read is preferred. The first name part is the fallback, and if
                    ' both are empty nothing is added.
                    If tableNameText <> "" Then
                        TableNameList.Add(tableNameText)
                    Else
                        If Calibration_TableName1 <> "" Then
                            TableNameList.Add(Calibration_TableName1)
                        End If
                    End If

                End If

            End If
        End If
fine:
        m_xmlTDS.Dispose()

        ' A failed name read overrides any True set above, so the group is reported as not read.
        If TableNameReadFailed Then ByteReadFlags(IndiceGruppo) = False
        retVal = ByteReadFlags(IndiceGruppo)
        CalibEditors(IndiceGruppo).Enabled = True
        LoadCalibrationDescriptions2 = retVal

    End Function


    'function che esegue la lettura del nome della tabella
    Function ReadTableName(ByRef m_xmlTDS As DataSet, ByVal drDescriptor As DataRow, ByVal IndiceGruppo As Integer, ByVal XMLPathandFileName As String, ByRef al_name As String, ByRef dyn_name As String, ByRef sw_name As String, ByRef tableNameText As String) As Boolean

        Dim XMLTableLen As Integer
        Dim calibration_address_object_1 As CalneZa.AddressS = New CalneZa.AddressS()
        Dim al_index As Integer

        ReadTableName = False
        tableNameText = ""

        Dim m_dt As DataTable = m_xmlTDS.Tables("MemoryMap")


        calibration_address_object_1 = CalibEditors(IndiceGruppo).servernodeslist(0).ECTCommObj.Get_XA_AMMStartAddress(AppConfig.AppConfiguration.righe_rid_leggibili, XMLPathandFileName, drDescriptor, "XA_AMMStartAddress")

        Dim descriptorObjectOnDevice As CalneZa.OggettoDescrittoreClass
        Dim existCalibrationInDriver As Boolean

        If calibration_address_object_1.IsOK() Then

            descriptorObjectOnDevice = New CalneZa.OggettoDescrittoreClass()
            ' On success, the read address becomes start plus the object's byte offset: start 4096
            ' with byte_inizio 16 reads from 4112. The length comes from lunghezza_in_bytes.
            If DataReaders.MemoryBlockReader.RicavaInfo_oggetto_ecu_From_XML_and_XMLSTATIC2(m_xmlTDS, EnuCalibrationType.All, IndiceGruppo, calibration_address_object_1, descriptorObjectOnDevice, existCalibrationInDriver) Then
                calibration_address_object_1.SetAddress(CType(calibration_address_object_1.ReadOnlyAddressValue() + descriptorObjectOnDevice.byte_inizio.QByte, ULong))
                XMLTableLen = descriptorObjectOnDevice.lunghezza_in_bytes.QByte
            Else
                XMLTableLen = 0
            End If

            ' Returning False here makes the caller set TableNameReadFailed, so the group's
            ' ByteReadFlags ends False and no name is listed.
            If existCalibrationInDriver Then
                'La calibrazione esiste finge la lettura.
                ReadTableName = False

            Else

                If XMLTableLen > 0 Then
                    ' The result is the device read's own result, but the text is still passed to
                    ' IsolaPartiNomeTabella afterwards, even when the read returned False.
                    ReadTableName = CalibEditors(IndiceGruppo).servernodeslist(0).ECTCommObj.SCO_ReadSWNAmeString(AppConfig.AppConfiguration.righe_rid_leggibili, XMLPathandFileName, calibration_address_object_1.ReadOnlyAddressValue(), XMLTableLen, tableNameText)
                    CalneZa.BriraLix.IsolaPartiNomeTabella(tableNameText, al_name, dyn_name, sw_name)

                Else
                    ' With a zero-length block, the text "1" is used (Str(1) gives " 1", trimmed)
                    ' and the call counts as a success.
                    ReadTableName = True

                    al_index = 1
                    tableNameText = Trim(Str(al_index))
                    CalneZa.BriraLix.IsolaPartiNomeTabella(tableNameText, al_name, dyn_name, sw_name)
                End If

            End If 'existCalibrationInDriver

        End If


    End Function

    'ricavo i tre nomi da text la funzione non dovrebbe mi sembra interferire con lo stato.
    Function SplitTableName(ByVal newindex As Integer, ByRef al_name As String, ByRef dyn_name As String, ByRef sw_name As String, ByRef tableNameText As String) As Boolean

        Dim retVal As Boolean
        retVal = False

        tableNameText = Trim(Str(newindex))
        CalneZa.BriraLix.IsolaPartiNomeTabella(tableNameText, al_name, dyn_name, sw_name)
        retVal = True

        SplitTableName = retVal

    End Function

    ''' <summary>
    ''' Gives one visibility value to all eight correction and direct-input controls, so they always
    ''' appear or disappear together. ApplyToolbarState hides them on entering the breakpoint edit
    ''' phase and shows them on leaving it.
    ''' </summary>
    Sub SetCorrectionControlsVisible(ByVal indiceGruppo As Integer, ByVal visible As Boolean)
        CalibEditors(indiceGruppo).correzione_assoluta_valore_separatore.Visible = visible
        CalibEditors(indiceGruppo).correzione_assoluta_valore.Visible = visible
        CalibEditors(indiceGruppo).correzione_assoluta_valore_etichetta.Visible = visible

        CalibEditors(indiceGruppo).correzione_percentuale_valore_separatore.Visible = visible
        CalibEditors(indiceGruppo).correzione_percentuale_valore.Visible = visible
        CalibEditors(indiceGruppo).correzione_percentuale_valore_etichetta.Visible = visible

        CalibEditors(indiceGruppo).Valore_input_diretto_separatore.Visible = visible
        CalibEditors(indiceGruppo).Valore_input_diretto.Visible = visible

    End Sub


    'codice estratto dal thread selection del combobox.
    Sub ApplyToolbarState(ByVal indiceGruppo As Integer)

        Dim ComboIndex_ObjectIndex As Integer = GridStates(indiceGruppo).indice_oggetto

        If GridStates(indiceGruppo).BPModificabileNelVettoreCorrente Then

            Dim m_scanfTableButton As ToolStripItem

            If Not IsInBpEditPhase(indiceGruppo) Then

                ' Entering the edit phase requires the displayed vector to match the default
                ' vector. Otherwise BUTTON04 is disabled and the sub returns with the phase and
                ' layout unchanged.
                If Not IsVectorSynchronized(indiceGruppo, ComboIndex_ObjectIndex) Then

                    m_scanfTableButton = CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON04")
                    SetItemDisableFromMenu(m_scanfTableButton)
                    Exit Sub

                End If

                SetBpEditPhase(indiceGruppo, True)
                SetCorrectionControlsVisible(indiceGruppo, False)
                m_scanfTableButton = CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON04")
                SetItemEnableFromMenu(m_scanfTableButton)

                ' Trimming buttons are activated only for the views currently shown. The
                ' activation runs before the same buttons are hidden just below, so activation
                ' does not depend on them being visible.
                If Is2dViewVisible(indiceGruppo) Then
                    'Devo abilitare il toolbar item per fare il trimming della tabella.
                    m_scanfTableButton = CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON11")
                    If myActivateToolbarElement(m_scanfTableButton) Then SetItemEnableCButtonClick(indiceGruppo, "BUTTON11")

                    m_scanfTableButton = CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON13")
                    If myActivateToolbarElement(m_scanfTableButton) Then SetItemEnableCButtonClick(indiceGruppo, "BUTTON13")

                    m_scanfTableButton = CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON12")
                    If myActivateToolbarElement(m_scanfTableButton) Then SetItemEnableCButtonClick(indiceGruppo, "BUTTON12")
                End If

                If Is3dViewVisible(indiceGruppo) Then
                    m_scanfTableButton = CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON14")
                    If myActivateToolbarElement(m_scanfTableButton) Then SetItemEnableCButtonClick(indiceGruppo, "BUTTON14")
                End If

                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON11"), False)
                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON13"), False)
                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON12"), False)
                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON14"), False)
                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON01"), False)
                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON02"), False)
                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON03"), False)
                ' Setting the first row height and first column width of Grid_layout to zero
                ' collapses that band while breakpoints are being edited. The leave branch does
                ' the same.
                CalibEditors(indiceGruppo).Grid_layout.RowStyles.Item(0).Height = 0.0F
                CalibEditors(indiceGruppo).Grid_layout.ColumnStyles.Item(0).Width = 0.0F
                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON26"), False)

                If BitValidFlags(indiceGruppo) Then
                    SetButton20Visibility(indiceGruppo, False)
                    HighlightFoundCell(indiceGruppo, ComboIndex_ObjectIndex)
                End If

                ' The editor context is applied first, then the selected breakpoint colour is
                ' reset and the cell selection cleared, so the edit phase starts with nothing
                ' selected.
                SetEditorControlContext(indiceGruppo, ComboIndex_ObjectIndex)
                CalibEditors(indiceGruppo).Grid_Filter.AzzeraColoreBpSelezionato(ComboIndex_ObjectIndex)
                ClearCellSelection(indiceGruppo)

            Else

                SetBpEditPhase(indiceGruppo, False)
                SetCorrectionControlsVisible(indiceGruppo, True)
                m_scanfTableButton = CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON04")
                SetItemDisableFromMenu(m_scanfTableButton)

                ' For a 3D object, the breakpoint label and text are cleared and the first row of
                ' LayOutVettore is collapsed. The refresh makes the new height take effect
                ' straight away.
                If CalibrationParams(indiceGruppo, ComboIndex_ObjectIndex).ThreeD_type Then
                    SetBp3dLabelAndText(indiceGruppo, True, "", "")
                    CalibEditors(indiceGruppo).LayOutVettore.RowStyles.Item(0).Height = 0.0F
                    CalibEditors(indiceGruppo).LayOutVettore.Refresh()
                End If

                ' The button 20 visibility changes only when animation is enabled for the group:
                ' shown for non-3D objects, hidden for 3D ones.
                If Not CalibrationParams(indiceGruppo, ComboIndex_ObjectIndex).ThreeD_type Then
                    If AnimationEnabled(indiceGruppo) Then
                        SetButton20Visibility(indiceGruppo, True)
                    End If
                Else
                    If AnimationEnabled(indiceGruppo) Then
                        SetButton20Visibility(indiceGruppo, False)
                    End If
                End If

                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON05"), False)
                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON06"), False)
                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON07"), False)
                CalibEditors(indiceGruppo).Grid_layout.RowStyles.Item(0).Height = 0.0F
                CalibEditors(indiceGruppo).Grid_layout.ColumnStyles.Item(0).Width = 0.0F
                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON26"), False)

                ' Objects of the threshold-alternative breakpoint type get no trim buttons, and
                ' BUTTON03 is left as it was. For other types, tipondim 1 shows BUTTON11, tipondim
                ' 2 shows BUTTON13, BUTTON12 and BUTTON14, and any other value shows none of them.
                Select Case CalibrationParams(indiceGruppo, ComboIndex_ObjectIndex).tipoBP
                    Case EnuBreakPointType.apply_bp_threshold_alternative

                    Case Else
                        Select Case CalibrationParams(indiceGruppo, ComboIndex_ObjectIndex).tipondim

                            Case 1
                                'abilita opzione trim table
                                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON11"), True)
                            Case 2
                                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON13"), True)
                                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON12"), True)
                                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON14"), True)
                        End Select
                        CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON03"), False)
                End Select

                ' Both BUTTON01 and BUTTON02 follow the group's read-only flag: hidden when it is
                ' set, shown when it is not.
                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON01"), Not GridStates(indiceGruppo).Base.ReadOnlyFlag)

                CalibEditors(indiceGruppo).SetToolbarItemVisibility(CalibEditors(indiceGruppo).ToolStripVettore.Items("BUTTON02"), Not GridStates(indiceGruppo).Base.ReadOnlyFlag)

                CalibEditors(indiceGruppo).Grid_Filter.AzzeraColoreBpSelezionato(ComboIndex_ObjectIndex)

                ' The current cell moves to the first visible secondary breakpoint (column) and
                ' first visible primary breakpoint (row) of the object.
                CalibEditors(indiceGruppo).Grid_Filter.SetCurrentCellCoordinates(ComboIndex_ObjectIndex, GetFirstBp2Visible(indiceGruppo, ComboIndex_ObjectIndex), GetFirstBp1Visible(indiceGruppo, ComboIndex_ObjectIndex))

            End If
        End If

        UpdateSplitterVisibility(indiceGruppo, ComboIndex_ObjectIndex)

    End Sub

    ''' <summary>
    ''' Returns True when every cell of the displayed vector equals the default vector, except the
    ''' origin cell (0,0). For example, Bp2Count 2 and Bp1Count 3 give 3×4 = 12 cells, and 11 are
    ''' compared. Object index 0 counts as synchronized. So does the case where the arrays are not
    ''' yet large enough, which only logs a debug message, because BPno0 starts True.
    ''' </summary>
    Function IsVectorSynchronized(ByVal index_gruppo As Integer, ByVal objidx As Integer) As Boolean

        Dim BPno0 As Boolean = True
        Dim i As Integer
        Dim j As Integer

        If objidx = 0 Then
            Return BPno0
        End If
        'verifica che il vettore default e delle breakpoint primaria e secondaria siano dimensionate con la dimensione giusta del vettore visualizzato

        If VectorDisplayService.UBound_vettore_default(1) >= index_gruppo And VectorDisplayService.UBound_vettore_visualizzato(1) >= index_gruppo And VectorDisplayService.UBound_vettore_default(2) >= CalibrationParams(index_gruppo, objidx).Bp2Count And _
         VectorDisplayService.UBound_vettore_default(3) >= CalibrationParams(index_gruppo, objidx).Bp1Count And VectorDisplayService.UBound_vettore_visualizzato(2) >= CalibrationParams(index_gruppo, objidx).Bp2Count And VectorDisplayService.UBound_vettore_visualizzato(3) >= CalibrationParams(index_gruppo, objidx).Bp1Count Then
            ' The outer loop runs over the Bp2 count and the inner loop over the Bp1 count,
            ' matching the bounds checked above on dimensions 2 and 3.
            For i = 0 To CalibrationParams(index_gruppo, objidx).Bp2Count
                For j = 0 To CalibrationParams(index_gruppo, objidx).Bp1Count
                    If i <> 0 Or j <> 0 Then
                        If VectorDisplayService.get_vettore_default(index_gruppo, i, j) = VectorDisplayService.get_vettore_visualizzato(index_gruppo, i, j) Then
                            BPno0 = True
                        Else
                            BPno0 = False
                            ' The first mismatch leaves the inner loop, and the check below then
                            ' leaves the outer loop, so the False result is kept.
                            Exit For

                        End If
                    End If
                Next j

                If Not BPno0 Then
                    Exit For
                End If
            Next i

        Else

            CalneZa.CommonModuleAC.SuperDebugPrint("dimensionamento non ancora eseguito")
        End If

        Return BPno0

    End Function

    ''' <summary>
    ''' AllowColumnReorder acts as a re-entry guard: a nested call while it is True returns at once,
    ''' and it is reset at the end. In the edit phase, the selection is cleared before the current
    ''' cell is read.
    ''' </summary>
    Sub RefreshFilterSelection(ByVal index_gruppo As Integer)
        If AllowColumnReorder Then Exit Sub
        AllowColumnReorder = True

        If IsInBpEditPhase(index_gruppo) Then ClearCellSelection(index_gruppo)

        Dim col_index As Integer
        Dim row_index As Integer

        'invalida la banda e sostituisce tutto
        CalibEditors(index_gruppo).Grid_Filter.GetCurrentCellBPsIndexes(col_index, row_index)

        'se stava alla riga zero (quella inferiore oppure in un punto non permesso devo rifare l'indirizzo della riga 0 
        If col_index = 0 Or row_index = 0 Then

            Dim descriptor_altered_index As Integer = GridStates(index_gruppo).indice_oggetto
            If descriptor_altered_index > 0 Then

                Call SetEditorControlContext(index_gruppo, descriptor_altered_index)

            End If

        End If

        AllowColumnReorder = False

    End Sub

    ''' <summary>
    ''' UpdateCorrectionValues runs whether or not only one cell is selected. The group index is
    ''' passed ByRef but is not changed here.
    ''' </summary>
    Sub UpdateSelectionView(ByRef indiceGruppo As Integer)
        If CalibEditors(indiceGruppo).Grid_Filter.GetOnlyOneSelected() Then
            UpdateCorrectionValues(indiceGruppo)
        Else
            UpdateCorrectionValues(indiceGruppo)
        End If
    End Sub

End Module

End Namespace
