' Links pairs of the four calibration windows (indexes 0 to 3) for side-by-side comparison,
' colours their trees by the result, and copies differing values from one window into the other.
' All state lives in shared module arrays: GridStates holds each window's pairing
' (finestra_confronto), comparison class and memberCompareMode; CalibrationParams holds per-object
' descriptors with a cached comparison result; CalibEditors holds the editor controls.
' SetComparisonPair picks the partner and the mode, RefreshCompareColors rebuilds the per-object
' cache through CompareObjectAt and repaints labels and tree, and CycleCompareMode moves both
' partners through the mode sequence. Comparisons against a reference calibration temporarily
' repoint the pairing fields at the reference window and then restore them.
Imports AppContext.AppState
Imports Calibration
Imports CalibrationGrid
Imports DataReaders
Imports CalneZa

Namespace CalibrationCompare
Partial Module CompareLogic

#Region "Variabili"

    ''' <summary>
    ''' Re-entrancy guard for CompareWithReference: while it is True, a nested call returns at once
    ''' and leaves the swapped pairing fields alone.
    ''' </summary>
    Private _isComparingWithReference As Boolean
    ''' <summary>
    ''' Re-entrancy guard for UpdateMenuVisibility, set for the whole pass over the four windows so
    ''' that a nested call made during the pass returns at once.
    ''' </summary>
    Public _isUpdatingMenus As Boolean
    ''' <summary>
    ''' Indexes into each object row's Cells collection used by ColorizeObjectRow; _colName is the
    ''' cell whose text is read as a number against the reference, and _colStatus gets the overall
    ''' equal or different colour.
    ''' </summary>
    Public _colIdentifier As Integer
    Public _colDescription As Integer
    Public _colNotes As Integer
    Public _colName As Integer
    Public _colUnit As Integer
    Public _colValue As Integer
    Public _colStatus As Integer

#End Region

    ''' <summary>
    ''' Returns the 1-based index of the group in window FWIndex whose ID_Db equals, ignoring case,
    ''' the ID_Db of group ObjIndex in window IndiceCalibrazione, or -1 when none does; group 0 maps
    ''' straight to 0. For example, if group 3 of window 0 has ID_Db "abc" and group 5 of window 1
    ''' has "ABC", FindGroupIndex(3, 0, 1) returns 5. FWIndex is passed ByRef but is only read.
    ''' </summary>
    Public Function FindGroupIndex(ByVal ObjIndex As Integer, ByVal IndiceCalibrazione As Integer, ByRef FWIndex As Integer) As Integer

        ' Index 0 is treated as the same group in every window, so no lookup is made for it.
        If ObjIndex = 0 Then Return 0

        Dim obj_name As String
        Dim obj_id As String
        obj_name = GroupDescriptors(IndiceCalibrazione, ObjIndex).nome(LanguageIndex + 1)
        obj_id = GroupDescriptors(IndiceCalibrazione, ObjIndex).ID_Db
        Dim J As Integer

        ' The first match in groups 1 to num_gruppi wins, so duplicate ID_Db values in the target
        ' window always resolve to the lowest index.
        For J = 1 To GridStates(FWIndex).num_gruppi
            If StrComp(obj_id, GroupDescriptors(FWIndex, J).ID_Db, CompareMethod.Text) = 0 Then
                FindGroupIndex = J
                Exit Function
            End If
        Next
        FindGroupIndex = -1

    End Function

    ''' <summary>
    ''' Resets the clone menu, edit menu and header label colours of every loaded, non-reference
    ''' window, then re-pairs each window whose Base.TabelType is 0 or 1 through SetComparisonPair
    ''' with SbiancaDiff True. ChiamatoDaCambioBaseGruppo is passed through so that, when True,
    ''' SetComparisonPair keeps the memberCompareMode already chosen instead of resetting it to the
    ''' default of the comparison class.
    ''' </summary>
    Public Sub UpdateMenuVisibility(Optional ByVal ChiamatoDaCambioBaseGruppo As Boolean = False)

        If _isUpdatingMenus = True Then Exit Sub
        _isUpdatingMenus = True

        Dim I As Integer

        ' Windows are scanned in fixed order 0 to 3, so with two qualifying windows each call
        ' pairs one with the other, and the later call sees the link set by the earlier one.
        For I = 0 To 3
            If GridStates(I).ReferenceCalibrationType = False Then
                If GridStates(I).CalibrazioneCaricata = True Then
                    If CalibEditors(I) IsNot Nothing Then
                        CalibEditors(I).clonemenu_Separator.Visible = False
                        CalibEditors(I).Clonemenu2.Visible = False
                        ' The edit menu and its separator show only when the grid filter is
                        ' visible, Vettoreflag is set and BPsInFaseEditazione is False.
                        CalibEditors(I).modificamenu_separator.Visible = CalibEditors(I).Grid_Filter.Visible And GridStates(I).Vettoreflag And Not GridStates(I).BPsInFaseEditazione
                        CalibEditors(I).modificamenu.Visible = CalibEditors(I).Grid_Filter.Visible And GridStates(I).Vettoreflag And Not GridStates(I).BPsInFaseEditazione
                        ' Labels are cleared to Transparent here; RefreshCompareColors paints them
                        ' again only if the window ends up paired with a non-zero mode.
                        CalibEditors(I).NOME_LABEL.BackColor = Color.Transparent
                        CalibEditors(I).DATA_LABEL.BackColor = Color.Transparent
                        CalibEditors(I).CHECKSUM_LABEL.BackColor = Color.Transparent
                    End If
                    ' Windows of any other TabelType keep the menus set above and get no pairing
                    ' call in this pass.
                    If GridStates(I).Base.TabelType = 0 Or GridStates(I).Base.TabelType = 1 Then
                        SetComparisonPair(I, True, ChiamatoDaCambioBaseGruppo)
                    End If
                End If
            End If
        Next

        _isUpdatingMenus = False

    End Sub

    ''' <summary>
    ''' Pairs window IndiceCalibrazione with the first other loaded, non-reference window of
    ''' TabelType 0 or 1, writes each one's index into the other's finestra_confronto, sets
    ''' comparison class and mode for both, then recolours and refreshes the reference overlay and
    ''' status bar. SbiancaDiff True makes RefreshCompareColors rebuild the per-object cache.
    ''' ChiamatoDaCambioBaseGruppo True keeps the current memberCompareMode in the cases where a
    ''' default of 4 or 2 would otherwise be applied.
    ''' </summary>
    Public Sub SetComparisonPair(ByVal IndiceCalibrazione As Integer, ByVal SbiancaDiff As Boolean, ByVal ChiamatoDaCambioBaseGruppo As Boolean)

        Dim i As Integer
        Dim IDX_ALTRA_FINESTRA_CALIBRAZIONE_ As Integer = 0
        Dim ContatoreCalibrazioneCondicisionIncludentiBPS As Short = 0

        ' And binds tighter than Or, so this reads (TabelType not 0 and not 1) Or not loaded:
        ' either condition unpairs the window.
        If GridStates(IndiceCalibrazione).Base.TabelType <> 0 And GridStates(IndiceCalibrazione).Base.TabelType <> 1 Or Not GridStates(IndiceCalibrazione).CalibrazioneCaricata Then
            ' Before dropping its own link the window clears its partner's link too, so no window
            ' is left pointing at one that no longer points back.
            If Not GridStates(IndiceCalibrazione).finestra_confronto = -1 Then
                GridStates(GridStates(IndiceCalibrazione).finestra_confronto).finestra_confronto = -1
                RefreshCompareColors(GridStates(IndiceCalibrazione).finestra_confronto, True, False)
            End If
            GridStates(IndiceCalibrazione).finestra_confronto = -1
            RefreshCompareColors(IndiceCalibrazione, True, False)
        Else

            'cerco la finestra di confronto 
            For i = 0 To 3
                ' Exit For stops at the first qualifying window, so the counter can only be 0 or 1
                ' and the partner is always the lowest such index.
                If GridStates(i).ReferenceCalibrationType = False Then
                    If i <> IndiceCalibrazione Then
                        If GridStates(i).CalibrazioneCaricata Then
                            If GridStates(i).Base.TabelType = 0 Or GridStates(i).Base.TabelType = 1 Then
                                ContatoreCalibrazioneCondicisionIncludentiBPS += 1
                                IDX_ALTRA_FINESTRA_CALIBRAZIONE_ = i
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next
            ' No partner available: this window is unpaired and its cache is rebuilt with compare
            ' off.
            If ContatoreCalibrazioneCondicisionIncludentiBPS = 0 Then
                'mi disattivo da tutti
                GridStates(IndiceCalibrazione).finestra_confronto = -1
                RefreshCompareColors(IndiceCalibrazione, True, False)
            Else
                ' requested_Calibration_Type of both windows is read here and only matters when
                ' CalibrationModePolicy is 0.
                Dim modescrizione As Integer = GridStates(IndiceCalibrazione).requested_Calibration_Type
                Dim modescrizione2 As Integer = GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).requested_Calibration_Type
                Dim OkAssegnaCalibrazione As Boolean = True

                ' Under policy 0 two windows with different requested types are not paired, and
                ' both links are cleared and recoloured.
                If CalibrationModePolicy = 0 Then
                    If modescrizione <> modescrizione2 Then
                        GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).finestra_confronto = -1
                        RefreshCompareColors(IDX_ALTRA_FINESTRA_CALIBRAZIONE_, True, False)
                        GridStates(IndiceCalibrazione).finestra_confronto = -1
                        RefreshCompareColors(IndiceCalibrazione, True, False)
                        OkAssegnaCalibrazione = False
                    End If
                End If

                'a)finestra_confronto
                If OkAssegnaCalibrazione Then
                    ' Links are always set in both directions; later code assumes
                    ' finestra_confronto of the partner points back.
                    GridStates(IndiceCalibrazione).finestra_confronto = IDX_ALTRA_FINESTRA_CALIBRAZIONE_
                    GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).finestra_confronto = IndiceCalibrazione

                    ' Comparison class: same ElfOriented flag on both and both ElfOriented with
                    ' tipo_descrittore 1 gives class 2 (mode 4); same flag otherwise gives class 1
                    ' (mode 2 if AreObjectsIdentical, else 1); different flags give class 0 with
                    ' mode 0, which switches member comparison off.
                    If HaveSameElfOrientation(IndiceCalibrazione, IDX_ALTRA_FINESTRA_CALIBRAZIONE_) Then
                        If AreBothElfOriented(IndiceCalibrazione, IDX_ALTRA_FINESTRA_CALIBRAZIONE_) Then
                            'entrambe elf oriented
                            CalibEditors(IndiceCalibrazione).clonemenu_Separator.Visible = True
                            CalibEditors(IndiceCalibrazione).Clonemenu2.Visible = True

                            ' For a VirtualCalibration window the file menu is shown and the clone
                            ' separator hidden again, overriding the line above.
                            If GridStates(IndiceCalibrazione).VirtualCalibration Then
                                CalibEditors(IndiceCalibrazione).filemenu.Visible = True
                                CalibEditors(IndiceCalibrazione).clonemenu_Separator.Visible = False
                            End If

                            CalibEditors(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).clonemenu_Separator.Visible = True
                            CalibEditors(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).Clonemenu2.Visible = True

                            If GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).VirtualCalibration Then
                                CalibEditors(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).filemenu.Visible = True
                                CalibEditors(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).clonemenu_Separator.Visible = False
                            End If

                            GridStates(IndiceCalibrazione).CompareMode_Class = 2
                            GridStates(IndiceCalibrazione).CompareMode_NAME_Possibile = True

                            ' After a group base change the user's existing mode for class 2 is
                            ' kept; only CompareMode_Class and the name flag are refreshed.
                            If Not ChiamatoDaCambioBaseGruppo Then
                                GridStates(IndiceCalibrazione).memberCompareMode = 4
                            End If

                            GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).CompareMode_Class = 2
                            GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).CompareMode_NAME_Possibile = True

                            If Not ChiamatoDaCambioBaseGruppo Then
                                GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).memberCompareMode = 4
                            End If
                        Else
                            CalibEditors(IndiceCalibrazione).clonemenu_Separator.Visible = False
                            CalibEditors(IndiceCalibrazione).Clonemenu2.Visible = False
                            If GridStates(IndiceCalibrazione).VirtualCalibration Then
                                CalibEditors(IndiceCalibrazione).filemenu.Visible = False
                            End If

                            CalibEditors(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).clonemenu_Separator.Visible = False
                            CalibEditors(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).Clonemenu2.Visible = False
                            If GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).VirtualCalibration Then
                                CalibEditors(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).filemenu.Visible = False
                            End If

                            GridStates(IndiceCalibrazione).CompareMode_Class = 1
                            GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).CompareMode_Class = 1
                            ' AreObjectsIdentical can add empty descriptors to the partner window
                            ' when it has fewer objects, raising its num_oggetti.
                            If AreObjectsIdentical(IndiceCalibrazione, IDX_ALTRA_FINESTRA_CALIBRAZIONE_) = True Then
                                GridStates(IndiceCalibrazione).CompareMode_ING_Possibile = True

                                If Not ChiamatoDaCambioBaseGruppo Then
                                    GridStates(IndiceCalibrazione).memberCompareMode = 2
                                End If

                                GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).CompareMode_ING_Possibile = True

                                If Not ChiamatoDaCambioBaseGruppo Then
                                    GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).memberCompareMode = 2
                                End If
                            Else
                                ' In this branch mode 1 is written for both windows whether or not
                                ' ChiamatoDaCambioBaseGruppo is set.
                                GridStates(IndiceCalibrazione).CompareMode_ING_Possibile = False
                                GridStates(IndiceCalibrazione).memberCompareMode = 1
                                GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).CompareMode_ING_Possibile = False
                                GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).memberCompareMode = 1
                            End If

                        End If
                    Else
                        ' Different ElfOriented flags leave both windows linked but with every
                        ' comparison flag False and mode 0.
                        GridStates(IndiceCalibrazione).CompareMode_Class = 0
                        GridStates(IndiceCalibrazione).CompareMode_ING_Possibile = False
                        GridStates(IndiceCalibrazione).CompareMode_NAME_Possibile = False
                        GridStates(IndiceCalibrazione).memberCompareMode = 0
                        GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).CompareMode_Class = 0
                        GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).CompareMode_ING_Possibile = False
                        GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).CompareMode_NAME_Possibile = False
                        GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).memberCompareMode = 0
                    End If

                    ' cambiamento_base decides whether RefreshCompareColors rebuilds the
                    ' per-object cache; it starts from the caller's SbiancaDiff.
                    Dim cambiamento_base As Boolean = SbiancaDiff
                    ' A TabelType 1 window not yet fully read is downloaded from byte 0 to
                    ' num_bytes_tabella - 1 with MaxDownloadBuffer before comparing. On success
                    ' every object is marked read; on failure both links are cleared. Either way
                    ' the cache is rebuilt.
                    If GridStates(IndiceCalibrazione).Base.TabelType = 1 Then
                        If Not GridStates(IndiceCalibrazione).GiaLettaTutta Then
                            If CalibrationLoader.DownloadTableRange(IndiceCalibrazione, 0, GridStates(IndiceCalibrazione).Base.num_bytes_tabella - 1, GridStates(IndiceCalibrazione).Base.MaxDownloadBuffer) Then
                                GridStates(IndiceCalibrazione).GiaLettaTutta = True
                                CalibrationLoader.MarkAllObjectsRead(IndiceCalibrazione)
                            Else
                                GridStates(IndiceCalibrazione).finestra_confronto = -1
                                GridStates(IDX_ALTRA_FINESTRA_CALIBRAZIONE_).finestra_confronto = -1
                            End If
                            cambiamento_base = True
                        End If
                    End If
                    ' Only this window is repainted here; the partner is repainted when it gets
                    ' its own pass or its own refresh.
                    RefreshCompareColors(IndiceCalibrazione, cambiamento_base, False)
                End If

            End If

            ' The reference overlay runs in both the paired and unpaired outcomes, because it
            ' depends only on ReferenceCalibrationLoaded.
            RefreshReferenceCompare(IndiceCalibrazione, SbiancaDiff)

        End If

        ' Runs on every path so the status bar always reflects the pairing just set or cleared.
        UpdateCompareStatusBar()

    End Sub

    ''' <summary>
    ''' Returns False when any object, other than types 51 and 52, has a display identifier of
    ''' Nothing in the current language, or when two such identifiers are equal. List.Contains uses
    ''' ordinal, case-sensitive equality, so "A" and "a" are distinct, while two empty strings count
    ''' as a duplicate. For example, the names "A", "B", "A" stop the loop at the third object with
    ''' False. CycleCompareMode uses it to allow modes 6 and 5.
    ''' </summary>
    Public Function HasUniqueObjectNames(ByVal IndiceCalibrazione As Integer) As Boolean
        ' ritorna false se un elemento non ha nome o se due elementi hanno lo stesso nome
        HasUniqueObjectNames = True

        Dim cerco As New List(Of String)

        Dim ln As Integer
        Dim k As Integer
        Dim K_name As String
        ln = GridStates(IndiceCalibrazione).num_oggetti

        Dim tipo_obj As Int16
        For k = 1 To ln
            tipo_obj = CalibrationParams(IndiceCalibrazione, k).tipo
            Select Case tipo_obj
                Case 51, 52
                    Continue For
            End Select
            K_name = CalibrationParams(IndiceCalibrazione, k).DisplayIdentifierOggetto(LanguageIndex + 1)
            If K_name Is Nothing Then
                HasUniqueObjectNames = False
                Exit For
            End If
            If cerco.Contains(K_name) Then
                HasUniqueObjectNames = False
                Exit For
            End If
            cerco.Add(K_name)
        Next

    End Function

    ''' <summary>
    ''' Clears the cached comparison of every object 1 to num_oggetti so that the next
    ''' CompareObjectAt call recomputes it instead of returning Compare_Uguale.
    ''' </summary>
    Public Sub ResetCompareState(ByVal indice_calibrazione As Integer)

        Dim num_oggetti As Integer = GridStates(indice_calibrazione).num_oggetti
        Dim i As Integer
        For i = 1 To num_oggetti
            CalibrationParams(indice_calibrazione, i).Compare_Stabile = False
            CalibrationParams(indice_calibrazione, i).Compare_Uguale = False
            CalibrationParams(indice_calibrazione, i).Compare_indice_oggetto_finestra_confronto = -1
        Next

    End Sub

    ''' <summary>
    ''' Forces a fresh CompareObjectAt for every object; the return values are discarded and only
    ''' the cache written as a side effect is used, so it is meant to follow ResetCompareState.
    ''' </summary>
    Public Sub RecomputeObjectCompare(ByVal indice_calibrazione As Integer)

        Dim IDX_ITEM_TROVATO As Integer

        Dim num_oggetti As Integer = GridStates(indice_calibrazione).num_oggetti

        Dim i As Integer
        For i = 1 To num_oggetti
            CompareObjectAt(indice_calibrazione, True, i, IDX_ITEM_TROVATO)
        Next

    End Sub

    ''' <summary>
    ''' Chooses the colour for a differing cell: the reference colour when the comparison target is
    ''' a reference-type window, otherwise the side-by-side colour, which is also used for a
    ''' negative target.
    ''' </summary>
    Public Function GetDifferenceColor(ByVal IndiceCalibrazioneFinestraConfronto As Integer) As Color

        If IndiceCalibrazioneFinestraConfronto < 0 Then
            Return ECTConst.COLORE_VALORI_DIVERSI_2_CALIBRAZIONI_AFFIANCATE
        Else
            If GridStates(IndiceCalibrazioneFinestraConfronto).ReferenceCalibrationType = True Then
                Return ECTConst.COLORE_VALORI_DIVERSI_DA_REFERENCE
            Else
                Return ECTConst.COLORE_VALORI_DIVERSI_2_CALIBRAZIONI_AFFIANCATE
            End If
        End If

    End Function

    ''' <summary>
    ''' Repaints the comparison state of one window: optionally rebuilds the per-object cache,
    ''' colours the name, date and checksum labels, walks the group tree to colour groups and value
    ''' rows, then hands the vector view to ApplyComparisonColors. ChiamatoDaDistruggiCalibrazione
    ''' is passed only to that last call.
    ''' </summary>
    Public Sub RefreshCompareColors(ByVal indice_calibrazione As Integer, ByVal modificaSoloZoneDiverse As Boolean, ByVal ChiamatoDaDistruggiCalibrazione As Boolean)

        ' True rebuilds the cache first (reset, then forced recompute); False paints from cached
        ' results, which is quicker but shows stale results if the data changed.
        If modificaSoloZoneDiverse Then
            ResetCompareState(indice_calibrazione)
            RecomputeObjectCompare(indice_calibrazione)
        End If

        ' Header labels are compared only with an active pair, a non-zero mode and no reference
        ' loaded; in every other case they are made Transparent.
        If GridStates(indice_calibrazione).finestra_confronto >= 0 And GridStates(indice_calibrazione).memberCompareMode <> 0 And Not GridStates(indice_calibrazione).ReferenceCalibrationLoaded Then

            'compare nome
            If CalibEditors(indice_calibrazione).NOME_LABEL.Text <> CalibEditors(GridStates(indice_calibrazione).finestra_confronto).NOME_LABEL.Text Then
                CalibEditors(indice_calibrazione).NOME_LABEL.BackColor = GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto)
            Else
                CalibEditors(indice_calibrazione).NOME_LABEL.BackColor = Color.Transparent
            End If

            'compare data
            If CalibEditors(indice_calibrazione).DATA_LABEL.Text <> CalibEditors(GridStates(indice_calibrazione).finestra_confronto).DATA_LABEL.Text Then
                CalibEditors(indice_calibrazione).DATA_LABEL.BackColor = GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto)
            Else
                CalibEditors(indice_calibrazione).DATA_LABEL.BackColor = Color.Transparent
            End If

            'compare checksum
            If CalibEditors(indice_calibrazione).CHECKSUM_LABEL.Text <> CalibEditors(GridStates(indice_calibrazione).finestra_confronto).CHECKSUM_LABEL.Text Then
                CalibEditors(indice_calibrazione).CHECKSUM_LABEL.BackColor = GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto)
            Else
                CalibEditors(indice_calibrazione).CHECKSUM_LABEL.BackColor = Color.Transparent
            End If
        Else
            CalibEditors(indice_calibrazione).NOME_LABEL.BackColor = Color.Transparent
            CalibEditors(indice_calibrazione).DATA_LABEL.BackColor = Color.Transparent
            CalibEditors(indice_calibrazione).CHECKSUM_LABEL.BackColor = Color.Transparent
        End If

        Dim NessunaDifferente As Boolean
        ' The tree is walked while a comparison is active or while confronto_sporcato is still set
        ' from an earlier pass; the latter lets one final forced pass repaint rows back to normal
        ' after comparison is turned off.
        If HasComparisonTree(indice_calibrazione) Then
            If CalibEditors(indice_calibrazione).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                ApplyGroupColors(indice_calibrazione, CalibEditors(indice_calibrazione).ElencoGruppiEOggettiTreeDEV.Nodes.Item(0), True)
                ' forzaAspetto is True only on that final clean-up pass (dirty flag set and
                ' comparison now off), so collapsed rows are repainted too; otherwise only rows
                ' under expanded parents are touched.
                UpdateComparisonColumns(indice_calibrazione, CalibEditors(indice_calibrazione).ElencoGruppiEOggettiTreeDEV.Nodes.Item(0), If(GridStates(indice_calibrazione).confronto_sporcato And (GridStates(indice_calibrazione).finestra_confronto = -1 Or GridStates(indice_calibrazione).memberCompareMode = 0), True, False))
                ' Must come after UpdateComparisonColumns, which sets confronto_sporcato again; it
                ' clears the flag only if comparison is now off.
                ClearDirtyCompare(indice_calibrazione)
            End If
        End If
        ' The vector view is recoloured only when its flag is set for this window.
        If CalibrationLoader.IsVectorFlagSet(indice_calibrazione) Then
            CalibrationLoader.ApplyComparisonColors(indice_calibrazione, True, NessunaDifferente, ChiamatoDaDistruggiCalibrazione)
        End If

    End Sub

    ''' <summary>
    ''' Writes the style only when the colour changes, so repeated passes over the same rows do not
    ''' reassign unchanged styles.
    ''' </summary>
    Public Sub SetCellBackColor(ByVal C As DevComponents.AdvTree.Cell, ByVal COLORE As Color)
        If C.StyleNormal.BackColor = COLORE Then Exit Sub
        C.StyleNormal.BackColor = COLORE
    End Sub

    Public Sub SetCellTooltip(ByVal C As DevComponents.AdvTree.Cell, ByVal testo As String)
    End Sub

    ''' <summary>
    ''' Paints one object row of the tree from its comparison result. If CompareObjectAt reports
    ''' equal, metadata cells get the normal colour, or the lone colour when no partner object was
    ''' found; if it reports different, the name cell gets a difference or a plus/minus colour and
    ''' metadata cells get the lighter colour where they match. A final class 2 pass repaints
    ''' unmatched rows with the lone colour. Tag ends True only for a matched row whose values and
    ''' all four metadata fields are equal.
    ''' </summary>
    Public Sub ColorizeObjectRow(ByVal indice_calibrazione As Integer, ByVal indice_oggetto As Integer, ByVal node As DevComponents.AdvTree.Node)

        CalibEditors(indice_calibrazione).Sto_Evidenziando_Differenze = True 'per evitare che aggiorni la combo del gruppi (penalizzando le performance)

        With node

            ' Cleared on every pass; only the reference branch below sets it again.
            .Cells.Item(_colName).Tooltip = ""

            Dim IDX_ITEM_TROVATO As Integer
            ' True means equal, or no active comparison; it also fills IDX_ITEM_TROVATO with the
            ' partner object's index, or -1.
            If CompareObjectAt(indice_calibrazione, False, indice_oggetto, IDX_ITEM_TROVATO) Then 'calcola IDX_ITEM_TROVATO

                ' ObjectCellColors(…, 1, …) keeps the name cell colour for this object; it is
                ' written only when it changes.
                If ObjectCellColors(indice_calibrazione, 1, indice_oggetto) <> ECTConst.COLORE_VALORI Then ObjectCellColors(indice_calibrazione, 1, indice_oggetto) = ECTConst.COLORE_VALORI

                SetCellBackColor(.Cells.Item(_colName), ECTConst.COLORE_VALORI)
                ' No partner object: with comparison off all cells stay normal, otherwise the row
                ' is marked with the lone-object colour.
                If IDX_ITEM_TROVATO < 0 Then
                    If GridStates(indice_calibrazione).finestra_confronto <= -1 Or GridStates(indice_calibrazione).memberCompareMode = 0 Then
                        SetCellBackColor(.Cells.Item(_colName), ECTConst.COLORE_VALORI)
                        SetCellBackColor(.Cells.Item(_colIdentifier), ECTConst.COLORE_VALORI)
                        SetCellBackColor(.Cells.Item(_colDescription), ECTConst.COLORE_VALORI)
                        SetCellBackColor(.Cells.Item(_colNotes), ECTConst.COLORE_VALORI)
                        SetCellBackColor(.Cells.Item(_colUnit), ECTConst.COLORE_VALORI)
                    Else
                        SetCellBackColor(.Cells.Item(_colName), ECTConst.COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells.Item(_colIdentifier), ECTConst.COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells.Item(_colDescription), ECTConst.COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells.Item(_colNotes), ECTConst.COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells.Item(_colUnit), ECTConst.COLORE_VALORI_SOLITARI)
                    End If
                    ' The status cell gets the difference colour on this path even when comparison
                    ' is off, because GetDifferenceColor always returns a colour.
                    .Tag = False 'per evitare di mostrare il cmd dei modificabili sempre attivo
                    SetCellBackColor(.Cells.Item(_colStatus), GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto))
                Else

                    ' Starts True and becomes False on the first of the four metadata fields
                    ' (identifier, description, notes, unit) that differs from the partner object.
                    Dim LoOggettoEUguale As Boolean = True

                    Dim indice_finestra_confronto As Integer = GridStates(indice_calibrazione).finestra_confronto

                    ' indice_finestra_confronto is non-negative here, because a match index of 0
                    ' or more is only produced while the window is paired.
                    If CalibrationParams(indice_calibrazione, indice_oggetto).DisplayIdentifierOggetto(LanguageIndex + 1) = CalibrationParams(indice_finestra_confronto, IDX_ITEM_TROVATO).DisplayIdentifierOggetto(LanguageIndex + 1) Then
                        SetCellBackColor(.Cells.Item(_colIdentifier), ECTConst.COLORE_VALORI)
                    Else
                        SetCellBackColor(.Cells.Item(_colIdentifier), GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto))
                        LoOggettoEUguale = False
                    End If

                    If CalibrationParams(indice_calibrazione, indice_oggetto).DescrizioneOggetto(LanguageIndex + 1) = CalibrationParams(indice_finestra_confronto, IDX_ITEM_TROVATO).DescrizioneOggetto(LanguageIndex + 1) Then
                        SetCellBackColor(.Cells.Item(_colDescription), ECTConst.COLORE_VALORI)
                    Else
                        SetCellBackColor(.Cells.Item(_colDescription), GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto))
                        LoOggettoEUguale = False
                    End If

                    If CalibrationParams(indice_calibrazione, indice_oggetto).Notes = CalibrationParams(indice_finestra_confronto, IDX_ITEM_TROVATO).Notes Then
                        SetCellBackColor(.Cells.Item(_colNotes), ECTConst.COLORE_VALORI)
                    Else
                        SetCellBackColor(.Cells.Item(_colNotes), GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto))
                        LoOggettoEUguale = False
                    End If

                    If CalibrationParams(indice_calibrazione, indice_oggetto).Unita = CalibrationParams(indice_finestra_confronto, IDX_ITEM_TROVATO).Unita Then
                        SetCellBackColor(.Cells.Item(_colUnit), ECTConst.COLORE_VALORI)
                    Else
                        SetCellBackColor(.Cells.Item(_colUnit), GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto))
                        LoOggettoEUguale = False
                    End If

                    ' Values and metadata are equal; the row is then checked for a node at the
                    ' same tree path in the partner window.
                    If LoOggettoEUguale Then

                        Dim node_gruppo_superiore As DevComponents.AdvTree.Node = Nothing
                        node_gruppo_superiore = FindNodeInCompareWindow(node, indice_calibrazione, indice_finestra_confronto)
                        ' No node at that path means the object sits under a different group in
                        ' the partner, so five cells get the absent-in-other-group colour.
                        If node_gruppo_superiore Is Nothing Then
                            SetCellBackColor(.Cells.Item(_colName), ECTConst.COLORE_VALORI_ASSENTE_ALTRO_GRUPPO)
                            SetCellBackColor(.Cells.Item(_colIdentifier), ECTConst.COLORE_VALORI_ASSENTE_ALTRO_GRUPPO)
                            SetCellBackColor(.Cells.Item(_colDescription), ECTConst.COLORE_VALORI_ASSENTE_ALTRO_GRUPPO)
                            SetCellBackColor(.Cells.Item(_colNotes), ECTConst.COLORE_VALORI_ASSENTE_ALTRO_GRUPPO)
                            SetCellBackColor(.Cells.Item(_colUnit), ECTConst.COLORE_VALORI_ASSENTE_ALTRO_GRUPPO)
                        End If
                        .Tag = True
                        SetCellBackColor(.Cells.Item(_colStatus), ECTConst.COLORE_VALORI) 'e' uguale su tutti MA puo' non corrispondere il minmax in quanto basato sull'elemento della finestra di confronto in cui l'elemento deve essere uguale ma non necessariamente nello stesso punto
                    Else
                        .Tag = False
                        SetCellBackColor(.Cells.Item(_colStatus), GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto))
                    End If

                End If

            Else

                ' Values differ on this path; Tag is False and the status cell always gets the
                ' difference colour.
                .Tag = False
                SetCellBackColor(.Cells.Item(_colStatus), GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto))

                Dim mini_maxi_UGUALE As Color
                ' With a reference loaded the tooltip shows the reference row's name cell text.
                ' For non-editable types the name cell is recoloured by sign: Val("12.5") >
                ' Val("10") gives the plus colour, and equal or smaller gives the minus colour.
                ' Val reads non-numeric text as 0.
                If GridStates(indice_calibrazione).ReferenceCalibrationLoaded Then
                    mini_maxi_UGUALE = GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto)
                    ' The reference tree may be empty; the default difference colour is then kept.
                    If CalibEditors(GridStates(indice_calibrazione).ReferenceCalibrationIndex).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                        Dim init_ref As DevComponents.AdvTree.Node = CalibEditors(GridStates(indice_calibrazione).ReferenceCalibrationIndex).ElencoGruppiEOggettiTreeDEV.Nodes.Item(0)
                        Dim nodo_ref As DevComponents.AdvTree.Node = CalibrationLoader.FindCalibrationNode(GridStates(indice_calibrazione).ReferenceCalibrationIndex, init_ref, indice_oggetto)
                        If nodo_ref IsNot Nothing Then
                            .Cells.Item(_colName).Tooltip = "(" + nodo_ref.Cells.Item(_colName).Text + ")"


                            If CalibrationLoader.IsEditableType(indice_calibrazione, indice_oggetto) = False Then


                                Try
                                    If Val(.Cells.Item(_colName).Text) > Val(nodo_ref.Cells.Item(_colName).Text) Then
                                        mini_maxi_UGUALE = ECTConst.COLORE_MODIFICHE_PLUS
                                    Else
                                        mini_maxi_UGUALE = ECTConst.COLORE_MODIFICHE_MINUS
                                    End If
                                Catch ex As Exception
                                    ' Exceptions from the numeric comparison are only logged,
                                    ' leaving the difference colour chosen above.
                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try

                            End If


                        End If
                    End If
                    SetCellBackColor(.Cells.Item(_colName), mini_maxi_UGUALE)
                Else
                    mini_maxi_UGUALE = GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto)
                    SetCellBackColor(.Cells.Item(_colName), mini_maxi_UGUALE)
                End If

                ' The cache is updated after the name cell is painted, so the next pass can
                ' compare against the colour actually shown.
                If ObjectCellColors(indice_calibrazione, 1, indice_oggetto) <> mini_maxi_UGUALE Then ObjectCellColors(indice_calibrazione, 1, indice_oggetto) = mini_maxi_UGUALE
                If IDX_ITEM_TROVATO < 0 Then
                    If GridStates(indice_calibrazione).finestra_confronto <= -1 Or GridStates(indice_calibrazione).memberCompareMode = 0 Then
                        SetCellBackColor(.Cells.Item(_colName), ECTConst.COLORE_VALORI)
                        SetCellBackColor(.Cells.Item(_colIdentifier), ECTConst.COLORE_VALORI)
                        SetCellBackColor(.Cells.Item(_colDescription), ECTConst.COLORE_VALORI)
                        SetCellBackColor(.Cells.Item(_colNotes), ECTConst.COLORE_VALORI)
                        SetCellBackColor(.Cells.Item(_colUnit), ECTConst.COLORE_VALORI)
                    Else
                        SetCellBackColor(.Cells.Item(_colName), ECTConst.COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells.Item(_colIdentifier), ECTConst.COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells.Item(_colDescription), ECTConst.COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells.Item(_colNotes), ECTConst.COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells.Item(_colUnit), ECTConst.COLORE_VALORI_SOLITARI)
                    End If
                Else

                    ' Matched but different: metadata cells that agree get the lighter different
                    ' colour and those that differ get the full difference colour.
                    Dim indice_finestra_confronto As Integer = GridStates(indice_calibrazione).finestra_confronto

                    If CalibrationParams(indice_calibrazione, indice_oggetto).DisplayIdentifierOggetto(LanguageIndex + 1) = CalibrationParams(indice_finestra_confronto, IDX_ITEM_TROVATO).DisplayIdentifierOggetto(LanguageIndex + 1) Then
                        SetCellBackColor(.Cells.Item(_colIdentifier), ECTConst.COLORE_VALORI_DIVERSI_CHIARO)
                    Else
                        SetCellBackColor(.Cells.Item(_colIdentifier), GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto))
                    End If

                    If CalibrationParams(indice_calibrazione, indice_oggetto).DescrizioneOggetto(LanguageIndex + 1) = CalibrationParams(indice_finestra_confronto, IDX_ITEM_TROVATO).DescrizioneOggetto(LanguageIndex + 1) Then
                        SetCellBackColor(.Cells.Item(_colDescription), ECTConst.COLORE_VALORI_DIVERSI_CHIARO)
                    Else
                        SetCellBackColor(.Cells.Item(_colDescription), GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto))
                    End If

                    If CalibrationParams(indice_calibrazione, indice_oggetto).Notes = CalibrationParams(indice_finestra_confronto, IDX_ITEM_TROVATO).Notes Then
                        SetCellBackColor(.Cells.Item(_colNotes), ECTConst.COLORE_VALORI_DIVERSI_CHIARO)
                    Else
                        SetCellBackColor(.Cells.Item(_colNotes), GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto))
                    End If

                    If CalibrationParams(indice_calibrazione, indice_oggetto).Unita = CalibrationParams(indice_finestra_confronto, IDX_ITEM_TROVATO).Unita Then
                        SetCellBackColor(.Cells.Item(_colUnit), ECTConst.COLORE_VALORI_DIVERSI_CHIARO)
                    Else
                        SetCellBackColor(.Cells.Item(_colUnit), GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto))
                    End If

                End If

            End If

            ' Final override for class 2 only: unmatched rows get the lone colour, and
            ' ObjectCellColors(…, 0, …) records the colour applied so the five cells are repainted
            ' only when it changes.
            If GridStates(indice_calibrazione).finestra_confronto >= 0 And GridStates(indice_calibrazione).memberCompareMode <> 0 And GridStates(indice_calibrazione).CompareMode_Class = 2 Then
                If IDX_ITEM_TROVATO < 0 Then
                    If ObjectCellColors(indice_calibrazione, 0, indice_oggetto) <> GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto) Then
                        SetCellBackColor(.Cells.Item(_colName), ECTConst.COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells.Item(_colIdentifier), ECTConst.COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells.Item(_colDescription), ECTConst.COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells.Item(_colNotes), ECTConst.COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells.Item(_colUnit), ECTConst.COLORE_VALORI_SOLITARI)
                        ObjectCellColors(indice_calibrazione, 0, indice_oggetto) = GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto)
                    End If
                    .Tag = False 'per evitare di mostrare il cmd dei modificabili sempre attivo
                    SetCellBackColor(.Cells.Item(_colStatus), GetDifferenceColor(GridStates(indice_calibrazione).finestra_confronto))
                End If
            End If

        End With

        ' Reset at the end so that the group combo updates resume after the row is painted.
        CalibEditors(indice_calibrazione).Sto_Evidenziando_Differenze = False

    End Sub

#Region "compare property for groups"

    ''' <summary>
    ''' Returns the trimmed current-language name of the group selected in the window's editor, or
    ''' an empty string when the index is negative or no group is selected.
    ''' </summary>
    Public Function GetLinkedCalibrationName(ByVal IndiceCalibrazione As Integer) As String

        If IndiceCalibrazione >= 0 Then

            If CalibrationGridCommands.GetSelectedGroupIndex(CalibEditors(IndiceCalibrazione)) > -1 Then
                Dim GroupParent As Integer
                GroupParent = CalibrationGridCommands.GetSelectedGroupIndex(CalibEditors(IndiceCalibrazione))
                Return Trim(GroupDescriptors(IndiceCalibrazione, GroupParent).nome(LanguageIndex + 1))
            Else
                Return ""
            End If

        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Returns the same trimmed group name as GetLinkedCalibrationName, from the group selected in
    ''' the window's editor, with the same empty-string cases.
    ''' </summary>
    Public Function GetLinkedObjectName(ByVal IndiceCalibrazione As Integer, ByVal sel_node As DevComponents.AdvTree.Node) As String

        If IndiceCalibrazione >= 0 Then

            If CalibrationGridCommands.GetSelectedGroupIndex(CalibEditors(IndiceCalibrazione)) > -1 Then
                Dim GroupParent As Integer
                GroupParent = CalibrationGridCommands.GetSelectedGroupIndex(CalibEditors(IndiceCalibrazione))
                Return Trim(GroupDescriptors(IndiceCalibrazione, GroupParent).nome(LanguageIndex + 1))
            Else
                Return ""
            End If

        Else
            Return ""
        End If

    End Function

#End Region

    ''' <summary>
    ''' And binds tighter than Or: True when confronto_sporcato is set, or when the window is paired
    ''' with a non-zero mode.
    ''' </summary>
    Public Function HasComparisonTree(ByVal indice_calibrazione As Integer) As Boolean

        If GridStates(indice_calibrazione).confronto_sporcato Or GridStates(indice_calibrazione).finestra_confronto > -1 And GridStates(indice_calibrazione).memberCompareMode <> 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Clears the dirty flag only once comparison is off (no partner or mode 0); while comparison
    ''' stays on the flag is kept.
    ''' </summary>
    Public Sub ClearDirtyCompare(ByVal indice_calibrazione As Integer)

        If GridStates(indice_calibrazione).confronto_sporcato And (GridStates(indice_calibrazione).finestra_confronto = -1 Or GridStates(indice_calibrazione).memberCompareMode = 0) Then
            GridStates(indice_calibrazione).confronto_sporcato = False
        End If

    End Sub

    ''' <summary>
    ''' Walks the tree below nodo recursively, setting confronto_sporcato first so that a later pass
    ''' can clean up. Group nodes and, when NewNodesVisible, variable nodes show or hide their
    ''' "ccomparison" column according to whether the window is paired with a non-zero mode. Value
    ''' nodes are repainted through ColorizeObjectRow, using the object index stored in their tag.
    ''' Every child's DataKey must hold a MemoryBlockReader.NodeTag.
    ''' </summary>
    Public Sub UpdateComparisonColumns(ByVal indice_calibrazione As Integer, ByVal nodo As DevComponents.AdvTree.Node, ByVal forzaAspetto As Boolean)

        GridStates(indice_calibrazione).confronto_sporcato = True

        Dim IDX_ROW_VALORE_VARIABILE As Integer

        Dim child_node As DevComponents.AdvTree.Node
        For Each child_node In nodo.Nodes
            Select Case DirectCast(child_node.DataKey, MemoryBlockReader.NodeTag).tipo
                Case MemoryBlockReader.NodeKind.CategoriaGruppo
                    If child_node.NodesColumns.Count > 0 Then
                        If GridStates(indice_calibrazione).finestra_confronto >= 0 And GridStates(indice_calibrazione).memberCompareMode <> 0 Then
                            ' The column named "ccomparison" must exist in NodesColumns whenever
                            ' the collection is not empty.
                            child_node.NodesColumns("ccomparison").Visible = True
                        Else
                            child_node.NodesColumns("ccomparison").Visible = False
                        End If
                    End If
                    UpdateComparisonColumns(indice_calibrazione, child_node, forzaAspetto)
                Case MemoryBlockReader.NodeKind.variabile
                    ' Variable nodes and everything below them are skipped when NewNodesVisible is
                    ' False.
                    If CalibrationLoader.NewNodesVisible Then
                        If child_node.NodesColumns.Count > 0 Then
                            If GridStates(indice_calibrazione).finestra_confronto >= 0 And GridStates(indice_calibrazione).memberCompareMode <> 0 Then
                                child_node.NodesColumns("ccomparison").Visible = True
                            Else
                                child_node.NodesColumns("ccomparison").Visible = False
                            End If
                        End If
                        UpdateComparisonColumns(indice_calibrazione, child_node, forzaAspetto)
                    End If

                Case MemoryBlockReader.NodeKind.ValoreVariabile
                    If child_node.Parent.Expanded Or forzaAspetto Then 'forzo l'aggiornamento lento solo se il nodo genitore e' aperto (altrimenti non faccio nulla per evitare di appesantire il treenode)
                        IDX_ROW_VALORE_VARIABILE = DirectCast(child_node.DataKey, MemoryBlockReader.NodeTag).indice
                        ColorizeObjectRow(indice_calibrazione, IDX_ROW_VALORE_VARIABILE, child_node)
                    End If

            End Select

        Next

    End Sub

    ''' <summary>
    ''' True when chidx is not empty and either SearchingParentIndex is 0, or chidx contains it, or
    ''' it contains a group reached through ChildrenIndexes below it. For example, an object listing
    ''' group 7, with 7 a child of 3, gives True for SearchingParentIndex 3. An empty array gives
    ''' False even for the root, and chidx must not be Nothing.
    ''' </summary>
    Public Function IsInGroupTree(ByVal chidx() As Integer, ByVal IndiceCalibrazione As Integer, ByVal SearchingParentIndex As Integer) As Boolean

        If chidx.Length > 0 Then
            If SearchingParentIndex = 0 Then Return True

            Dim kp As Integer
            For kp = 0 To UBound(chidx)
                If chidx(kp) = SearchingParentIndex Then
                    Return True
                End If
            Next

            'ora cerco ricorsivamente nei children
            If GroupDescriptors(IndiceCalibrazione, SearchingParentIndex).ChildrenIndexes IsNot Nothing Then
                Dim i_ As Integer
                ' Depth-first search; it stops at the first descendant that matches.
                For Each i_ In GroupDescriptors(IndiceCalibrazione, SearchingParentIndex).ChildrenIndexes
                    If IsInGroupTree(chidx, IndiceCalibrazione, i_) Then
                        Return True
                    End If
                Next
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' True when chidx is not empty and SearchingParentIndex is 0, or an entry equals o_name or
    ''' starts with o_name plus a dot, or any child group matches by its own ID_Db. For example,
    ''' o_name "engine" matches "engine" and "engine.idle" but not "engines". Entries that are
    ''' Nothing are skipped.
    ''' </summary>
    Public Function ContainsIdentifierInTree(ByVal chidx() As String, ByVal IndiceCalibrazione As Integer, ByVal o_name As String, ByVal SearchingParentIndex As Integer) As Boolean

        If chidx.Length > 0 Then
            If SearchingParentIndex = 0 Then Return True

            Dim kp As Integer
            For kp = 0 To UBound(chidx)
                If chidx(kp) IsNot Nothing Then
                    If chidx(kp) = o_name Or chidx(kp).StartsWith(o_name + ".") Then
                        Return True
                    End If
                End If
            Next

            'ora cerco ricorsivamente nei children
            If GroupDescriptors(IndiceCalibrazione, SearchingParentIndex).ChildrenIndexes IsNot Nothing Then
                Dim i_ As Integer
                For Each i_ In GroupDescriptors(IndiceCalibrazione, SearchingParentIndex).ChildrenIndexes
                    ' On recursion the name to match becomes the child group's ID_Db, not the
                    ' caller's o_name.
                    If ContainsIdentifierInTree(chidx, IndiceCalibrazione, GroupDescriptors(IndiceCalibrazione, i_).ID_Db, i_) Then
                        Return True
                    End If
                Next
            End If

        End If

        Return False

    End Function

    ''' <summary>
    ''' Only direct children of the root node are scanned; the root must exist, otherwise
    ''' Nodes.Item(0) throws.
    ''' </summary>
    Public Function FindSelectedComparisonNode(ByVal indice_calibrazione As Integer) As DevComponents.AdvTree.Node
        ' trova il primo nodo variabile visibile sotto la radice

        Dim nodo_figlio As DevComponents.AdvTree.Node
        For Each nodo_figlio In CalibEditors(indice_calibrazione).ElencoGruppiEOggettiTreeDEV.Nodes.Item(0).Nodes

            If DirectCast(nodo_figlio.DataKey, MemoryBlockReader.NodeTag).tipo = MemoryBlockReader.NodeKind.variabile And CalibrationLoader.NewNodesVisible Then
                Return nodo_figlio
            End If
        Next
        Return Nothing

    End Function

    'funzione che in base al parametro della calibrazione riesce a colorare di conseguenza il nodo
    Public Sub ColorGroupNode(ByVal indice_calibrazione As Integer, ByVal nodo_per_gruppi As DevComponents.AdvTree.Node, ByVal forzaAspetto As Boolean)

        'forzaAspetto serve nell'operazione per calcolare cambiamento colore di sfondo di tutte le categorie che sono attive (e rappresentano tutte le categorie possibili
        'La scelta di non forzare e' fatta in caso di colorazione singola perche' in assenza di compare attivo vado ad agire solo sulla categoria padre immediata dell'elemento cliccato

        Dim tag_gruppo_GP As MemoryBlockReader.NodeTag = DirectCast(nodo_per_gruppi.DataKey, MemoryBlockReader.NodeTag)

        ' Sets the stored colour of one group or visible variable node to the normal group colour;
        ' the node style is changed only when forzaAspetto is True. And binds tighter than Or, so
        ' variable nodes qualify only when NewNodesVisible.
        If tag_gruppo_GP.tipo = MemoryBlockReader.NodeKind.CategoriaGruppo Or tag_gruppo_GP.tipo = MemoryBlockReader.NodeKind.variabile And CalibrationLoader.NewNodesVisible Then

            Dim idx_gruppo_cal_GP As Integer = tag_gruppo_GP.indice

            If forzaAspetto Then
                If nodo_per_gruppi.Style.BackColor <> ECTConst.COLORE_GRUPPI_VALORI Then nodo_per_gruppi.Style.BackColor = ECTConst.COLORE_GRUPPI_VALORI
            End If
            ' The tag is written back to DataKey only when its colour changes.
            If tag_gruppo_GP.colore <> ECTConst.COLORE_GRUPPI_VALORI Then
                tag_gruppo_GP.colore = ECTConst.COLORE_GRUPPI_VALORI
                nodo_per_gruppi.DataKey = tag_gruppo_GP
            End If

        End If

    End Sub

    ''' <summary>
    ''' Applies the same reset as ColorGroupNode to every qualifying node below nodo_per_gruppi.
    ''' Recursion descends only through qualifying nodes, so a value row or a hidden variable stops
    ''' the walk on that branch.
    ''' </summary>
    Public Sub ColorGroupNodesRecursive(ByVal indice_calibrazione As Integer, ByVal nodo_per_gruppi As DevComponents.AdvTree.Node, ByVal forzaAspetto As Boolean)

        Dim nodo_per_gruppi_interno As DevComponents.AdvTree.Node
        For Each nodo_per_gruppi_interno In nodo_per_gruppi.Nodes
            Dim tag_gruppo_GP As MemoryBlockReader.NodeTag = DirectCast(nodo_per_gruppi_interno.DataKey, MemoryBlockReader.NodeTag)
            If tag_gruppo_GP.tipo = MemoryBlockReader.NodeKind.CategoriaGruppo Or tag_gruppo_GP.tipo = MemoryBlockReader.NodeKind.variabile And CalibrationLoader.NewNodesVisible Then
                Dim idx_gruppo_cal_GP As Integer = tag_gruppo_GP.indice
                If forzaAspetto Then
                    If nodo_per_gruppi_interno.Style.BackColor <> ECTConst.COLORE_GRUPPI_VALORI Then nodo_per_gruppi_interno.Style.BackColor = ECTConst.COLORE_GRUPPI_VALORI
                End If
                If tag_gruppo_GP.colore <> ECTConst.COLORE_GRUPPI_VALORI Then
                    tag_gruppo_GP.colore = ECTConst.COLORE_GRUPPI_VALORI
                    nodo_per_gruppi_interno.DataKey = tag_gruppo_GP
                End If
                ColorGroupNodesRecursive(indice_calibrazione, nodo_per_gruppi_interno, forzaAspetto)
            End If
        Next

    End Sub

    ''' <summary>
    ''' For each qualifying child, ColorNodeByComparison colours it from AreGroupsEqual; when the
    ''' group is equal, PropagateNodeColors starts with a fresh True flag and can still mark it
    ''' different from its children. The recursive call sits outside the If, so every child,
    ''' qualifying or not, is descended into.
    ''' </summary>
    Public Sub ApplyGroupColors(ByVal indice_calibrazione As Integer, ByVal nodo_per_gruppi As DevComponents.AdvTree.Node, ByVal forzaAspetto As Boolean)

        Dim nodo_per_gruppi_interno As DevComponents.AdvTree.Node
        For Each nodo_per_gruppi_interno In nodo_per_gruppi.Nodes
            Dim tag_gruppo_GP As MemoryBlockReader.NodeTag = DirectCast(nodo_per_gruppi_interno.DataKey, MemoryBlockReader.NodeTag)
            If tag_gruppo_GP.tipo = MemoryBlockReader.NodeKind.CategoriaGruppo Or tag_gruppo_GP.tipo = MemoryBlockReader.NodeKind.variabile And CalibrationLoader.NewNodesVisible Then
                Dim idx_gruppo_cal_GP As Integer = tag_gruppo_GP.indice
                If ColorNodeByComparison(indice_calibrazione, GroupDescriptors(indice_calibrazione, idx_gruppo_cal_GP).NodeTag, nodo_per_gruppi_interno, forzaAspetto) = False Then
                    Dim OkValoreVariabileMiniMaxiDelGruppo As Boolean = True
                    PropagateNodeColors(indice_calibrazione, nodo_per_gruppi_interno, OkValoreVariabileMiniMaxiDelGruppo, forzaAspetto)
                End If
            End If
            ApplyGroupColors(indice_calibrazione, nodo_per_gruppi_interno, forzaAspetto)
        Next

    End Sub


    '**************************

    Public Function GetGroupDifferenceColor(ByVal indice_calibrazioneFinestraConfronto As Integer) As Color

        ' For a negative index neither assignment runs, so the function returns the default Color
        ' value.
        If indice_calibrazioneFinestraConfronto >= 0 Then
            If GridStates(indice_calibrazioneFinestraConfronto).ReferenceCalibrationType = True Then
                GetGroupDifferenceColor = ECTConst.COLORE_GRUPPI_DIVERSI_DA_REFERENCE
            Else
                GetGroupDifferenceColor = ECTConst.COLORE_GRUPPI_DIVERSI
            End If
        End If

    End Function

    Public Function ColorNodeByComparison(ByVal indice_calibrazione As Integer, ByVal indice_gruppo_attuale As Integer, ByVal nodo_per_gruppi As DevComponents.AdvTree.Node, ByVal forzaAspetto As Boolean) As Boolean
        'ritorna TRUE se il gruppo attuale e' diverso da quello della finestra di confronto
        'ritorna FALSE se i gruppi sono uguali (il contenuto viene poi verificato dal chiamante)

        Dim rw_name_gr_gp As String = ""
        Dim group_name As String = ""

        Dim idx_gruppo_comp As Integer = GridStates(indice_calibrazione).finestra_confronto

        ' The stored tag colour is always updated, while the visible style changes only when
        ' forzaAspetto is True, so the tag can hold the state of a collapsed node until it is
        ' painted.
        If Not AreGroupsEqual(indice_calibrazione, indice_gruppo_attuale) Then
            If forzaAspetto Then If nodo_per_gruppi.Style.BackColor <> GetGroupDifferenceColor(GridStates(indice_calibrazione).finestra_confronto) Then nodo_per_gruppi.Style.BackColor = GetGroupDifferenceColor(GridStates(indice_calibrazione).finestra_confronto)
            Dim tag_diverso As MemoryBlockReader.NodeTag = DirectCast(nodo_per_gruppi.DataKey, MemoryBlockReader.NodeTag)
            If tag_diverso.colore <> GetGroupDifferenceColor(GridStates(indice_calibrazione).finestra_confronto) Then
                tag_diverso.colore = GetGroupDifferenceColor(GridStates(indice_calibrazione).finestra_confronto)
                nodo_per_gruppi.DataKey = tag_diverso
            End If
            Return True
        Else
            If forzaAspetto Then If nodo_per_gruppi.Style.BackColor <> ECTConst.COLORE_GRUPPI_VALORI Then nodo_per_gruppi.Style.BackColor = ECTConst.COLORE_GRUPPI_VALORI
            Dim tag_uguale As MemoryBlockReader.NodeTag = DirectCast(nodo_per_gruppi.DataKey, MemoryBlockReader.NodeTag)
            If tag_uguale.colore <> ECTConst.COLORE_GRUPPI_VALORI Then
                tag_uguale.colore = ECTConst.COLORE_GRUPPI_VALORI
                nodo_per_gruppi.DataKey = tag_uguale
            End If
            Return False
        End If

    End Function

    ''' <summary>
    ''' Walks the qualifying children of nodo_per_gruppi. As soon as one has a stored colour other
    ''' than the normal group colour, the ByRef flag becomes False; from then on recursion stops and
    ''' that node and every later qualifying node visited in the same walk get the group difference
    ''' colour. For example, children A (normal), B (different), C (normal) leave A unchanged, while
    ''' B and C are marked different.
    ''' </summary>
    Public Sub PropagateNodeColors(ByVal indice_calibrazione As Integer, ByVal nodo_per_gruppi As DevComponents.AdvTree.Node, ByRef OkValoreVariabileMiniMaxiDelGruppo As Boolean, ByVal forzaAspetto As Boolean)

        Dim nodo_per_gruppi_interno As DevComponents.AdvTree.Node
        For Each nodo_per_gruppi_interno In nodo_per_gruppi.Nodes

            Dim tag_gruppo_GP As MemoryBlockReader.NodeTag = DirectCast(nodo_per_gruppi_interno.DataKey, MemoryBlockReader.NodeTag)

            If tag_gruppo_GP.tipo = MemoryBlockReader.NodeKind.CategoriaGruppo Or tag_gruppo_GP.tipo = MemoryBlockReader.NodeKind.variabile And CalibrationLoader.NewNodesVisible Then

                Dim idx_gruppo_cal_GP As Integer = tag_gruppo_GP.indice

                If tag_gruppo_GP.colore <> ECTConst.COLORE_GRUPPI_VALORI Then OkValoreVariabileMiniMaxiDelGruppo = False

                ' Recursion shares the same ByRef flag, so a difference found deep in the tree
                ' also marks later siblings higher up.
                If OkValoreVariabileMiniMaxiDelGruppo Then PropagateNodeColors(indice_calibrazione, nodo_per_gruppi_interno, OkValoreVariabileMiniMaxiDelGruppo, forzaAspetto)

                If Not OkValoreVariabileMiniMaxiDelGruppo Then

                    If forzaAspetto Then If nodo_per_gruppi_interno.Style.BackColor <> GetGroupDifferenceColor(GridStates(indice_calibrazione).finestra_confronto) Then nodo_per_gruppi_interno.Style.BackColor = GetGroupDifferenceColor(GridStates(indice_calibrazione).finestra_confronto)

                    If tag_gruppo_GP.colore <> GetGroupDifferenceColor(GridStates(indice_calibrazione).finestra_confronto) Then
                        tag_gruppo_GP.colore = GetGroupDifferenceColor(GridStates(indice_calibrazione).finestra_confronto)
                        nodo_per_gruppi_interno.DataKey = tag_gruppo_GP
                    End If

                End If

            End If

        Next

    End Sub

    ' ritorna -1 se non trova nulla, altrimenti ritorna l'indice dell'oggetto trovato nella finestra di confronto
    Public Function FindMatchingObjectIndex(ByVal idx_cal_attuale As Integer, ByVal idx_gr_attuale As Integer) As Integer

        ' Class 2 matches by key: modes 3 and 4 look up the trimmed FactoryName in the partner's
        ' FactoryNameIndex, and modes 5 and 6 look up the display identifier in DisplayIdIndex.
        ' Other modes, empty keys and missing keys give -1; Trim turns Nothing into an empty
        ' string. Other classes match by position, for example object 41 against a partner with 40
        ' objects gives -1.
        Dim IDX_FINESTRA_DI_CONFRONTO As Integer = GridStates(idx_cal_attuale).finestra_confronto
        If IDX_FINESTRA_DI_CONFRONTO > -1 Then
            If GridStates(idx_cal_attuale).CompareMode_Class = 2 Then
                Select Case GridStates(idx_cal_attuale).memberCompareMode
                    Case 3, 4
                        Dim factory_name As String = Trim(CalibrationParams(idx_cal_attuale, idx_gr_attuale).FactoryName)
                        If factory_name.Length > 0 Then
                            Dim x As Integer
                            If FactoryNameIndex(IDX_FINESTRA_DI_CONFRONTO).TryGetValue(factory_name, x) Then
                                Return x
                            End If
                        End If
                    Case 5, 6
                        Dim display_id As String = Trim(CalibrationParams(idx_cal_attuale, idx_gr_attuale).DisplayIdentifierOggetto(LanguageIndex + 1))
                        If display_id.Length > 0 Then
                            Dim x As Integer
                            If DisplayIdIndex(IDX_FINESTRA_DI_CONFRONTO).TryGetValue(display_id, x) Then
                                Return x
                            End If
                        End If
                End Select

            Else

                If GridStates(IDX_FINESTRA_DI_CONFRONTO).num_oggetti >= idx_gr_attuale Then Return idx_gr_attuale Else Return -1

            End If

        End If

        Return -1

    End Function

    ' ritorna False se nella finestra di confronto non esiste un oggetto dello stesso tipo con lo stesso formato
    Public Function IsTypeCompatible(ByVal IndiceCalibrazione As Integer, ByVal I As Integer, ByRef IDX_ITEM_TROVATO As Integer) As Boolean

        ' Returns True with IDX_ITEM_TROVATO -1 when not paired or in mode 0. Otherwise it takes
        ' the first partner object with the same tipo (for example, with partner types 1, 14, 14
        ' an object of tipo 14 matches index 2) and returns whether both windows have equal
        ' TypeFormats entries for that tipo. It returns False if no partner object has that tipo.
        IsTypeCompatible = True
        IDX_ITEM_TROVATO = -1

        If GridStates(IndiceCalibrazione).finestra_confronto > -1 Then


            If GridStates(IndiceCalibrazione).memberCompareMode <> 0 Then
                Dim IDX_FINESTRA_DI_CONFRONTO As Integer = GridStates(IndiceCalibrazione).finestra_confronto

                Dim j As Integer

                'cerco il primo oggetto dello stesso tipo
                For j = 1 To GridStates(IDX_FINESTRA_DI_CONFRONTO).num_oggetti
                    If CalibrationParams(IndiceCalibrazione, I).tipo = CalibrationParams(IDX_FINESTRA_DI_CONFRONTO, j).tipo Then
                        IDX_ITEM_TROVATO = j
                        Exit For
                    End If
                Next

                If IDX_ITEM_TROVATO = -1 Then Return False

                Dim ind_basetype_form_of_val As Integer = CalibrationParams(IndiceCalibrazione, I).tipo

                If TypeFormats(IndiceCalibrazione, ind_basetype_form_of_val) = TypeFormats(IDX_FINESTRA_DI_CONFRONTO, ind_basetype_form_of_val) Then
                    Return True
                Else
                    Return False
                End If

            End If
        End If

    End Function

    ''' <summary>
    ''' Central per-object test: returns True for equal, or when there is nothing to compare, and
    ''' fills IDX_ITEM_TROVATO with the partner object's index, or -1. A result is cached in
    ''' Compare_Stabile, Compare_Uguale and Compare_indice_oggetto_finestra_confronto only when a
    ''' partner object was found, so unmatched objects are recomputed on every call.
    ''' forzaAggiornamento True ignores the cache.
    ''' </summary>
    Public Function CompareObjectAt(ByVal IndiceCalibrazione As Integer, ByVal forzaAggiornamento As Boolean, ByVal I As Integer, ByRef IDX_ITEM_TROVATO As Integer) As Boolean

        IDX_ITEM_TROVATO = -1

        CompareObjectAt = True 'True = torna variabile non cambiata, per default considero tutto uguale

        ' Not paired or mode 0: returns True with -1, which ColorizeObjectRow treats as a plain
        ' unmatched row.
        If GridStates(IndiceCalibrazione).finestra_confronto <= -1 Or GridStates(IndiceCalibrazione).memberCompareMode = 0 Then
            'nessun confronto attivo
        Else
            'se il confronto e' stabile evito di rifare i calcoli
            If CalibrationParams(IndiceCalibrazione, I).Compare_Stabile And Not forzaAggiornamento Then
                IDX_ITEM_TROVATO = CalibrationParams(IndiceCalibrazione, I).Compare_indice_oggetto_finestra_confronto
                CompareObjectAt = CalibrationParams(IndiceCalibrazione, I).Compare_Uguale
            Else
                Select Case CalibrationParams(IndiceCalibrazione, I).tipo
                    Case 50
                        CompareObjectAt = True 'come non esistente
                    Case 51, 52
                        CompareObjectAt = True 'come non esistente
                    ' Value types use positional matching in mode 1 and name-based matching in
                    ' every other non-zero mode; for example mode 2 goes to CompareValuesByName.
                    Case 1 To 9, 60 To 65, 67, 68, 72 To 75
                        If GridStates(IndiceCalibrazione).memberCompareMode = 1 Then
                            CompareObjectAt = CompareValuesByIndex(IndiceCalibrazione, I, IDX_ITEM_TROVATO)
                        Else
                            CompareObjectAt = CompareValuesByName(IndiceCalibrazione, I, IDX_ITEM_TROVATO)
                        End If
                    ' These types compare only type and format compatibility through
                    ' IsTypeCompatible, not their bytes.
                    Case 12 To 20, 22 To 30
                        CompareObjectAt = IsTypeCompatible(IndiceCalibrazione, I, IDX_ITEM_TROVATO)
                End Select

                ' Types outside the listed cases stay True with -1 and are never cached.
                If IDX_ITEM_TROVATO > -1 Then
                    CalibrationParams(IndiceCalibrazione, I).Compare_Stabile = True
                    CalibrationParams(IndiceCalibrazione, I).Compare_Uguale = CompareObjectAt
                    CalibrationParams(IndiceCalibrazione, I).Compare_indice_oggetto_finestra_confronto = IDX_ITEM_TROVATO
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns True when not paired or in mode 0. Otherwise it finds the partner group with the
    ''' same ID_Db (missing gives False) and gives False if this group holds more objects than the
    ''' partner group; for example 5 against 4 is False. It then requires every object of this
    ''' window that belongs to the group or any of its subgroups to compare equal.
    ''' </summary>
    Public Function AreGroupsEqual(ByVal IndiceCalibrazione As Integer, ByVal IndiceGruppo As Integer) As Boolean

        Dim IDX_GRUPPO_TROVATO As Integer
        Dim key_analisi As Integer

        'True = torna variabile non cambiata, per default considero tutto uguale
        AreGroupsEqual = True

        'ritorna true se il gruppo della calibrazione attuale non e' diverso dalla finestra di confronto
        If GridStates(IndiceCalibrazione).finestra_confronto > -1 Then
            If GridStates(IndiceCalibrazione).memberCompareMode <> 0 Then
                Dim IDX_FINESTRA_DI_CONFRONTO As Integer = GridStates(IndiceCalibrazione).finestra_confronto

                Dim i2 As Integer
                IDX_GRUPPO_TROVATO = FindGroupIndex(IndiceGruppo, IndiceCalibrazione, IDX_FINESTRA_DI_CONFRONTO)

                If IDX_GRUPPO_TROVATO = -1 Then
                    Return False
                End If

                If GroupDescriptors(IndiceCalibrazione, IndiceGruppo).numero_oggetti > GroupDescriptors(IDX_FINESTRA_DI_CONFRONTO, IDX_GRUPPO_TROVATO).numero_oggetti Then
                    Return False 'cioe' il gruppo dev'essere totalmente incluso nella finestra di confronto (piuttosto che la finestra di confronto completamente inclusa nel gruppo)
                Else

                    For i2 = 1 To GridStates(IndiceCalibrazione).num_oggetti
                        ' Membership uses each object's groupNList through IsInGroupTree, so
                        ' objects in nested subgroups count toward this group.
                        If IsInGroupTree(CalibrationParams(IndiceCalibrazione, i2).groupNList, IndiceCalibrazione, IndiceGruppo) Then
                            ' The cached result is used here; key_analisi only receives the match
                            ' index and is not read.
                            If CompareObjectAt(IndiceCalibrazione, False, i2, key_analisi) = False Then
                                Return False
                            End If
                        End If
                    Next
                End If

            End If
        End If

    End Function


#Region "<FUNZIONI SIMIL ORACLE>"

    ''' <summary>
    ''' Derives, from an object descriptor's tipo, counts and flags, the start and end index of each
    ''' part of its layout: X and Y arrow positions, the first and second breakpoint ranges, and the
    ''' value range. Parts that a type lacks stay -1. Ends are inclusive, so a range of n items runs
    ''' from start to start + n - 1, and a count of 0 gives an empty range such as 0 to -1.
    ''' </summary>
    Public Sub ComputeByteOffsets(ByVal desc As OggettoDescrittoreClass, ByRef PosXArrowStart As Integer, ByRef PosYArrowStart As Integer, ByRef BP1Start As Integer, ByRef BP1End As Integer, ByRef Val_start As Integer, ByRef Val_end As Integer, ByRef BP2Start As Integer, ByRef BP2end As Integer)

        Dim inizio_ncol_bp_1 As Integer = 0

        ' Every output starts at -1, so a caller can tell which parts the type has.
        PosXArrowStart = -1
        PosYArrowStart = -1
        Val_start = -1
        Val_end = -1
        BP1Start = -1
        BP1End = -1
        BP2Start = -1
        BP2end = -1

        With desc

            Select Case .tipo

                ' Breakpoints first, then one value per breakpoint: with Bp1Count 4, BP1 is 0 to 3
                ' and values are 4 to 7.
                Case 7
                    inizio_ncol_bp_1 = 0
                    BP1Start = inizio_ncol_bp_1 + 0
                    BP1End = inizio_ncol_bp_1 + (.Bp1Count - 1)
                    inizio_ncol_bp_1 = inizio_ncol_bp_1 + .Bp1Count
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + (.Bp1Count - 1)

                ' Breakpoints only; the value range is the single position 0.
                Case 60
                    inizio_ncol_bp_1 = 0
                    BP1Start = inizio_ncol_bp_1 + 0
                    BP1End = inizio_ncol_bp_1 + (.Bp1Count - 1)
                    inizio_ncol_bp_1 = 0
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + 0

                ' Breakpoints reduced to position 0; values span 0 to Bp1Count - 1.
                Case 67
                    inizio_ncol_bp_1 = 0
                    BP1Start = inizio_ncol_bp_1 + 0
                    BP1End = inizio_ncol_bp_1 + 0
                    inizio_ncol_bp_1 = 0
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + (.Bp1Count - 1)

                ' Two breakpoint axes, then the value grid: with Bp1Count 4 and Bp2Count 3, BP1 is
                ' 0 to 3, BP2 is 4 to 6 and values are 7 to 18 (7 + 12 - 1).
                Case 8
                    inizio_ncol_bp_1 = 0
                    BP1Start = inizio_ncol_bp_1 + 0
                    BP1End = inizio_ncol_bp_1 + (.Bp1Count - 1)
                    inizio_ncol_bp_1 = inizio_ncol_bp_1 + .Bp1Count
                    BP2Start = inizio_ncol_bp_1 + 0
                    BP2end = inizio_ncol_bp_1 + (.Bp2Count - 1)
                    inizio_ncol_bp_1 = inizio_ncol_bp_1 + .Bp2Count
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + (.Bp2Count * .Bp1Count - 1)

                ' Both breakpoint ranges collapse to 0; values span the whole Bp1Count × Bp2Count
                ' grid from 0.
                Case 68
                    inizio_ncol_bp_1 = 0
                    BP1Start = inizio_ncol_bp_1 + 0
                    BP1End = inizio_ncol_bp_1 + 0
                    inizio_ncol_bp_1 = 0
                    BP2Start = inizio_ncol_bp_1 + 0
                    BP2end = inizio_ncol_bp_1 + 0
                    inizio_ncol_bp_1 = 0
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + (.Bp2Count * .Bp1Count - 1)

                ' With RangeCorrectionModeForEquiSpacedBP 0, breakpoints occupy 0 to n - 1 and
                ' values follow at n; any other mode has no breakpoint range and values start at
                ' 0.
                Case 2
                    Select Case .RangeCorrectionModeForEquiSpacedBP
                        Case 0
                            inizio_ncol_bp_1 = 0
                            BP1Start = inizio_ncol_bp_1 + 0
                            BP1End = inizio_ncol_bp_1 + (.Bp1Count - 1)
                            inizio_ncol_bp_1 = inizio_ncol_bp_1 + .Bp1Count
                        Case Else
                            inizio_ncol_bp_1 = 0
                    End Select
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + (.Bp1Count - 1)

                ' Breakpoint range 0 to 0; values 0 to Bp1Count - 1.
                Case 72
                    BP1Start = 0
                    BP1End = 0
                    Val_start = 0
                    Val_end = .Bp1Count - 1

                ' The value range is 0 to Bp1Count - 1, and BP1Start is set to 0.
                Case 62
                    BP1Start = inizio_ncol_bp_1 + 0
                    Val_start = inizio_ncol_bp_1 + 0
                    inizio_ncol_bp_1 = 0
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + (.Bp1Count - 1)

                ' Equispaced maps have no breakpoint ranges, so values start at 0 and span
                ' Bp1Count × Bp2Count.
                Case 3
                    If .Equispaziato = False Then
                        If .ThreeD_type = False Then 'non e' 3d
                            inizio_ncol_bp_1 = 0
                            BP1Start = inizio_ncol_bp_1 + 0
                            BP1End = inizio_ncol_bp_1 + (.Bp1Count - 1)
                            inizio_ncol_bp_1 = inizio_ncol_bp_1 + .Bp1Count
                            BP2Start = inizio_ncol_bp_1 + 0
                            BP2end = inizio_ncol_bp_1 + (.Bp2Count - 1)
                            inizio_ncol_bp_1 = inizio_ncol_bp_1 + .Bp2Count
                        Else
                            ' 3D layout: X arrow at 0, Y arrow at 1, and BP1 also starting at 1.
                            ' With counts 4 and 3, BP1 is 1 to 4, BP2 is 5 to 7 and values are 8
                            ' to 19.
                            PosXArrowStart = inizio_ncol_bp_1 + 0
                            PosYArrowStart = inizio_ncol_bp_1 + 1
                            inizio_ncol_bp_1 = 1
                            BP1Start = inizio_ncol_bp_1 + 0
                            BP1End = inizio_ncol_bp_1 + (.Bp1Count - 1)
                            inizio_ncol_bp_1 = inizio_ncol_bp_1 + .Bp1Count
                            BP2Start = inizio_ncol_bp_1 + 0
                            BP2end = inizio_ncol_bp_1 + (.Bp2Count - 1)
                            inizio_ncol_bp_1 = inizio_ncol_bp_1 + .Bp2Count
                        End If
                    End If
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + (.Bp2Count * .Bp1Count - 1)

                ' All breakpoint positions are 0; values 0 to Bp1Count × Bp2Count - 1.
                Case 73
                    BP1Start = 0
                    BP1End = 0
                    BP2Start = 0
                    BP2end = 0
                    Val_start = 0
                    Val_end = .Bp2Count * .Bp1Count - 1

                ' Breakpoints collapse to 0; values span the full grid from 0.
                Case 63
                    inizio_ncol_bp_1 = 0
                    BP1Start = inizio_ncol_bp_1 + 0
                    BP1End = inizio_ncol_bp_1 + 0
                    inizio_ncol_bp_1 = 0
                    BP2Start = inizio_ncol_bp_1 + 0
                    BP2end = inizio_ncol_bp_1 + 0
                    inizio_ncol_bp_1 = 0
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + (.Bp2Count * .Bp1Count - 1)

                ' Each breakpoint and each value takes two positions: with Bp1Count 4, BP1 is 0 to
                ' 7 and values are 8 to 15.
                Case 4
                    inizio_ncol_bp_1 = 0
                    BP1Start = inizio_ncol_bp_1 + 0
                    BP1End = inizio_ncol_bp_1 + (.Bp1Count * 2 - 1)
                    inizio_ncol_bp_1 = inizio_ncol_bp_1 + .Bp1Count * 2
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + (.Bp1Count * 2 - 1)

                ' Breakpoint range 0 to 0; values span two positions per point, 0 to 2 × Bp1Count
                ' - 1.
                Case 74
                    BP1Start = 0
                    BP1End = 0
                    Val_start = 0
                    Val_end = .Bp1Count * 2 - 1

                ' Two-position breakpoints only; values reduced to position 0.
                Case 61
                    inizio_ncol_bp_1 = 0
                    BP1Start = inizio_ncol_bp_1 + 0
                    BP1End = inizio_ncol_bp_1 + (.Bp1Count * 2 - 1)
                    inizio_ncol_bp_1 = 0
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + 0

                ' Breakpoints collapse to 0; values use two positions each from 0.
                Case 64
                    inizio_ncol_bp_1 = 0
                    BP1Start = inizio_ncol_bp_1 + 0
                    BP1End = inizio_ncol_bp_1 + 0
                    inizio_ncol_bp_1 = 0
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + (.Bp1Count * 2 - 1)

                ' Two positions per item on both axes and in the grid: with counts 4 and 3, BP1 is
                ' 0 to 7, BP2 is 8 to 13 and values are 14 to 37.
                Case 5
                    If .ThreeD_type = False Then 'non e' 3d
                        inizio_ncol_bp_1 = 0
                        BP1Start = inizio_ncol_bp_1 + 0
                        BP1End = inizio_ncol_bp_1 + (.Bp1Count * 2 - 1)
                        inizio_ncol_bp_1 = inizio_ncol_bp_1 + .Bp1Count * 2
                        BP2Start = inizio_ncol_bp_1 + 0
                        BP2end = inizio_ncol_bp_1 + (.Bp2Count * 2 - 1)
                        inizio_ncol_bp_1 = inizio_ncol_bp_1 + .Bp2Count * 2
                        Val_start = inizio_ncol_bp_1 + 0
                        Val_end = inizio_ncol_bp_1 + (.Bp2Count * .Bp1Count * 2 - 1)
                    Else
                        ' 3D variant: X arrow at 0, Y arrow at 2, and the axes start at 2, so
                        ' every later range is shifted by 2 compared with the non-3D layout.
                        inizio_ncol_bp_1 = 0
                        PosXArrowStart = inizio_ncol_bp_1 + 0
                        PosYArrowStart = inizio_ncol_bp_1 + 2
                        inizio_ncol_bp_1 = 2
                        BP1Start = inizio_ncol_bp_1 + 0
                        BP1End = inizio_ncol_bp_1 + (.Bp1Count * 2 - 1)
                        inizio_ncol_bp_1 = inizio_ncol_bp_1 + .Bp1Count * 2
                        BP2Start = inizio_ncol_bp_1 + 0
                        BP2end = inizio_ncol_bp_1 + (.Bp2Count * 2 - 1)
                        inizio_ncol_bp_1 = inizio_ncol_bp_1 + .Bp2Count * 2
                        Val_start = inizio_ncol_bp_1 + 0
                        Val_end = inizio_ncol_bp_1 + (.Bp2Count * .Bp1Count * 2 - 1)
                    End If

                ' All breakpoint positions are 0; values span 2 × Bp1Count × Bp2Count positions
                ' from 0.
                Case 75
                    BP1Start = 0
                    BP1End = 0
                    BP2Start = 0
                    BP2end = 0
                    Val_start = 0
                    Val_end = .Bp2Count * .Bp1Count * 2 - 1

                ' Breakpoints collapse to 0; values span the doubled grid from 0.
                Case 65
                    inizio_ncol_bp_1 = 0
                    BP1Start = inizio_ncol_bp_1 + 0
                    BP1End = inizio_ncol_bp_1 + 0
                    inizio_ncol_bp_1 = 0
                    BP2Start = inizio_ncol_bp_1 + 0
                    BP2end = inizio_ncol_bp_1 + 0
                    inizio_ncol_bp_1 = 0
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + (.Bp2Count * .Bp1Count * 2 - 1)

                ' Values run from 0 to lunghezza_in_bytes.QByte, so the end equals the byte length
                ' rather than length - 1.
                Case 1
                    inizio_ncol_bp_1 = 0
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + .lunghezza_in_bytes.QByte

                ' A single value position, 0 to 0.
                Case 9
                    inizio_ncol_bp_1 = 0
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + 0

                ' Any other type is treated like type 1: values from 0 to the byte length.
                Case Else
                    inizio_ncol_bp_1 = 0
                    Val_start = inizio_ncol_bp_1 + 0
                    Val_end = inizio_ncol_bp_1 + .lunghezza_in_bytes.QByte

            End Select

        End With

    End Sub

#End Region


    ''' <summary>
    ''' True when both flags are equal, including when both windows are not ElfOriented.
    ''' </summary>
    Public Function HaveSameElfOrientation(ByVal indice_cal1 As Integer, ByVal indice_cal2 As Integer) As Boolean

        Return GridStates(indice_cal1).Base.ElfOriented = GridStates(indice_cal2).Base.ElfOriented

    End Function


    ''' <summary>
    ''' Requires tipo_descrittore 1 on both windows as well as both ElfOriented flags; any other
    ''' descriptor type gives False.
    ''' </summary>
    Public Function AreBothElfOriented(ByVal indice_cal1 As Integer, ByVal indice_cal2 As Integer) As Boolean


        If GridStates(indice_cal1).tipo_descrittore = 1 And GridStates(indice_cal2).tipo_descrittore = 1 Then

            If GridStates(indice_cal1).Base.ElfOriented And GridStates(indice_cal2).Base.ElfOriented Then Return True

        End If
        Return False

    End Function

    ''' <summary>
    ''' Compares objects position by position and returns True when they match in type, start byte
    ''' and, except for type 51, length, dimensions, breakpoint type, spacing, sign, 3D flag, bytes
    ''' per element, description and first four row variable names (the last two trimmed and
    ''' compared without case). As a side effect, if window 2 has fewer objects it is padded with
    ''' new descriptors up to window 1's count and its num_oggetti is raised.
    ''' </summary>
    Public Function AreObjectsIdentical(ByVal indice_cal1 As Integer, ByVal indice_cal2 As Integer) As Boolean


        ' Exit Function here returns the Boolean default, False, when either window has no
        ' calibration loaded.
        If GridStates(indice_cal1).CalibrazioneCaricata = False Or GridStates(indice_cal2).CalibrazioneCaricata = False Then Exit Function

        Dim numoggetticalz1 As Integer = GridStates(indice_cal1).num_oggetti
        If GridStates(indice_cal2).num_oggetti < numoggetticalz1 Then
            For k As Integer = GridStates(indice_cal2).num_oggetti + 1 To numoggetticalz1
                CalibrationParams(indice_cal2, k) = New OggettoDescrittoreClass
            Next
            GridStates(indice_cal2).num_oggetti = numoggetticalz1
        End If

        Dim j As Integer
        For j = 1 To numoggetticalz1

            ' A tipo of 0 in either window ends the comparison, and the objects compared so far
            ' decide the result.
            If CalibrationParams(indice_cal1, j).tipo = 0 Or CalibrationParams(indice_cal2, j).tipo = 0 Then Exit For

            ' Type 51 objects are compared only on type and start byte.
            If Not CalibrationParams(indice_cal1, j).tipo = CalibrationParams(indice_cal2, j).tipo Or Not CalibrationParams(indice_cal1, j).byte_inizio.QByte = CalibrationParams(indice_cal2, j).byte_inizio.QByte Then Return False

            If Not CalibrationParams(indice_cal1, j).tipo = 51 Then

                If CalibrationParams(indice_cal1, j).lunghezza_in_bytes.QByte <> CalibrationParams(indice_cal2, j).lunghezza_in_bytes.QByte Or
                CalibrationParams(indice_cal1, j).tipondim <> CalibrationParams(indice_cal2, j).tipondim Or
                CalibrationParams(indice_cal1, j).tipoBP <> CalibrationParams(indice_cal2, j).tipoBP Or
                CalibrationParams(indice_cal1, j).Equispaziato <> CalibrationParams(indice_cal2, j).Equispaziato Or
                CalibrationParams(indice_cal1, j).Signed <> CalibrationParams(indice_cal2, j).Signed Or
                CalibrationParams(indice_cal1, j).ThreeD_type <> CalibrationParams(indice_cal2, j).ThreeD_type Or
                    CalibrationParams(indice_cal1, j).BytesSingolaVar <> CalibrationParams(indice_cal2, j).BytesSingolaVar Or
                    UCase(Trim(CalibrationParams(indice_cal1, j).DescrizioneOggetto(LanguageIndex + 1))) <> UCase(Trim(CalibrationParams(indice_cal2, j).DescrizioneOggetto(LanguageIndex + 1))) Then
                    Return False

                End If
                'per ora decido non verificare il numero di righe delle variabili (alla partenza dovrebbe essere uguale max 4, con uno edit e' lunga quanto le variabili definite o massimo 4 altrimenti)
                For H As Integer = 1 To 4
                    If UCase(Trim(CalibrationParams(indice_cal1, j).riga(H).VarName)) <> UCase(Trim(CalibrationParams(indice_cal2, j).riga(H).VarName)) Then Return False
                Next

            End If
        Next

        Return True


    End Function

    ''' <summary>
    ''' Advances the comparison mode of the first paired window and its partner together, or sets
    ''' ModoRichiesto directly when it is given. Without an argument the sequences are: class 2 runs
    ''' 4 → 3 → 6 → 5 → 0 → 4, with 3 going to 0 instead of 6 unless both windows have unique names;
    ''' class 1 runs 2 → 1 → 0 → 2, or 1 → 0 → 1 when not identical. Any other mode value is left
    ''' unchanged. It then rebuilds both caches, refreshes the reference overlay and updates the
    ''' status bar.
    ''' </summary>
    Public Sub CycleCompareMode(Optional ByVal ModoRichiesto As Integer = -1)

        Dim IndiceAttivo As Integer = -1
        Dim IndiceConfronto As Integer
        Dim i As Integer

        For i = 0 To 3
            If Not GridStates(i).ReferenceCalibrationType Then
                If GridStates(i).CalibrazioneCaricata Then
                    If GridStates(i).Base.TabelType = 0 Or GridStates(i).Base.TabelType = 1 Then
                        ' Only a window already paired is used; with none, the method returns
                        ' without changes.
                        If Not GridStates(i).finestra_confronto < 0 Then
                            IndiceAttivo = i
                            Exit For
                        End If
                    End If
                End If
            End If
        Next
        If IndiceAttivo = -1 Then Exit Sub

        IndiceConfronto = GridStates(IndiceAttivo).finestra_confronto
        If ModoRichiesto = -1 Then
            If GridStates(IndiceAttivo).memberCompareMode = 4 Then
                GridStates(IndiceAttivo).memberCompareMode = 3
                GridStates(IndiceConfronto).memberCompareMode = 3
            ElseIf GridStates(IndiceAttivo).memberCompareMode = 3 Then
                If HasUniqueObjectNames(IndiceAttivo) And HasUniqueObjectNames(IndiceConfronto) Then
                    GridStates(IndiceAttivo).memberCompareMode = 6
                    GridStates(IndiceConfronto).memberCompareMode = 6
                Else
                    GridStates(IndiceAttivo).memberCompareMode = 0
                    GridStates(IndiceConfronto).memberCompareMode = 0
                End If
            ElseIf GridStates(IndiceAttivo).memberCompareMode = 6 Then
                GridStates(IndiceAttivo).memberCompareMode = 5
                GridStates(IndiceConfronto).memberCompareMode = 5
            ElseIf GridStates(IndiceAttivo).memberCompareMode = 5 Then
                GridStates(IndiceAttivo).memberCompareMode = 0
                GridStates(IndiceConfronto).memberCompareMode = 0
            ElseIf GridStates(IndiceAttivo).memberCompareMode = 2 Then
                GridStates(IndiceAttivo).memberCompareMode = 1
                GridStates(IndiceConfronto).memberCompareMode = 1
            ElseIf GridStates(IndiceAttivo).memberCompareMode = 1 Then
                GridStates(IndiceAttivo).memberCompareMode = 0
                GridStates(IndiceConfronto).memberCompareMode = 0
            ElseIf GridStates(IndiceAttivo).memberCompareMode = 0 Then
                ' From 0 the class decides the starting mode; a class 0 pair without
                ' CompareMode_ING_Possibile restarts at 1.
                If GridStates(IndiceAttivo).CompareMode_Class = 2 Then
                    GridStates(IndiceAttivo).memberCompareMode = 4
                    GridStates(IndiceConfronto).memberCompareMode = 4
                Else
                    If GridStates(IndiceAttivo).CompareMode_ING_Possibile Then
                        GridStates(IndiceAttivo).memberCompareMode = 2
                        GridStates(IndiceConfronto).memberCompareMode = 2
                    Else
                        GridStates(IndiceAttivo).memberCompareMode = 1
                        GridStates(IndiceConfronto).memberCompareMode = 1
                    End If
                End If
            End If
        Else
            GridStates(IndiceAttivo).memberCompareMode = ModoRichiesto
            GridStates(IndiceConfronto).memberCompareMode = ModoRichiesto
        End If

        ' Both caches are rebuilt because the mode changes how partner objects are matched.
        RefreshCompareColors(IndiceAttivo, True, False)
        RefreshCompareColors(IndiceConfronto, True, False)
        RefreshReferenceCompare(IndiceAttivo, True)
        UpdateCompareStatusBar()

    End Sub

    ''' <summary>
    ''' When a reference is loaded, temporarily points finestra_confronto at
    ''' ReferenceCalibrationIndex with class 1, mode 1 and both flags False, so the repaint compares
    ''' positionally against the reference. It then restores all five saved fields so the window's
    ''' own pairing and mode are unchanged afterwards.
    ''' </summary>
    Public Sub RefreshReferenceCompare(ByVal IndiceCalibrazione As Integer, ByVal SbiancaDiff As Boolean)

        If GridStates(IndiceCalibrazione).ReferenceCalibrationLoaded Then
            Dim finestra_confronto_salvata As Integer = GridStates(IndiceCalibrazione).finestra_confronto
            Dim CompareMode_Class_salvato As Integer = GridStates(IndiceCalibrazione).CompareMode_Class
            Dim CompareMode_ING_salvato As Boolean = GridStates(IndiceCalibrazione).CompareMode_ING_Possibile
            Dim CompareMode_NAME_salvato As Boolean = GridStates(IndiceCalibrazione).CompareMode_NAME_Possibile
            Dim memberCompareMode_salvato As Integer = GridStates(IndiceCalibrazione).memberCompareMode

            GridStates(IndiceCalibrazione).finestra_confronto = GridStates(IndiceCalibrazione).ReferenceCalibrationIndex
            GridStates(IndiceCalibrazione).CompareMode_Class = 1
            GridStates(IndiceCalibrazione).CompareMode_ING_Possibile = False
            GridStates(IndiceCalibrazione).CompareMode_NAME_Possibile = False
            GridStates(IndiceCalibrazione).memberCompareMode = 1

            ' Colours painted in this pass stay on screen, while the pairing fields return to
            ' their saved values.
            RefreshCompareColors(IndiceCalibrazione, SbiancaDiff, False)

            GridStates(IndiceCalibrazione).finestra_confronto = finestra_confronto_salvata
            GridStates(IndiceCalibrazione).CompareMode_Class = CompareMode_Class_salvato
            GridStates(IndiceCalibrazione).CompareMode_ING_Possibile = CompareMode_ING_salvato
            GridStates(IndiceCalibrazione).CompareMode_NAME_Possibile = CompareMode_NAME_salvato
            GridStates(IndiceCalibrazione).memberCompareMode = memberCompareMode_salvato
        End If

    End Sub

    ''' <summary>
    ''' Shows the comparison state of the first paired window (same search as CycleCompareMode): its
    ''' mode chooses localized status and button texts and an image. Image 1 is used for modes 4, 6
    ''' and 2, image 2 for 3, 5 and 1, and image 0 for mode 0. With no paired window both controls
    ''' are hidden.
    ''' </summary>
    Public Sub UpdateCompareStatusBar()

        Dim IndiceAttivo As Integer = -1
        Dim i As Integer

        For i = 0 To 3
            If Not GridStates(i).ReferenceCalibrationType Then
                If GridStates(i).CalibrazioneCaricata Then
                    If GridStates(i).Base.TabelType = 0 Or GridStates(i).Base.TabelType = 1 Then
                        If Not GridStates(i).finestra_confronto < 0 Then
                            IndiceAttivo = i
                            Exit For
                        End If
                    End If
                End If
            End If
        Next

        If IndiceAttivo = -1 Then
            MainApp.AppShell.MainWindowHolder.frmMDI.StatusBar.Items(2).Visible = False
            MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Visible = False
        Else
            If GridStates(IndiceAttivo).memberCompareMode = 4 Then
                MainApp.AppShell.MainWindowHolder.frmMDI.StatusBar.Items(2).Text = Localization.LocalizationService.GetLocalizedText("frmMDI", "STATUSBAR_COMPARE_FACTORYNAME_VAL", Nothing)
                MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Text = Localization.LocalizationService.GetLocalizedText("frmMDI", "BUTTON_COMPARE_FACTORYNAME_VAL", Nothing)
                MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Image = AppConstants.VectorDisplayHost.CompareImageList.Images(1)
            ElseIf GridStates(IndiceAttivo).memberCompareMode = 3 Then
                MainApp.AppShell.MainWindowHolder.frmMDI.StatusBar.Items(2).Text = Localization.LocalizationService.GetLocalizedText("frmMDI", "STATUSBAR_COMPARE_FACTORYNAME_BB", Nothing)
                MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Text = Localization.LocalizationService.GetLocalizedText("frmMDI", "BUTTON_COMPARE_FACTORYNAME_BB", Nothing)
                MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Image = AppConstants.VectorDisplayHost.CompareImageList.Images(2)
            ElseIf GridStates(IndiceAttivo).memberCompareMode = 6 Then
                MainApp.AppShell.MainWindowHolder.frmMDI.StatusBar.Items(2).Text = Localization.LocalizationService.GetLocalizedText("frmMDI", "STATUSBAR_COMPARE_DISPLAYID_VAL", Nothing)
                MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Text = Localization.LocalizationService.GetLocalizedText("frmMDI", "BUTTON_COMPARE_DISPLAYID_VAL", Nothing)
                MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Image = AppConstants.VectorDisplayHost.CompareImageList.Images(1)
            ElseIf GridStates(IndiceAttivo).memberCompareMode = 5 Then
                MainApp.AppShell.MainWindowHolder.frmMDI.StatusBar.Items(2).Text = Localization.LocalizationService.GetLocalizedText("frmMDI", "STATUSBAR_COMPARE_DISPLAYID_BB", Nothing)
                MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Text = Localization.LocalizationService.GetLocalizedText("frmMDI", "BUTTON_COMPARE_DISPLAYID_BB", Nothing)
                MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Image = AppConstants.VectorDisplayHost.CompareImageList.Images(2)
            ElseIf GridStates(IndiceAttivo).memberCompareMode = 2 Then
                MainApp.AppShell.MainWindowHolder.frmMDI.StatusBar.Items(2).Text = Localization.LocalizationService.GetLocalizedText("frmMDI", "STATUSBAR_COMPARE_TS_VAL", Nothing)
                MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Text = Localization.LocalizationService.GetLocalizedText("frmMDI", "BUTTON_COMPARE_TS_VAL", Nothing)
                MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Image = AppConstants.VectorDisplayHost.CompareImageList.Images(1)
            ElseIf GridStates(IndiceAttivo).memberCompareMode = 1 Then
                MainApp.AppShell.MainWindowHolder.frmMDI.StatusBar.Items(2).Text = Localization.LocalizationService.GetLocalizedText("frmMDI", "STATUSBAR_COMPARE_TS_BB", Nothing)
                MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Text = Localization.LocalizationService.GetLocalizedText("frmMDI", "BUTTON_COMPARE_TS_BB", Nothing)
                MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Image = AppConstants.VectorDisplayHost.CompareImageList.Images(2)
            ElseIf GridStates(IndiceAttivo).memberCompareMode = 0 Then
                MainApp.AppShell.MainWindowHolder.frmMDI.StatusBar.Items(2).Text = Localization.LocalizationService.GetLocalizedText("frmMDI", "STATUSBAR_COMPARE_OFF", Nothing)
                MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Text = Localization.LocalizationService.GetLocalizedText("frmMDI", "BUTTON_COMPARE_OFF", Nothing)
                MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Image = AppConstants.VectorDisplayHost.CompareImageList.Images(0)
            End If
            ' The button tooltip copies the status text just set, so any other mode value keeps
            ' the previous text while the controls stay visible.
            MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.ToolTipText = MainApp.AppShell.MainWindowHolder.frmMDI.StatusBar.Items(2).Text
            MainApp.AppShell.MainWindowHolder.frmMDI.StatusBar.Items(2).Visible = True
            MainApp.AppShell.MainWindowHolder.frmMDI.Compare2.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Copies the values of differing objects from IndiceOrigine into IndiceDestinazione,
    ''' optionally limited to CalibrationLoader.SelectedIndexes. Match indexes come from the
    ''' origin's comparison partner, so the destination is expected to be that partner. Types 12 to
    ''' 20 and 22 to 30, and type 1 objects named in the formula variables, go first; every other
    ''' type follows after the descriptors are reloaded. The UI is disabled throughout and
    ''' re-enabled on every path.
    ''' </summary>
    Public Sub LoadCalibrationComparison(ByVal IndiceOrigine As Integer, ByVal IndiceDestinazione As Integer)

        Dim EsitoLettura As Boolean
        Dim IDX_ITEM_TROVATO As Integer
        Dim ChecksumInizio As Integer
        Dim ChecksumFine As Integer
        Dim MappaRichiesta As Boolean
        Dim TuttiGliOggetti As Boolean = CalibrationLoader.SelectedIndexes.Count = 0
        Dim ds As New DataSet
        Dim ContatoreModifiche As Integer = 0
        ' The change log of the destination is emptied, so afterwards it holds only the bytes
        ' written by this run.
        Array.Resize(GridStates(IndiceDestinazione).StepChangedBufferInfo, 0)
        Dim CursorePrecedente As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        MainApp.AppShell.MainWindowHolder.frmMDI.Enabled = False
        MainApp.AppShell.MainWindowHolder.frmMDI.GetMainToolbar().Enabled = False

        Dim ProcediConConfronto As Boolean = True
        ' A TabelType 1 destination is only written after this client gets the lock, write enable
        ' is on and the table map opens. If any of these steps fails, nothing is copied, a lock
        ' already taken is released, and the window state is restored.
        If GridStates(IndiceDestinazione).Base.TabelType = 1 Then
            ProcediConConfronto = False
            If CalibEditors(IndiceDestinazione).servernodeslist(0).ECTCommObj.SCO_Client_LockForMe() = 1 Then
                CalibEditors(IndiceDestinazione).servernodeslist(0).ECTCommObj.SCO_EnWren()
                If DeviceAccess.DeviceAccessor.OpenTableMap(IndiceDestinazione, GridStates(IndiceDestinazione).Base.Devicename, GridStates(IndiceDestinazione).Base.Calibration1BasedIndex, GridStates(IndiceDestinazione).Base.ContenutoCampoPerAperturaMappa, GridStates(IndiceDestinazione).Base.IndirizzoAssolutoWwTabSelezionata, MappaRichiesta, False) Then
                    ProcediConConfronto = True
                Else
                    CalibEditors(IndiceDestinazione).servernodeslist(0).ECTCommObj.SCO_DisWren()
                    CalibEditors(IndiceDestinazione).servernodeslist(0).ECTCommObj.SCO_Client_UnLockForMe()
                End If
            End If
        End If

        If ProcediConConfronto Then

            Dim ModificheApplicate As Boolean = False
            Dim FiltroOpen As String = ""
            Dim VariabiliFormule As Dictionary(Of String, CalibrationValueStructureAndContent) = Nothing

            ' The origin's device XML is read only to collect formula variables; when the read
            ' fails VariabiliFormule stays Nothing and no type 1 object is copied in the first
            ' pass.
            If CalibEditors(IndiceOrigine).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.DeviceManager, ds, GridStates(IndiceOrigine).device_selezionato_indiceDevice, EsitoLettura, 0, False, False, 0, 0, Not AppConstants.VectorDisplayHost.OfflineMode, False, False, False) Then
                If GridStates(IndiceOrigine).Base.CurrentDeviceIsEncrypted And ds.Tables("CalibrationValues").Columns.Contains("Open") Then FiltroOpen = " AND (Open = True)"
                VariabiliFormule = New Dictionary(Of String, CalibrationValueStructureAndContent)
                EvneZa.RicavaVariabiliFormule(ds, VariabiliFormule, GridStates(IndiceOrigine).nome_descrittore)
                ds.Dispose()
            End If

            MainApp.AppShell.MainWindowHolder.frmMDI.Progresso.Maximum = GridStates(IndiceOrigine).num_oggetti
            MainApp.AppShell.MainWindowHolder.frmMDI.Progresso.Value = 0
            MainApp.AppShell.MainWindowHolder.frmMDI.Progresso.Visible = True

            Dim k As Integer
            Dim OggettoSelezionato As Boolean
            For k = 1 To GridStates(IndiceOrigine).num_oggetti
                OggettoSelezionato = False
                ' A Nothing or empty selection means every object; otherwise only listed indexes
                ' are copied, and only they advance the progress bar.
                If CalibrationLoader.SelectedIndexes Is Nothing Then
                    OggettoSelezionato = True
                ElseIf CalibrationLoader.SelectedIndexes.Count = 0 Then
                    OggettoSelezionato = True
                Else
                    OggettoSelezionato = CalibrationLoader.SelectedIndexes.Contains(k)
                End If
                If OggettoSelezionato Then
                    If CalibrationParams(IndiceOrigine, k).tipo > 0 Then
                        Select Case CalibrationParams(IndiceOrigine, k).tipo
                            Case 12 To 20, 22 To 30
                                If Not CompareObjectAt(IndiceOrigine, False, k, IDX_ITEM_TROVATO) Then
                                    If IDX_ITEM_TROVATO > -1 Then
                                        ' A copy happens only for an object that differs, has a
                                        ' partner object, and is accepted by CanCopyObjectValues.
                                        If CanCopyObjectValues(IndiceOrigine, GridStates(IndiceOrigine).finestra_confronto, k, IDX_ITEM_TROVATO) Then
                                            WriteDifferingBytes(IndiceOrigine, IndiceDestinazione, CalibrationParams(IndiceOrigine, k), CalibrationParams(IndiceDestinazione, IDX_ITEM_TROVATO), k, IDX_ITEM_TROVATO, GridStates(IndiceDestinazione).StepChangedBufferInfo, ContatoreModifiche, TuttiGliOggetti)
                                            SetCalibrationModified(IndiceDestinazione, True)
                                            CalibrationParams(IndiceDestinazione, IDX_ITEM_TROVATO).GiaLetto = False
                                            ModificheApplicate = True
                                        End If
                                    End If
                                End If
                            Case 1
                                ' Type 1 objects whose FactoryName is a formula variable are
                                ' copied in this first pass, before the descriptors are reloaded.
                                If VariabiliFormule IsNot Nothing AndAlso VariabiliFormule.ContainsKey(CalibrationParams(IndiceOrigine, k).FactoryName) Then
                                    If Not CompareObjectAt(IndiceOrigine, False, k, IDX_ITEM_TROVATO) Then
                                        If IDX_ITEM_TROVATO > -1 Then
                                            If CanCopyObjectValues(IndiceOrigine, GridStates(IndiceOrigine).finestra_confronto, k, IDX_ITEM_TROVATO) Then
                                                WriteDifferingBytes(IndiceOrigine, IndiceDestinazione, CalibrationParams(IndiceOrigine, k), CalibrationParams(IndiceDestinazione, IDX_ITEM_TROVATO), k, IDX_ITEM_TROVATO, GridStates(IndiceDestinazione).StepChangedBufferInfo, ContatoreModifiche, TuttiGliOggetti)
                                                SetCalibrationModified(IndiceDestinazione, True)
                                                CalibrationParams(IndiceDestinazione, IDX_ITEM_TROVATO).GiaLetto = False
                                                ModificheApplicate = True
                                            End If
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                    MainApp.AppShell.MainWindowHolder.frmMDI.Progresso.Value = k
                End If
            Next
            MainApp.AppShell.MainWindowHolder.frmMDI.Progresso.Visible = False

            ' After first-pass changes the destination descriptors are reloaded from its device
            ' XML.
            If ModificheApplicate Then
                If CalibEditors(IndiceDestinazione).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.DeviceManager, ds, GridStates(IndiceDestinazione).device_selezionato_indiceDevice, EsitoLettura, 0, False, False, 0, 0, Not AppConstants.VectorDisplayHost.OfflineMode, False, False, False) Then
                    ' Descriptors are cloned first so that their Places can be appended back, by
                    ' position, after LoadObjectDescriptors rebuilds them.
                    Dim CopiaOggetti(GridStates(IndiceDestinazione).num_oggetti) As OggettoDescrittoreClass
                    Dim c As Integer
                    For c = 1 To GridStates(IndiceDestinazione).num_oggetti
                        CopiaOggetti(c) = DirectCast(CalibrationParams(IndiceDestinazione, c).Clone(), OggettoDescrittoreClass)
                    Next
                    MemoryBlockReader.LoadObjectDescriptors(ds, GridStates(IndiceDestinazione).nome_descrittore, IndiceDestinazione, True)
                    For c = 1 To GridStates(IndiceDestinazione).num_oggetti
                        CalibrationParams(IndiceDestinazione, c).Places.AddRange(CopiaOggetti(c).Places)
                    Next
                    ds.Dispose()
                End If
            End If

            MainApp.AppShell.MainWindowHolder.frmMDI.Progresso.Maximum = GridStates(IndiceOrigine).num_oggetti
            MainApp.AppShell.MainWindowHolder.frmMDI.Progresso.Value = 0
            MainApp.AppShell.MainWindowHolder.frmMDI.Progresso.Visible = True

            ' Second pass: every type outside 12 to 20 and 22 to 30, with the same selection,
            ' difference and copy checks as the first.
            For k2 As Integer = 1 To GridStates(IndiceOrigine).num_oggetti
                Dim OggettoDaCopiare As Boolean = False
                If CalibrationLoader.SelectedIndexes Is Nothing Then
                    OggettoDaCopiare = True
                ElseIf CalibrationLoader.SelectedIndexes.Count = 0 Then
                    OggettoDaCopiare = True
                Else
                    OggettoDaCopiare = CalibrationLoader.SelectedIndexes.Contains(k2)
                End If
                If OggettoDaCopiare Then
                    If CalibrationParams(IndiceOrigine, k2).tipo > 0 Then
                        Select Case CalibrationParams(IndiceOrigine, k2).tipo
                            Case 12 To 20, 22 To 30
                            Case Else
                                If Not CompareObjectAt(IndiceOrigine, False, k2, IDX_ITEM_TROVATO) Then
                                    If IDX_ITEM_TROVATO > -1 Then
                                        If CanCopyObjectValues(IndiceOrigine, GridStates(IndiceOrigine).finestra_confronto, k2, IDX_ITEM_TROVATO) Then
                                            WriteDifferingBytes(IndiceOrigine, IndiceDestinazione, CalibrationParams(IndiceOrigine, k2), CalibrationParams(IndiceDestinazione, IDX_ITEM_TROVATO), k2, IDX_ITEM_TROVATO, GridStates(IndiceDestinazione).StepChangedBufferInfo, ContatoreModifiche, TuttiGliOggetti)
                                            SetCalibrationModified(IndiceDestinazione, True)
                                            CalibrationParams(IndiceDestinazione, IDX_ITEM_TROVATO).GiaLetto = False
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                    MainApp.AppShell.MainWindowHolder.frmMDI.Progresso.Value = k2
                End If
            Next

            CalibrationLoader.UpdateStatusText(IndiceDestinazione, "")
            MainApp.AppShell.MainWindowHolder.frmMDI.Progresso.Visible = False

            Dim OggettoChecksum As OggettoDescrittoreClass = New OggettoDescrittoreClass
            ' The checksum is reread and its label redrawn, because the copied bytes can change
            ' it.
            CalibrationLoader.LoadChecksumValues(IndiceDestinazione, OggettoChecksum, ChecksumInizio, ChecksumFine, False)
            CalibrationLoader.ShowChecksumLabel(IndiceDestinazione, OggettoChecksum, ChecksumInizio, ChecksumFine)

            ' For TabelType 1 the table is requested again only if bytes were logged, then write
            ' enable and the lock taken above are released.
            If GridStates(IndiceDestinazione).Base.TabelType = 1 Then
                If GridStates(IndiceDestinazione).StepChangedBufferInfo.Length > 0 Then CalibrationLoader.SendTableDataRequest(IndiceDestinazione, CUInt(GridStates(IndiceDestinazione).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()), GridStates(IndiceDestinazione).Base.num_bytes_tabella_reali)
                CalibEditors(IndiceDestinazione).servernodeslist(0).ECTCommObj.SCO_DisWren()
                CalibEditors(IndiceDestinazione).servernodeslist(0).ECTCommObj.SCO_Client_UnLockForMe()
            End If

            Dim GruppoCorrente As Integer = GridStates(IndiceDestinazione).currentGroup
            ' The table is reloaded only when the first pass changed something; the tree is always
            ' rebuilt and redrawn.
            If ModificheApplicate Then CalibrationLoader.LoadCalibrationTable(IndiceDestinazione, 0)
            CalibrationViewService.CalibrationTreeBuilder.RebuildTree(IndiceDestinazione, True, False)
            ' Both trees are hidden while values and grid are refreshed, then shown and refreshed
            ' again.
            CalibEditors(IndiceOrigine).ElencoGruppiEOggettiTreeDEV.Visible = False
            CalibEditors(IndiceDestinazione).ElencoGruppiEOggettiTreeDEV.Visible = False
            MemoryBlockReader.UpdateTreeValues(IndiceDestinazione, CalibEditors(IndiceDestinazione).ElencoGruppiEOggettiTreeDEV.Nodes(0), True)
            CalibrationGridCommands.RefreshGridView(IndiceDestinazione)
            ' Passing True keeps the modes the user chose while pairing is recomputed.
            UpdateMenuVisibility(True)
            CalibEditors(IndiceOrigine).ElencoGruppiEOggettiTreeDEV.Visible = True
            CalibEditors(IndiceOrigine).ElencoGruppiEOggettiTreeDEV.Refresh()
            CalibEditors(IndiceDestinazione).ElencoGruppiEOggettiTreeDEV.Visible = True
            CalibEditors(IndiceDestinazione).ElencoGruppiEOggettiTreeDEV.Refresh()

        End If

        MainApp.AppShell.MainWindowHolder.frmMDI.GetMainToolbar().Enabled = True
        MainApp.AppShell.MainWindowHolder.frmMDI.Enabled = True
        Cursor.Current = CursorePrecedente

    End Sub

    ''' <summary>
    ''' Only for windows with the vector flag set: syncs the reference's selected index and replays
    ''' cell entry for the node currently selected in the tree.
    ''' </summary>
    Public Sub RefreshSelectedNode(ByVal IndiceCalibrazione As Integer)

        If CalibrationLoader.IsVectorFlagSet(IndiceCalibrazione) Then
            CalibrationLoader.SyncReferenceSelectedIndex(IndiceCalibrazione)
            CalibrationLoader.HandleCellEnter(IndiceCalibrazione, CalibEditors(IndiceCalibrazione).ElencoGruppiEOggettiTreeDEV.SelectedNode, False)
        End If

    End Sub

    ''' <summary>
    ''' True only when FactoryName, type, dimensions, breakpoint type, 3D flag, byte and bit length,
    ''' bytes per element and sign are all equal; And does not short-circuit, so every field is
    ''' read.
    ''' </summary>
    Public Function ObjectsMatch(ByVal obj1 As OggettoDescrittoreClass, ByVal obj2 As OggettoDescrittoreClass) As Boolean

        Return obj1.FactoryName = obj2.FactoryName And obj1.tipo = obj2.tipo And obj1.tipondim = obj2.tipondim And obj1.tipoBP = obj2.tipoBP And obj1.ThreeD_type = obj2.ThreeD_type And obj1.lunghezza_in_bytes.QByte = obj2.lunghezza_in_bytes.QByte And obj1.lunghezza_in_bytes.QBit = obj2.lunghezza_in_bytes.QBit And obj1.BytesSingolaVar = obj2.BytesSingolaVar And obj1.Signed = obj2.Signed

    End Function

    ''' <summary>
    ''' Writes the bytes built for ObjOrigine into ObjDestinazione. For TabelType 0 all QByte bytes
    ''' go into CalibrationBuffers at the object's start byte. For other table types only the span
    ''' from the first to the last differing byte is written to the device, page by page, and each
    ''' written byte is logged with its previous value in BufferModifiche. Returns the write result,
    ''' which stays False when nothing is written to the device.
    ''' </summary>
    Public Function WriteDifferingBytes(ByVal IndiceOrigine As Integer, ByVal IndiceDestinazione As Integer, ByVal ObjOrigine As OggettoDescrittoreClass, ByVal ObjDestinazione As OggettoDescrittoreClass, ByVal IdxObjOrigine As Integer, ByVal IdxObjDestinazione As Integer, ByRef BufferModifiche() As EvneZa.ModifiedByteInfo, ByRef ContatoreModifiche As Integer, ByVal TuttiGliOggetti As Boolean) As Boolean

        Dim Esito As Boolean
        ' Both arrays are sized QByte + 1 and used 1-based; element 0 is left unused.
        Dim ValoriNuovi(ObjOrigine.lunghezza_in_bytes.QByte) As Byte
        Dim ValoriAttuali(ObjOrigine.lunghezza_in_bytes.QByte) As Byte

        If GridStates(IndiceDestinazione).Base.TabelType = 0 Then
            BuildObjectBytes(IndiceOrigine, IndiceDestinazione, ObjOrigine, ObjDestinazione, IdxObjOrigine, IdxObjDestinazione, ValoriAttuali, ValoriNuovi, 1)
            For k As Integer = 0 To ObjOrigine.lunghezza_in_bytes.QByte - 1
                CalibrationBuffers(IndiceDestinazione, ObjDestinazione.byte_inizio.QByte + k) = ValoriNuovi(k + 1)
            Next
        Else
            If ObjOrigine.lunghezza_in_bytes.QByte > 0 Then
                BuildObjectBytes(IndiceOrigine, IndiceDestinazione, ObjOrigine, ObjDestinazione, IdxObjOrigine, IdxObjDestinazione, ValoriAttuali, ValoriNuovi, 1)
                Dim PrimoDiverso As Integer = 0
                Dim UltimoDiverso As Integer = 0
                ' Example: with 8 bytes that differ at positions 3 and 6, PrimoDiverso is 3 and
                ' UltimoDiverso is 6, so OffsetIniziale is 2 and NumeroBytes is 4; positions 4 and
                ' 5 are written too even if they are unchanged.
                For k As Integer = 1 To ObjOrigine.lunghezza_in_bytes.QByte
                    If Not ValoriNuovi(k) = ValoriAttuali(k) Then
                        If PrimoDiverso = 0 Then
                            PrimoDiverso = k
                            UltimoDiverso = k
                        Else
                            UltimoDiverso = k
                        End If
                    End If
                Next

                If PrimoDiverso > 0 Then
                    Dim OffsetIniziale As Integer = PrimoDiverso - 1
                    Dim NumeroBytes As Integer = UltimoDiverso - PrimoDiverso + 1
                    Dim Programmatore As New TalvaLor.Programming(CommunicationPolling.CalibrationProgressService.GetProgressService(), AppConstants.VectorDisplayHost.ProgrammingOwner, AppConstants.VectorDisplayHost.ProgrammingOptions, CommunicationSettings, CalibEditors(IndiceDestinazione).servernodeslist(0).ECTCommObj, CalibEditors(IndiceDestinazione).CalibECTDevicesXMLClassObj, AppConstants.VectorDisplayHost.DeviceManager)
                    Dim DimensionePrecedente As Integer = BufferModifiche.Length
                    ' The log grows by exactly NumeroBytes entries, filled with destination
                    ' offsets start + 2 to start + 5 in the example above.
                    ReDim Preserve BufferModifiche(BufferModifiche.Length + NumeroBytes - 1)
                    ' DatiDaScrivere is also 1-based, from index 1 to NumeroBytes.
                    Dim DatiDaScrivere(NumeroBytes) As Byte
                    Dim PaginaErrore As Integer
                    Dim CodiceErrore As Short
                    Dim OggettoRiletto As Boolean

                    For k As Integer = PrimoDiverso To UltimoDiverso
                        BufferModifiche(DimensionePrecedente + k - PrimoDiverso).offset = ObjDestinazione.byte_inizio.QByte + k - 1
                        BufferModifiche(DimensionePrecedente + k - PrimoDiverso).valueBefore = ValoriAttuali(k)
                        DatiDaScrivere(k - PrimoDiverso + 1) = ValoriNuovi(k)
                    Next

                    PaginaErrore = 0
                    CodiceErrore = 0
                    ' The target address is the table's absolute start plus the object's start
                    ' byte plus OffsetIniziale; the byte delay is switched on only when
                    ' DD_ByteUpdateDelay is positive.
                    Esito = Programmatore.ScritturaMemoriaAPagine(Nothing, GridStates(IndiceDestinazione).Base.Devicename, GridStates(IndiceDestinazione).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), CULng(CDec(GridStates(IndiceDestinazione).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()) + CDec(ObjDestinazione.byte_inizio.QByte) + CDec(OffsetIniziale)), CULng(NumeroBytes), DatiDaScrivere, GridStates(IndiceDestinazione).Base.DD_ByteUpdateDelay > 0, CDbl(GridStates(IndiceDestinazione).Base.DD_ByteUpdateDelay), GridStates(IndiceDestinazione).Base.DD_PageSize, "", PaginaErrore, CodiceErrore, BufferModifiche, ContatoreModifiche)
                    ' The counter advances after the write call, so the call receives the counter
                    ' as it stood before this object.
                    ContatoreModifiche = ContatoreModifiche + NumeroBytes
                    Programmatore.Dispose()
                    ObjDestinazione.GiaLetto = False
                    ' The destination object is marked unread and reloaded from the device, so its
                    ' displayed value comes from what was actually written.
                    OggettoRiletto = CalibrationLoader.ReloadObject(IndiceDestinazione, IdxObjDestinazione)
                End If
            End If
        End If

        Return Esito

    End Function

    ''' <summary>
    ''' Finds the node with the same path in the partner window's tree: FullPath is split on ";" and
    ''' matched level by level from index 1, since index 0 is the root itself. Returns Nothing if
    ''' any level is missing, and works only while the tree's path separator is ";".
    ''' </summary>
    Public Function FindNodeInCompareWindow(ByVal nodo As DevComponents.AdvTree.Node, ByVal indice_calibrazione As Integer, ByVal indice_finestra_confronto As Integer) As DevComponents.AdvTree.Node

        Dim percorso As String = nodo.FullPath
        Dim parti() As String = percorso.Split(";"c)
        Dim nodo_trovato As DevComponents.AdvTree.Node = FindNodeByPathParts(CalibEditors(indice_finestra_confronto).ElencoGruppiEOggettiTreeDEV.Nodes(0), parti, 1)
        Return nodo_trovato

    End Function

    ''' <summary>
    ''' Returns the top-level node, under the root, on the path to nodo in the same window:
    ''' "Root;Engine;Idle" is cut to "Root;Engine" and finds "Engine". A path with fewer than two
    ''' parts gives Nothing.
    ''' </summary>
    Public Function FindGroupNodeByPath(ByVal nodo As DevComponents.AdvTree.Node, ByVal indice_calibrazione As Integer) As DevComponents.AdvTree.Node

        Dim percorso As String = nodo.FullPath
        Dim parti() As String = percorso.Split(";"c)
        If parti.Length < 2 Then
            Return Nothing
        Else
            ReDim Preserve parti(1)
            Dim nodo_trovato As DevComponents.AdvTree.Node = FindNodeByPathParts(CalibEditors(indice_calibrazione).ElencoGruppiEOggettiTreeDEV.Nodes(0), parti, 1)
            Return nodo_trovato
        End If

    End Function

    ''' <summary>
    ''' Chiude la calibrazione di riferimento collegata e aggiorna il confronto
    ''' </summary>
    Public Sub ClearReferenceCalibration(ByVal IndiceCalibrazione As Integer)

        ' Only acts when a reference is loaded: closes the reference window, clears the link and
        ' flag, refreshes the selected node and menus (with False, so default modes are reapplied)
        ' and runs the close hooks, in that order.
        Dim ScartaModifiche As Boolean
        If GridStates(IndiceCalibrazione).ReferenceCalibrationLoaded Then
            CalibrationGridCommands.frmCloseCalMDI1(GridStates(IndiceCalibrazione).ReferenceCalibrationIndex, ScartaModifiche, False)
            GridStates(IndiceCalibrazione).ReferenceCalibrationIndex = -1
            GridStates(IndiceCalibrazione).ReferenceCalibrationLoaded = False
            RefreshSelectedNode(IndiceCalibrazione)
            UpdateMenuVisibility(False)
            CalibrationCleanup2.HookRunner.RunCloseHooks(IndiceCalibrazione)
        End If

    End Sub


    ''' <summary>
    ''' At each level follows the first child whose Text equals the path part (case-sensitive) and
    ''' never tries later siblings with the same text; returns the node at the last part or Nothing.
    ''' </summary>
    Public Function FindNodeByPathParts(ByVal nodo_padre As DevComponents.AdvTree.Node, ByVal m() As String, ByVal idx_livello_corrente As Integer) As DevComponents.AdvTree.Node

        Dim cb As DevComponents.AdvTree.Node
        For Each cb In nodo_padre.Nodes

            If cb.Text = m(idx_livello_corrente) Then
                If idx_livello_corrente = UBound(m) Then
                    Return cb
                Else
                    Return FindNodeByPathParts(cb, m, idx_livello_corrente + 1)
                End If
            End If

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Recomputes and repaints one object against the partner, or against the reference when one is
    ''' loaded, using the same save, swap and restore of the five pairing fields as
    ''' RefreshReferenceCompare. Negative object indexes and nested calls are ignored.
    ''' </summary>
    Public Sub CompareWithReference(ByVal IndiceCalibrazione As Integer, ByVal IndiceOggetto As Integer, ByVal Espandi As Boolean)

        If IndiceOggetto < 0 Then Exit Sub
        If _isComparingWithReference Then Exit Sub
        _isComparingWithReference = True

        If Not GridStates(IndiceCalibrazione).ReferenceCalibrationLoaded Then
            CompareAgainstLinked(IndiceCalibrazione, IndiceOggetto, Espandi)
        Else
            Dim finestra_confronto_salvata As Integer = GridStates(IndiceCalibrazione).finestra_confronto
            Dim CompareMode_Class_salvato As Integer = GridStates(IndiceCalibrazione).CompareMode_Class
            Dim CompareMode_ING_salvato As Boolean = GridStates(IndiceCalibrazione).CompareMode_ING_Possibile
            Dim CompareMode_NAME_salvato As Boolean = GridStates(IndiceCalibrazione).CompareMode_NAME_Possibile
            Dim memberCompareMode_salvato As Integer = GridStates(IndiceCalibrazione).memberCompareMode

            GridStates(IndiceCalibrazione).finestra_confronto = GridStates(IndiceCalibrazione).ReferenceCalibrationIndex
            GridStates(IndiceCalibrazione).CompareMode_Class = 1
            GridStates(IndiceCalibrazione).CompareMode_ING_Possibile = False
            GridStates(IndiceCalibrazione).CompareMode_NAME_Possibile = False
            GridStates(IndiceCalibrazione).memberCompareMode = 1

            CompareAgainstLinked(IndiceCalibrazione, IndiceOggetto, Espandi)

            GridStates(IndiceCalibrazione).finestra_confronto = finestra_confronto_salvata
            GridStates(IndiceCalibrazione).CompareMode_Class = CompareMode_Class_salvato
            GridStates(IndiceCalibrazione).CompareMode_ING_Possibile = CompareMode_ING_salvato
            GridStates(IndiceCalibrazione).CompareMode_NAME_Possibile = CompareMode_NAME_salvato
            GridStates(IndiceCalibrazione).memberCompareMode = memberCompareMode_salvato
        End If

        _isComparingWithReference = False

    End Sub

    ''' <summary>
    ''' Forces a fresh comparison of the object and of its partner object, expands their places in
    ''' the partner tree and, when the window's tree is active, in its own tree, then repaints both
    ''' windows from the cache without a full rebuild. Nothing happens when the window is not
    ''' paired.
    ''' </summary>
    Public Sub CompareAgainstLinked(ByVal IndiceCalibrazione As Integer, ByVal IndiceOggetto As Integer, ByVal Espandi As Boolean)

        Dim IndiceFinestraConfronto As Integer = GridStates(IndiceCalibrazione).finestra_confronto
        Dim IDX_ITEM_TROVATO As Integer
        Dim OggettoUguale As Boolean
        Dim IDX_ITEM_TROVATO_CONFRONTO As Integer

        If IndiceFinestraConfronto > -1 Then
            ' OggettoUguale receives the result, but the repaint below reads the cache that this
            ' call updates.
            OggettoUguale = CompareObjectAt(IndiceCalibrazione, True, IndiceOggetto, IDX_ITEM_TROVATO)
            If IDX_ITEM_TROVATO > -1 Then
                CompareObjectAt(IndiceFinestraConfronto, True, IDX_ITEM_TROVATO, IDX_ITEM_TROVATO_CONFRONTO)
                CalibrationLoader.ExpandTreePlaces(IndiceFinestraConfronto, IDX_ITEM_TROVATO, Espandi)
            End If
            If HasComparisonTree(IndiceCalibrazione) Then CalibrationLoader.ExpandTreePlaces(IndiceCalibrazione, IndiceOggetto, Espandi)
            ' The partner is repainted first and then this window; both pass
            ' ChiamatoDaDistruggiCalibrazione True to the vector view step.
            RefreshCompareColors(IndiceFinestraConfronto, False, True)
            RefreshCompareColors(IndiceCalibrazione, False, True)
        End If

    End Sub


End Module
End Namespace
