' Coordinates calibration windows whose state is spread over the Calibrations and CalibrationMenus
' arrays, both indexed by the same window index. It reloads an object's data into the calibration
' editor, writes modified array parts to the device, and reacts to object-tree selections. It also
' toggles the grid's edit panels and mirrors a selection into a linked reference calibration
' window. Device writes are bracketed by BeginWriteOperation and EndWriteOperation. These set and
' then clear the editor flag that skips communication checks, and the closing call reloads and
' verifies the checksum. Tree selection is guarded by a per-window in-progress flag so that nested
' selection events do not start a second edit.
Option Strict Off
Option Explicit On


Imports GallaNor
Imports CalneZa
Imports CalneZa.EvneZa
Imports ECTSCLibrary2.LowClassLibraryAC
Imports DorroLio
Imports TalvaLor
Imports Nevron.Chart
Imports ECTTabOrder.FunctionCollections
Imports ECTTabOrder.ECT_Patches
Imports System.Windows.Forms

Imports Devcomponents.DotNetBar
Imports ECTTabOrder.System.Data.DataRowExtensions

Imports ECTTabOrder.Enumerations

Imports AppState
Imports AppState2
Imports CalibrationEditor
Imports CalibrationEditor2
Imports CalibrationUi
Imports DescriptorReader
Imports MessageDisplay

Namespace App.Calibration
Partial Module CalibrationGridHelper


    ''' <summary>
    ''' Mode handed to the editor's InizializzaDati together with DefaultMode whenever an object is
    ''' reloaded.
    ''' </summary>
    Public SelectedMode As Integer

    ''' <summary>
    ''' Rebuilds the editor state for the object currently shown in a window. Cell editing is
    ''' prepared with row and column -1, the editor is initialised and its pending array edits are
    ''' discarded, then modified data is recovered, the object change is applied and the display is
    ''' reset.
    ''' </summary>
    Sub ReloadObjectData(ByVal indice_finestra_progetto As Integer)

        Dim indice_dispositivo As Integer = Calibrations(indice_finestra_progetto).indice_oggetto

        ' Object index 0 means no object is loaded, so nothing is saved or reloaded.
        If indice_dispositivo = 0 Then Exit Sub

        Dim obj_item As OggettoDescrittoreClass = Nothing
        Dim tipo_oggetto As Integer

        Dim pdb_index As Integer

        Dim editsccondiv As New ScaleConverter

        Dim valore_iniziale As Double
        Dim fattore_moltiplicativo As Double
        Dim istante_iniziale As String = ""
        Dim intervallo_integr As String = ""
        Dim desc_intervallo_integr As String = ""
        Dim Lista_BPs As New List(Of GridBPsIndexes)
        Dim Limite_Inferiore As Double
        Dim Limite_Superiore As Double
        Dim Nome_unita_misura As String = ""
        Dim desc_asse_breve As String = ""
        Dim desc_asse_lunga As String = ""
        Dim scalaArray(-1) As Double

        Dim valoreIniziale_dt_recalib As String = ""
        Dim fattore_moltiplicativo_dt_recalib As String = ""
        Dim istante_iniziale_dt_recalib As String = ""
        Dim scalaArray_dt_limite_sup_recalib(-1) As Double

        ' The grid selection is saved before any editor reinitialisation takes place.
        CalibrationFormHelper.SaveGridSelection(indice_finestra_progetto)

        ' All the reload work runs only when PrepareCellEdit returns True. Of the values it is
        ' given, obj_item is the one read afterwards, for its BP counts and as the editor's
        ' object.
        If CalibrationFormHelper.PrepareCellEdit(indice_finestra_progetto, indice_dispositivo, obj_item, -1, -1, pdb_index, tipo_oggetto, editsccondiv, valore_iniziale, fattore_moltiplicativo, istante_iniziale, intervallo_integr, desc_intervallo_integr, Lista_BPs, Limite_Inferiore, Limite_Superiore, Nome_unita_misura, desc_asse_breve, desc_asse_lunga, scalaArray, valoreIniziale_dt_recalib, fattore_moltiplicativo_dt_recalib, istante_iniziale_dt_recalib, scalaArray_dt_limite_sup_recalib) Then

            With Calibrations(indice_finestra_progetto)
                ' Held True for the whole reload and cleared only after the display reset, so
                ' selection-change handling is marked as forbidden while the editor is rebuilt.
                .selchange_proibito = True
                ' The same visibility value is passed to both InizializzaDati and
                ' RecuperaDatiModificati, so both calls see one consistent view of whether the
                ' table is modified.
                Dim contr_visib_bp As Boolean = IsTableModified(indice_finestra_progetto)

                ApplicationModule.CalibrationEditor.InizializzaDati(indice_finestra_progetto, .BasicCalibrationInfo, .StepChangedBufferInfo, .ECTCommObj, .CalibECTDevicesXMLClassObj,
                                                   CalibrationMenus(indice_finestra_progetto), obj_item, SettingsDataSet, CalibrationDataSet, LanguageCode, LanguageId,
                                                   ContentArray, .Tabella_array_0based, contr_visib_bp, Calibrations(indice_finestra_progetto).ECTCommObj.DevIDVAR(Calibrations(indice_finestra_progetto).BasicCalibrationInfo.Devicename).LSBMSB, SelectedMode, DefaultMode, GetFirstBp2Visible(indice_finestra_progetto, indice_dispositivo), GetFirstBp1Visible(indice_finestra_progetto, indice_dispositivo), obj_item.Bp2Count, obj_item.Bp1Count, .BPModificabileNelVettoreCorrente, CalibrationModeFlags, .SessionDataLocalCopy)

                ' The order matters: the editor is initialised first, its array edits are
                ' cancelled, and only then is modified data recovered into ContentArray and
                ' Tabella_array_0based from the step-changed buffer.
                ApplicationModule.CalibrationEditor.Annulla_modifiche_ARRAY()


                ApplicationModule.CalibrationEditor.RecuperaDatiModificati(ContentArray, .Tabella_array_0based, contr_visib_bp, .StepChangedBufferInfo)

                CalibrationFormHelper.ApplyObjectChange(indice_finestra_progetto, indice_dispositivo, True)

                CalibrationStateReset.ResetDisplay(CalibrationMenus(indice_finestra_progetto))

                .selchange_proibito = False
            End With

        End If

    End Sub


    ''' <summary>
    ''' Writes the modified parts of the array to the control unit while the main toolbar is
    ''' disabled and a wait cursor is shown. The toolbar's previous Enabled state is restored
    ''' afterwards, not forced to True.
    ''' </summary>
    Sub WriteArrayToDevice(ByVal e As System.Windows.Forms.Form, ByVal IndiceFinCalibr As Integer, ByVal righe_per_grafico As Integer)

        Dim tmp_v5 As Boolean = MainWindow.MainToolbar.Enabled

        MainWindow.MainToolbar.Enabled = False
        BeginWriteOperation(IndiceFinCalibr)

        Dim oldCursor As System.Windows.Forms.Cursor

        oldCursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim contr_visib_bp As Boolean
        ' True only for table type 1 while the editor is online. VB's And evaluates both operands,
        ' so IsOnline is always read.
        contr_visib_bp = (Calibrations(IndiceFinCalibr).BasicCalibrationInfo.TabelType = 1 And CalibrationEditorModule.IsOnline)
        Dim OK_aggiornam As Boolean
        OK_aggiornam = ApplicationModule.CalibrationEditor.SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_CORE(e, contr_visib_bp)
        System.Windows.Forms.Cursor.Current = oldCursor
        ' A failed write shows message 34 with the byte update delay as its argument.
        ' EndWriteOperation still runs afterwards, so the skip flag is cleared and the checksum is
        ' rechecked on failure as well as on success.
        If OK_aggiornam = False Then
            Dim messaggio(0) As String
            ' Str puts a leading space before non-negative numbers, so a delay of 5 becomes " 5"
            ' in the message.
            messaggio(0) = (Str(Calibrations(IndiceFinCalibr).BasicCalibrationInfo.DD_ByteUpdateDelay))
            Dim msg_result As MsgBoxResult = MessageService.MsgBoxECT_24(MainWindow, SettingsDataSet, CalibrationDataSet, LanguageCode, MsgBoxStyle.OkOnly, 34, messaggio)
        End If
        EndWriteOperation(IndiceFinCalibr, righe_per_grafico)
        MainWindow.MainToolbar.Enabled = tmp_v5


    End Sub

    ''' <summary>
    ''' Sets the editor's skip-communication-check flag before saving the pre-confirm memo;
    ''' EndWriteOperation clears it again.
    ''' </summary>
    Sub BeginWriteOperation(ByVal IndiceFinCalibr As Integer)
        ApplicationModule.CalibrationEditor.SkipCommunicationCheckBecauseAWritingOperationIsBeingDone = True
        SavePreConfirmMemo(IndiceFinCalibr)
    End Sub

    ''' <summary>
    ''' Clears the skip flag, then loads and verifies the checksum into a fresh descriptor and two
    ''' index variables, which ShowChecksumLabels then uses to update the labels.
    ''' </summary>
    Function EndWriteOperation(ByVal IndiceFinCalibr As Integer, ByVal righe_per_grafico As Integer) As Boolean
        ApplicationModule.CalibrationEditor.SkipCommunicationCheckBecauseAWritingOperationIsBeingDone = False

        Dim indice_di_periferica_da_editare_a_bit As Integer
        Dim indice_di_periferica_da_editare As Integer
        Dim tmp_obj_descr As New OggettoDescrittoreClass

        LoadAndVerifyChecksum(IndiceFinCalibr, tmp_obj_descr, indice_di_periferica_da_editare_a_bit, indice_di_periferica_da_editare, False)

        ShowChecksumLabels(IndiceFinCalibr, tmp_obj_descr, indice_di_periferica_da_editare_a_bit, indice_di_periferica_da_editare)

    End Function

    ''' <summary>
    ''' Handles an object-tree selection. Only real objects (NodeKind 0) with a nonzero index
    ''' proceed, and the last selected object is recorded before the object type chooses how the
    ''' grid cell is entered.
    ''' </summary>
    Sub OnTreeNodeSelected(ByVal IndiceFinCalibr As Integer, ByVal dentro_GridEnterCell As Boolean, ByVal dentro_Grid_SelectCell As Boolean)

        If (CalibrationMenus(IndiceFinCalibr).ElencoGruppiEOggettiTreeDEV.SelectedNode Is Nothing) Then Exit Sub
        Dim key_arr As Object

        key_arr = CalibrationMenus(IndiceFinCalibr).ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey


        Select Case CType(key_arr, DescriptorLookup.GridRowKey).NodeKind
            Case 0
                'OK SI PUO' FARE (&SCELTA, OVVERO UN OGGETTO VERO E PROPRIO
            Case Else
                Exit Sub
        End Select

        Dim IndiceOggetto As Integer

        key_arr = CalibrationMenus(IndiceFinCalibr).ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey


        IndiceOggetto = CType(key_arr, DescriptorLookup.GridRowKey).ObjectIndex
        If IndiceOggetto = 0 Then Exit Sub

        ' Reentrancy guard: the flag is set here and cleared at the end, and every earlier exit
        ' leaves it untouched.
        If CalibrationMenus(IndiceFinCalibr).Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso = True Then Exit Sub
        CalibrationMenus(IndiceFinCalibr).Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso = True


        Calibrations(IndiceFinCalibr).indice_ultimo_oggetto_selezionato = IndiceOggetto

        Select Case Calibrations(IndiceFinCalibr).OGGETTI_ARRAY(IndiceOggetto).tipo
            ' These types are entered only from the GridEnterCell path and only when the
            ' calibration is writable. If the vector flag is set, the layout mode is switched off
            ' and the command form is repopulated before entering.
            Case 1, 6, 9, 12, 13, 14, 15, 16, 17, 18, 19, 20, 22, 23, 24, 25, 26, 27, 28, 29, 30

                If dentro_GridEnterCell = True Then
                    If Calibrations(IndiceFinCalibr).BasicCalibrationInfo.ReadOnlyFlag = False Then
                        If IsVectorFlagSet(IndiceFinCalibr) Then
                            SetLayoutMode(IndiceFinCalibr, False)
                            PopolaFormComandi()
                        End If

                        SyncReferenceCalibrationSelection(IndiceFinCalibr)
                        EnterGridCell(IndiceFinCalibr, CalibrationMenus(IndiceFinCalibr).ElencoGruppiEOggettiTreeDEV.SelectedNode, False)
                    End If
                End If


            ' All other types are entered only from the select-cell path, and only when the window
            ' is not already inside Grid_EnterCell. This keeps the two event paths from entering
            ' the same cell twice.
            Case Else
                If dentro_Grid_SelectCell = True Then
                    If Calibrations(IndiceFinCalibr).Dentro_Grid_EnterCell = False Then
                        SyncReferenceCalibrationSelection(IndiceFinCalibr)
                        EnterGridCell(IndiceFinCalibr, CalibrationMenus(IndiceFinCalibr).ElencoGruppiEOggettiTreeDEV.SelectedNode, False)
                    End If
                End If


        End Select

        CalibrationMenus(IndiceFinCalibr).Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso = False

    End Sub

    ''' <summary>
    ''' Hides the splitter and edit options by default and keeps them hidden for shared-axis
    ''' objects. The listed types show them unless BPs are being edited; for example, type 3 with a
    ''' non-shared axis and no BP editing makes both visible before ApplyEditOptionsVisibility
    ''' refines them.
    ''' </summary>
    Sub UpdateGridPanelVisibility(ByVal IndiceFinCalibr As Integer, ByVal indice_oggetto As Integer)

        CalibrationMenus(IndiceFinCalibr).GridExpandableSplitter.Visible = False
        CalibrationMenus(IndiceFinCalibr).EditOptions.Visible = False

        If Calibrations(IndiceFinCalibr).OGGETTI_ARRAY(indice_oggetto).AsseCondiviso Then
            CalibrationMenus(IndiceFinCalibr).GridExpandableSplitter.Visible = False
            CalibrationMenus(IndiceFinCalibr).EditOptions.Visible = False

        Else
            Select Case Calibrations(IndiceFinCalibr).OGGETTI_ARRAY(indice_oggetto).tipo
                Case 2, 3, 4, 5, 7, 8, 60, 61, 62, 63, 64, 65, 67, 68, 72, 73, 74, 75
                    If IsEditingBPs(IndiceFinCalibr) = True Then
                        CalibrationMenus(IndiceFinCalibr).GridExpandableSplitter.Visible = False
                        CalibrationMenus(IndiceFinCalibr).EditOptions.Visible = False
                    Else
                        CalibrationMenus(IndiceFinCalibr).GridExpandableSplitter.Visible = True
                        CalibrationMenus(IndiceFinCalibr).EditOptions.Visible = True
                        ApplyEditOptionsVisibility(IndiceFinCalibr)
                    End If

                Case Else
                    CalibrationMenus(IndiceFinCalibr).GridExpandableSplitter.Visible = False
                    CalibrationMenus(IndiceFinCalibr).EditOptions.Visible = False

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the selected tree node into the linked reference window. This runs only when this
    ''' window is not itself a reference type and has a reference calibration loaded.
    ''' </summary>
    Sub SyncReferenceCalibrationSelection(ByVal IndiceFinCalibr As Integer)

        If Not Calibrations(IndiceFinCalibr).ReferenceCalibrationType Then
            'gestisce solo casi Dev-To-Doc o Doc-To-Dev... i casi Ref-To-Doc non vengono gestiti così
            If Calibrations(IndiceFinCalibr).ReferenceCalibrationLoaded Then


                ' Only a positive object index is mirrored. The reference window records it as its
                ' last selected object and enters the same tree node in its own grid.
                Select Case CType(CalibrationMenus(IndiceFinCalibr).ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, DescriptorLookup.GridRowKey).ObjectIndex
                    Case > 0
                        With Calibrations(Calibrations(IndiceFinCalibr).ReferenceCalibrationIndex)

                            .indice_ultimo_oggetto_selezionato = CType(CalibrationMenus(IndiceFinCalibr).ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, DescriptorLookup.GridRowKey).ObjectIndex

                            EnterGridCell(Calibrations(IndiceFinCalibr).ReferenceCalibrationIndex, CalibrationMenus(IndiceFinCalibr).ElencoGruppiEOggettiTreeDEV.SelectedNode, False)

                        End With
                End Select

            End If

        End If

    End Sub

End Module
End Namespace
