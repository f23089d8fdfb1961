Imports CalneZa

Namespace Calibration
Partial Module CalibrationLoader

    Public BitValidFlags() As Boolean
    Public WordValidFlags() As Boolean

    Public Sub SetGridVisible(ByVal indice_form As Integer, ByVal valore As Boolean)
        'VIEW GRID VISIBILITY
        If valore Then
            AppContext.AppState.CalibEditors(indice_form).Grid_Filter.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            AppContext.AppState.CalibEditors(indice_form).Grid_Filter.Visible = valore
            AppContext.AppState.CalibEditors(indice_form).Grid_Filter.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
            AppContext.AppState.CalibEditors(indice_form).modificamenu_separator.Visible = AppContext.AppState.GridStates(indice_form).FormLoaded And AppContext.AppState.GridStates(indice_form).CalibrazioneCaricata And Not (AppContext.AppState.GridStates(indice_form).BPsInFaseEditazione) And Not (AppContext.AppState.CalibEditors(indice_form).MainVarSplit.Panel2Collapsed)
            AppContext.AppState.CalibEditors(indice_form).modificamenu.Visible = AppContext.AppState.GridStates(indice_form).FormLoaded And AppContext.AppState.GridStates(indice_form).CalibrazioneCaricata And Not (AppContext.AppState.GridStates(indice_form).BPsInFaseEditazione) And Not (AppContext.AppState.CalibEditors(indice_form).MainVarSplit.Panel2Collapsed)
        Else
            AppContext.AppState.CalibEditors(indice_form).Grid_Filter.Visible = valore
            AppContext.AppState.CalibEditors(indice_form).Grid_Filter.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            AppContext.AppState.CalibEditors(indice_form).modificamenu_separator.Visible = False
            AppContext.AppState.CalibEditors(indice_form).modificamenu.Visible = False
        End If
        AppContext.AppState.GridStates(indice_form).VisualizzazioneGrid = valore
    End Sub

    Public Function IsGridVisible(ByVal indice_form As Integer) As Boolean
        Return AppContext.AppState.GridStates(indice_form).VisualizzazioneGrid
    End Function

    Public Sub UpdateToolbarVisibility(ByVal indice_form As Integer, ByVal id_grid As Integer)

        AppContext.AppState.CalibEditors(indice_form).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(indice_form).ToolStripVettore.Items.Item("BUTTON01"), Not (AppContext.AppState.GridStates(indice_form).Base.ReadOnlyFlag) And Not (AppContext.AppState.CalibrationParams(indice_form, id_grid).AsseCondiviso))
        AppContext.AppState.CalibEditors(indice_form).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(indice_form).ToolStripVettore.Items.Item("BUTTON02"), Not (AppContext.AppState.GridStates(indice_form).Base.ReadOnlyFlag) And Not (AppContext.AppState.CalibrationParams(indice_form, id_grid).AsseCondiviso))
        AppContext.AppState.CalibEditors(indice_form).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(indice_form).ToolStripVettore.Items.Item("BUTTON23"), AppContext.AppState.GridStates(indice_form).Base.TabelType = 1)
    End Sub

    Public Sub SetButton20Visibility(ByVal indice_form As Integer, ByVal valore As Boolean)
        BitValidFlags(indice_form) = valore
        Dim valore_calcolato As Boolean = valore
        If (AppContext.AppState.GridStates(indice_form).Base.TabelType = 0) And Not (AppContext.AppState.OnlineReadEnabled) Then
            valore_calcolato = False
        End If
        AppContext.AppState.CalibEditors(indice_form).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(indice_form).ToolStripVettore.Items.Item("BUTTON20"), valore_calcolato)
        AppContext.AppState.CalibEditors(indice_form).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(indice_form).ToolStripVettore.Items.Item("BUTTON201"), valore_calcolato)
    End Sub

    Public Sub ApplyButton20State(ByVal indice_form As Integer, ByVal valore As Boolean)
        WordValidFlags(indice_form) = valore
        If valore Then
            Call ToolStripHelper.ToolbarItemHelper.CheckButton(AppContext.AppState.CalibEditors(indice_form).ToolStripVettore.Items.Item("BUTTON20"))
        Else
            Call ToolStripHelper.ToolbarItemHelper.UncheckButton(AppContext.AppState.CalibEditors(indice_form).ToolStripVettore.Items.Item("BUTTON20"))
        End If
    End Sub

    Public Function ToByte(ByVal int_value As Int32) As Byte
        Return CByte(int_value)
    End Function

    Public Function VerifyDeviceBytes(ByVal indice_form As Integer, _
       ByVal Address_in_bytes_1based As ULong, ByVal byte_inizio_oggetto As Integer, _
       ByVal num_bytes_lunghezza_area_memoria As Integer, ByVal bytes_nvramVAR_inverted_1based() As Byte _
       , ByRef bytes_nvramVAR_1based() As Byte) As Boolean

        Dim dimensione_pacchetto As Integer
        ReDim bytes_nvramVAR_1based(num_bytes_lunghezza_area_memoria)
        If AppContext.AppState.GridStates(indice_form).Base.num_bytes_tabella > 4096 Then
            dimensione_pacchetto = num_bytes_lunghezza_area_memoria
        Else
            dimensione_pacchetto = 128
        End If
        Dim ReadCorrectly As Boolean = DownloadInChunks(indice_form, AppContext.AppState.GridStates(indice_form).Base.Devicename,
               Address_in_bytes_1based, num_bytes_lunghezza_area_memoria, dimensione_pacchetto, True, bytes_nvramVAR_1based)
        If Not ReadCorrectly Then
            AppContext.AppState.CalibEditors(indice_form).servernodeslist(0).ECTCommObj.MessaggioProblemaComunicazione(AppContext.AppState.GridStates(indice_form).Base.Devicename,
                                AppConstants.VectorDisplayHost.MenuDatabase, AppContext.AppState.SelectedLanguage,
                                EvneZa.VoceDiDatabaseMenu(AppConstants.VectorDisplayHost.MenuDatabase, "CommunicationErrorMessages",
                                "DETAILED_ERROR_CalibrationVariable",
                                AppContext.AppState.MenuLanguageColumn, Nothing), False)
            Return False
        End If
        Dim CorrispondentEqual As Boolean = True
        Dim i As Integer
        For i = 1 To num_bytes_lunghezza_area_memoria Step 1
            If Not (bytes_nvramVAR_1based(i) = bytes_nvramVAR_inverted_1based(i)) Then
                CorrispondentEqual = False
                Exit For
            End If
        Next i
        Return CorrispondentEqual
    End Function

    Public Sub SyncDeviceBytes(ByVal indice_form As Integer, ByVal Address_in_bytes_1based As ULong, ByVal byte_inizio_oggetto As Integer, _
           ByVal num_bytes_lunghezza_area_memoria As Integer, ByRef bytes_nvramVAR_1based() As Byte)

        ReDim bytes_nvramVAR_1based(num_bytes_lunghezza_area_memoria)
        Dim dimensione_pacchetto As Integer
        If AppContext.AppState.GridStates(indice_form).Base.num_bytes_tabella > 4096 Then
            dimensione_pacchetto = num_bytes_lunghezza_area_memoria
        Else
            dimensione_pacchetto = 128
        End If
        Dim ReadCorrectly As Boolean = DownloadInChunks(indice_form, AppContext.AppState.GridStates(indice_form).Base.Devicename, _
               Address_in_bytes_1based, num_bytes_lunghezza_area_memoria, dimensione_pacchetto, True, bytes_nvramVAR_1based)
        If Not ReadCorrectly Then Exit Sub

        Dim CorrispondentEqual As Boolean = True
        Dim i As Integer
        For i = 1 To num_bytes_lunghezza_area_memoria Step 1
            If Not (AppContext.AppState.CalibrationBytes(indice_form, byte_inizio_oggetto + i - 1) = bytes_nvramVAR_1based(i)) Then
                AppContext.AppState.CalibrationBytes(indice_form, byte_inizio_oggetto + i - 1) = bytes_nvramVAR_1based(i)
                AppContext.AppState.SetCalibrationModified(indice_form, True)
            End If
        Next i
    End Sub

    Public Function EnsureVariableDownloaded(ByVal indice_form As Integer, ByVal id_grid As Integer) As Boolean
        Dim VarOggettoDescrittore As OggettoDescrittoreClass = AppContext.AppState.CalibrationParams(indice_form, id_grid)
        If (AppContext.AppState.GridStates(indice_form).Base.TabelType = 1) And Not (VarOggettoDescrittore.GiaLetto) Then
            'BEGIN UPFRONT DOWNLOAD
            If DownloadTableRange(indice_form, VarOggettoDescrittore.byte_inizio.QByte, VarOggettoDescrittore.byte_inizio.QByte + VarOggettoDescrittore.lunghezza_in_bytes.QByte - 1,
                         AppContext.AppState.GridStates(indice_form).Base.MaxDownloadBuffer) Then
                VarOggettoDescrittore.GiaLetto = True
                EnsureVariableDownloaded = True
            Else
                AppContext.AppState.CalibEditors(indice_form).servernodeslist(0).ECTCommObj.MessaggioProblemaComunicazione(AppContext.AppState.GridStates(indice_form).Base.Devicename,
                                    AppConstants.VectorDisplayHost.MenuDatabase, AppContext.AppState.SelectedLanguage,
                                    EvneZa.VoceDiDatabaseMenu(AppConstants.VectorDisplayHost.MenuDatabase, "CommunicationErrorMessages",
                                    "DETAILED_ERROR_CalibrationVariable",
                                    AppContext.AppState.MenuLanguageColumn, Nothing), False)
                EnsureVariableDownloaded = False
            End If
        Else
            EnsureVariableDownloaded = True
        End If
        VarOggettoDescrittore = Nothing
    End Function

    Public Sub ClearMemoData(ByVal indice_form As Integer)
        AppContext.AppState.CalibEditors(indice_form).MemoDatiPrimaDellaConferma = New Integer(0, 0) {}
        AppContext.AppState.CalibEditors(indice_form).MemoDatiPrimaDellaConfermaValidi = False

    End Sub

    Public Sub CaptureMemoData(ByVal indice_form As Integer)
        AppContext.AppState.CalibEditors(indice_form).MemoDatiPrimaDellaConferma = New Integer(AppConstants.VectorDisplayHost.VectorDisplayService.UBound_vettore_default(2),
                    AppConstants.VectorDisplayHost.VectorDisplayService.UBound_vettore_default(3)) {}
        Dim i_bp1 As Integer
        For i_bp1 = 0 To AppConstants.VectorDisplayHost.VectorDisplayService.UBound_vettore_default(2) Step 1
            Dim i_bp2 As Integer
            For i_bp2 = 0 To AppConstants.VectorDisplayHost.VectorDisplayService.UBound_vettore_default(3) Step 1
                If (i_bp1 > 0 Or i_bp2 > 0) Then
                    AppContext.AppState.CalibEditors(indice_form).MemoDatiPrimaDellaConferma(i_bp1, i_bp2) = AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_default(indice_form, i_bp1, i_bp2)
                End If
            Next i_bp2
        Next i_bp1
        AppContext.AppState.CalibEditors(indice_form).MemoDatiPrimaDellaConfermaValidi = True
    End Sub

    Public Sub RestoreMemoData(ByVal indice_form As Integer)
        Dim id_grid As Integer = AppContext.AppState.GridStates(indice_form).indice_oggetto
        If id_grid = 0 Then Exit Sub

        If AppContext.AppState.CalibEditors(indice_form).MemoDatiPrimaDellaConfermaValidi Then
            Call CalibrationGrid.CalibrationGridCommands.WriteGridToVector(indice_form)  ' scrive i valori sul vettore prima di aggiornare la tabella alla riga corrispondente
            AppContext.AppState.GridStates(indice_form).MEMO_indice_oggetto_modificato = id_grid
            AppContext.AppState.GridStates(indice_form).selchange_proibito = True
            If AppContext.AppState.CalibrationParams(indice_form, id_grid).tipondim = 1 Then
                Dim indice_i_min_vettore_bp1 As Integer = 0
                Select Case AppContext.AppState.CalibrationParams(indice_form, id_grid).tipo
                    Case 60, 61, 72, 74
                        indice_i_min_vettore_bp1 = 1
                    Case Else
                        indice_i_min_vettore_bp1 = 0
                End Select
                Dim i_bp2 As Integer
                For i_bp2 = 1 To AppContext.AppState.CalibrationParams(indice_form, id_grid).Bp2Count Step 1
                    Dim i_bp1 As Integer
                    For i_bp1 = indice_i_min_vettore_bp1 To AppContext.AppState.CalibrationParams(indice_form, id_grid).Bp1Count Step 1
                        If (i_bp2 > 0 Or i_bp1 > 0) Then
                            AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(indice_form, i_bp2, i_bp1,
                                                AppContext.AppState.CalibEditors(indice_form).MemoDatiPrimaDellaConferma(i_bp2, i_bp1))
                        End If
                    Next i_bp1
                Next i_bp2
            Else
                Dim indice_i_min_vettore_bp2 As Integer = 0
                Dim indice_i_min_vettore_bp1 As Integer = 0
                Select Case AppContext.AppState.CalibrationParams(indice_form, id_grid).tipo
                    Case 73, 75
                        indice_i_min_vettore_bp2 = 1
                        indice_i_min_vettore_bp1 = 1
                    Case Else
                        indice_i_min_vettore_bp2 = 0
                        indice_i_min_vettore_bp1 = 0
                End Select
                Dim i_bp2 As Integer
                For i_bp2 = indice_i_min_vettore_bp2 To AppContext.AppState.CalibrationParams(indice_form, id_grid).Bp2Count Step 1
                    Dim i_bp1 As Integer
                    For i_bp1 = indice_i_min_vettore_bp1 To AppContext.AppState.CalibrationParams(indice_form, id_grid).Bp1Count Step 1
                        If (i_bp2 > 0 Or i_bp1 > 0) Then
                            AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(indice_form, i_bp2, i_bp1,
                                                AppContext.AppState.CalibEditors(indice_form).MemoDatiPrimaDellaConferma(i_bp2, i_bp1))
                        End If
                    Next i_bp1
                Next i_bp2
            End If

            Call CalibrationGrid.CalibrationGridCommands.RefreshGrid(indice_form, id_grid, True)
        End If
    End Sub

    Public Sub LoadCalibrationData(ByVal indice_form As Integer, ByRef DatasetPerOpenConas As System.Data.DataSet)
        Dim IsEncrypted As Boolean = False
        Dim IsPP As Boolean = False
        AppContext.AppState.CalibEditors(indice_form).CalibECTDevicesXMLClassObj.GetDeviceIsEncrypted(AppContext.AppState.GridStates(indice_form).device_selezionato_indiceDevice, IsEncrypted, IsPP)

        Dim new_dev As String = ""
        CanDeviceMap.CanDeviceSetup.ConfigureCanDevice(indice_form, DatasetPerOpenConas, IsEncrypted, new_dev, AppContext.AppState.GridStates(indice_form).device_selezionato_indiceDevice)

        AppContext.AppState.GridStates(indice_form).Base.Devicename = new_dev

        AppContext.AppState.GridStates(indice_form).Base.CurrentDeviceIsEncrypted = IsEncrypted
        AppContext.AppState.GridStates(indice_form).Base.CurrentDeviceIsPP = IsPP

        Dim OraficChangeActualFlag As String
        OraficChangeActualFlag = AppContext.AppState.CalibEditors(indice_form).servernodeslist(0).ECTCommObj.ContenutoCampoGetPassSt(DatasetPerOpenConas)

        AppContext.AppState.GridStates(indice_form).Base.ContenutoCampoPerAperturaMappa = OraficChangeActualFlag
        AppContext.AppState.GridStates(indice_form).Base.ElfOriented = AppContext.AppState.CalibEditors(indice_form).servernodeslist(0).ECTCommObj.DevIDVAR(new_dev).ElfOriented
        Dim MemoryMapTable As System.Data.DataTable
        MemoryMapTable = DatasetPerOpenConas.Tables("MemoryMap")

        Dim CalibDataRows() As System.Data.DataRow
        CalibDataRows = DatasetPerOpenConas.Tables("MemoryMap").Select("CalibrationType=" & Str(AppContext.AppState.GridStates(indice_form).requested_Calibration_Type), "Counter ASC")
        Dim CalibDownloadRows() As System.Data.DataRow
        ReDim CalibDownloadRows(-1)
        Dim CalibUploadRows() As System.Data.DataRow
        ReDim CalibUploadRows(-1)
        Dim CalibEditableVariablesRows() As System.Data.DataRow
        ReDim CalibEditableVariablesRows(-1)
        Dim CalibExportableRows() As System.Data.DataRow
        ReDim CalibExportableRows(-1)

        Call AppContext.AppState.CalibEditors(indice_form).CalibECTDevicesXMLClassObj.ricavaInsiemi_download_upload_editable_exportable(CalibDataRows,
            AppContext.AppState.GridStates(indice_form).requested_Calibration_Type, CalibDownloadRows, CalibUploadRows,
            CalibEditableVariablesRows, CalibExportableRows)

        Dim ReadOnlyByDB As Boolean
        If CalibEditableVariablesRows.Length > 0 Then
            AppContext.AppState.GridStates(indice_form).Base.DD_PageSize = AppContext.AppState.CalibEditors(indice_form).servernodeslist(0).ECTCommObj.PageSizeFromOpenedDatabase(CalibEditableVariablesRows(0), "", ReadOnlyByDB)
            AppContext.AppState.GridStates(indice_form).Base.PausaFlag = ReadOnlyByDB
        End If

        If (CalibEditableVariablesRows.Length >= AppContext.AppState.GridStates(indice_form).Base.Calibration1BasedIndex) And (AppContext.AppState.GridStates(indice_form).Base.Calibration1BasedIndex > 0) Then
            AppContext.AppState.GridStates(indice_form).Base.DD_ByteUpdateDelay = AppContext.AppState.CalibEditors(indice_form).servernodeslist(0).ECTCommObj.ByteUpdateDelayFromOpenedDatabase(CalibEditableVariablesRows(AppContext.AppState.GridStates(indice_form).Base.Calibration1BasedIndex - 1), "")
            AppContext.AppState.GridStates(indice_form).Base.MaxDownloadBuffer = CalibEditableVariablesRows(AppContext.AppState.GridStates(indice_form).Base.Calibration1BasedIndex - 1)("MaxDownloadBuffer")
            If (CalibEditableVariablesRows(AppContext.AppState.GridStates(indice_form).Base.Calibration1BasedIndex - 1)).Table.Columns.Contains("ReadOnly") Then
                AppContext.AppState.GridStates(indice_form).Base.ReadOnlyFlag = CalibEditableVariablesRows(AppContext.AppState.GridStates(indice_form).Base.Calibration1BasedIndex - 1)("ReadOnly")
            Else
                AppContext.AppState.GridStates(indice_form).Base.ReadOnlyFlag = False
            End If
        End If

        Dim iDes As Integer
        For iDes = 1 To CalibEditableVariablesRows.Length Step 1
            If Not (AppContext.AppState.GridStates(indice_form).CalibrationDescription1Based.Length > iDes) Then
                ReDim Preserve AppContext.AppState.GridStates(indice_form).CalibrationDescription1Based(iDes + 1)
            End If
            If (DatasetPerOpenConas.Tables("MemoryMap").Columns.Contains("DescL" & Trim(Str(AppContext.AppState.SelectedLanguage))) = True) Then
                AppContext.AppState.GridStates(indice_form).CalibrationDescription1Based(iDes) = StringModule.StringaNonNull(CalibEditableVariablesRows(iDes - 1), "DescL" & Trim(Str(AppContext.AppState.SelectedLanguage)))
            Else
                AppContext.AppState.GridStates(indice_form).CalibrationDescription1Based(iDes) = ""
            End If
        Next iDes

        AppContext.AppState.GridStates(indice_form).Base.Devicename = new_dev
        AppContext.AppState.GridStates(indice_form).Base.CurrentDeviceIsEncrypted = IsEncrypted
        AppContext.AppState.GridStates(indice_form).Base.ContenutoCampoPerAperturaMappa = OraficChangeActualFlag
        AppContext.AppState.GridStates(indice_form).Base.ElfOriented = AppContext.AppState.CalibEditors(indice_form).servernodeslist(0).ECTCommObj.DevIDVAR(new_dev).ElfOriented

    End Sub

    Public Function FormatUnit(ByVal VarOggDescr As OggettoDescrittoreClass) As String
        If VarOggDescr.Unita = "" Then
            Return ""
        Else
            Return (" [" & VarOggDescr.Unita & "]")
        End If
    End Function

    Public Sub PruneEmptyBranches(ByVal indice_form As Integer, ByVal NodeTreePar As DevComponents.AdvTree.Node, ByRef AtLeastOneOrganizer As Boolean)
        AtLeastOneOrganizer = False
        Dim Node_i As DevComponents.AdvTree.Node
        Dim record_associato As DataReaders.MemoryBlockReader.NodeTag
        For Each Node_i In NodeTreePar.Nodes
            record_associato = CType(Node_i.DataKey, DataReaders.MemoryBlockReader.NodeTag)
            If (record_associato.Kind = DataReaders.MemoryBlockReader.NodeKind.Organizer) Then
                AtLeastOneOrganizer = True
            End If
        Next Node_i


        If Not (AtLeastOneOrganizer) Then
            Dim WorkContinues As Boolean = False
            Do
                WorkContinues = False
                For Each Node_i In NodeTreePar.Nodes
                    Dim AtLeastOneOrganizerInside As Boolean
                    PruneEmptyBranches(indice_form, Node_i, AtLeastOneOrganizerInside)
                    If Not (AtLeastOneOrganizerInside) Then
                        Node_i.Remove()
                        WorkContinues = True
                        Exit For
                    End If
                Next Node_i
            Loop While WorkContinues
            AtLeastOneOrganizer = ((NodeTreePar.Nodes.Count) > 0)
        End If

    End Sub

    Public Function FindNodeByCode(ByVal nodo_root As DevComponents.AdvTree.Node, ByVal id_grid_padre As Integer) As DevComponents.AdvTree.Node
        Dim Node_i As DevComponents.AdvTree.Node
        Dim record_associato As DataReaders.MemoryBlockReader.NodeTag
        For Each Node_i In nodo_root.Nodes
            record_associato = CType(Node_i.DataKey, DataReaders.MemoryBlockReader.NodeTag)
            If record_associato.PathTreeIndex = id_grid_padre Then
                Return Node_i
            Else
                If Node_i.Nodes.Count > 0 Then
                    Dim nodo_risultante As DevComponents.AdvTree.Node
                    nodo_risultante = FindNodeByCode(Node_i, id_grid_padre)
                    If Not (nodo_risultante Is Nothing) Then
                        Return nodo_risultante
                    End If
                End If
            End If
        Next Node_i

        Return Nothing
    End Function

    Public Function FindNodeById(ByVal indice_form As Integer, ByVal nodo_root As DevComponents.AdvTree.Node, ByVal identificativo_campo_ID_DB As String) As DevComponents.AdvTree.Node

        Dim Node_i As DevComponents.AdvTree.Node
        Dim record_associato As DataReaders.MemoryBlockReader.NodeTag
        For Each Node_i In nodo_root.Nodes
            If Not Node_i.DataKey Is Nothing Then
                record_associato = CType(Node_i.DataKey, DataReaders.MemoryBlockReader.NodeTag)
                If record_associato.PathTreeIndex > 0 Then
                    If record_associato.PathTreeIndex < 100000 Then
                        If AppContext.AppState.TreeVariables(indice_form, record_associato.PathTreeIndex).ID_Db.ToUpper = identificativo_campo_ID_DB.ToUpper Then
                            Return Node_i
                        Else
                            If Node_i.Nodes.Count > 0 Then
                                Dim nodo_risultante As DevComponents.AdvTree.Node
                                nodo_risultante = FindNodeById(indice_form, Node_i, identificativo_campo_ID_DB)
                                If Not (nodo_risultante Is Nothing) Then
                                    Return nodo_risultante
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next Node_i

        Return Nothing

    End Function

End Module

End Namespace
