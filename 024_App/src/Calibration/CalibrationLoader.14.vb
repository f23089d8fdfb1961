' Computes how many calibration tables of a given kind a device can edit, and drives loading,
' showing, writing and selecting calibration objects for the editor numbered nIndexECU. All
' per-editor state sits in AppContext.AppState collections (CalibEditors, GridStates,
' CalibrationParams) indexed by that same number, so these routines talk through shared state
' rather than return values. Table counts come from the "Devices" table of the device data set,
' and UpdateEditableTableCount stores them in the grid state. A device write is wrapped by
' SetSkipCommunicationCheck before it and ResetAndRefreshObject after it, which raise and then
' clear the data manager's skip flag. Tree selection uses a busy flag against re-entry and can
' mirror the selection to a reference calibration editor.
Imports CalneZa

Namespace Calibration
Partial Module CalibrationLoader

    ''' <summary>
    ''' TipoTabella chooses which columns of row Indice in the Devices table are read: 1 main, 2
    ''' learn, 3 setup. The result is the smaller of the editable and downloadable counts, so
    ''' editable 8 with downloadable 5 gives 5. Type 5 and any unlisted type give 0. Indice is used
    ''' directly as a DataRow index, so an out-of-range value throws.
    ''' </summary>
    Public Function NumeroTabelleEditabiliVirtualeCorrente(ByVal nIndexECU As Integer, ByVal TipoTabella As Integer, ByVal Indice As Integer) As Integer
        Dim NumeroTabelleEditabiliCorrente As Integer
        Select Case TipoTabella
            Case 1
                NumeroTabelleEditabiliCorrente = MathModule.MinOfInt(CInt(AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(Indice).Item("EditableMainCalibrationCount")), CInt(AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(Indice).Item("DownloadableMainCalibrationCount")))
                ' A zero descriptor count overrides the minimum. For example, editable 8,
                ' downloadable 5 and descriptors 0 returns 0.
                If CInt(AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(Indice).Item("MainCalibrationDescriptorsCount")) = 0 Then
                    NumeroTabelleEditabiliCorrente = 0
                End If
            Case 3
                NumeroTabelleEditabiliCorrente = MathModule.MinOfInt(CInt(AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(Indice).Item("EditableSetupCalibrationCount")), CInt(AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(Indice).Item("DownloadableSetupCalibrationCount")))
                If CInt(AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(Indice).Item("SetupCalibrationDescriptorsCount")) = 0 Then
                    NumeroTabelleEditabiliCorrente = 0
                End If
            Case 2
                NumeroTabelleEditabiliCorrente = MathModule.MinOfInt(CInt(AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(Indice).Item("EditableLearnCalibrationCount")), CInt(AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(Indice).Item("DownloadableLearnCalibrationCount")))
                If CInt(AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(Indice).Item("LearnCalibrationDescriptorsCount")) = 0 Then
                    NumeroTabelleEditabiliCorrente = 0
                End If
            Case 5
                NumeroTabelleEditabiliCorrente = 0
            Case Else
                NumeroTabelleEditabiliCorrente = 0
        End Select
        Return NumeroTabelleEditabiliCorrente
    End Function

    ''' <summary>
    ''' Unlike NumeroTabelleEditabiliVirtualeCorrente, this caps the editable count by the
    ''' descriptor count instead of the downloadable count, and it has no zero override. For
    ''' example, editable 8 with descriptors 3 gives 3, and descriptors 0 gives 0 through the
    ''' minimum itself. Type 5 falls into Case Else and gives 0.
    ''' </summary>
    Public Function GetCalibrationCountRaw(ByVal nIndexECU As Integer, ByVal TipoTabella As Integer, ByVal Indice As Integer) As Integer
        Dim NumeroTabelleEditabiliCorrente As Integer
        Select Case TipoTabella
            Case 1
                NumeroTabelleEditabiliCorrente = MathModule.MinOfInt(CInt(AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(Indice).Item("EditableMainCalibrationCount")), CInt(AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(Indice).Item("MainCalibrationDescriptorsCount")))
            Case 3
                NumeroTabelleEditabiliCorrente = MathModule.MinOfInt(CInt(AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(Indice).Item("EditableSetupCalibrationCount")), CInt(AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(Indice).Item("SetupCalibrationDescriptorsCount")))
            Case 2
                NumeroTabelleEditabiliCorrente = MathModule.MinOfInt(CInt(AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(Indice).Item("EditableLearnCalibrationCount")), CInt(AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(Indice).Item("LearnCalibrationDescriptorsCount")))
            Case Else
                NumeroTabelleEditabiliCorrente = 0
        End Select
        Return NumeroTabelleEditabiliCorrente
    End Function

    Public Sub UpdateEditableTableCount(ByVal nIndexECU As Integer, ByVal TipoTabella As Integer)
        Dim NumeroTabelleEditabiliCorrente As Integer

        ' The count is zeroed first, so the grid state already holds 0 if the lookup below throws.
        AppContext.AppState.GridStates(nIndexECU).Set_Numero_Tabelle_Editabili_online(0)
        ' An empty selected-device name means there is no Devices row to read, so the count stays
        ' 0.
        If AppContext.AppState.GridStates(nIndexECU).device_selezionato_nome = "" Then
            AppContext.AppState.GridStates(nIndexECU).Set_Numero_Tabelle_Editabili_online(0)
        Else
            ' device_selezionato_indiceDevice serves as the row index into the Devices table.
            NumeroTabelleEditabiliCorrente = NumeroTabelleEditabiliVirtualeCorrente(nIndexECU, TipoTabella, AppContext.AppState.GridStates(nIndexECU).device_selezionato_indiceDevice)
            AppContext.AppState.GridStates(nIndexECU).Set_Numero_Tabelle_Editabili_online(NumeroTabelleEditabiliCorrente)
        End If
    End Sub

    ''' <summary>
    ''' Visits every breakpoint position of the descriptor found at CalibrationParams(nIndexECU,
    ''' TipoTabella). Here TipoTabella is the object index of that lookup. Both loops include their
    ''' upper bounds Bp1Count and Bp2Count.
    ''' </summary>
    Public Sub ProcessBlockPoints(ByVal nIndexECU As Integer, ByVal TipoTabella As Integer)
        Dim IndexArray As Integer
        Dim PrimoDim As Double, SecondoDim As Double
        Dim soffsetCal_INT_PrimoDim As UInt64
        Dim soffsetCal_INT_SecondoDim As UInt64

        Dim oDescrittoreCorrente As OggettoDescrittoreClass
        Dim indiceasse1_interpolata As Integer
        Dim indiceasse2_interpolata As Integer

        oDescrittoreCorrente = AppContext.AppState.CalibrationParams(nIndexECU, TipoTabella)

        Dim AsseCondiviso_o_ArrayConAssiCondivisi As Integer
        AsseCondiviso_o_ArrayConAssiCondivisi = 0
        ' When the axis is shared, the array has shared axes, the axis is equispaced, or the
        ' breakpoints are virtual, the inner loop starts at 1 and skips axis-2 position 0.
        If (oDescrittoreCorrente.AsseCondiviso) Or (oDescrittoreCorrente.ArrayConAssiCondivisi) Or (oDescrittoreCorrente.Equispaziato) Or (oDescrittoreCorrente.BpVirtuali) Then
            AsseCondiviso_o_ArrayConAssiCondivisi = 1
        End If
        Dim Ndim1 As Integer
        Ndim1 = 0
        ' The outer loop skips axis-1 position 0 on the same conditions, and also when tipondim is
        ' 1.
        If (oDescrittoreCorrente.tipondim = 1) Or (oDescrittoreCorrente.AsseCondiviso) Or (oDescrittoreCorrente.ArrayConAssiCondivisi) Or (oDescrittoreCorrente.Equispaziato) Or (oDescrittoreCorrente.BpVirtuali) Then
            Ndim1 = 1
        End If

        For indiceasse1_interpolata = Ndim1 To AppContext.AppState.CalibrationParams(nIndexECU, TipoTabella).Bp1Count
            For indiceasse2_interpolata = AsseCondiviso_o_ArrayConAssiCondivisi To AppContext.AppState.CalibrationParams(nIndexECU, TipoTabella).Bp2Count
                ' Position (0,0) is never processed. With both starts at 0 the order is
                ' (0,1)…(0,Bp2Count), then (1,0), (1,1) and so on.
                If (indiceasse2_interpolata > 0) Or (indiceasse1_interpolata > 0) Then
                    ' ResolveValueSlot turns the axis pair into an array slot, and that slot is
                    ' passed to both the value lookup and the cell writer.
                    IndexArray = ResolveValueSlot(nIndexECU, TipoTabella, indiceasse2_interpolata, indiceasse1_interpolata)
                    ' PrimoDim and the other arguments are declared once outside the loops.
                    ' Whatever they hold after this call is what WriteRangeCell receives.
                    RecuperaValoreAttualeCategorie(nIndexECU, TipoTabella, indiceasse2_interpolata, indiceasse1_interpolata, IndexArray, PrimoDim, SecondoDim, soffsetCal_INT_PrimoDim, soffsetCal_INT_SecondoDim)
                    ' Cells and tooltips are written only when the editor's vector flag is set.
                    ' Otherwise the loop only resolves and retrieves values.
                    If IsVectorFlagSet(nIndexECU) Then
                        WriteRangeCell(nIndexECU, indiceasse2_interpolata, indiceasse1_interpolata, PrimoDim, TipoTabella, IndexArray)
                        UpdateCellTooltip(nIndexECU, indiceasse2_interpolata, indiceasse1_interpolata, IndexArray)
                    End If
                End If
            Next
        Next
        oDescrittoreCorrente = Nothing
    End Sub

    ''' <summary>
    ''' Reloads the object held in GridStates.indice_oggetto into the vector display data manager.
    ''' Index 0 means no object is selected, and the routine returns before touching the grid.
    ''' </summary>
    Public Sub LoadCalibrationData(ByVal nIndexECU As Integer)
        Dim IndiceOggetto As Integer = AppContext.AppState.GridStates(nIndexECU).indice_oggetto
        If IndiceOggetto = 0 Then Exit Sub

        Dim oDescrittoreCorrente As OggettoDescrittoreClass = Nothing
        Dim nRighe As Integer, nColonne As Integer
        Dim dMin1 As Double, dMax1 As Double, dMin2 As Double, dMax2 As Double, dMinZ As Double, dMaxZ As Double
        Dim sUnita1 As String = ""
        Dim sUnita2 As String = ""
        Dim sUnitaZ As String = ""
        Dim IndiciBP As New List(Of EvneZa.GridBPsIndexes)
        Dim dFattore1 As Double, dFattore2 As Double
        Dim sNome1 As String = ""
        Dim sNome2 As String = ""
        Dim sNomeZ As String = ""
        Dim ValoriBp1 As Double() = New Double() {}
        Dim sFormato1 As String = ""
        Dim sFormato2 As String = ""
        Dim sFormatoZ As String = ""
        Dim ValoriBp2 As Double() = New Double() {}

        ' The grid is cleared before the lookup, so when TryGetArrayData returns False the grid
        ' stays empty.
        CalibrationGrid.CalibrationGridCommands.ClearGridState(nIndexECU)
        ' Of the many outputs filled by TryGetArrayData, only oDescrittoreCorrente is used below.
        If CalibrationGrid.CalibrationGridCommands.TryGetArrayData(nIndexECU, IndiceOggetto, oDescrittoreCorrente, -1, -1, nRighe, nColonne, dMin1, dMax1, dMin2, dMax2, dMinZ, dMaxZ, sUnita1, sUnita2, sUnitaZ, IndiciBP, dFattore1, dFattore2, sNome1, sNome2, sNomeZ, ValoriBp1, sFormato1, sFormato2, sFormatoZ, ValoriBp2) Then
            ' selchange_proibito stays raised while the data manager is reinitialised and the grid
            ' refreshed, and it is lowered at the end.
            AppContext.AppState.GridStates(nIndexECU).selchange_proibito = True
            Dim bOnline As Boolean = AppContext.AppState.GetOnlineState(nIndexECU)
            ' The data manager gets the descriptor's Bp2Count and Bp1Count, the first visible
            ' breakpoints, and the LSBMSB setting of the device entry keyed by the grid's device
            ' name.
            AppConstants.VectorDisplayHost.DataManager.InizializzaDati(nIndexECU, AppContext.AppState.GridStates(nIndexECU).Base, AppContext.AppState.GridStates(nIndexECU).StepChangedBufferInfo, AppContext.AppState.CalibEditors(nIndexECU).servernodeslist(0).ECTCommObj, AppContext.AppState.CalibEditors(nIndexECU).CalibECTDevicesXMLClassObj, AppContext.AppState.CalibEditors(nIndexECU), oDescrittoreCorrente, AppConstants.VectorDisplayHost.MessagesTable, AppConstants.VectorDisplayHost.LanguageId, AppContext.AppState.AppTitle, AppContext.AppState.SessionData, AppConstants.VectorDisplayHost.VectorDisplayService, AppContext.AppState.ModifiedBuffer, bOnline, AppContext.AppState.CalibEditors(nIndexECU).servernodeslist(0).ECTCommObj.DevIDVAR(AppContext.AppState.GridStates(nIndexECU).Base.Devicename).LSBMSB, ByteOffsetLow, ByteOffsetHigh, GetFirstBp2Visible(nIndexECU, IndiceOggetto), GetFirstBp1Visible(nIndexECU, IndiceOggetto), oDescrittoreCorrente.Bp2Count, oDescrittoreCorrente.Bp1Count, AppContext.AppState.GridStates(nIndexECU).BPModificabileNelVettoreCorrente, ByteOffsetSetup, AppContext.AppState.GridStates(nIndexECU).SessionDataLocalCopy)
            ' Pending array edits are cancelled first, and modified data is then recovered from
            ' ModifiedBuffer using the same online state.
            AppConstants.VectorDisplayHost.DataManager.annulla_modifiche_ARRAY()
            AppConstants.VectorDisplayHost.DataManager.RecuperaDatiModificati(AppConstants.VectorDisplayHost.VectorDisplayService, AppContext.AppState.ModifiedBuffer, bOnline, AppContext.AppState.GridStates(nIndexECU).StepChangedBufferInfo)
            CalibrationGrid.CalibrationGridCommands.RefreshArrayGrid(nIndexECU, IndiceOggetto, True)
            CalibrationCleanup.DeviceHelper.RefreshDevice(AppContext.AppState.CalibEditors(nIndexECU))
            AppContext.AppState.GridStates(nIndexECU).selchange_proibito = False
        End If
    End Sub

    ''' <summary>
    ''' Turns off the object tree and shows a wait cursor while modified array parts are written to
    ''' the device. The tree's earlier Enabled state is restored at the end.
    ''' </summary>
    Public Sub WriteCalibrationData(ByVal frm As Form, ByVal nIndexECU As Integer, ByVal IndiceOggetto As Integer)
        Dim EnableAdaptativeFlag As Boolean = MainApp.AppShell.MainWindowHolder.frmMDI.GetObjectsTree().Enabled
        MainApp.AppShell.MainWindowHolder.frmMDI.GetObjectsTree().Enabled = False
        SetSkipCommunicationCheck(nIndexECU)
        Dim OldCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        ' Partial writing needs both TabelType 1 and the EnablePartialWrite setting. VB's And
        ' evaluates both operands.
        Dim ScriviSoloModifiche As Boolean = AppContext.AppState.GridStates(nIndexECU).Base.TabelType = 1 And AppConfig.AppConfiguration.EnablePartialWrite
        Dim result As Boolean = AppConstants.VectorDisplayHost.DataManager.SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_CORE(frm, ScriviSoloModifiche)
        Cursor.Current = OldCursor
        ' On failure, message 34 from the messages table is shown with DD_ByteUpdateDelay as its
        ' parameter. Str adds a leading space to non-negative numbers.
        If Not result Then
            Dim Parametri As String() = New String() {Str(AppContext.AppState.GridStates(nIndexECU).Base.DD_ByteUpdateDelay)}
            Dim Risposta As MsgBoxResult = MessageModule.MessageBoxHelper.ShowMessage(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.MessagesTable, AppConstants.VectorDisplayHost.LanguageId, AppContext.AppState.AppTitle, MsgBoxStyle.OkOnly, 34, Parametri)
        End If
        ' This runs whether or not the write succeeded. It clears the skip flag set above and
        ' refreshes the checksum display.
        ResetAndRefreshObject(nIndexECU, IndiceOggetto)
        MainApp.AppShell.MainWindowHolder.frmMDI.GetObjectsTree().Enabled = EnableAdaptativeFlag
    End Sub

    ''' <summary>
    ''' Raises the data manager's skip flag and captures memo data before a write.
    ''' ResetAndRefreshObject undoes the flag afterwards.
    ''' </summary>
    Public Sub SetSkipCommunicationCheck(ByVal nIndexECU As Integer)
        AppConstants.VectorDisplayHost.DataManager.SkipCommunicationCheck = True
        CaptureMemoData(nIndexECU)
    End Sub

    ''' <summary>
    ''' Clears the skip flag, loads checksum values into a freshly created descriptor, and shows
    ''' them in the checksum label. result is never assigned, so the return value is False.
    ''' </summary>
    Public Function ResetAndRefreshObject(ByVal nIndexECU As Integer, ByVal IndiceOggetto As Integer) As Boolean
        AppConstants.VectorDisplayHost.DataManager.SkipCommunicationCheck = False
        Dim result As Boolean
        Dim ValoreChecksum As Integer, ValoreCalcolato As Integer
        Dim oDescrittoreCorrente As New OggettoDescrittoreClass
        LoadChecksumValues(nIndexECU, oDescrittoreCorrente, ValoreChecksum, ValoreCalcolato, False)
        ShowChecksumLabel(nIndexECU, oDescrittoreCorrente, ValoreChecksum, ValoreCalcolato)
        Return result
    End Function

    Public Sub HandleTreeSelectionChanged(ByVal nIndexECU As Integer, ByVal bEditValues As Boolean, ByVal bEditOthers As Boolean)
        ' Proceeds only with exactly one selected tree node of NodeType 0 whose ObjectIndex is
        ' non-zero.
        If AppContext.AppState.CalibEditors(nIndexECU).ElencoGruppiEOggettiTreeDEV.SelectedNode Is Nothing Then Exit Sub
        If Not (AppContext.AppState.CalibEditors(nIndexECU).ElencoGruppiEOggettiTreeDEV.SelectedNodes.Count = 1) Then Exit Sub
        If CType(AppContext.AppState.CalibEditors(nIndexECU).ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, DataReaders.MemoryBlockReader.NodeTag).NodeType <> 0 Then Exit Sub
        Dim IndiceOggetto As Integer
        IndiceOggetto = CType(AppContext.AppState.CalibEditors(nIndexECU).ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, DataReaders.MemoryBlockReader.NodeTag).ObjectIndex
        If IndiceOggetto = 0 Then Exit Sub
        ' Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso acts as a re-entry guard. A
        ' nested selection change while it is True returns at once, and it is reset at the end of
        ' the routine.
        If AppContext.AppState.CalibEditors(nIndexECU).Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso Then Exit Sub
        AppContext.AppState.CalibEditors(nIndexECU).Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso = True
        ' The selected index is recorded before dispatch, so later handlers see this object as the
        ' last one selected.
        AppContext.AppState.GridStates(nIndexECU).indice_ultimo_oggetto_selezionato = IndiceOggetto
        Select Case AppContext.AppState.CalibrationParams(nIndexECU, IndiceOggetto).tipo
            ' These tipo values take the value-editing path, and it needs bEditValues and a grid
            ' that is not read-only. All other tipo values go through bEditOthers.
            Case 1, 6, 9, 12 To 20, 22 To 30
                If bEditValues Then
                    If Not AppContext.AppState.GridStates(nIndexECU).Base.ReadOnlyFlag Then
                        ' When the vector flag is set, the array calibration view is switched off
                        ' and the toolbar visibility refreshed before the cell is entered.
                        If IsVectorFlagSet(nIndexECU) Then
                            SetArrayCalibrationView(nIndexECU, False)
                            UpdateToolbarVisibility()
                        End If
                        SyncReferenceSelectedIndex(nIndexECU)
                        HandleCellEnter(nIndexECU, AppContext.AppState.CalibEditors(nIndexECU).ElencoGruppiEOggettiTreeDEV.SelectedNode, False)
                    End If
                End If
            Case Else
                If bEditOthers Then
                    ' Dentro_Grid_EnterCell stops a new cell entry while grid cell entry is
                    ' already in progress.
                    If Not AppContext.AppState.GridStates(nIndexECU).Dentro_Grid_EnterCell Then
                        SyncReferenceSelectedIndex(nIndexECU)
                        HandleCellEnter(nIndexECU, AppContext.AppState.CalibEditors(nIndexECU).ElencoGruppiEOggettiTreeDEV.SelectedNode, False)
                    End If
                End If
        End Select
        AppContext.AppState.CalibEditors(nIndexECU).Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso = False
    End Sub

    ''' <summary>
    ''' The splitter and edit options end up visible only when the axis is not shared, tipo is in
    ''' the listed ranges, and no breakpoint edit phase is active. For example, tipo 61 shows them
    ''' and tipo 66 hides them.
    ''' </summary>
    Public Sub UpdateSplitterVisibility(ByVal nIndexECU As Integer, ByVal IndiceOggetto As Integer)
        CType(AppContext.AppState.CalibEditors(nIndexECU).GridExpandableSplitter, Control).Visible = False
        CType(AppContext.AppState.CalibEditors(nIndexECU).EditOptions, Control).Visible = False
        If AppContext.AppState.CalibrationParams(nIndexECU, IndiceOggetto).AsseCondiviso Then
            CType(AppContext.AppState.CalibEditors(nIndexECU).GridExpandableSplitter, Control).Visible = False
            CType(AppContext.AppState.CalibEditors(nIndexECU).EditOptions, Control).Visible = False
        Else
            Select Case AppContext.AppState.CalibrationParams(nIndexECU, IndiceOggetto).tipo
                Case 2 To 5, 7, 8, 60 To 65, 67, 68, 72 To 75
                    If IsInBpEditPhase(nIndexECU) Then
                        CType(AppContext.AppState.CalibEditors(nIndexECU).GridExpandableSplitter, Control).Visible = False
                        CType(AppContext.AppState.CalibEditors(nIndexECU).EditOptions, Control).Visible = False
                    Else
                        CType(AppContext.AppState.CalibEditors(nIndexECU).GridExpandableSplitter, Control).Visible = True
                        CType(AppContext.AppState.CalibEditors(nIndexECU).EditOptions, Control).Visible = True
                        ' UpdateEditOptionsVisibility runs only after EditOptions has been made
                        ' visible.
                        UpdateEditOptionsVisibility(nIndexECU)
                    End If
                Case Else
                    CType(AppContext.AppState.CalibEditors(nIndexECU).GridExpandableSplitter, Control).Visible = False
                    CType(AppContext.AppState.CalibEditors(nIndexECU).EditOptions, Control).Visible = False
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Applies only to an editor that is not itself a reference calibration but has one loaded. The
    ''' same tree object is then selected and entered in the editor at ReferenceCalibrationIndex.
    ''' </summary>
    Public Sub SyncReferenceSelectedIndex(ByVal nIndexECU As Integer)
        If Not AppContext.AppState.GridStates(nIndexECU).ReferenceCalibrationType Then
            If AppContext.AppState.GridStates(nIndexECU).ReferenceCalibrationLoaded Then
                Dim IndiceOggetto As Integer
                IndiceOggetto = CType(AppContext.AppState.CalibEditors(nIndexECU).ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, DataReaders.MemoryBlockReader.NodeTag).ObjectIndex
                ' Non-positive object indices are ignored, so group nodes do not change the
                ' reference editor.
                If IndiceOggetto > 0 Then
                    AppContext.AppState.GridStates(AppContext.AppState.GridStates(nIndexECU).ReferenceCalibrationIndex).indice_ultimo_oggetto_selezionato = IndiceOggetto
                    HandleCellEnter(AppContext.AppState.GridStates(nIndexECU).ReferenceCalibrationIndex, AppContext.AppState.CalibEditors(nIndexECU).ElencoGruppiEOggettiTreeDEV.SelectedNode, False)
                End If
            End If
        End If
    End Sub

End Module
End Namespace
