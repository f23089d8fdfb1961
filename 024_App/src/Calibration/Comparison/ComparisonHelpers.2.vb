' Colours the rows of a calibration's object tree according to how each member compares with the
' calibration chosen as its comparison window, and toggles the comparison column on object and
' category rows. UpdateComparisonColumns walks the tree recursively and hands every reachable
' member row to HighlightMemberDifferences. That method paints five data cells plus the comparison
' cell, stores the member's verdict in the node's Tag and caches the value colour in
' CalibrationGlobals.ColorGrid. HasComparison and ResetValidation read and clear the
' confronto_svalidato flag, which UpdateComparisonColumns always raises. ContainsGroupName and
' ApplyGroupColors are recursive helpers over the group hierarchy and the tree nodes.
Imports App.Calibration
Imports AppState
Imports CalibrationEditor2
Imports DescriptorReader.DescriptorLookup
Imports DevComponents.AdvTree
Imports CalneZa
Imports CalneZa.ECTConst

Namespace Calibration.Comparison
Partial Module ComparisonHelpers

    ''' <summary>
    ''' Cell index of the comparison column in member rows; it stays 0 until something assigns it.
    ''' </summary>
    Public ComparisonColumnIndex As Integer


    ''' <summary>
    ''' Paints one member row. The cell at MaxObjectCount holds the value; the cells at
    ''' DefaultCompareMode, ComparisonLimit, ClonedCount and MaxGroupCount are compared against the
    ''' display identifier, description, Notes and Unita of the matched object in calibration
    ''' finestra_confronto. Tag ends True only when a counterpart exists and all four fields match;
    ''' every other path sets it False.
    ''' </summary>
    Public Sub HighlightMemberDifferences(calibIndex As Integer, objectIndex As Integer, memberNode As Node)
        ' Marks on this calibration's menu that a difference repaint is under way; it is lowered
        ' again as the last step.
        CalibrationGlobals.CalibrationMenus(calibIndex).Sto_Evidenziando_Differenze = True
        With memberNode
            ' Clears any reference-value tooltip left from an earlier pass; only the not-found
            ' branch below puts one back.
            .Cells(MaxObjectCount).Tooltip = ""
            Dim matchIndex = 0
            ' The branches below read matchIndex after this call and treat a negative value as "no
            ' counterpart in the other calibration".
            If FindComparedObject(calibIndex, False, objectIndex, matchIndex) Then
                ' Slot 1 of ColorGrid caches the value-cell colour per object; writing only on
                ' change leaves an equal entry untouched.
                If CalibrationGlobals.ColorGrid(calibIndex, 1, objectIndex) <> COLORE_VALORI Then
                    CalibrationGlobals.ColorGrid(calibIndex, 1, objectIndex) = COLORE_VALORI
                End If
                SetCellBackColor(.Cells(MaxObjectCount), COLORE_VALORI)
                ' Without a counterpart, the row is plain when comparison is off (no window, or
                ' memberCompareMode 0) and marked solitary otherwise.
                If matchIndex < 0 Then
                    ' VB's Or evaluates both operands, so memberCompareMode is read even when the
                    ' window is -1.
                    If CalibrationGlobals.Calibrations(calibIndex).finestra_confronto <= -1 Or
                       CalibrationGlobals.Calibrations(calibIndex).memberCompareMode = 0 Then
                        SetCellBackColor(.Cells(MaxObjectCount), COLORE_VALORI)
                        SetCellBackColor(.Cells(DefaultCompareMode), COLORE_VALORI)
                        SetCellBackColor(.Cells(ComparisonLimit), COLORE_VALORI)
                        SetCellBackColor(.Cells(ClonedCount), COLORE_VALORI)
                        SetCellBackColor(.Cells(MaxGroupCount), COLORE_VALORI)
                    Else
                        SetCellBackColor(.Cells(MaxObjectCount), COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells(DefaultCompareMode), COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells(ComparisonLimit), COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells(ClonedCount), COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells(MaxGroupCount), COLORE_VALORI_SOLITARI)
                    End If
                    .Tag = False
                    SetCellBackColor(.Cells(ComparisonColumnIndex), GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto))
                Else
                    ' Starts True and is cleared by any of the four field checks that finds a
                    ' mismatch.
                    Dim allEqual = True
                    Dim otherIndex = CalibrationGlobals.Calibrations(calibIndex).finestra_confronto
                    ' Text fields are compared in the current language, stored at LanguageId + 1
                    ' in each per-language array.
                    If CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1) = CalibrationGlobals.Calibrations(otherIndex).OGGETTI_ARRAY(matchIndex).DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1) Then
                        SetCellBackColor(.Cells(DefaultCompareMode), COLORE_VALORI)
                    Else
                        SetCellBackColor(.Cells(DefaultCompareMode), GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto))
                        allEqual = False
                    End If
                    If CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).DescrizioneOggetto(CalibrationGlobals.LanguageId + 1) = CalibrationGlobals.Calibrations(otherIndex).OGGETTI_ARRAY(matchIndex).DescrizioneOggetto(CalibrationGlobals.LanguageId + 1) Then
                        SetCellBackColor(.Cells(ComparisonLimit), COLORE_VALORI)
                    Else
                        SetCellBackColor(.Cells(ComparisonLimit), GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto))
                        allEqual = False
                    End If
                    If CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).Notes = CalibrationGlobals.Calibrations(otherIndex).OGGETTI_ARRAY(matchIndex).Notes Then
                        SetCellBackColor(.Cells(ClonedCount), COLORE_VALORI)
                    Else
                        SetCellBackColor(.Cells(ClonedCount), GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto))
                        allEqual = False
                    End If
                    If CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).Unita = CalibrationGlobals.Calibrations(otherIndex).OGGETTI_ARRAY(matchIndex).Unita Then
                        SetCellBackColor(.Cells(MaxGroupCount), COLORE_VALORI)
                    Else
                        SetCellBackColor(.Cells(MaxGroupCount), GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto))
                        allEqual = False
                    End If
                    ' With identical fields, FindNodeByPath looks for this row in the other
                    ' calibration's tree; if it is not found there, all five cells take the
                    ' absent-in-other-group colour, yet the row still counts as equal.
                    If allEqual Then
                        Dim otherNode As Node = Nothing
                        otherNode = FindNodeByPath(memberNode, otherIndex)
                        If (otherNode Is Nothing) Then
                            SetCellBackColor(.Cells(MaxObjectCount), COLORE_VALORI_ASSENTE_ALTRO_GRUPPO)
                            SetCellBackColor(.Cells(DefaultCompareMode), COLORE_VALORI_ASSENTE_ALTRO_GRUPPO)
                            SetCellBackColor(.Cells(ComparisonLimit), COLORE_VALORI_ASSENTE_ALTRO_GRUPPO)
                            SetCellBackColor(.Cells(ClonedCount), COLORE_VALORI_ASSENTE_ALTRO_GRUPPO)
                            SetCellBackColor(.Cells(MaxGroupCount), COLORE_VALORI_ASSENTE_ALTRO_GRUPPO)
                        End If
                        .Tag = True
                        SetCellBackColor(.Cells(ComparisonColumnIndex), COLORE_VALORI)
                    Else
                        .Tag = False
                        SetCellBackColor(.Cells(ComparisonColumnIndex), GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto))
                    End If
                End If
            Else
                ' This branch runs when FindComparedObject returns False, so the comparison cell
                ' always shows the difference colour.
                .Tag = False
                SetCellBackColor(.Cells(ComparisonColumnIndex), GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto))
                Dim valueColor As Color
                ' With a reference calibration loaded, the value cell shows the reference value in
                ' its tooltip. For object types that are not editable, it is coloured by
                ' direction: for example text "12" against reference "10" gives
                ' COLORE_MODIFICHE_PLUS, while "10" against "10" or "12" gives
                ' COLORE_MODIFICHE_MINUS.
                If CalibrationGlobals.Calibrations(calibIndex).ReferenceCalibrationLoaded Then
                    valueColor = GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto)
                    ' The reference tree is searched from its first root node only, and only when
                    ' that tree has any nodes.
                    If CalibrationGlobals.CalibrationMenus(CalibrationGlobals.Calibrations(calibIndex).ReferenceCalibrationIndex).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                        Dim rootNode = CalibrationGlobals.CalibrationMenus(CalibrationGlobals.Calibrations(calibIndex).ReferenceCalibrationIndex).ElencoGruppiEOggettiTreeDEV.Nodes(0)
                        Dim referenceNode As Node = CalibrationGridHelper.FindNodeByObjectIndex(CalibrationGlobals.Calibrations(calibIndex).ReferenceCalibrationIndex, rootNode, objectIndex)
                        If referenceNode IsNot Nothing Then
                            .Cells(MaxObjectCount).Tooltip = "(" + referenceNode.Cells(MaxObjectCount).Text + ")"
                            If Not CalibrationGridHelper.IsEditableObjectType(calibIndex, objectIndex) Then
                                Try
                                    ' Val reads the leading numeric part of each text, so
                                    ' non-numeric text compares as 0.
                                    If Val(.Cells(MaxObjectCount).Text) > Val(referenceNode.Cells(MaxObjectCount).Text) Then
                                        valueColor = COLORE_MODIFICHE_PLUS
                                    Else
                                        valueColor = COLORE_MODIFICHE_MINUS
                                    End If
                                Catch ex As Exception
                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try
                            End If
                        End If
                    End If
                    SetCellBackColor(.Cells(MaxObjectCount), valueColor)

                Else
                    valueColor = GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto)
                    SetCellBackColor(.Cells(MaxObjectCount), valueColor)
                End If
                ' Caches the chosen value colour so ColorGrid slot 1 matches what was painted on
                ' the value cell.
                If CalibrationGlobals.ColorGrid(calibIndex, 1, objectIndex) <> valueColor Then
                    CalibrationGlobals.ColorGrid(calibIndex, 1, objectIndex) = valueColor
                End If
                ' Same solitary-or-plain rule as the first branch; the value cell is repainted
                ' here as well.
                If matchIndex < 0 Then
                    If CalibrationGlobals.Calibrations(calibIndex).finestra_confronto <= -1 Or
                       CalibrationGlobals.Calibrations(calibIndex).memberCompareMode = 0 Then
                        SetCellBackColor(.Cells(MaxObjectCount), COLORE_VALORI)
                        SetCellBackColor(.Cells(DefaultCompareMode), COLORE_VALORI)
                        SetCellBackColor(.Cells(ComparisonLimit), COLORE_VALORI)
                        SetCellBackColor(.Cells(ClonedCount), COLORE_VALORI)
                        SetCellBackColor(.Cells(MaxGroupCount), COLORE_VALORI)
                    Else
                        SetCellBackColor(.Cells(MaxObjectCount), COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells(DefaultCompareMode), COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells(ComparisonLimit), COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells(ClonedCount), COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells(MaxGroupCount), COLORE_VALORI_SOLITARI)
                    End If
                Else
                    ' For a counterpart, equal fields get the light "different" colour rather than
                    ' COLORE_VALORI, because the row as a whole was not matched. Unequal fields
                    ' get the difference colour. The value cell keeps valueColor.
                    Dim otherIndex = CalibrationGlobals.Calibrations(calibIndex).finestra_confronto
                    If CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1) = CalibrationGlobals.Calibrations(otherIndex).OGGETTI_ARRAY(matchIndex).DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1) Then
                        SetCellBackColor(.Cells(DefaultCompareMode), COLORE_VALORI_DIVERSI_CHIARO)
                    Else
                        SetCellBackColor(.Cells(DefaultCompareMode), GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto))
                    End If
                    If CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).DescrizioneOggetto(CalibrationGlobals.LanguageId + 1) = CalibrationGlobals.Calibrations(otherIndex).OGGETTI_ARRAY(matchIndex).DescrizioneOggetto(CalibrationGlobals.LanguageId + 1) Then
                        SetCellBackColor(.Cells(ComparisonLimit), COLORE_VALORI_DIVERSI_CHIARO)
                    Else
                        SetCellBackColor(.Cells(ComparisonLimit), GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto))
                    End If
                    If CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).Notes = CalibrationGlobals.Calibrations(otherIndex).OGGETTI_ARRAY(matchIndex).Notes Then
                        SetCellBackColor(.Cells(ClonedCount), COLORE_VALORI_DIVERSI_CHIARO)
                    Else
                        SetCellBackColor(.Cells(ClonedCount), GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto))
                    End If
                    If CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).Unita = CalibrationGlobals.Calibrations(otherIndex).OGGETTI_ARRAY(matchIndex).Unita Then
                        SetCellBackColor(.Cells(MaxGroupCount), COLORE_VALORI_DIVERSI_CHIARO)
                    Else
                        SetCellBackColor(.Cells(MaxGroupCount), GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto))
                    End If
                End If
            End If
            Dim compareWindow = CalibrationGlobals.Calibrations(calibIndex).finestra_confronto
            ' Extra pass when comparison is active and CompareMode_Class is 2. A member without a
            ' counterpart is forced to the solitary colours and Tag False, whichever branch above
            ' ran.
            If compareWindow >= 0 And CalibrationGlobals.Calibrations(calibIndex).memberCompareMode <> 0 And CalibrationGlobals.Calibrations(calibIndex).CompareMode_Class = 2 Then

                If matchIndex < 0 Then
                    ' ColorGrid slot 0 holds the difference colour once this repaint has been
                    ' applied, so the five cells are repainted only when the slot differs. The Tag
                    ' and comparison cell below are set on every call.
                    If CalibrationGlobals.ColorGrid(calibIndex, 0, objectIndex) <> GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto) Then
                        SetCellBackColor(.Cells(MaxObjectCount), COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells(DefaultCompareMode), COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells(ComparisonLimit), COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells(ClonedCount), COLORE_VALORI_SOLITARI)
                        SetCellBackColor(.Cells(MaxGroupCount), COLORE_VALORI_SOLITARI)
                        CalibrationGlobals.ColorGrid(calibIndex, 0, objectIndex) = GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto)
                    End If
                    .Tag = False
                    SetCellBackColor(.Cells(ComparisonColumnIndex), GetDifferenceColor(CalibrationGlobals.Calibrations(calibIndex).finestra_confronto))
                End If
            End If
        End With
        CalibrationGlobals.CalibrationMenus(calibIndex).Sto_Evidenziando_Differenze = False
    End Sub

    ''' <summary>
    ''' Returns the trimmed name, in the current language, of the group at the index of the selected
    ''' node in the calibration's menu. A negative calibIndex or no selection (index -1) gives an
    ''' empty string.
    ''' </summary>
    Public Function GetGroupName(calibIndex As Integer) As String
        If calibIndex >= 0 Then
            Dim selectedIndex As Integer = CalibrationFormHelper.GetSelectedNodeIndex(CalibrationGlobals.CalibrationMenus(calibIndex))
            If selectedIndex > -1 Then
                ' Repeats the same lookup as selectedIndex, so both hold the same group index.
                Dim groupIndex As Integer = CalibrationFormHelper.GetSelectedNodeIndex(CalibrationGlobals.CalibrationMenus(calibIndex))
                Return Trim(CalibrationGlobals.Calibrations(calibIndex).GRUPPI_ARRAY(groupIndex).nome(CalibrationGlobals.LanguageId + 1))
            Else
                Return ""
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' True while confronto_svalidato is set, or while a comparison window exists (index above -1)
    ''' with memberCompareMode non-zero. For example, window 2 with mode 0 and the flag cleared
    ''' gives False.
    ''' </summary>
    Public Function HasComparison(calibIndex As Integer) As Boolean
        If CalibrationGlobals.Calibrations(calibIndex).confronto_svalidato = True Or
           (CalibrationGlobals.Calibrations(calibIndex).finestra_confronto > -1 And CalibrationGlobals.Calibrations(calibIndex).memberCompareMode <> 0) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Clears confronto_svalidato only once comparison has been switched off. For example, with the
    ''' flag set and window -1 it becomes False, so HasComparison then returns False unless a window
    ''' and mode are active. With window 2 and mode 1 the flag stays set.
    ''' </summary>
    Public Sub ResetValidation(calibIndex As Integer)
        If CalibrationGlobals.Calibrations(calibIndex).confronto_svalidato = True And
           (CalibrationGlobals.Calibrations(calibIndex).finestra_confronto = -1 Or
            CalibrationGlobals.Calibrations(calibIndex).memberCompareMode = 0) Then
            CalibrationGlobals.Calibrations(calibIndex).confronto_svalidato = False
        Else
        End If
    End Sub

    ''' <summary>
    ''' Walks the children of parentNode recursively. It raises confronto_svalidato first, so
    ''' HasComparison reports True after any update until ResetValidation clears it.
    ''' </summary>
    Public Sub UpdateComparisonColumns(calibIndex As Integer, parentNode As Node, includeCollapsed As Boolean)
        CalibrationGlobals.Calibrations(calibIndex).confronto_svalidato = True
        For Each childNode As Node In parentNode.Nodes
            Dim memberIndex As Integer
            ' Every child's DataKey must be a GridRowKey; Kind selects how the row is handled.
            With CType(childNode.DataKey, GridRowKey)
                Select Case .Kind
                    Case NodeKind.ObjectNode
                        ' The "ccomparison" column on the child rows is shown only while a window
                        ' (index 0 or above) and a non-zero memberCompareMode are both set; rows
                        ' without column definitions are left alone.
                        If childNode.NodesColumns.Count > 0 Then
                            If CalibrationGlobals.Calibrations(calibIndex).finestra_confronto >= 0 And CalibrationGlobals.Calibrations(calibIndex).memberCompareMode <> 0 Then
                                childNode.NodesColumns("ccomparison").Visible = True
                            Else
                                childNode.NodesColumns("ccomparison").Visible = False
                            End If
                        End If
                        UpdateComparisonColumns(calibIndex, childNode, includeCollapsed)
                    Case NodeKind.CategoryNode
                        ' Category rows, and everything beneath them, are visited only while
                        ' ShowHiddenNodes is set.
                        If CalibrationGridHelper.ShowHiddenNodes Then
                            If childNode.NodesColumns.Count > 0 Then
                                If CalibrationGlobals.Calibrations(calibIndex).finestra_confronto >= 0 And CalibrationGlobals.Calibrations(calibIndex).memberCompareMode <> 0 Then
                                    childNode.NodesColumns("ccomparison").Visible = True
                                Else
                                    childNode.NodesColumns("ccomparison").Visible = False
                                End If
                            End If
                            UpdateComparisonColumns(calibIndex, childNode, includeCollapsed)
                        End If
                    Case NodeKind.MemberNode
                        ' Members under a collapsed parent are repainted only when
                        ' includeCollapsed is True, which spares work on rows that are not
                        ' visible.
                        If childNode.Parent.Expanded Or includeCollapsed Then
                            memberIndex = CType(childNode.DataKey, GridRowKey).Index
                            HighlightMemberDifferences(calibIndex, memberIndex, childNode)
                        End If
                End Select
            End With
        Next
    End Sub

    ''' <summary>
    ''' Tells whether the group at groupIndex, or any group below it, appears in groupIds. An entry
    ''' matches on equal ID or on an ID starting with groupId plus a dot: for groupId "3", entry
    ''' "3.1" matches but "31" does not.
    ''' </summary>
    Public Function ContainsGroupName(groupIds() As String, calibIndex As Integer, groupId As String, groupIndex As Integer) As Boolean
        ' An empty groupIds array always gives False, even for group 0.
        If groupIds.Length > 0 Then
            ' Group index 0 matches any non-empty list.
            If groupIndex = 0 Then Return True
            Dim lastIndex As Integer = UBound(groupIds)
            Dim i As Integer
            For i = 0 To lastIndex
                ' Nothing entries in groupIds are skipped instead of compared.
                If groupIds(i) IsNot Nothing Then
                    If groupIds(i) = groupId Or groupIds(i).StartsWith(groupId & ".") Then Return True
                End If
            Next
            ' Falls back to the child groups, recursing with each child's ID_Db and index, so a
            ' hit anywhere in the subtree returns True.
            If CalibrationGlobals.Calibrations(calibIndex).GRUPPI_ARRAY(groupIndex).ChildrenIndexes IsNot Nothing Then
                For Each childIndex As Integer In CalibrationGlobals.Calibrations(calibIndex).GRUPPI_ARRAY(groupIndex).ChildrenIndexes
                    If ContainsGroupName(groupIds, calibIndex, CalibrationGlobals.Calibrations(calibIndex).GRUPPI_ARRAY(childIndex).ID_Db, childIndex) Then Return True
                Next
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Recursively gives every object row, and category rows while ShowHiddenNodes is set, the
    ''' group background colour. Children of rows that do not qualify are not visited.
    ''' </summary>
    Public Sub ApplyGroupColors(calibIndex As Integer, parentNode As Node, applyStyle As Boolean)
        For Each childNode As Node In parentNode.Nodes
            Dim rowKey As GridRowKey = CType(childNode.DataKey, GridRowKey)
            With rowKey
                If .Kind = NodeKind.ObjectNode Or (.Kind = NodeKind.CategoryNode And CalibrationGridHelper.ShowHiddenNodes = True) Then
                    Dim rowIndex As Integer = .Index
                    ' The visible node style is changed only when applyStyle is True; the colour
                    ' stored in the row key is updated either way.
                    If applyStyle = True Then
                        If childNode.Style.BackColor <> COLORE_GRUPPI_VALORI Then
                            childNode.Style.BackColor = COLORE_GRUPPI_VALORI
                        End If
                    End If
                    If .BackColor <> COLORE_GRUPPI_VALORI Then
                        .BackColor = COLORE_GRUPPI_VALORI
                        ' Writing rowKey back into DataKey keeps the node's key in step even if
                        ' GridRowKey is a value type, where the change would otherwise stay on the
                        ' local copy.
                        childNode.DataKey = rowKey
                    End If
                    ApplyGroupColors(calibIndex, childNode, applyStyle)
                End If
            End With
        Next
    End Sub

End Module
End Namespace
