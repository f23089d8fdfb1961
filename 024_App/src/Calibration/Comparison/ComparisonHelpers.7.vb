' Copies calibration objects from one open calibration chart into another and keeps the
' destination's table, descriptors and tree views in step. SynchronizeCalibration makes two passes
' over the source objects. It pairs each one with its counterpart in the destination and hands
' every compatible pair to CercaOggettoCorrispondente_e_Transfer. That function either patches the
' destination's in-memory table (TabelType 0) or writes only the changed byte span to the device,
' recording the overwritten bytes in the destination's StepChangedBufferInfo. Between the passes,
' the destination descriptor is re-read if the first pass moved anything; afterwards the checksum,
' grid and trees are refreshed.
Imports TalvaLor
Imports CalneZa
Imports AppState
Imports AppForms
Imports App.Calibration
Imports CalibrationEditor

Namespace Calibration.Comparison
Partial Module ComparisonHelpers

    ''' <summary>
    ''' chart_to_be_noticed is the source chart and chartSaveTo the destination chart, both indexes
    ''' into CalibrationGlobals.Calibrations and CalibrationMenus.
    ''' </summary>
    Sub SynchronizeCalibration(ByVal chart_to_be_noticed As Integer, ByVal chartSaveTo As Integer)
        Dim ris As Boolean
        Dim dummy_number_selected_object As Integer, N_BitSDAddress As Integer, N_BitinByte As Integer
        Dim password_checked As Boolean
        Dim lista_campi_comuni As Boolean = (CalibrationGridHelper.ColumnIndexes Is Nothing OrElse CalibrationGridHelper.ColumnIndexes.Count = 0)
        Dim ds As New DataSet
        Dim step_changed_bytes_counter As Integer = 0
        ' Empties the destination's change buffer, and creates an empty array if it was Nothing,
        ' so the transfer function's Length read and ReDim Preserve start from zero entries;
        ' step_changed_bytes_counter starts at 0 to match.
        Array.Resize(CalibrationGlobals.Calibrations(chartSaveTo).StepChangedBufferInfo, 0)
        Dim Temp_cursor As Cursor
        ' The cursor is saved, and the main window and its timer are disabled, so neither the user
        ' nor the timer acts on the charts during the copy. The closing lines restore all three on
        ' both the allowed and the refused path.
        Temp_cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        AppRoot.MainForms.MainWindow.Enabled = False
        AppRoot.MainForms.MainWindow.GetMainTimer().Enabled = False
        Dim number_selected_object As Integer
        Dim accesso_consentito As Boolean = True
        ' A virtual map (TabelType 1) is copied only if the client lock returns 1 and the
        ' password-checked mapping opens. The lock and write enable are released, in reverse
        ' order, at the end of the allowed branch, or at once when the mapping does not open.
        If CalibrationGlobals.Calibrations(chartSaveTo).BasicCalibrationInfo.TabelType = 1 Then
            accesso_consentito = False
            If CalibrationGlobals.Calibrations(chartSaveTo).ECTCommObj.SCO_Client_LockForMe() = 1 Then
                CalibrationGlobals.Calibrations(chartSaveTo).ECTCommObj.SCO_EnWren()
                If App.Calibration2.CalibrationAccess.VerifyPasswordAndOpenMapping(chartSaveTo, CalibrationGlobals.Calibrations(chartSaveTo).BasicCalibrationInfo.Devicename, CalibrationGlobals.Calibrations(chartSaveTo).BasicCalibrationInfo.Calibration1BasedIndex, CalibrationGlobals.Calibrations(chartSaveTo).BasicCalibrationInfo.ContenutoCampoPerAperturaMappa, CalibrationGlobals.Calibrations(chartSaveTo).BasicCalibrationInfo.IndirizzoAssolutoWwTabSelezionata, password_checked, False) Then
                    accesso_consentito = True
                Else
                    CalibrationGlobals.Calibrations(chartSaveTo).ECTCommObj.SCO_DisWren()
                    CalibrationGlobals.Calibrations(chartSaveTo).ECTCommObj.SCO_Client_UnLockForMe()
                End If
            End If
        End If
        If accesso_consentito Then
            Dim resync_needed As Boolean = False
            Dim IndipendeteList As Dictionary(Of String, CalibrationValueStructureAndContent) = Nothing
            Dim JalvaNo_SharedObjValue As DorroLio.EvmeLor = CalibrationGlobals.Calibrations(chart_to_be_noticed).CalibECTDevicesXMLClassObj
            Dim RemoteDeviceManagementInterface_ObjectValue As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = ApplicationModule.RemoteDeviceManagement
            Dim RemoteDeviceManagementTableEnum_ObjectValue As DorroLio.EvmeLor.AlterDeviceEnum = ApplicationModule.CurrentAlterDevice
            Dim ChartList_chart_to_be_noticed_DEVICE_selezionato_fullPathDeviceNameValue As String = CalibrationGlobals.Calibrations(chart_to_be_noticed).Device_selezionato_fullPathDeviceName
            Dim Virtual_memory_masterValue As Integer = 0
            Dim AfterResetFlagValue As Boolean = False
            Dim AfterResetToCompleteValue As Boolean = False
            Dim AfterResetCompletedValuePart1, AfterResetCompletedValuePart2 As Byte
            ' The retry flag passed to the XML reader is the inverse of ApplicationModule.IsDirty.
            Dim Retry_if_errorValue As Boolean = Not ApplicationModule.IsDirty
            Dim FileCopyIsEncryptedValue As Boolean = False
            Dim CleanUneededRecordsValue As Boolean = False
            Dim XXThereIsStringValue As String
            ' Reads the source device's XML into ds. IndipendeteList is built only when this read
            ' succeeds, so after a failed read it stays Nothing and the Case 1 branch below skips
            ' every type-1 object.
            If JalvaNo_SharedObjValue.MyReadXML_device_MACRO(AppRoot.MainForms.MainWindow, RemoteDeviceManagementInterface_ObjectValue, RemoteDeviceManagementTableEnum_ObjectValue, _
            ds, ChartList_chart_to_be_noticed_DEVICE_selezionato_fullPathDeviceNameValue, ris, _
            Virtual_memory_masterValue, AfterResetFlagValue, AfterResetToCompleteValue, AfterResetCompletedValuePart1, _
            AfterResetCompletedValuePart2, Retry_if_errorValue, FileCopyIsEncryptedValue, _
            CleanUneededRecordsValue, False) Then
                If CalibrationGlobals.Calibrations(chart_to_be_noticed).BasicCalibrationInfo.CurrentDeviceIsEncrypted And ds.Tables("CalibrationValues").Columns.Contains("Open") Then XXThereIsStringValue = " AND (Open = True)"
                IndipendeteList = New Dictionary(Of String, CalibrationValueStructureAndContent)
                ' Fills IndipendeteList with keys that the Case 1 branch matches against each
                ' object's FactoryName.
                CalneZa.EvneZa.RicavaVariabiliFormule(ds, IndipendeteList, CalibrationGlobals.Calibrations(chart_to_be_noticed).nome_descrittore)
                ds.Dispose()
            End If


            ' The bar's maximum is the source object count, but its value only advances on objects
            ' that pass the column filter.
            AppRoot.MainForms.MainWindow.Progresso.Maximum = CalibrationGlobals.Calibrations(chart_to_be_noticed).num_oggetti
            AppRoot.MainForms.MainWindow.Progresso.Value = 0
            AppRoot.MainForms.MainWindow.Progresso.Visible = True

            ' Object indexes are 1-based, from 1 to num_oggetti.
            For number_selected_object = 1 To CalibrationGlobals.Calibrations(chart_to_be_noticed).num_oggetti
                Dim XXThereIsStringValue10 As Boolean = False
                ' A ColumnIndexes that is Nothing or empty selects every object; otherwise only
                ' listed indexes are handled. For example, with {3, 7}, only objects 3 and 7 are
                ' copied.
                If CalibrationGridHelper.ColumnIndexes Is Nothing Then

                    XXThereIsStringValue10 = True
                Else
                    If CalibrationGridHelper.ColumnIndexes.Count = 0 Then

                        XXThereIsStringValue10 = True
                    Else
                        XXThereIsStringValue10 = CalibrationGridHelper.ColumnIndexes.Contains(number_selected_object)
                    End If
                End If
                If XXThereIsStringValue10 Then
                    ' Objects with tipo 0 or below are skipped in both passes.
                    If CalibrationGlobals.Calibrations(chart_to_be_noticed).OGGETTI_ARRAY(number_selected_object).tipo > 0 Then
                        Select Case CalibrationGlobals.Calibrations(chart_to_be_noticed).OGGETTI_ARRAY(number_selected_object).tipo
                            Case 12 To 20, 22 To 30

                                ' The pair is transferred only when the lookup returns False,
                                ' leaves a destination index above -1, and AreObjectsCompatible
                                ' accepts the pair under the source's finestra_confronto.
                                If Not CercaOggettoCorrispondente_e_Save_in_temp(chart_to_be_noticed, False, number_selected_object, dummy_number_selected_object) Then
                                    If dummy_number_selected_object > -1 Then
                                        If AreObjectsCompatible(chart_to_be_noticed, CalibrationGlobals.Calibrations(chart_to_be_noticed).finestra_confronto, number_selected_object, dummy_number_selected_object) Then
                                            CercaOggettoCorrispondente_e_Transfer(chart_to_be_noticed, chartSaveTo, CalibrationGlobals.Calibrations(chart_to_be_noticed).OGGETTI_ARRAY(number_selected_object), CalibrationGlobals.Calibrations(chartSaveTo).OGGETTI_ARRAY(dummy_number_selected_object), number_selected_object, dummy_number_selected_object, CalibrationGlobals.Calibrations(chartSaveTo).StepChangedBufferInfo, step_changed_bytes_counter)

                                            ' After a transfer, the destination is marked modified
                                            ' and GiaLetto is cleared so the object is read again.
                                            ' resync_needed then forces the descriptor re-read and
                                            ' grid reload further down.
                                            CalibrationGlobals.SetTableModified(chartSaveTo, True)

                                            CalibrationGlobals.Calibrations(chartSaveTo).OGGETTI_ARRAY(dummy_number_selected_object).GiaLetto = False
                                            resync_needed = True
                                        End If
                                    End If
                                End If
                            ' In the first pass a type-1 object is handled only when its
                            ' FactoryName is among the formula variables gathered from the source
                            ' XML.
                            Case 1
                                If IndipendeteList IsNot Nothing AndAlso IndipendeteList.ContainsKey(CalibrationGlobals.Calibrations(chart_to_be_noticed).OGGETTI_ARRAY(number_selected_object).FactoryName) Then
                                    If Not CercaOggettoCorrispondente_e_Save_in_temp(chart_to_be_noticed, False, number_selected_object, dummy_number_selected_object) Then
                                        If dummy_number_selected_object > -1 Then
                                            If AreObjectsCompatible(chart_to_be_noticed, CalibrationGlobals.Calibrations(chart_to_be_noticed).finestra_confronto, number_selected_object, dummy_number_selected_object) Then
                                                CercaOggettoCorrispondente_e_Transfer(chart_to_be_noticed, chartSaveTo, CalibrationGlobals.Calibrations(chart_to_be_noticed).OGGETTI_ARRAY(number_selected_object), CalibrationGlobals.Calibrations(chartSaveTo).OGGETTI_ARRAY(dummy_number_selected_object), number_selected_object, dummy_number_selected_object, CalibrationGlobals.Calibrations(chartSaveTo).StepChangedBufferInfo, step_changed_bytes_counter)

                                                CalibrationGlobals.SetTableModified(chartSaveTo, True)

                                                CalibrationGlobals.Calibrations(chartSaveTo).OGGETTI_ARRAY(dummy_number_selected_object).GiaLetto = False
                                                resync_needed = True
                                            End If
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                    AppRoot.MainForms.MainWindow.Progresso.Value = number_selected_object
                End If
            Next number_selected_object
            AppRoot.MainForms.MainWindow.Progresso.Visible = False

            ' The destination descriptor is re-read only when the first pass transferred at least
            ' one object.
            If resync_needed Then
                Dim JalvaNo_SharedObjValueDest As DorroLio.EvmeLor = CalibrationGlobals.Calibrations(chartSaveTo).CalibECTDevicesXMLClassObj
                Dim RemoteDeviceManagementInterface_ObjectValueDest As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = ApplicationModule.RemoteDeviceManagement
                Dim RemoteDeviceManagementTableEnum_ObjectValueDest As DorroLio.EvmeLor.AlterDeviceEnum = ApplicationModule.CurrentAlterDevice
                Dim ChartList_chartSaveTo_DEVICE_selezionato_fullPathDeviceNameValue As String = CalibrationGlobals.Calibrations(chartSaveTo).Device_selezionato_fullPathDeviceName
                Dim Virtual_memory_masterValueDest As Integer = 0
                Dim AfterResetFlagValueDest As Boolean = False
                Dim AfterResetToCompleteValueDest As Boolean = False
                Dim AfterResetCompletedValuePart1Dest As Byte = 0
                Dim AfterResetCompletedValuePart2Dest As Byte = 0
                Dim Retry_if_errorValueDest As Boolean = Not ApplicationModule.IsDirty
                Dim FileCopyIsEncryptedValueDest As Boolean = False
                Dim CleanUneededRecordsValueDest As Boolean = False
                If JalvaNo_SharedObjValueDest.MyReadXML_device_MACRO(AppRoot.MainForms.MainWindow, RemoteDeviceManagementInterface_ObjectValueDest, RemoteDeviceManagementTableEnum_ObjectValueDest, _
                ds, ChartList_chartSaveTo_DEVICE_selezionato_fullPathDeviceNameValue, ris, _
                Virtual_memory_masterValueDest, AfterResetFlagValueDest, AfterResetToCompleteValueDest, AfterResetCompletedValuePart1Dest, _
                AfterResetCompletedValuePart2Dest, Retry_if_errorValueDest, FileCopyIsEncryptedValueDest, _
                CleanUneededRecordsValueDest, False) Then
                    ' Snapshot of the current destination objects, cloned so the re-read cannot
                    ' change them; slot 0 stays unused to match the 1-based indexes.
                    Dim oggetti_precedenti(CalibrationGlobals.Calibrations(chartSaveTo).num_oggetti) As OggettoDescrittoreClass
                    For i As Integer = 1 To CalibrationGlobals.Calibrations(chartSaveTo).num_oggetti
                        oggetti_precedenti(i) = CType(CalibrationGlobals.Calibrations(chartSaveTo).OGGETTI_ARRAY(i).Clone(), OggettoDescrittoreClass)
                    Next i
                    ' Rebuilds the destination's OGGETTI_ARRAY from ds. The loop after it appends
                    ' each snapshot's Places to the new object at the same index, so earlier
                    ' placements carry over, pairing old and new objects by position.
                    CalibrationGlobals.Calibrations(chartSaveTo).Leggi_descrittore_dtb(AppState2.CalibrationEditorModule.IsOnline, ApplicationModule.IsDirty, AppRoot.MainForms.MainWindow, CalibrationGlobals.CalibrationMenus(chartSaveTo).tutti.Text, ds, CalibrationGlobals.Calibrations(chartSaveTo).nome_descrittore, chartSaveTo, True)
                    For i As Integer = 1 To CalibrationGlobals.Calibrations(chartSaveTo).num_oggetti
                        CalibrationGlobals.Calibrations(chartSaveTo).OGGETTI_ARRAY(i).Places.AddRange(CType(oggetti_precedenti(i), OggettoDescrittoreClass).Places)
                    Next i
                    ds.Dispose()
                End If
            End If

            AppRoot.MainForms.MainWindow.Progresso.Maximum = CalibrationGlobals.Calibrations(chart_to_be_noticed).num_oggetti
            AppRoot.MainForms.MainWindow.Progresso.Value = 0
            AppRoot.MainForms.MainWindow.Progresso.Visible = True

            ' The second pass takes every positive tipo outside 12–20 and 22–30, including 1 and
            ' 21. It therefore runs again on type-1 objects the first pass already copied, and it
            ' matches against the re-read descriptor when one was loaded. It never sets
            ' resync_needed.
            For number_selected_object = 1 To CalibrationGlobals.Calibrations(chart_to_be_noticed).num_oggetti
                Dim XXThereIsStringValue11 As Boolean = False
                If CalibrationGridHelper.ColumnIndexes Is Nothing Then

                    XXThereIsStringValue11 = True
                Else
                    If CalibrationGridHelper.ColumnIndexes.Count = 0 Then

                        XXThereIsStringValue11 = True
                    Else
                        XXThereIsStringValue11 = CalibrationGridHelper.ColumnIndexes.Contains(number_selected_object)
                    End If
                End If
                If XXThereIsStringValue11 Then
                    If CalibrationGlobals.Calibrations(chart_to_be_noticed).OGGETTI_ARRAY(number_selected_object).tipo > 0 Then
                        Select Case CalibrationGlobals.Calibrations(chart_to_be_noticed).OGGETTI_ARRAY(number_selected_object).tipo
                            ' An empty case skips the types the first pass already handled.
                            Case 12 To 20, 22 To 30
                            Case Else
                                If Not CercaOggettoCorrispondente_e_Save_in_temp(chart_to_be_noticed, False, number_selected_object, dummy_number_selected_object) Then
                                    If dummy_number_selected_object > -1 Then
                                        If AreObjectsCompatible(chart_to_be_noticed, CalibrationGlobals.Calibrations(chart_to_be_noticed).finestra_confronto, number_selected_object, dummy_number_selected_object) Then
                                            CercaOggettoCorrispondente_e_Transfer(chart_to_be_noticed, chartSaveTo, CalibrationGlobals.Calibrations(chart_to_be_noticed).OGGETTI_ARRAY(number_selected_object), CalibrationGlobals.Calibrations(chartSaveTo).OGGETTI_ARRAY(dummy_number_selected_object), number_selected_object, dummy_number_selected_object, CalibrationGlobals.Calibrations(chartSaveTo).StepChangedBufferInfo, step_changed_bytes_counter)

                                            CalibrationGlobals.SetTableModified(chartSaveTo, True)

                                            CalibrationGlobals.Calibrations(chartSaveTo).OGGETTI_ARRAY(dummy_number_selected_object).GiaLetto = False
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                    AppRoot.MainForms.MainWindow.Progresso.Value = number_selected_object
                End If
            Next number_selected_object
            CalibrationGridHelper.UpdateStatusMessage(chartSaveTo, "")
            AppRoot.MainForms.MainWindow.Progresso.Visible = False
            Dim ricerca_campo_oggetto As New OggettoDescrittoreClass
            ' The checksum is recomputed after all transfers. N_BitSDAddress and N_BitinByte are
            ' filled here and passed on to ShowChecksumLabels.
            CalibrationGridHelper.LoadAndVerifyChecksum(chartSaveTo, ricerca_campo_oggetto, N_BitSDAddress, N_BitinByte, False)
            CalibrationGridHelper.ShowChecksumLabels(chartSaveTo, ricerca_campo_oggetto, N_BitSDAddress, N_BitinByte)
            If CalibrationGlobals.Calibrations(chartSaveTo).BasicCalibrationInfo.TabelType = 1 Then
                ' The calibration message goes out only when at least one device write recorded
                ' bytes in the change buffer. It carries the table's start address and its real
                ' byte count.
                If CalibrationGlobals.Calibrations(chartSaveTo).StepChangedBufferInfo.Length > 0 Then
                    CalibrationGridHelper.SendCalibrationMessage(chartSaveTo, CUInt(CalibrationGlobals.Calibrations(chartSaveTo).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()), CalibrationGlobals.Calibrations(chartSaveTo).BasicCalibrationInfo.num_bytes_tabella_reali)
                End If

                ' The write enable and then the client lock are released, the reverse of the order
                ' in which they were taken before the copy.
                CalibrationGlobals.Calibrations(chartSaveTo).ECTCommObj.SCO_DisWren()
                CalibrationGlobals.Calibrations(chartSaveTo).ECTCommObj.SCO_Client_UnLockForMe()
            End If
            Dim cc As Integer = CalibrationGlobals.Calibrations(chartSaveTo).currentGroup
            If resync_needed Then
                ' The grid reload is tied to the descriptor re-read, so it happens only when that
                ' re-read was triggered.
                CalibrationGridHelper.LoadCalibrationTable2(chartSaveTo, 0)
            End If
            CalibrationGridEditor.BreakpointGridEditor.ReviewObjectPlacement(chartSaveTo, True, False)
            ' Both trees are hidden while the destination tree is repopulated and reselected, then
            ' shown and refreshed after RefreshMenus.
            CalibrationGlobals.CalibrationMenus(chart_to_be_noticed).ElencoGruppiEOggettiTreeDEV.Visible = False
            CalibrationGlobals.CalibrationMenus(chartSaveTo).ElencoGruppiEOggettiTreeDEV.Visible = False
            DescriptorReader.DescriptorLookup.PopulateTreeNodes(chartSaveTo, CalibrationGlobals.CalibrationMenus(chartSaveTo).ElencoGruppiEOggettiTreeDEV.Nodes(0), True)
            CalibrationEditor2.CalibrationFormHelper.TrySelectTreeObject(chartSaveTo)

            RefreshMenus(True)
            CalibrationGlobals.CalibrationMenus(chart_to_be_noticed).ElencoGruppiEOggettiTreeDEV.Visible = True
            CalibrationGlobals.CalibrationMenus(chart_to_be_noticed).ElencoGruppiEOggettiTreeDEV.Refresh()
            CalibrationGlobals.CalibrationMenus(chartSaveTo).ElencoGruppiEOggettiTreeDEV.Visible = True
            CalibrationGlobals.CalibrationMenus(chartSaveTo).ElencoGruppiEOggettiTreeDEV.Refresh()
        End If
        ' Runs whether or not access was granted, undoing the wait cursor and the disabled window
        ' and timer.
        AppRoot.MainForms.MainWindow.GetMainTimer().Enabled = True
        AppRoot.MainForms.MainWindow.Enabled = True
        Cursor.Current = Temp_cursor
    End Sub
    ''' <summary>
    ''' Acts only when the vector flag is set for the chart. It syncs the reference selection, then
    ''' re-enters the grid cell of the node currently selected in the chart's tree.
    ''' </summary>
    Sub ReloadSelectedNode(ByVal chartindex As Integer)
        If CalibrationGridHelper.IsVectorFlagSet(chartindex) Then

            CalibrationGridHelper.SyncReferenceCalibrationSelection(chartindex)
            CalibrationGridHelper.EnterGridCell(chartindex, CalibrationGlobals.CalibrationMenus(chartindex).ElencoGruppiEOggettiTreeDEV.SelectedNode, False)
        End If

    End Sub
    ''' <summary>
    ''' Returns True only when name, all four type fields, byte and bit length, per-variable size
    ''' and signedness all match. And evaluates every comparison without short-circuit. byte_inizio
    ''' is not compared, so equal objects may sit at different offsets.
    ''' </summary>
    Function AreObjectDescriptorsEqual(ByVal o1 As OggettoDescrittoreClass, ByVal o2 As OggettoDescrittoreClass) As Boolean
        Return CStr(o1.FactoryName) = CStr(o2.FactoryName) And _
                o1.tipo = o2.tipo And _
                o1.tipondim = o2.tipondim And _
                o1.tipoBP = o2.tipoBP And _
                o1.ThreeD_type = o2.ThreeD_type And _
                 o1.lunghezza_in_bytes.QByte = o2.lunghezza_in_bytes.QByte And _
                 o1.lunghezza_in_bytes.QBit = o2.lunghezza_in_bytes.QBit And _
                  o1.BytesSingolaVar = o2.BytesSingolaVar And _
                 o1.Signed = o2.Signed


    End Function

    ''' <summary>
    ''' Copies one source object's bytes into its destination counterpart. The result is that of
    ''' ScritturaMemoriaAPagine on the device path when bytes differ, and the default False
    ''' otherwise. FileCopyStepChangedBufferValue and FileCopyPositionInBufferInSDValue are the
    ''' caller's running change log and write position.
    ''' </summary>
    Function CercaOggettoCorrispondente_e_Transfer(ByVal chartSourceAssignedIndexValue As Integer, ByVal chartDestinationAssignedIndexValue As Integer, ByVal o_Source As OggettoDescrittoreClass, ByVal o_Dest As OggettoDescrittoreClass, ByVal number_selected_object_source As Integer, ByVal number_selected_object_dest As Integer, ByRef FileCopyStepChangedBufferValue() As CalneZa.EvneZa.ModifiedByteInfo, ByRef FileCopyPositionInBufferInSDValue As Integer) As Boolean


        ' Both buffers are sized from the source length, with elements 0..QByte; bytes occupy
        ' 1..QByte and element 0 is unused.
        Dim memory_array_0based_source(o_Source.lunghezza_in_bytes.QByte) As Byte
        Dim memory_array_0based_dest(o_Source.lunghezza_in_bytes.QByte) As Byte

        If CalibrationGlobals.Calibrations(chartDestinationAssignedIndexValue).BasicCalibrationInfo.TabelType = 0 Then
            ' CopyObjectBytes receives the destination buffer before the source buffer, with mode
            ' 1.
            CopyObjectBytes(chartSourceAssignedIndexValue, chartDestinationAssignedIndexValue, o_Source, o_Dest, number_selected_object_source, number_selected_object_dest, memory_array_0based_dest, memory_array_0based_source, 1)

            ' For an in-memory table, the source bytes are stored at the destination's start
            ' offset. For example, QByte 4 and byte_inizio 100 put source(1..4) into
            ' Tabella_array_0based(100..103).
            For j As Integer = 0 To o_Source.lunghezza_in_bytes.QByte - 1
                CalibrationGlobals.Calibrations(chartDestinationAssignedIndexValue).Tabella_array_0based(o_Dest.byte_inizio.QByte + j) = memory_array_0based_source(j + 1)

            Next j
        Else
            ' Zero-length objects write nothing and leave the change log untouched.
            If o_Source.lunghezza_in_bytes.QByte > 0 Then
                CopyObjectBytes(chartSourceAssignedIndexValue, chartDestinationAssignedIndexValue, o_Source, o_Dest, number_selected_object_source, number_selected_object_dest, memory_array_0based_dest, memory_array_0based_source, 1)
                Dim first_different As Integer = 0, last_different As Integer = 0

                ' Finds the first and last differing 1-based positions; 0 is a safe "none yet"
                ' marker because positions start at 1.
                For j As Integer = 1 To o_Source.lunghezza_in_bytes.QByte
                    If memory_array_0based_source(j) <> memory_array_0based_dest(j) Then
                        If first_different = 0 Then
                            first_different = j
                            last_different = j
                        Else
                            last_different = j
                        End If
                    End If
                Next

                ' For example, with length 5, source bytes 10,20,30,40,50 and destination
                ' 10,21,30,41,50, the differing span runs from 2 to 4. That gives
                ' abs_byte_to_be_saved 1 and 3 bytes to write, so the equal middle byte is
                ' rewritten too.
                If first_different > 0 Then
                    Dim abs_byte_to_be_saved As Integer = first_different - 1
                    Dim n_bytes_to_be_saved As Integer = (last_different - first_different + 1)
                    Dim mancfile As New Programming(ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, CalibrationGlobals.Calibrations(chartDestinationAssignedIndexValue).ECTCommObj, CalibrationGlobals.Calibrations(chartDestinationAssignedIndexValue).CalibECTDevicesXMLClassObj, ApplicationModule.RemoteDeviceManagement)
                    Dim original_len As Integer = FileCopyStepChangedBufferValue.Length

                    ' The change log grows by one entry per byte in the span, keeping the entries
                    ' already recorded by earlier objects.
                    ReDim Preserve FileCopyStepChangedBufferValue(original_len + n_bytes_to_be_saved - 1)

                    ' Holds n_bytes_to_be_saved + 1 elements, with the new bytes at 1..n.
                    Dim dummyarrayvalue((n_bytes_to_be_saved)) As Byte

                    For j As Integer = first_different To last_different
                        ' Each entry records the byte's offset from the table start and its value
                        ' before the write. In the example these are offsets byte_inizio+1 to
                        ' byte_inizio+3 with old values 21,30,41.
                        FileCopyStepChangedBufferValue(original_len + j - first_different).offset = o_Dest.byte_inizio.QByte + j - 1
                        FileCopyStepChangedBufferValue(original_len + j - first_different).valueBefore = memory_array_0based_dest(j)
                        dummyarrayvalue(j - first_different + 1) = memory_array_0based_source(j)
                    Next j
                    Dim Tracking_lo_As_Int1_hi_As_Int2Value As Integer = 0
                    Dim Iteration_numberValue As Short = 0

                    ' Writes the span at the table start address plus byte_inizio plus the first
                    ' differing offset. The per-byte delay is enabled only when DD_ByteUpdateDelay
                    ' is above 0, writes use DD_PageSize pages, and the shared change log and
                    ' position go along with the call.
                    CercaOggettoCorrispondente_e_Transfer = mancfile.ScritturaMemoriaAPagine(Nothing, CalibrationGlobals.Calibrations(chartDestinationAssignedIndexValue).BasicCalibrationInfo.Devicename, CalibrationGlobals.Calibrations(chartDestinationAssignedIndexValue).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), CType(CalibrationGlobals.Calibrations(chartDestinationAssignedIndexValue).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + o_Dest.byte_inizio.QByte + abs_byte_to_be_saved, ULong), CULng(n_bytes_to_be_saved), dummyarrayvalue, CType(CalibrationGlobals.Calibrations(chartDestinationAssignedIndexValue).BasicCalibrationInfo.DD_ByteUpdateDelay > 0, Boolean), CType(CalibrationGlobals.Calibrations(chartDestinationAssignedIndexValue).BasicCalibrationInfo.DD_ByteUpdateDelay, Double), CalibrationGlobals.Calibrations(chartDestinationAssignedIndexValue).BasicCalibrationInfo.DD_PageSize, "", Tracking_lo_As_Int1_hi_As_Int2Value, Iteration_numberValue, FileCopyStepChangedBufferValue, FileCopyPositionInBufferInSDValue)
                    ' Advances the shared write position past the bytes just recorded, so the next
                    ' object's entries follow them.
                    FileCopyPositionInBufferInSDValue += n_bytes_to_be_saved
                    mancfile.Dispose()

                    ' GiaLetto is cleared and the descriptor reloaded so the destination object
                    ' reflects the written bytes; the reload's result is discarded.
                    DirectCast(o_Dest, OggettoDescrittoreClass).GiaLetto = False
                    Dim dummy As Boolean = CalibrationGridHelper.LoadObjectDescriptor(chartDestinationAssignedIndexValue, number_selected_object_dest)
                End If
            End If
        End If

    End Function

End Module
End Namespace
