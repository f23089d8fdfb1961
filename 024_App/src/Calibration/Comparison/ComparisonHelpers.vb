' Pairs the four calibration window slots (0 to 3) for side-by-side comparison, picks a compare
' mode for each pair, and highlights the header labels and tree cells that differ. RefreshMenus
' walks every loaded, non-reference slot, hides its clone menu, clears its label colors and passes
' each slot of table type 0 or 1 to UpdateComparison. UpdateComparison picks a partner slot and
' writes each slot's index into the other's finestra_confronto. It then sets CompareMode_Class,
' the *_Possibile flags and memberCompareMode on both, and calls RefreshCompareView.
' RefreshCompareView can rebuild per-object match state with ResetObjectCompareState and then
' ApplyObjectComparisons, in that order, before recoloring. All of this state lives in
' AppState.CalibrationGlobals and is shared by every slot, so one slot's update changes its
' partner too.
Imports CalneZa.ECTConst
Imports GallaNor.Calibrazione
Imports GallaNor.Calibrazione.CalibrazioneClass
Imports TalvaLor
Imports DorroLio
Imports DevComponents.AdvTree
Imports CalneZa
Imports Nevron.System
Imports Nevron.Chart
Imports App.Calibration

Namespace Calibration.Comparison
Partial Module ComparisonHelpers

#Region "Dichiarazioni Pubbliche"

    Private _isRecalculating As Boolean

    ''' <summary>
    ''' Re-entry guard for RefreshMenus: it is True only while that loop runs, and a nested call
    ''' made during that time returns without doing anything.
    ''' </summary>
    Public IsRefreshing As Boolean
    Public DefaultCompareMode As Integer
    Public ComparisonLimit As Integer
    Public ClonedCount As Integer
    Public MaxObjectCount As Integer
    Public MaxGroupCount As Integer
    Public MinWindowIndex As Integer
    Public CODICE_calibrazione_gruppi_comuni_con_Id_Name As Integer
#End Region

#Region "Funzioni Pubbliche"

    ''' <summary>
    ''' Maps group Db_Index of window index_finestre to the group with the same ID_Db in the other
    ''' window. Groups are numbered from 1. Returns 0 when Db_Index is 0 and -1 when no group
    ''' matches. Example: if the other window has 3 groups and the second one matches, the result is
    ''' 2. The ByRef window index is read but never written.
    ''' </summary>
    Public Function FindGroupIndex(ByVal Db_Index As Integer, ByVal index_finestre As Integer, ByRef index_finestre_calibrazione_da_confrontare As Integer) As Integer

        Dim sum As Integer
        Dim index_gruppi As Integer
        Dim caption As String
        Dim sel_value As String
        Dim num_of_items As Integer

        ' Index 0 maps straight to 0 without a lookup, so GRUPPI_ARRAY(0) is never read.
        If Db_Index = 0 Then
            FindGroupIndex = 0
            Exit Function
        End If

        ' Name arrays are indexed by LanguageId + 1, as they are in HasUniqueObjectIds.
        caption = AppState.CalibrationGlobals.Calibrations(index_finestre).GRUPPI_ARRAY(Db_Index).nome(AppState.CalibrationGlobals.LanguageId + 1)

        sel_value = AppState.CalibrationGlobals.Calibrations(index_finestre).GRUPPI_ARRAY(Db_Index).ID_Db

        num_of_items = AppState.CalibrationGlobals.Calibrations(index_finestre_calibrazione_da_confrontare).num_gruppi

        sum = 1

        Do While sum <= num_of_items

            ' CompareMethod.Text makes the ID match case-insensitive, so "abc" and "ABC" count as
            ' the same group.
            If StrComp(sel_value, AppState.CalibrationGlobals.Calibrations(index_finestre_calibrazione_da_confrontare).GRUPPI_ARRAY(sum).ID_Db, CompareMethod.Text) = 0 Then

                index_gruppi = sum
                Exit Do

            End If

            sum = sum + 1

        Loop

        ' sum reaches num_of_items + 1 only when the loop runs past the end without a match.
        ' Example: with 3 groups and no match, sum ends at 4, giving -1. With 0 groups the loop
        ' never runs, sum stays 1 = 0 + 1, and the result is again -1.
        If sum = num_of_items + 1 Then

            'non ho trovato il gruppo (per es. "NO_CODE")

            FindGroupIndex = -1

        Else

            FindGroupIndex = index_gruppi

        End If

    End Function

    ''' <summary>
    ''' update_gui becomes UpdateComparison's update_offset. When it is True, a mode the user
    ''' already chose is kept wherever that method allows it.
    ''' </summary>
    Public Sub RefreshMenus(Optional ByVal update_gui As Boolean = False)

        If IsRefreshing Then Exit Sub

        IsRefreshing = True

        ' The slots are fixed at 0 to 3, the same range UpdateComparison searches for a partner.
        For index_finestre As Integer = 0 To 3

            ' Reference windows are never paired here, so their menus and labels are left as they
            ' are.
            If AppState.CalibrationGlobals.Calibrations(index_finestre).ReferenceCalibrationType Then Continue For

            If Not AppState.CalibrationGlobals.Calibrations(index_finestre).CalibrazioneCaricata Then Continue For

            If Not AppState.CalibrationGlobals.CalibrationMenus(index_finestre) Is Nothing Then

                ' The clone menu is hidden first, and UpdateComparison shows it again only when it
                ' pairs this slot. As a result, a slot that loses its partner ends up with the
                ' menu hidden.
                AppState.CalibrationGlobals.CalibrationMenus(index_finestre).clonemenu_Separator.Visible = False
                AppState.CalibrationGlobals.CalibrationMenus(index_finestre).Clonemenu2.Visible = False
                ' The edit menu and its separator need all three conditions: the grid filter is
                ' visible, Vettoreflag is set, and BPsInFaseEditazione is off.
                AppState.CalibrationGlobals.CalibrationMenus(index_finestre).modificamenu_separator.Visible = AppState.CalibrationGlobals.CalibrationMenus(index_finestre).Grid_Filter.Visible And AppState.CalibrationGlobals.Calibrations(index_finestre).Vettoreflag And Not AppState.CalibrationGlobals.Calibrations(index_finestre).BPsInFaseEditazione
                AppState.CalibrationGlobals.CalibrationMenus(index_finestre).modificamenu.Visible = AppState.CalibrationGlobals.CalibrationMenus(index_finestre).Grid_Filter.Visible And AppState.CalibrationGlobals.Calibrations(index_finestre).Vettoreflag And Not AppState.CalibrationGlobals.Calibrations(index_finestre).BPsInFaseEditazione

                ' Label colors start out transparent so that RefreshCompareView can recolor only
                ' the labels that really differ.
                AppState.CalibrationGlobals.CalibrationMenus(index_finestre).NOME_LABEL.BackColor = Color.Transparent
                AppState.CalibrationGlobals.CalibrationMenus(index_finestre).DATA_LABEL.BackColor = Color.Transparent
                AppState.CalibrationGlobals.CalibrationMenus(index_finestre).CHECKSUM_LABEL.BackColor = Color.Transparent

            End If

            If AppState.CalibrationGlobals.Calibrations(index_finestre).BasicCalibrationInfo.TabelType = 0 Or AppState.CalibrationGlobals.Calibrations(index_finestre).BasicCalibrationInfo.TabelType = 1 Then

                ' True forces the per-object match state to be rebuilt for every slot this loop
                ' refreshes.
                UpdateComparison(index_finestre, True, update_gui)

            End If

        Next

        IsRefreshing = False

    End Sub

    ''' <summary>
    ''' An ineligible or unloaded slot is unpaired from both sides. An eligible one is paired with
    ''' the first other eligible slot, or unpaired if there is none or the device types clash.
    ''' UpdateStableCompare controls whether object match state is rebuilt.
    ''' </summary>
    Public Sub UpdateComparison(ByVal index_finestre As Integer, ByVal UpdateStableCompare As Boolean, ByVal update_offset As Boolean)

        Dim gruppi_comuni As Integer
        Dim indice_component_tree As Integer
        Dim ind As Integer
        Dim OggettiSovrapponibili As Boolean

        ' And binds tighter than Or, so this reads as "table type is neither 0 nor 1, or the
        ' calibration is not loaded".
        If AppState.CalibrationGlobals.Calibrations(index_finestre).BasicCalibrationInfo.TabelType <> 0 And AppState.CalibrationGlobals.Calibrations(index_finestre).BasicCalibrationInfo.TabelType <> 1 Or Not AppState.CalibrationGlobals.Calibrations(index_finestre).CalibrazioneCaricata Then

            If Not AppState.CalibrationGlobals.Calibrations(index_finestre).finestra_confronto = -1 Then

                AppState.CalibrationGlobals.Calibrations(AppState.CalibrationGlobals.Calibrations(index_finestre).finestra_confronto).finestra_confronto = -1
                RefreshCompareView(AppState.CalibrationGlobals.Calibrations(index_finestre).finestra_confronto, True, False)

            End If

            AppState.CalibrationGlobals.Calibrations(index_finestre).finestra_confronto = -1
            RefreshCompareView(index_finestre, True, False)

        Else

            ' A partner qualifies when it is not a reference window, is not this slot, is loaded
            ' and has table type 0 or 1. The search stops at the first match, so gruppi_comuni is
            ' at most 1 and ind is the lowest qualifying slot.
            indice_component_tree = 0
            Do
                If Not AppState.CalibrationGlobals.Calibrations(indice_component_tree).ReferenceCalibrationType Then
                    If index_finestre <> indice_component_tree Then
                        If AppState.CalibrationGlobals.Calibrations(indice_component_tree).CalibrazioneCaricata Then
                            If AppState.CalibrationGlobals.Calibrations(indice_component_tree).BasicCalibrationInfo.TabelType = 0 Or AppState.CalibrationGlobals.Calibrations(indice_component_tree).BasicCalibrationInfo.TabelType = 1 Then
                                gruppi_comuni = gruppi_comuni + 1
                                ind = indice_component_tree
                                Exit Do
                            End If
                        End If
                    End If
                End If
                indice_component_tree = indice_component_tree + 1
            Loop While indice_component_tree <= 3

            If gruppi_comuni = 0 Then

                AppState.CalibrationGlobals.Calibrations(index_finestre).finestra_confronto = -1

                RefreshCompareView(index_finestre, True, False)

            Else

                Dim device_type_1 As Integer
                Dim device_type_2 As Integer

                device_type_1 = AppState.CalibrationGlobals.Calibrations(index_finestre).Requested_Calibration_Type
                device_type_2 = AppState.CalibrationGlobals.Calibrations(ind).Requested_Calibration_Type

                Dim ConfrontaCalibrazioni As Boolean

                ConfrontaCalibrazioni = True

                ' Different Requested_Calibration_Type values block a pairing only when
                ' OffsetValue is 0. Example: types 3 and 5 with OffsetValue 0 unpair both slots;
                ' with any other OffsetValue the two are still paired.
                If AppState.CalibrationGlobals.OffsetValue = 0 Then
                    If device_type_1 <> device_type_2 Then

                        AppState.CalibrationGlobals.Calibrations(ind).finestra_confronto = -1

                        RefreshCompareView(ind, True, False)

                        AppState.CalibrationGlobals.Calibrations(index_finestre).finestra_confronto = -1

                        RefreshCompareView(index_finestre, True, False)

                        ConfrontaCalibrazioni = False

                    End If
                End If


                If ConfrontaCalibrazioni Then

                    ' The pairing is written on both sides so that either slot can find the other
                    ' through finestra_confronto.
                    AppState.CalibrationGlobals.Calibrations(index_finestre).finestra_confronto = ind

                    AppState.CalibrationGlobals.Calibrations(ind).finestra_confronto = index_finestre

                    SyncCalibrationArrays(index_finestre)

                    Dim AggiornaConfronto As Boolean

                    ' There are three outcomes. CompareMode_Class is 0 when the two slots'
                    ' orientation check differs, 2 when both pass BothElfOriented, and 1
                    ' otherwise.
                    Dim Uniform_by_Class As Boolean = SameElfOrientation(index_finestre, ind)

                    If Uniform_by_Class = True Then

                        OggettiSovrapponibili = BothElfOriented(index_finestre, ind)

                        If OggettiSovrapponibili Then

                            AppState.CalibrationGlobals.CalibrationMenus(index_finestre).clonemenu_Separator.Visible = True
                            AppState.CalibrationGlobals.CalibrationMenus(index_finestre).Clonemenu2.Visible = True

                            AppState.CalibrationGlobals.CalibrationMenus(ind).clonemenu_Separator.Visible = True
                            AppState.CalibrationGlobals.CalibrationMenus(ind).Clonemenu2.Visible = True


                            AppState.CalibrationGlobals.Calibrations(index_finestre).CompareMode_Class = 2
                            AppState.CalibrationGlobals.Calibrations(index_finestre).CompareMode_NAME_Possibile = True
                            ' memberCompareMode is overwritten only when update_offset is False,
                            ' so a refresh started with update_gui True keeps the mode already
                            ' chosen.
                            If Not update_offset Then AppState.CalibrationGlobals.Calibrations(index_finestre).memberCompareMode = 4

                            AppState.CalibrationGlobals.Calibrations(ind).CompareMode_Class = 2
                            AppState.CalibrationGlobals.Calibrations(ind).CompareMode_NAME_Possibile = True
                            If Not update_offset Then AppState.CalibrationGlobals.Calibrations(ind).memberCompareMode = 4

                        Else

                            If AppState.CalibrationGlobals.Calibrations(index_finestre).finestra_confronto > -1 Then

                                AppState.CalibrationGlobals.CalibrationMenus(index_finestre).clonemenu_Separator.Visible = True
                                AppState.CalibrationGlobals.CalibrationMenus(index_finestre).Clonemenu2.Visible = True

                                AppState.CalibrationGlobals.CalibrationMenus(ind).clonemenu_Separator.Visible = True
                                AppState.CalibrationGlobals.CalibrationMenus(ind).Clonemenu2.Visible = True

                            Else

                                AppState.CalibrationGlobals.CalibrationMenus(index_finestre).clonemenu_Separator.Visible = False
                                AppState.CalibrationGlobals.CalibrationMenus(index_finestre).Clonemenu2.Visible = False

                                AppState.CalibrationGlobals.CalibrationMenus(ind).clonemenu_Separator.Visible = False
                                AppState.CalibrationGlobals.CalibrationMenus(ind).Clonemenu2.Visible = False

                            End If

                            ' In class 1, AreCalibrationsEquivalent decides the mode. Equivalent
                            ' calibrations allow mode 2, which is again kept when update_offset is
                            ' True. Otherwise mode 1 is forced on both slots, even when
                            ' update_offset is True.
                            AppState.CalibrationGlobals.Calibrations(index_finestre).CompareMode_Class = 1
                            AppState.CalibrationGlobals.Calibrations(ind).CompareMode_Class = 1

                            If AreCalibrationsEquivalent(index_finestre, ind) Then

                                AppState.CalibrationGlobals.Calibrations(index_finestre).CompareMode_ING_Possibile = True
                                If Not update_offset Then AppState.CalibrationGlobals.Calibrations(index_finestre).memberCompareMode = 2
                                AppState.CalibrationGlobals.Calibrations(ind).CompareMode_ING_Possibile = True
                                If Not update_offset Then AppState.CalibrationGlobals.Calibrations(ind).memberCompareMode = 2

                            Else

                                AppState.CalibrationGlobals.Calibrations(index_finestre).CompareMode_ING_Possibile = False
                                AppState.CalibrationGlobals.Calibrations(index_finestre).memberCompareMode = 1
                                AppState.CalibrationGlobals.Calibrations(ind).CompareMode_ING_Possibile = False
                                AppState.CalibrationGlobals.Calibrations(ind).memberCompareMode = 1

                            End If

                        End If

                    Else

                        ' Mode 0 turns member comparison off for both slots. RefreshCompareView
                        ' then leaves the header labels transparent, because it colors them only
                        ' when memberCompareMode is not 0.
                        AppState.CalibrationGlobals.Calibrations(index_finestre).CompareMode_Class = 0
                        AppState.CalibrationGlobals.Calibrations(index_finestre).CompareMode_ING_Possibile = False
                        AppState.CalibrationGlobals.Calibrations(index_finestre).CompareMode_NAME_Possibile = False
                        AppState.CalibrationGlobals.Calibrations(index_finestre).memberCompareMode = 0

                        AppState.CalibrationGlobals.Calibrations(ind).CompareMode_Class = 0
                        AppState.CalibrationGlobals.Calibrations(ind).CompareMode_ING_Possibile = False
                        AppState.CalibrationGlobals.Calibrations(ind).CompareMode_NAME_Possibile = False
                        AppState.CalibrationGlobals.Calibrations(ind).memberCompareMode = 0

                    End If

                    AggiornaConfronto = UpdateStableCompare

                    ' Table type 1 must be read in full before it can be compared. The read covers
                    ' bytes 0 to num_bytes_tabella - 1 with MaxDownloadBuffer, and GiaLettaTutta
                    ' makes this happen once per load.
                    If AppState.CalibrationGlobals.Calibrations(index_finestre).BasicCalibrationInfo.TabelType = 1 Then

                        If Not AppState.CalibrationGlobals.Calibrations(index_finestre).GiaLettaTutta Then
                            If CalibrationGridHelper.LeggiStatoCalibrazioneCompleta(index_finestre, 0, AppState.CalibrationGlobals.Calibrations(index_finestre).BasicCalibrationInfo.num_bytes_tabella - 1, AppState.CalibrationGlobals.Calibrations(index_finestre).BasicCalibrationInfo.MaxDownloadBuffer) Then
                                AppState.CalibrationGlobals.Calibrations(index_finestre).GiaLettaTutta = True
                                CalibrationGridHelper.MarkAllObjectsRead(index_finestre)
                            Else
                                ' When the full read fails, both slots are unpaired, although the
                                ' CompareMode fields set above stay as they are.
                                AppState.CalibrationGlobals.Calibrations(index_finestre).finestra_confronto = -1
                                AppState.CalibrationGlobals.Calibrations(ind).finestra_confronto = -1
                            End If
                            ' After any read attempt the object match state is rebuilt, even if
                            ' the caller passed UpdateStableCompare False, because the data or the
                            ' pairing may have changed.
                            AggiornaConfronto = True
                        End If

                    End If

                    ' Only this slot is refreshed here. The partner's view is refreshed when the
                    ' partner itself is passed to UpdateComparison, as RefreshMenus does for each
                    ' slot.
                    RefreshCompareView(index_finestre, AggiornaConfronto, False)

                End If

            End If

            ' This runs for every eligible slot, whether or not a partner was found.
            RefreshReferenceCompare(index_finestre, UpdateStableCompare)

        End If

        ' This runs on both branches, so the compare status is updated after every call.
        UpdateCompareStatus()

    End Sub

    ''' <summary>
    ''' Returns True when every object apart from types 51 and 52 has a non-Nothing display
    ''' identifier and no two identifiers are equal. List.Contains compares strings
    ''' case-sensitively, so "A" and "a" count as distinct. With no objects the result is True.
    ''' </summary>
    Public Function HasUniqueObjectIds(ByVal index As Integer) As Boolean

        Dim UGUALE As Boolean = True
        Dim List_Names As New List(Of String)
        Dim num_objects As Integer

        num_objects = AppState.CalibrationGlobals.Calibrations(index).num_oggetti

        For i As Integer = 1 To num_objects

            Select Case AppState.CalibrationGlobals.Calibrations(index).OGGETTI_ARRAY(i).tipo

                Case 51, 52

                    Continue For

            End Select


            Dim object_name As String

            object_name = AppState.CalibrationGlobals.Calibrations(index).OGGETTI_ARRAY(i).DisplayIdentifierOggetto(AppState.CalibrationGlobals.LanguageId + 1)

            ' A missing identifier counts as a failure, because a name-based match could not find
            ' that object.
            If object_name Is Nothing Then

                UGUALE = False
                Exit For
            End If

            If List_Names.Contains(object_name) Then

                UGUALE = False
                Exit For

            End If

            List_Names.Add(object_name)

        Next

        HasUniqueObjectIds = UGUALE

    End Function

    ''' <summary>
    ''' Clears the per-object match results for objects 1 to num_oggetti, using -1 to mean no
    ''' counterpart in the partner window. RefreshCompareView calls it before ApplyObjectComparisons
    ''' so that no stale match survives a change of partner.
    ''' </summary>
    Public Sub ResetObjectCompareState(ByVal indice_calibrazione As Integer)

        Dim num_objects As Integer

        num_objects = AppState.CalibrationGlobals.Calibrations(indice_calibrazione).num_oggetti

        For i As Integer = 1 To num_objects

            AppState.CalibrationGlobals.Calibrations(indice_calibrazione).OGGETTI_ARRAY(i).Compare_Stabile = False
            AppState.CalibrationGlobals.Calibrations(indice_calibrazione).OGGETTI_ARRAY(i).Compare_Uguale = False
            AppState.CalibrationGlobals.Calibrations(indice_calibrazione).OGGETTI_ARRAY(i).Compare_indice_oggetto_finestra_confronto = -1

        Next

    End Sub

    ''' <summary>
    ''' Passes each object from 1 to num_oggetti, together with True, to ConfrontaOggetto, which
    ''' fills in that object's match state. The fourth argument is reused for every object, and its
    ''' value is not read here.
    ''' </summary>
    Public Sub ApplyObjectComparisons(ByVal indice_calibrazione As Integer)

        Dim indice_oggetto_confronto As Integer
        Dim num_objects As Integer

        num_objects = AppState.CalibrationGlobals.Calibrations(indice_calibrazione).num_oggetti

        For i As Integer = 1 To num_objects

            ConfrontaOggetto(indice_calibrazione, True, i, indice_oggetto_confronto)

        Next

    End Sub

    ''' <summary>
    ''' Picks the highlight color from the partner slot. A negative index, meaning no partner, or a
    ''' non-reference partner gives the side-by-side color, and a reference partner gives the
    ''' reference color.
    ''' </summary>
    Public Function GetDifferenceColor(ByVal indice_calibrazione_corrente As Integer) As Color

        If indice_calibrazione_corrente < 0 Then

            Return COLORE_VALORI_DIVERSI_2_CALIBRAZIONI_AFFIANCATE

        Else

            If AppState.CalibrationGlobals.Calibrations(indice_calibrazione_corrente).ReferenceCalibrationType Then

                Return COLORE_VALORI_DIVERSI_DA_REFERENCE

            Else

                Return COLORE_VALORI_DIVERSI_2_CALIBRAZIONI_AFFIANCATE

            End If

        End If

    End Function

    ''' <summary>
    ''' UpdateStableCompare rebuilds object matches before any coloring. NoUI is passed only to the
    ''' grid highlight at the end.
    ''' </summary>
    Public Sub RefreshCompareView(ByVal indice_calibrazione_corrente As Integer, ByVal UpdateStableCompare As Boolean, ByVal NoUI As Boolean)

        Dim finestra_confronto As Integer
        Dim modificaaltrafinestra As Boolean = False

        If UpdateStableCompare Then

            ResetObjectCompareState(indice_calibrazione_corrente)

            ApplyObjectComparisons(indice_calibrazione_corrente)

        End If

        ' Name, date and checksum labels are colored only while the slot is paired, its mode is
        ' not 0 and no reference calibration is loaded. In every other case all three are set to
        ' transparent.
        If AppState.CalibrationGlobals.Calibrations(indice_calibrazione_corrente).finestra_confronto >= 0 And AppState.CalibrationGlobals.Calibrations(indice_calibrazione_corrente).memberCompareMode <> 0 And Not AppState.CalibrationGlobals.Calibrations(indice_calibrazione_corrente).ReferenceCalibrationLoaded Then

            finestra_confronto = AppState.CalibrationGlobals.Calibrations(indice_calibrazione_corrente).finestra_confronto
            ' Each label is compared by its text with the same label in the partner window. Only
            ' the labels that differ get the highlight color.
            If AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).NOME_LABEL.Text <> AppState.CalibrationGlobals.CalibrationMenus(finestra_confronto).NOME_LABEL.Text Then

                AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).NOME_LABEL.BackColor = GetDifferenceColor(finestra_confronto)

            Else

                AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).NOME_LABEL.BackColor = Color.Transparent

            End If

            If AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).DATA_LABEL.Text <> AppState.CalibrationGlobals.CalibrationMenus(finestra_confronto).DATA_LABEL.Text Then

                AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).DATA_LABEL.BackColor = GetDifferenceColor(finestra_confronto)

            Else

                AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).DATA_LABEL.BackColor = Color.Transparent

            End If

            If AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).CHECKSUM_LABEL.Text <> AppState.CalibrationGlobals.CalibrationMenus(finestra_confronto).CHECKSUM_LABEL.Text Then

                AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).CHECKSUM_LABEL.BackColor = GetDifferenceColor(finestra_confronto)

            Else

                AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).CHECKSUM_LABEL.BackColor = Color.Transparent

            End If


        Else

            AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).NOME_LABEL.BackColor = Color.Transparent
            AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).DATA_LABEL.BackColor = Color.Transparent
            AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).CHECKSUM_LABEL.BackColor = Color.Transparent

        End If

        ' The tree is updated only when HasComparison returns True, and always from root node 0,
        ' which is why the node count is checked first.
        If HasComparison(indice_calibrazione_corrente) Then

            If AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then


                ' Matching nodes are colored from the root before the columns are updated.
                ColorMatchingNodes(indice_calibrazione_corrente, AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).ElencoGruppiEOggettiTreeDEV.Nodes(0), True)

                Dim opzione As Boolean

                ' The invalidated comparison is applied to the columns when the window is unpaired
                ' or its compare mode is off; ResetValidation then clears it after use.
                If AppState.CalibrationGlobals.Calibrations(indice_calibrazione_corrente).confronto_svalidato And (AppState.CalibrationGlobals.Calibrations(indice_calibrazione_corrente).finestra_confronto = -1 Or AppState.CalibrationGlobals.Calibrations(indice_calibrazione_corrente).memberCompareMode = 0) Then

                    ' The True case is the one the existing comment above the If describes; in
                    ' every other case the columns are updated with False.
                    opzione = True

                Else

                    opzione = False

                End If

                UpdateComparisonColumns(indice_calibrazione_corrente, AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).ElencoGruppiEOggettiTreeDEV.Nodes(0), opzione)

                ResetValidation(indice_calibrazione_corrente)

            End If


            ' The tree is refreshed even when it has no nodes, as long as HasComparison returned
            ' True.
            AppState.CalibrationGlobals.CalibrationMenus(indice_calibrazione_corrente).ElencoGruppiEOggettiTreeDEV.Refresh()

        End If

        ' Grid highlighting applies only to slots whose vector flag is set. modificaaltrafinestra
        ' is always False here.
        If CalibrationGridHelper.IsVectorFlagSet(indice_calibrazione_corrente) Then

            CalibrationGridHelper.ApplyComparisonHighlight(indice_calibrazione_corrente, True, modificaaltrafinestra, NoUI)

        End If


    End Sub

    ''' <summary>
    ''' Writes the back color only when it differs from the current StyleNormal value, so setting
    ''' the same color again leaves the cell style untouched.
    ''' </summary>
    Public Sub SetCellBackColor(ByVal CompareModoCell As DevComponents.AdvTree.Cell, ByVal CompareModoCellColor As Color)

        If CompareModoCell.StyleNormal.BackColor <> CompareModoCellColor Then

            CompareModoCell.StyleNormal.BackColor = CompareModoCellColor

        End If

    End Sub

#End Region

End Module
End Namespace
