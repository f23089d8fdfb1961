' Decides whether calibration objects and groups match their counterparts in a comparison
' calibration, and manages the per-window compare mode that drives those checks. Each calibration
' in CalibrationGlobals.Calibrations names its partner window through finestra_confronto and a
' member mode through memberCompareMode. A negative partner or a mode of zero turns every check
' into a match. CompareObjectWithReference caches a found correspondence on the object, and
' CompareGroups reuses that cache for every member of a group. CycleCompareMode advances the
' shared mode of a window and its partner, then recomputes the comparisons before the status is
' updated. RefreshReferenceCompare briefly points a window at its loaded reference calibration and
' restores the saved settings afterwards.
Imports CalneZa
Imports AppState

Namespace Calibration.Comparison
Partial Module ComparisonHelpers


    ''' <summary>
    ''' Returns True when objectIndex matches its counterpart in the comparison window, and reports
    ''' that counterpart's index through the ByRef argument, or -1 if none was found. With
    ''' CmdTypeClass False a result already cached on the object is returned without recomputing;
    ''' passing True forces a fresh match.
    ''' </summary>
    Public Function CompareObjectWithReference(ByVal windowIndex As Integer, ByVal CmdTypeClass As Boolean, ByVal objectIndex As Integer, ByRef Compare_indice_oggetto_finestra_confronto As Integer) As Boolean
        Dim CompareResult As Boolean

        ' Reset first so a caller never sees a stale index when comparison is off or the object
        ' type has no matching rule.
        Compare_indice_oggetto_finestra_confronto = -1
        CompareResult = True

        ' VB's Or evaluates both sides; either condition alone disables comparison, so every
        ' object counts as equal.
        If CalibrationGlobals.Calibrations(windowIndex).finestra_confronto <= -1 Or CalibrationGlobals.Calibrations(windowIndex).memberCompareMode = 0 Then
            'Se non è attivo né il confronto di classe né quello di membro
            Return CompareResult
        Else
            'La compare può essere fatta solo se siamo stati in grado di stabilire una corrispondenza con la calibrazione di confronto

            If (CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(objectIndex).Compare_Stabile = True And Not CmdTypeClass) Then
                ' Cached path: Compare_Stabile is only set once a counterpart index was found, so
                ' the stored index here is 0 or more.
                Compare_indice_oggetto_finestra_confronto = CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(objectIndex).Compare_indice_oggetto_finestra_confronto
                CompareResult = CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(objectIndex).Compare_Uguale
            Else

                ' Types 50, 51 and 52 always match. A type outside every listed case, such as 21,
                ' keeps CompareResult True and the index at -1, so it is reported as equal and
                ' never cached.
                Select Case CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(objectIndex).tipo
                    Case 50
                        CompareResult = True

                    Case 51, 52
                        CompareResult = True
                    Case 1, 2, 3, 4, 5, 6, 7, 8, 9, 60, 61, 62, 63, 64, 65, 67, 68, 72, 73, 74, 75
                        ' Mode 1 selects IsBitwiseMatch; every other nonzero mode, such as 2 to 6
                        ' set by CycleCompareMode, goes through CompareObjectValues.
                        If CalibrationGlobals.Calibrations(windowIndex).memberCompareMode = 1 Then
                            CompareResult = IsBitwiseMatch(windowIndex, objectIndex, Compare_indice_oggetto_finestra_confronto)
                        Else
                            CompareResult = CompareObjectValues(windowIndex, objectIndex, Compare_indice_oggetto_finestra_confronto)
                        End If
                    Case 12 To 20, 22 To 30
                        CompareResult = FindMatchingTypeIndex(windowIndex, objectIndex, Compare_indice_oggetto_finestra_confronto)

                End Select

                ' Only a found counterpart is cached. On -1 nothing is stored, so the next call
                ' with CmdTypeClass False recomputes instead of reusing a failure.
                If Compare_indice_oggetto_finestra_confronto > -1 Then
                    CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(objectIndex).Compare_Stabile = True
                    CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(objectIndex).Compare_Uguale = CompareResult
                    CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(objectIndex).Compare_indice_oggetto_finestra_confronto = Compare_indice_oggetto_finestra_confronto
                Else

                End If

            End If

        End If


        Return CompareResult
    End Function

    ''' <summary>
    ''' Returns True only if the group exists in the comparison window, has no more objects than its
    ''' counterpart there, and every object belonging to it matches. When comparison is inactive it
    ''' returns True without checking anything.
    ''' </summary>
    Public Function CompareGroups(ByVal windowIndex As Integer, ByVal groupIndex As Integer) As Boolean
        ' dummyIndex only receives counterpart indexes, which are then ignored.
        Dim dummyIndex As Integer, nconf As Integer, indice_confronto As Integer, CompareResult As Boolean

        CompareResult = True

        If CalibrationGlobals.Calibrations(windowIndex).finestra_confronto <= -1 Then
            'Se non è attivo il confronto di classe
            Return CompareResult
        End If

        'La compare può essere fatta solo se siamo stati in grado di stabilire una corrispondenza con la calibrazione di confronto
        If CalibrationGlobals.Calibrations(windowIndex).memberCompareMode = 0 Then
            'Se non è attivo né il confronto di classe né quello di membro
            Return CompareResult

        End If

        Dim finestraConfronto As Integer = CalibrationGlobals.Calibrations(windowIndex).finestra_confronto
        ' FindGroupIndex yields -1 when the group has no counterpart in the comparison window.
        indice_confronto = FindGroupIndex(groupIndex, windowIndex, finestraConfronto)

        If indice_confronto = -1 Then
            'Il gruppo non c'è più nella lista
            CompareResult = False

        Else

            ' Example: a group of 5 objects against a counterpart of 4 fails at once without
            ' looking at members, while 4 against 5 goes on to the per-object checks.
            If CalibrationGlobals.Calibrations(windowIndex).GRUPPI_ARRAY(groupIndex).numero_oggetti > CalibrationGlobals.Calibrations(finestraConfronto).GRUPPI_ARRAY(indice_confronto).numero_oggetti Then
                CompareResult = False
            Else
                Dim OggettiFinestra As Integer
                OggettiFinestra = CalibrationGlobals.Calibrations(windowIndex).num_oggetti
                ' Objects are numbered from 1 to num_oggetti, and membership is tested through
                ' each object's groupNList.
                For nconf = 1 To OggettiFinestra
                    If CalibrationGlobals.Calibrations(windowIndex).GroupArrayINTContiene(CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(nconf).groupNList, windowIndex, groupIndex) Then
                        ' Passing CmdTypeClass False lets cached object results be reused; the
                        ' first mismatching member ends the loop.
                        If Not CompareObjectWithReference(windowIndex, False, nconf, dummyIndex) Then
                            CompareResult = False
                            Exit For
                        End If
                    End If

                Next
            End If


        End If


        Return CompareResult
    End Function

    ''' <summary>
    ''' True when both calibrations are ELF-oriented or both are not; unlike BothElfOriented,
    ''' tipo_descrittore is not checked.
    ''' </summary>
    Public Function SameElfOrientation(ByVal windowIndex As Integer, ByVal n2 As Integer) As Boolean

        'Basta controllare che entrambe siano orientate ELF o entrambe no

        Return CalibrationGlobals.Calibrations(windowIndex).BasicCalibrationInfo.ElfOriented = CalibrationGlobals.Calibrations(n2).BasicCalibrationInfo.ElfOriented

    End Function

    ''' <summary>
    ''' Stricter than SameElfOrientation: both calibrations must have tipo_descrittore 1 and both
    ''' must be ELF-oriented. Any other combination returns False.
    ''' </summary>
    Public Function BothElfOriented(ByVal windowIndex As Integer, ByVal n2 As Integer) As Boolean

        If (CalibrationGlobals.Calibrations(windowIndex).tipo_descrittore = 1) And (CalibrationGlobals.Calibrations(n2).tipo_descrittore = 1) Then
            If (CalibrationGlobals.Calibrations(windowIndex).BasicCalibrationInfo.ElfOriented) And (CalibrationGlobals.Calibrations(n2).BasicCalibrationInfo.ElfOriented) Then
                Return True
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Returns True when the objects of n2 describe the same layout as those of windowIndex,
    ''' position by position. Returns False if either calibration is not loaded or if any compared
    ''' field differs.
    ''' </summary>
    Public Function AreCalibrationsEquivalent(ByVal windowIndex As Integer, ByVal n2 As Integer) As Boolean
        Dim tem_DESC As Integer, num_oggetti As Integer
        Dim Compare_Result As Boolean
        Dim f0 As Integer, f2 As Integer

        'Facciamo check rapido di equalità
        'Now we check the subobjects

        If Not (CalibrationGlobals.Calibrations(windowIndex).CalibrazioneCaricata) Or Not (CalibrationGlobals.Calibrations(n2).CalibrazioneCaricata) Then
            ' Leaves the function result at its default of False.
            Exit Function
        End If
        Compare_Result = True


        num_oggetti = CalibrationGlobals.Calibrations(windowIndex).num_oggetti

        ' Side effect: when n2 has fewer objects, it is padded with new OggettoDescrittoreClass
        ' instances up to windowIndex's count and its num_oggetti is raised, so the loop below can
        ' index both arrays. Any objects n2 has beyond windowIndex's count are never examined.
        If CalibrationGlobals.Calibrations(n2).num_oggetti < num_oggetti Then
            For f0 = CalibrationGlobals.Calibrations(n2).num_oggetti + 1 To num_oggetti
                CalibrationGlobals.Calibrations(n2).OGGETTI_ARRAY(f0) = New OggettoDescrittoreClass()
            Next
            CalibrationGlobals.Calibrations(n2).num_oggetti = num_oggetti
        End If
        For tem_DESC = 1 To num_oggetti
            ' A type of 0 on either side is treated as the end of the list and stops the
            ' comparison with the result still True.
            If CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(tem_DESC).tipo = 0 Or CalibrationGlobals.Calibrations(n2).OGGETTI_ARRAY(tem_DESC).tipo = 0 Then Exit For

            ' Type and start byte are compared for every object, including type 51.
            If CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(tem_DESC).tipo <> CalibrationGlobals.Calibrations(n2).OGGETTI_ARRAY(tem_DESC).tipo Or
               CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(tem_DESC).byte_inizio.QByte <> CalibrationGlobals.Calibrations(n2).OGGETTI_ARRAY(tem_DESC).byte_inizio.QByte Then Return False

            ' For type 51 only the type and start byte matter; all other types also need the
            ' fields below to agree.
            If CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(tem_DESC).tipo <> 51 Then

                ' The description uses the entry at LanguageId + 1 and ignores case and
                ' surrounding spaces, so " Speed" and "SPEED" count as equal.
                If CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(tem_DESC).lunghezza_in_bytes.QByte <> CalibrationGlobals.Calibrations(n2).OGGETTI_ARRAY(tem_DESC).lunghezza_in_bytes.QByte Or
                   CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(tem_DESC).tipondim <> CalibrationGlobals.Calibrations(n2).OGGETTI_ARRAY(tem_DESC).tipondim Or
                   CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(tem_DESC).tipoBP <> CalibrationGlobals.Calibrations(n2).OGGETTI_ARRAY(tem_DESC).tipoBP Or
                   CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(tem_DESC).Equispaziato <> CalibrationGlobals.Calibrations(n2).OGGETTI_ARRAY(tem_DESC).Equispaziato Or
                   CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(tem_DESC).Signed <> CalibrationGlobals.Calibrations(n2).OGGETTI_ARRAY(tem_DESC).Signed Or
                   CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(tem_DESC).ThreeD_type <> CalibrationGlobals.Calibrations(n2).OGGETTI_ARRAY(tem_DESC).ThreeD_type Or
                   CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(tem_DESC).BytesSingolaVar <> CalibrationGlobals.Calibrations(n2).OGGETTI_ARRAY(tem_DESC).BytesSingolaVar Or
                   UCase(Trim(CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(tem_DESC).DescrizioneOggetto(CalibrationGlobals.LanguageId + 1))) <> UCase(Trim(CalibrationGlobals.Calibrations(n2).OGGETTI_ARRAY(tem_DESC).DescrizioneOggetto(CalibrationGlobals.LanguageId + 1))) Then Return False

                ' The VarName values of the four riga entries are compared in the same
                ' case-insensitive, trimmed way.
                For f2 = 1 To 4
                    If UCase(Trim(CalibrationGlobals.Calibrations(windowIndex).OGGETTI_ARRAY(tem_DESC).riga(f2).VarName)) <> UCase(Trim(CalibrationGlobals.Calibrations(n2).OGGETTI_ARRAY(tem_DESC).riga(f2).VarName)) Then Return False
                Next
            End If

        Next
        ' Reached only when no difference returned False earlier.
        Compare_Result = True
        AreCalibrationsEquivalent = Compare_Result

    End Function


    ''' <summary>
    ''' Advances the member compare mode of the first active comparison pair to its next value, or
    ''' sets it to SingleCalibration when one is given, then recomputes and redraws the comparison.
    ''' </summary>
    Public Sub CycleCompareMode(Optional ByVal SingleCalibration As Integer = -1)
        Dim ReferenceWindow As Integer, CurrentWindow As Integer
        Dim nn As Integer
        ReferenceWindow = -1

        ' Windows 0 to 3 are scanned. The first one that is not a reference-calibration type, is
        ' loaded, has TabelType 0 or 1 and has a comparison partner becomes ReferenceWindow.
        For nn = 0 To 3
            If Not CalibrationGlobals.Calibrations(nn).ReferenceCalibrationType Then

                If CalibrationGlobals.Calibrations(nn).CalibrazioneCaricata Then
                    If (CalibrationGlobals.Calibrations(nn).BasicCalibrationInfo.TabelType = 0) Or (CalibrationGlobals.Calibrations(nn).BasicCalibrationInfo.TabelType = 1) Then
                        If CalibrationGlobals.Calibrations(nn).finestra_confronto >= 0 Then
                            ReferenceWindow = nn
                            Exit For
                        End If
                    End If
                End If

            End If
        Next

        ' If no window qualifies there is nothing to cycle, and nothing is refreshed.
        If ReferenceWindow = -1 Then
            Exit Sub
        End If

        ' The partner window always receives the same mode as ReferenceWindow.
        CurrentWindow = CalibrationGlobals.Calibrations(ReferenceWindow).finestra_confronto


        ' The cycle starts from mode 0. With CompareMode_Class 2 it goes 0, 4, 3, then 6, 5 and
        ' back to 0 if both windows have unique object ids, or straight from 3 to 0 if not.
        ' Otherwise it goes 0, 2, 1, 0 when CompareMode_ING_Possibile holds, or 0, 1, 0. Modes not
        ' handled below are left unchanged.
        If SingleCalibration = -1 Then


            If (CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode) = 4 Then
                CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode = 3
                CalibrationGlobals.Calibrations(CurrentWindow).memberCompareMode = 3
            ElseIf CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode = 3 Then
                'Devo vedere se lo posso gestire come senza info riferimento semplice

                If HasUniqueObjectIds(ReferenceWindow) And HasUniqueObjectIds(CurrentWindow) Then
                    CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode = 6
                    CalibrationGlobals.Calibrations(CurrentWindow).memberCompareMode = 6
                Else
                    CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode = 0
                    CalibrationGlobals.Calibrations(CurrentWindow).memberCompareMode = 0
                End If

            ElseIf (CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode) = 6 Then

                CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode = 5
                CalibrationGlobals.Calibrations(CurrentWindow).memberCompareMode = 5


            ElseIf (CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode) = 5 Then
                CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode = 0
                CalibrationGlobals.Calibrations(CurrentWindow).memberCompareMode = 0


            ElseIf (CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode) = 2 Then
                CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode = 1
                CalibrationGlobals.Calibrations(CurrentWindow).memberCompareMode = 1
            ElseIf (CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode) = 1 Then
                CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode = 0
                CalibrationGlobals.Calibrations(CurrentWindow).memberCompareMode = 0
            ElseIf (CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode) = 0 Then
                If CalibrationGlobals.Calibrations(ReferenceWindow).CompareMode_Class = 2 Then
                    CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode = 4
                    CalibrationGlobals.Calibrations(CurrentWindow).memberCompareMode = 4
                Else
                    If CalibrationGlobals.Calibrations(ReferenceWindow).CompareMode_ING_Possibile Then
                        CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode = 2
                        CalibrationGlobals.Calibrations(CurrentWindow).memberCompareMode = 2
                    Else
                        CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode = 1
                        CalibrationGlobals.Calibrations(CurrentWindow).memberCompareMode = 1
                    End If
                End If
            End If
        Else
            ' SingleCalibration is written without checks, so any value other than -1 is applied
            ' to both windows, including values outside the cycle.
            CalibrationGlobals.Calibrations(ReferenceWindow).memberCompareMode = SingleCalibration
            CalibrationGlobals.Calibrations(CurrentWindow).memberCompareMode = SingleCalibration

        End If



        'Si deve fare la compare prima e la visualizzazione dopo 'Fondamentale
        RefreshCompareView(ReferenceWindow, True, False)
        ' Both sides of the pair are recomputed with the new mode before RefreshReferenceCompare
        ' and UpdateCompareStatus run.
        RefreshCompareView(CurrentWindow, True, False)

        RefreshReferenceCompare(ReferenceWindow, True)
        UpdateCompareStatus()
    End Sub

    ''' <summary>
    ''' Runs RefreshCompareView for window des against its own loaded reference calibration, using
    ''' class mode 1 and member mode 1, then puts back the window's normal comparison settings. Does
    ''' nothing when no reference calibration is loaded.
    ''' </summary>
    Public Sub RefreshReferenceCompare(ByVal des As Integer, ByVal ForzaUnitConversion As Boolean)
        Dim BakfinestraConfronto As Integer
        Dim Bakcompare_mode_class As Integer
        Dim BakCompare_mode_ing_possibile As Boolean
        Dim BakCompare_mode_NAME_possibile As Boolean
        Dim Bakmembercompare_mode As Integer


        'Storing current compare infos, so that they can be restored after the command
        BakfinestraConfronto = CalibrationGlobals.Calibrations(des).finestra_confronto
        ' All five comparison fields are saved so the temporary settings below can be undone after
        ' the refresh.
        Bakcompare_mode_class = CalibrationGlobals.Calibrations(des).CompareMode_Class
        BakCompare_mode_ing_possibile = CalibrationGlobals.Calibrations(des).CompareMode_ING_Possibile
        BakCompare_mode_NAME_possibile = CalibrationGlobals.Calibrations(des).CompareMode_NAME_Possibile
        Bakmembercompare_mode = CalibrationGlobals.Calibrations(des).memberCompareMode


        'Setting skeleton for Compare

        If CalibrationGlobals.Calibrations(des).ReferenceCalibrationLoaded Then
            ' ReferenceCalibrationIndex becomes the comparison partner for the duration of the
            ' refresh. Member mode 1 makes CompareObjectWithReference use IsBitwiseMatch for value
            ' types.
            CalibrationGlobals.Calibrations(des).finestra_confronto = CalibrationGlobals.Calibrations(des).ReferenceCalibrationIndex
            CalibrationGlobals.Calibrations(des).CompareMode_Class = 1
            CalibrationGlobals.Calibrations(des).CompareMode_ING_Possibile = False
            CalibrationGlobals.Calibrations(des).CompareMode_NAME_Possibile = False
            CalibrationGlobals.Calibrations(des).memberCompareMode = 1
        Else
            ' Leaving here before any field is changed means nothing needs restoring.
            Exit Sub
        End If


        ' SyncCalibrationArrays runs once with the temporary settings before the refresh and again
        ' after the restore below, so it is called under whichever settings are current at the
        ' time.
        SyncCalibrationArrays(des)
        RefreshCompareView(des, ForzaUnitConversion, False)

        'Resettiamo il confronto
        CalibrationGlobals.Calibrations(des).finestra_confronto = BakfinestraConfronto
        ' Every field changed above is put back before the second sync.
        CalibrationGlobals.Calibrations(des).CompareMode_Class = Bakcompare_mode_class
        CalibrationGlobals.Calibrations(des).CompareMode_ING_Possibile = BakCompare_mode_ing_possibile
        CalibrationGlobals.Calibrations(des).CompareMode_NAME_Possibile = BakCompare_mode_NAME_possibile
        CalibrationGlobals.Calibrations(des).memberCompareMode = Bakmembercompare_mode

        SyncCalibrationArrays(des)

    End Sub


End Module
End Namespace
