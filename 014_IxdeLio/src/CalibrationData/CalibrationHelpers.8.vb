' Maintains the calibration dataset's scaling rows, the limits of the entries that point at them,
' and unique IDs for new scalings, formulas and increments. ConsolidateScalings gives each Type 2
' scaling of one limit type that a calibration type's values, curves, maps or cuboids use a new
' Type 1 row built from ComputeScaleParams. It then repoints those references and hands the new
' row to UpdateScalingReferences. That method finds every formula-free slot linked to the scaling
' in all four tables and calls ApplyScalingLimits, which recomputes the slot's converted range and
' its editable range. The three ID builders share one loop: make a candidate, compare it
' case-insensitively with the table's IDs, append _1, _2 and so on until it is free, then return
' it uppercased.
Imports CalneZa.EvneZa
Imports CalneZa.StringModule
Imports CalneZa.FormAndControlModule

Namespace CalibrationData
Partial Module CalibrationHelpers



    ' questa funzione crea uno scalings per un certo LimitType di calibrazione
    Public Sub ConsolidateScalings(ByVal LimitType As Integer, ByVal VarMin As Double, ByVal VarMax As Double, ByVal CalibrationID As String)

        ' ora prende ogni scalings
        Dim Pos As Integer
        ' For each matching Type 2 scaling, checks whether any value, curve, map or cuboid of
        ' CalibrationID references it. If one does, adds a Type 1 scaling computed from VarMin and
        ' VarMax, moves those references to it and recomputes their limits. The Type 2 row itself
        ' stays in the table.
        Dim CalScaling_Id As DataRow
        ' The upper bound is evaluated once when the loop starts, so rows appended inside the loop
        ' are never visited; Rows.Add appends at the end, so the indices of existing rows stay
        ' valid.
        For Pos = 0 To ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationScalings").Rows.Count - 1
            CalScaling_Id = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationScalings").Rows.Item(Pos)
            ' Only Type 2 rows with the requested LimitType are candidates; Type 1 rows, including
            ' those created below, never pass this test.
            If CType(CalScaling_Id("Type"), Integer) = 2 Then
                If CType(CalScaling_Id("LimitType"), Integer) = LimitType Then
                    Dim ScalingID As String = CType(CalScaling_Id("ID"), String)
                    ' verifica se e' usato in una nomale calibrazione

                    Dim Flag As Boolean = False

                    ' Single quotes in CalibrationID are doubled so the Select filter stays one
                    ' string literal, e.g. O'X becomes 'O''X'.
                    Dim CalVal() As DataRow = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationValues").Select("CalibrationTypeID = '" + Replace(CalibrationID, "'", "''") + "'")
                    Dim CalV As DataRow
                    For Each CalV In CalVal
                        If CStr(CalV("Var_ScalingID")) = ScalingID Then
                            Flag = True
                            Exit For
                        End If
                    Next
                    ' Each further table is searched only while no reference has been found, and
                    ' the first match ends the search, so one use anywhere is enough.
                    If Flag = False Then
                        Dim CalCurves() As DataRow = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationCurves").Select("CalibrationTypeID = '" + Replace(CalibrationID, "'", "''") + "'")
                        Dim CalCurve As DataRow
                        For Each CalCurve In CalCurves
                            If CStr(CalCurve("Var_ScalingID")) = ScalingID Then
                                Flag = True
                                Exit For
                            End If
                            If CStr(CalCurve("BreakPoint1_ScalingID")) = ScalingID Then
                                Flag = True
                                Exit For
                            End If
                        Next

                    End If

                    If Flag = False Then
                        Dim CalMaps() As DataRow = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationMaps").Select("CalibrationTypeID = '" + Replace(CalibrationID, "'", "''") + "'")
                        Dim CalMap As DataRow
                        For Each CalMap In CalMaps
                            If CStr(CalMap("Var_ScalingID")) = ScalingID Then
                                Flag = True
                                Exit For
                            End If
                            If CStr(CalMap("BreakPoint1_ScalingID")) = ScalingID Then
                                Flag = True
                                Exit For
                            End If
                            If CStr(CalMap("BreakPoint2_ScalingID")) = ScalingID Then
                                Flag = True
                                Exit For
                            End If
                        Next
                    End If

                    If Flag = False Then
                        Dim CalCuboids() As DataRow = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationCuboids").Select("CalibrationTypeID = '" + Replace(CalibrationID, "'", "''") + "'")
                        Dim CalCuboid As DataRow
                        For Each CalCuboid In CalCuboids
                            If CStr(CalCuboid("Var_ScalingID")) = ScalingID Then
                                Flag = True
                                Exit For
                            End If
                            If CStr(CalCuboid("BreakPoint1_ScalingID")) = ScalingID Then
                                Flag = True
                                Exit For
                            End If
                            If CStr(CalCuboid("BreakPoint2_ScalingID")) = ScalingID Then
                                Flag = True
                                Exit For
                            End If
                            If CStr(CalCuboid("BreakPoint3_ScalingID")) = ScalingID Then
                                Flag = True
                                Exit For
                            End If
                        Next
                    End If

                    ' Only a referenced scaling gets a replacement; an unused Type 2 scaling
                    ' produces no new row and no limit updates.
                    If Flag = True Then


                        ' LimitMode is taken from the Type 2 row because the new Type 1 row stores
                        ' 0, and it is passed to UpdateScalingReferences together with the
                        ' caller's LimitType.
                        Dim LimitMode As Integer = CInt(CalScaling_Id("LimitMode"))
                        Dim G1 As Double, O1 As Double, G2 As Double, O2 As Double
                        ' G1, O1, G2 and O2 are declared without values and read afterwards, so
                        ' this call is where they get their values from the variable range and the
                        ' template row's mode, range correction mode and equispaced breakpoint
                        ' count.
                        ComputeScaleParams(VarMin, VarMax, CInt(CalScaling_Id("LimitMode")), CInt(CalScaling_Id("RangeCorrectionModeForEquiSpacedBP")), CInt(CalScaling_Id("EquiSpacedBPCount")), G1, O1, G2, O2)
                        ' scaling
                        Dim ID As String = GenerateScalingId(1, G1, O1, G2, O2, "", 0, 0, 0)


                        ' GenerateScalingId appends a numeric suffix when an equal ID already
                        ' exists, so a new row is always added here rather than an existing
                        ' scaling with the same gains being reused.
                        Dim CalS As DataRow = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationScalings").NewRow

                        CalS("ID") = ID
                        ' The new row is a plain Type 1 scaling: its limit fields are cleared and
                        ' only the four gains and offsets carry information.
                        CalS("Type") = 1
                        CalS("LimitType") = ""
                        CalS("LimitMode") = 0
                        CalS("RangeCorrectionModeForEquiSpacedBP") = 0

                        CalS("EquiSpacedBPCount") = 0


                        CalS("G1") = G1
                        CalS("O1") = O1
                        CalS("G2") = G2
                        CalS("O2") = O2

                        ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationScalings").Rows.Add(CalS)

                        ' Every slot of this calibration type that pointed at the Type 2 scaling
                        ' is switched to the new ID. This has to finish before
                        ' UpdateScalingReferences runs, because that method finds slots only by
                        ' matching the new ID.
                        Dim CalVals() As DataRow = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationValues").Select("CalibrationTypeID = '" + Replace(CalibrationID, "'", "''") + "'")
                        For Each CalV In CalVals
                            If CStr(CalV("Var_ScalingID")) = ScalingID Then
                                CalV("Var_ScalingID") = ID
                            End If
                        Next

                        ' Curves hold two scaling slots (value and first breakpoint), maps three
                        ' and cuboids four; each slot is checked on its own, so one row can be
                        ' repointed in several slots.
                        Dim CalCurves() As DataRow = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationCurves").Select("CalibrationTypeID = '" + Replace(CalibrationID, "'", "''") + "'")
                        Dim CalCurve As DataRow
                        For Each CalCurve In CalCurves

                            If CStr(CalCurve("Var_ScalingID")) = ScalingID Then
                                CalCurve("Var_ScalingID") = ID
                            End If
                            If CStr(CalCurve("BreakPoint1_ScalingID")) = ScalingID Then
                                CalCurve("BreakPoint1_ScalingID") = ID
                            End If

                        Next
                        Dim CalMaps() As DataRow = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationMaps").Select("CalibrationTypeID = '" + Replace(CalibrationID, "'", "''") + "'")
                        Dim CalMap As DataRow
                        For Each CalMap In CalMaps
                            If CStr(CalMap("Var_ScalingID")) = ScalingID Then
                                CalMap("Var_ScalingID") = ID
                            End If
                            If CStr(CalMap("BreakPoint1_ScalingID")) = ScalingID Then
                                CalMap("BreakPoint1_ScalingID") = ID
                            End If
                            If CStr(CalMap("BreakPoint2_ScalingID")) = ScalingID Then
                                CalMap("BreakPoint2_ScalingID") = ID
                            End If
                        Next

                        Dim CalCuboids() As DataRow = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationCuboids").Select("CalibrationTypeID = '" + Replace(CalibrationID, "'", "''") + "'")
                        Dim CalCuboid As DataRow
                        For Each CalCuboid In CalCuboids
                            If CStr(CalCuboid("Var_ScalingID")) = ScalingID Then
                                CalCuboid("Var_ScalingID") = ID
                            End If
                            If CStr(CalCuboid("BreakPoint1_ScalingID")) = ScalingID Then
                                CalCuboid("BreakPoint1_ScalingID") = ID
                            End If
                            If CStr(CalCuboid("BreakPoint2_ScalingID")) = ScalingID Then
                                CalCuboid("BreakPoint2_ScalingID") = ID
                            End If
                            If CStr(CalCuboid("BreakPoint3_ScalingID")) = ScalingID Then
                                CalCuboid("BreakPoint3_ScalingID") = ID
                            End If
                        Next

                        ' aggiorna tutte le variabili

                        UpdateScalingReferences(CalS, LimitType, LimitMode)

                    End If

                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds a CalibrationValues row for a factory entry. Identity and text fields are copied from
    ''' CalVarRow, and the value is an unsigned whole-byte number (Type 1, no bit offset) whose
    ''' limits span the full raw range of NByte bytes.
    ''' </summary>
    Public Sub CreateFactoryValue(ByVal CalVarRow As DataRow)


        Dim NewVar As DataRow = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationValues").NewRow

        NewVar("FactoryName") = CalVarRow("FactoryName")
        NewVar("CalibrationTypeID") = CalVarRow("CalibrationTypeID")
        NewVar("Address") = CalVarRow("Address")
        NewVar("OffsetByte") = CalVarRow("OffsetByte")
        NewVar("OffsetBit") = 0
        NewVar("GroupID") = CalVarRow("GroupID")

        NewVar("Type") = 1
        NewVar("NByte") = CalVarRow("NByte")

        ' NByteSingleValue is set equal to NByte; ApplyScalingLimits uses this column, not NByte,
        ' to work out the raw range.
        NewVar("NByteSingleValue") = CalVarRow("NByte")

        NewVar("NBit") = 0
        NewVar("Signed") = False
        NewVar("Exportable") = True
        NewVar("Open") = False

        NewVar("VarNameL0") = CalVarRow("VarNameL0")
        NewVar("VarNameL1") = CalVarRow("VarNameL1")
        NewVar("DescL0") = CalVarRow("DescL0")
        NewVar("DescL1") = CalVarRow("DescL1")

        NewVar("Var_ScalingID") = ChangeTracker.CalibrationSession.mVk0ocjBxh()

        NewVar("Var_Format") = CalVarRow("Format")
        NewVar("Var_Unit") = CalVarRow("Unit")
        NewVar("Var_Min") = 0 ' prende quello del dataloger perch il fattory arriva su un ulteriore tubo e quindi non pu variare il necessario
        ' The raw maximum is 256^NByte - 1, e.g. NByte 2 gives 65535 and NByte 1 gives 255; the
        ' edit range below repeats the same span.
        NewVar("Var_Max") = 256 ^ CDbl(CalVarRow("NByte")) - 1 ' prende quello del dataloger perch il fattory arriva su un ulteriore tubo e quindi non pu variare il necessario

        NewVar("Var_MinEdit") = 0
        NewVar("Var_MaxEdit") = 256 ^ CDbl(CalVarRow("NByte")) - 1

        ' aggiungo la variabile
        ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationValues").Rows.Add(NewVar)
        ' AcceptChanges runs on the whole DataSet, so every pending change in every table, not
        ' just this new row, is marked unchanged before the update calls below.
        ProjectSession.AppDataContainer.ISDLBDARvQ.AcceptChanges()
        ' chiamo l'evento di aggiornamento
        ChangeTracker.CalibrationSession.F5X0hqS8bd(True)
        ChangeTracker.CalibrationSession.yClWGi7pyA()
    End Sub

    ' abilita In limit di una variabile daLimit
    Public Sub UpdateScalingReferences(ByVal CalScaling_Id As DataRow, ByVal LimitType As Integer, ByVal LimitMode As Integer)

        ' Scans every row of all four tables, not only one calibration type. A slot is updated
        ' only when its ScalingID equals the scaling's ID and its FormulaID is empty. VB's And
        ' evaluates both sides, so both columns are read on every row.
        For Each C As DataRow In ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationValues").Rows
            ' cerco se c'e' no il link 
            If CStr(C("Var_ScalingID")) = CStr(CalScaling_Id("ID")) And CStr(C("Var_FormulaID")) = "" Then
                ApplyScalingLimits(CalScaling_Id, C, "Var_", LimitType, LimitMode)
            End If
        Next

        For Each C As DataRow In ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationCurves").Rows
            ' cerco se c'e' no il link 
            If CStr(C("Var_ScalingID")) = CStr(CalScaling_Id("ID")) And CStr(C("Var_FormulaID")) = "" Then
                ApplyScalingLimits(CalScaling_Id, C, "Var_", LimitType, LimitMode)
            End If

            ' Breakpoint slots are handled apart from the value slot, each with its own column
            ' prefix, so ApplyScalingLimits writes for example BreakPoint1_Min rather than
            ' Var_Min.
            If CStr(C("BreakPoint1_ScalingID")) = CStr(CalScaling_Id("ID")) And CStr(C("BreakPoint1_FormulaID")) = "" Then
                ApplyScalingLimits(CalScaling_Id, C, "BreakPoint1_", LimitType, LimitMode)
            End If
        Next

        For Each C As DataRow In ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationMaps").Rows
            ' cerco se c'e' no il link 
            If CStr(C("Var_ScalingID")) = CStr(CalScaling_Id("ID")) And CStr(C("Var_FormulaID")) = "" Then
                ApplyScalingLimits(CalScaling_Id, C, "Var_", LimitType, LimitMode)
            End If

            If CStr(C("BreakPoint1_ScalingID")) = CStr(CalScaling_Id("ID")) And CStr(C("BreakPoint1_FormulaID")) = "" Then
                ApplyScalingLimits(CalScaling_Id, C, "BreakPoint1_", LimitType, LimitMode)
            End If

            If CStr(C("BreakPoint2_ScalingID")) = CStr(CalScaling_Id("ID")) And CStr(C("BreakPoint2_FormulaID")) = "" Then
                ApplyScalingLimits(CalScaling_Id, C, "BreakPoint2_", LimitType, LimitMode)
            End If
        Next

        For Each C As DataRow In ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("CalibrationCuboids").Rows
            ' cerco se c'e' no il link 
            If CStr(C("Var_ScalingID")) = CStr(CalScaling_Id("ID")) And CStr(C("Var_FormulaID")) = "" Then
                ApplyScalingLimits(CalScaling_Id, C, "Var_", LimitType, LimitMode)
            End If

            If CStr(C("BreakPoint1_ScalingID")) = CStr(CalScaling_Id("ID")) And CStr(C("BreakPoint1_FormulaID")) = "" Then
                ApplyScalingLimits(CalScaling_Id, C, "BreakPoint1_", LimitType, LimitMode)
            End If

            If CStr(C("BreakPoint2_ScalingID")) = CStr(CalScaling_Id("ID")) And CStr(C("BreakPoint2_FormulaID")) = "" Then
                ApplyScalingLimits(CalScaling_Id, C, "BreakPoint2_", LimitType, LimitMode)
            End If

            If CStr(C("BreakPoint3_ScalingID")) = CStr(CalScaling_Id("ID")) And CStr(C("BreakPoint3_FormulaID")) = "" Then
                ApplyScalingLimits(CalScaling_Id, C, "BreakPoint3_", LimitType, LimitMode)
            End If
        Next

    End Sub

    ' abilita In limit di una variabile daLimit
    Public Sub ApplyScalingLimits(ByVal CalScaling_Id As DataRow, ByVal CalV As DataRow, ByVal RootN As String, ByVal LimitType As Integer, ByVal LimitMode As Integer)
        ' Writes RootN + Min and Max by converting raw 0 and raw 256^n - 1 through the scaling
        ' with Bintoing_X. It then writes RootN + MinEdit and MaxEdit as the LimitValues window
        ' clamped to that converted range. BeginEdit and EndEdit group these writes into one row
        ' edit.
        CalV.BeginEdit()
        ' ricalcola il limite
        Dim VarMin As Double = Bintoing_X(0, CDbl(CalScaling_Id("G1")), CDbl(CalScaling_Id("O1")), CDbl(CalScaling_Id("G2")), CDbl(CalScaling_Id("O2")), CInt(CalV("NByteSingleValue")), CBool(CalV("Signed")))
        CalV(RootN + "Min") = VarMin
        ' The byte count and sign always come from the row's NByteSingleValue and Signed columns,
        ' whatever the prefix; with one byte the raw maximum is 255.
        Dim VarMax As Double = Bintoing_X(256 ^ CInt(CalV("NByteSingleValue")) - 1, CDbl(CalScaling_Id("G1")), CDbl(CalScaling_Id("O1")), CDbl(CalScaling_Id("G2")), CDbl(CalScaling_Id("O2")), CInt(CalV("NByteSingleValue")), CBool(CalV("Signed")))
        CalV(RootN + "Max") = VarMax

        Dim ScalingID As String = CStr(CalScaling_Id("ID"))

        ' modifica il limit
        Dim LL() As Double = LimitValues
        Dim LimitMin As Double
        Dim LimitMax As Double


        ' Tolerance shared by the three float comparisons below: the empty-window check and the
        ' two snaps to the converted limits.
        Const ConsMaxFloatDiff As Double = 0.001

        ' LimitValues is read at LimitType and LimitType + 10, so it needs at least LimitType + 11
        ' entries. LimitMinAppo holds LL(LimitType) and LimitMaxAppo holds LL(LimitType + 10), and
        ' the cases use them in that order.
        Dim LimitMaxPos As Integer = LimitType
        Dim LimitMinPos As Integer = LimitType + 10

        Dim LimitMinAppo As Double = LL(LimitMaxPos)
        Dim LimitMaxAppo As Double = LL(LimitMinPos)

        ' Custom gives LL(T+10) to LL(T); positive gives 0 to LL(T) - LL(T+10); centred splits
        ' that width evenly around zero. For example, LL(T) = 100 and LL(T+10) = 20 give 20..100,
        ' 0..80 or -40..40. Any other mode leaves both values at 0.
        Select Case LimitMode
            Case 0  ' custom
                LimitMin = LimitMaxAppo
                LimitMax = LimitMinAppo
            Case 1  ' positive
                LimitMin = 0
                LimitMax = LimitMinAppo - LimitMaxAppo
            Case 2  ' Centered
                LimitMin = -(LimitMinAppo - LimitMaxAppo) / 2
                LimitMax = (LimitMinAppo - LimitMaxAppo) / 2
        End Select

        ' controllo per float 
        If Math.Abs(LimitMax - LimitMin) < ConsMaxFloatDiff Then
            ' A window narrower than 0.001, including the 0..0 left by an unknown mode, falls back
            ' to the full converted range.
            LimitMin = VarMin
            LimitMax = VarMax
        End If

        ' The edit minimum may not lie below the converted minimum, and a value within 0.001 of it
        ' snaps to it exactly; e.g. VarMin -10 against LimitMin -40 gives -10.
        If VarMin > LimitMin Then
            LimitMin = VarMin
        Else
            If Math.Abs(VarMin - LimitMin) < ConsMaxFloatDiff Then
                LimitMin = VarMin
            End If
        End If

        ' The same rule applies to the maximum. With VarMax 50 and LimitMax 40 the edit maximum
        ' stays 40, so the centred example above ends as -10..40.
        If VarMax < LimitMax Then
            LimitMax = VarMax
        Else
            If Math.Abs(VarMax - LimitMax) < ConsMaxFloatDiff Then
                LimitMax = VarMax
            End If
        End If


        ' queste deve essere maggiori di quelle di conversione
        CalV(RootN + "MinEdit") = LimitMin
        CalV(RootN + "MaxEdit") = LimitMax
        CalV.EndEdit()

    End Sub

    ' creao l'id di uno scaling 
    Public Function GenerateScalingId(ByVal Type As Integer, ByVal G1 As Double, ByVal O1 As Double, ByVal G2 As Double, ByVal O2 As Double, ByVal Description As String, ByVal LimitSource As Integer, ByVal LimitMode As Integer, ByVal LimitType As Integer) As String
        ' Builds a scaling ID that is unique in CalibrationScalings. Type 1 IDs encode the four
        ' gains and offsets; other types encode description, limit source, limit mode and limit
        ' type.
        Dim TableName As String = "CalibrationScalings"

        Dim ID As String = ""
        Dim Number As String = ""
        Dim Looking As Boolean
        Dim Pos As Integer = 0
        Do
            ' Str puts a leading space before non-negative numbers, which is why each Str result
            ' is trimmed.
            If Type = 1 Then
                ID = "S_" + Trim(Str(Type)) + "_" + NUM_to_STRINGA_decimali_significativi(G1, 8, ".") + "_" + NUM_to_STRINGA_decimali_significativi(O1, 8, ".") + "_" + NUM_to_STRINGA_decimali_significativi(G2, 8, ".") + "_" + NUM_to_STRINGA_decimali_significativi(O2, 8, ".") + Number

            Else
                ' E.g. description ABC, limit source 0, mode 2 and type 5 give S_ABC_0_2_5 on the
                ' first try.
                ID = "S_" + Trim(Description) + "_" + Trim(Str(LimitSource)) + "_" + Trim(Str(LimitMode)) + "_" + Trim(Str(LimitType)) + Number

            End If
            Looking = False
            ' The comparison ignores case, matching the uppercasing applied before return, so IDs
            ' that differ only in case count as taken.
            For Each R As Data.DataRow In ProjectSession.AppDataContainer.ISDLBDARvQ.Tables(TableName).Rows
                If UCase(CStr(R("ID"))) = UCase(ID) Then
                    Looking = True
                    Exit For
                End If
            Next

            ' Pos grows on each pass, so the second candidate ends in _1, the third in _2, and so
            ' on.
            Pos += 1
            Number = "_" + Trim(Str(Pos))
        Loop Until Looking = False
        ' The ID is uppercased only after the uniqueness check, which is why that check compares
        ' in upper case.
        ID = ID.ToUpper

        Return ID

    End Function

    ' crea l'id di un formula
    Public Function GenerateFormulaId(ByVal Desc As String) As String
        ' Builds a formula ID from F plus Desc passed through MASCHERA_INPUT_STRINGA_CUSTOM, with
        ' a letters, digits, underscore and hyphen set and _ as arguments. It then runs the same
        ' suffix loop against CalibrationFormulas.
        Dim TableName As String = "CalibrationFormulas"

        Dim ID As String = ""
        Dim Number As String = ""
        Dim Looking As Boolean
        Dim Pos As Integer = 0
        Do


            ID = "F" + MASCHERA_INPUT_STRINGA_CUSTOM(Desc, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-", "_") + Number
            Looking = False
            For Each R As Data.DataRow In ProjectSession.AppDataContainer.ISDLBDARvQ.Tables(TableName).Rows
                If UCase(CStr(R("ID"))) = UCase(ID) Then
                    Looking = True
                    Exit For
                End If
            Next

            Pos += 1
            Number = "_" + Trim(Str(Pos))
        Loop Until Looking = False
        ID = ID.ToUpper

        Return ID
    End Function


    ' crea l'id di un Incremente 
    Public Function GenerateIncrementId(ByVal Type As Integer, ByVal G1 As Double, ByVal O1 As Double, ByVal G2 As Double, ByVal O2 As Double) As String
        ' Uses the same scheme as Type 1 scaling IDs, but with the prefix I_ and checked against
        ' the Increments table.
        Dim TableName As String = "Increments"

        Dim ID As String = ""
        Dim Number As String = ""
        Dim Looking As Boolean
        Dim Pos As Integer = 0
        Do

            ID = "I_" + Trim(Str(Type)) + "_" + NUM_to_STRINGA_decimali_significativi(G1, 8, ".") + "_" + NUM_to_STRINGA_decimali_significativi(O1, 8, ".") + "_" + NUM_to_STRINGA_decimali_significativi(G2, 8, ".") + "_" + NUM_to_STRINGA_decimali_significativi(O2, 8, ".") + Number
            ' Every dot in the candidate becomes X before the uniqueness check, so both the check
            ' and the returned ID use the replaced form.
            ID = Replace(ID, ".", "X")
            Looking = False
            For Each R As Data.DataRow In ProjectSession.AppDataContainer.ISDLBDARvQ.Tables(TableName).Rows
                If UCase(CStr(R("ID"))) = UCase(ID) Then
                    Looking = True
                    Exit For
                End If
            Next

            Pos += 1
            Number = "_" + Trim(Str(Pos))
        Loop Until Looking = False
        ID = ID.ToUpper

        Return ID

    End Function

End Module
End Namespace
