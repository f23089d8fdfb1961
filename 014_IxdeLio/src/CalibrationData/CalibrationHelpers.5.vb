' Keeps the in-memory calibration dataset (the tables of ProjectSession.AppDataContainer.DatiXML)
' consistent and rebuilds one calibration type in it from the GroupDefinitions and
' CalibrationObjects arrays. SyncEditLimits copies a row's Min/Max pair onto its MinEdit/MaxEdit
' pair for equispaced rows. RemoveOrphanCalibrationRows deletes rows whose CalibrationTypeID is
' empty or matches no CalibrationTypes ID. ExportCalibrationType fills the reusable ColumnUpdate
' array ParaDes with key/value pairs, one row at a time, and hands it to UpdateRowFields: groups
' first, then objects, then the CalibrationTypes row. SyncEditLimits and
' RemoveOrphanCalibrationRows record each change on ChangeTracker.CalibrationSession through the
' same three updates.
#Region "Imports"

Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.EvneZa
Imports CalneZa.StringModule

#End Region

Namespace CalibrationData
    Partial Module CalibrationHelpers

        '.......................................................................
        '
        '   Routine nome: SyncEditLimits
        '
        '.......................................................................
        Sub SyncEditLimits(ByVal r As DataRow, ByVal m As String)

            ' Tables without an Equispaced column, and rows where it is False, are left untouched.
            If Not r.Table.Columns.Contains("Equispaced") Then Return
            If Not CBool(r("Equispaced")) Then Return

            ' m is a column-name prefix, so with m = "X" this compares XMinEdit against XMin. If
            ' XMin = 0 and XMinEdit = 5, XMinEdit becomes 0 and the change description gains a new
            ' line reading "<table>  XMinEdit". Equal values cause no write and no change flag.
            If CType(r(m + "MinEdit"), Double) <> CType(r(m + "Min"), Double) Then
                r(m + "MinEdit") = r(m + "Min")
                ' These three updates mark the dataset as changed, flag it for re-sorting and
                ' append a description line; each modification in this module repeats the same
                ' trio.
                ChangeTracker.CalibrationSession.SetDatasetChanged(True)
                ChangeTracker.CalibrationSession.ECTDataset_has_changed_for_sorting = True
                ChangeTracker.CalibrationSession.ECTDataset_has_changed_description += ControlChars.NewLine + r.Table.TableName + "  " + m + "MinEdit"
            End If
            ' Same check for the upper bound, independent of the lower one, so one call can add
            ' zero, one or two description lines.
            If CType(r(m + "MaxEdit"), Double) <> CType(r(m + "Max"), Double) Then
                r(m + "MaxEdit") = r(m + "Max")
                ChangeTracker.CalibrationSession.SetDatasetChanged(True)
                ChangeTracker.CalibrationSession.ECTDataset_has_changed_for_sorting = True
                ChangeTracker.CalibrationSession.ECTDataset_has_changed_description += ControlChars.NewLine + r.Table.TableName + "  " + m + "MaxEdit"
            End If

        End Sub

        '.......................................................................
        '
        '   Routine nome: RemoveOrphanCalibrationRows
        '
        '.......................................................................
        Sub RemoveOrphanCalibrationRows()

            ' Upper-cases every known calibration type ID so the membership test below ignores
            ' case.
            Dim row_di_Calibration_types() As DataRow = ProjectSession.AppDataContainer.DatiXML.Tables("CalibrationTypes").Select()
            Dim list As New List(Of String)
            For Each r1 As DataRow In row_di_Calibration_types
                list.Add(CType(r1("ID"), String).ToUpper)
            Next

            ' Every table carrying a CalibrationTypeID column is scanned except
            ' CalibrationScalings, whose rows are never deleted here.
            For Each t As DataTable In ProjectSession.AppDataContainer.DatiXML.Tables

                If t.Columns.Contains("CalibrationTypeID") = False Then Continue For
                If t.TableName = "CalibrationScalings" Then Continue For

                ' Looping over the array returned by Select() rather than over t.Rows lets rows be
                ' deleted inside the loop without altering the collection being enumerated.
                For Each r1 As DataRow In t.Select()

                    If r1.RowState = DataRowState.Deleted Then Continue For

                    ' Upper-cased so that, for example, a row holding "b2" matches a
                    ' CalibrationTypes ID of "B2".
                    Dim Test As String = CType(r1("CalibrationTypeID"), String).ToUpper

                    Select Case Test

                        ' A row with an empty type ID is deleted without consulting the list.
                        Case ""

                            r1.Delete()
                            ChangeTracker.CalibrationSession.SetDatasetChanged(True)
                            ChangeTracker.CalibrationSession.ECTDataset_has_changed_for_sorting = True
                            ChangeTracker.CalibrationSession.ECTDataset_has_changed_description += ControlChars.NewLine + t.TableName + "  delete row"

                        Case Else
                            ' With list {"A1", "B2"}, a row holding "c3" becomes "C3", is not
                            ' found and is deleted; "a1" becomes "A1" and is kept.
                            If list.Contains(Test) = False Then

                                r1.Delete()
                                ChangeTracker.CalibrationSession.SetDatasetChanged(True)
                                ChangeTracker.CalibrationSession.ECTDataset_has_changed_for_sorting = True
                                ChangeTracker.CalibrationSession.ECTDataset_has_changed_description += ControlChars.NewLine + t.TableName + "  delete row"

                            End If

                    End Select

                Next

            Next

        End Sub

        '_______________________________________________________________________
        '
        '   ROUTINE NAME: ExportCalibrationType
        '_______________________________________________________________________
        Function ExportCalibrationType(ByVal CalType As String, ByVal cat As Integer, ByVal is_controller_gdi As Boolean) As Boolean

            ' These accumulators live for the whole export. FacName0 ends up holding the first
            ' non-empty factory name met, and TableName is assigned in every non-limit branch
            ' before it is used.
            Dim FacName, FacName0, TableName, ScalingBP1, ScalingBP2, ScalingBP3, ScalingVar, FacName_Aux As String
            Dim EquiSpa As Boolean
            Dim Authority_Pro As Boolean
            Dim Row_N As Integer
            ' One 101-slot array (indexes 0 to 100) is reused for every row written; each row
            ' clears it and refills it from index 0.
            Dim ParaDes(100) As ColumnUpdate

            ' ForceMc is handed to NormalizeVariableName2 below and tested right after it; when it
            ' comes back True the export stops.
            Dim ForceMc As Boolean

            Dim Temp As String

            FacName0 = ""
            FacName = ""
            TableName = ""
            ScalingVar = ""
            ScalingBP1 = ""
            ScalingBP2 = ""
            ScalingBP3 = ""

            FacName_Aux = ""

            ' For a GDI controller a prefix is built once and prepended to every factory name
            ' written below; otherwise the prefix stays empty.
            If is_controller_gdi Then

                Dim a() As String = {}
                FacName_Aux = NameTools.IdGenerator.NormalizeVariableName2(MessageCaptions.ExportMessages.ECTDB_GDI_Name, MessageCaptions.ExportMessages.ECTDB_GDI_ValidFirstCharachters, Constants.ExportOptions.ECTDB_GDI_ValidCharacters, 3, a, "", "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890-_.", ForceMc, False)

                ' Returns before the progress dialog is touched and before any row is written, so
                ' nothing has to be restored here.
                If ForceMc Then Return (False)

            End If

            ' In interactive mode the dialog is disabled for the duration of the export and
            ' re-enabled at the end; batch mode skips every progress-dialog step.
            If Not ApplicationHost.CalibrationSession.IsBatchMode Then
                ApplicationHost.CalibrationSession.ProgressDialog.Enabled = False
            End If

            If Not ApplicationHost.CalibrationSession.IsBatchMode Then
                ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Visible = True
            End If

            If Not ApplicationHost.CalibrationSession.IsBatchMode Then
                ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.ProgressBar.Refresh()
            End If

            ' Temp is the denormalized type name; it is passed to DeleteCalibrationType before any
            ' new row is written and is reused as the ID of the CalibrationTypes row at the end.
            Temp = DesNormalizzaNomeC(CalType)

            DeleteCalibrationType(Temp)

            If Not ApplicationHost.CalibrationSession.IsBatchMode Then
                ApplicationHost.CalibrationSession.ProgressDialog.Refresh()
            End If


            ' Row_N counts groups and then objects, so its final value matches the maximum
            ' GroupCount + CurveCount set below.
            Row_N = 0

            If Not ApplicationHost.CalibrationSession.IsBatchMode Then
                ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = 0
            End If

            If Not ApplicationHost.CalibrationSession.IsBatchMode Then
                ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Maximum = GroupCount + CurveCount
            End If


            ' Groups are 1-based; each one produces one Groups row.
            For cntGruppo As Integer = 1 To GroupCount
                ' ---- Scorre i Gruppi -------------------------------------- 
                Array.Clear(ParaDes, 0, UBound(ParaDes))
                ' Starting at -1 and incrementing before each write puts the first field at index
                ' 0.
                Dim RowPos As Integer = (-1)

                RowPos += 1
                ParaDes(RowPos).Key = "ID"
                ' The group ID is the denormalized first name; objects later refer to their groups
                ' through this same value.
                ParaDes(RowPos).Value = DesNormalizzaNomeC(GroupDefinitions(cntGruppo).nome(1))
                ParaDes(RowPos).Description = ""


                RowPos += 1
                ParaDes(RowPos).Key = "Visible"
                ParaDes(RowPos).Value = GroupDefinitions(cntGruppo).GroupISVisible
                ParaDes(RowPos).Description = ""

                ' Str(0) gives " 0", so Trim makes the keys VarNameL0 and VarNameL1. The loop
                ' stops at the first empty name, so an empty nome(1) means neither label is
                ' written even if nome(2) is set.
                For I As Integer = 1 To 2
                    If GroupDefinitions(cntGruppo).nome(I) <> "" Then
                        RowPos += 1
                        ParaDes(RowPos).Key = "VarNameL" + Trim(Str(I - 1))
                        ParaDes(RowPos).Value = GroupDefinitions(cntGruppo).nome(I)
                        ParaDes(RowPos).Description = ""
                    Else
                        Exit For
                    End If
                Next

                UpdateRowFields("Groups", "", "", ParaDes)

                ' Advances the progress bar by one per group written.
                Row_N += 1

                If Not ApplicationHost.CalibrationSession.IsBatchMode Then
                    ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = Row_N
                End If

                If Not ApplicationHost.CalibrationSession.IsBatchMode Then
                    ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.ProgressBar.Refresh()
                End If
            Next

            For cntOggetto As Integer = 1 To CurveCount
                Dim LblL1 As String = ""
                Dim LblL2 As String = ""
                Dim ParaDes_BP3 As String = ""


                ' Cleared for every object, including those skipped by the type filter below.
                Array.Clear(ParaDes, 0, UBound(ParaDes))

                ' Only objects with tipo below 30, or exactly 50, produce a row; the rest only
                ' advance the progress count at the bottom of the loop.
                If (CalibrationObjects(cntOggetto).tipo < 30 Or CalibrationObjects(cntOggetto).tipo = 50) Then
                    Dim RowPos As Integer = (-1)

                    ' Same stop-at-first-empty rule as the group labels, producing DescL0 and
                    ' DescL1.
                    For I As Integer = 1 To 2
                        If CalibrationObjects(cntOggetto).DescrizioneOggetto(I) <> "" Then
                            RowPos += 1
                            ParaDes(RowPos).Key = "DescL" + Trim(Str(I - 1))
                            ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).DescrizioneOggetto(I)
                            ParaDes(RowPos).Description = ""
                        Else
                            Exit For
                        End If
                    Next

                    RowPos += 1
                    ParaDes(RowPos).Key = "CalibrationTypeID"
                    ' Rows carry the same denormalized value later written as the CalibrationTypes
                    ' ID, which is the value RemoveOrphanCalibrationRows matches rows against.
                    ParaDes(RowPos).Value = DesNormalizzaNomeC(CalType)
                    ParaDes(RowPos).Description = ""

                    RowPos += 1
                    ParaDes(RowPos).Key = "GroupID"
                    ' Joins the object's groups with ";". The separator goes before every entry
                    ' after the first, so groups named A and B give "A;B" with no leading
                    ' separator; an empty groupNList leaves the value unset.
                    For K As Integer = 1 To UBound(CalibrationObjects(cntOggetto).groupNList)
                        If K > 1 Then
                            ParaDes(RowPos).Value = CStr(ParaDes(RowPos).Value) + ";"
                        End If
                        ParaDes(RowPos).Value = CStr(ParaDes(RowPos).Value) + DesNormalizzaNomeC(GroupDefinitions(CalibrationObjects(cntOggetto).groupNList(K)).nome(1))
                    Next
                    ParaDes(RowPos).Description = ""

                    RowPos += 1
                    ParaDes(RowPos).Key = "Type"
                    ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).tipo
                    ParaDes(RowPos).Description = ""

                    ' tipo 12 to 19 and 22 to 29 are limit objects: they get their own field set,
                    ' jump to Esci and are written to CalibrationLimits.
                    Select Case CalibrationObjects(cntOggetto).tipo

                        Case 12 To 19, 22 To 29

                            ' Authority_Pro is passed to FillParameterRows for the Var_ fields at
                            ' Esci; limit objects pass False.
                            Authority_Pro = False

                            RowPos += 1
                            ParaDes(RowPos).Key = "ID"
                            ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).tipo
                            ParaDes(RowPos).Description = ""

                            RowPos += 1
                            ParaDes(RowPos).Key = "NByte"
                            ' Limit objects always declare a width of 2, whatever their own length
                            ' is.
                            ParaDes(RowPos).Value = "2"
                            ParaDes(RowPos).Description = ""

                            ' For tipo 22 to 29 the offset moves past half of the object's length.
                            ' With QByte start 10 and length 8 it becomes 10 - 1 + 8 / 2 = 13; for
                            ' tipo 12 to 19 the same object would give 9.
                            If CalibrationObjects(cntOggetto).tipo > 20 Then
                                RowPos += 1
                                ParaDes(RowPos).Key = "OffsetByte"
                                ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).byte_inizio.QByte - 1 + CalibrationObjects(cntOggetto).lunghezza_in_bytes.QByte / 2
                                ParaDes(RowPos).Description = ""
                            Else
                                RowPos += 1
                                ParaDes(RowPos).Key = "OffsetByte"
                                ' Offsets are written as one less than the stored QByte start,
                                ' here and in the generic block below.
                                ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).byte_inizio.QByte - 1
                                ParaDes(RowPos).Description = ""
                            End If

                            RowPos += 1
                            ParaDes(RowPos).Key = "FactoryName"
                            ParaDes(RowPos).Value = FacName_Aux + CalibrationObjects(cntOggetto).riga(2).VarName
                            FacName = ParaDes(RowPos).Value
                            ' FacName0 is set only while still empty, so the first non-empty
                            ' factory name of the whole export is the one that reaches the
                            ' CalibrationTypes row.
                            If FacName0 = "" Then FacName0 = FacName
                            ParaDes(RowPos).Description = ""

                            ' Both language labels, VarNameL0 and VarNameL1, receive the factory
                            ' name itself.
                            For J As Integer = 1 To 2
                                RowPos += 1
                                ParaDes(RowPos).Key = "VarNameL" + Trim(Str(J - 1))
                                ParaDes(RowPos).Value = FacName
                                ParaDes(RowPos).Description = ""
                            Next

                            RowPos += 1
                            ParaDes(RowPos).Key = "MinEdit"
                            ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).riga(3).ParaDes1
                            ParaDes(RowPos).Description = ""

                            RowPos += 1
                            ParaDes(RowPos).Key = "MaxEdit"
                            ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).riga(3).ParaDes2
                            ParaDes(RowPos).Description = ""

                            RowPos += 1
                            ParaDes(RowPos).Key = "XD1"
                            ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).riga(3).ParaDes3
                            ParaDes(RowPos).Description = ""

                            RowPos += 1
                            ParaDes(RowPos).Key = "XD2"
                            ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).riga(3).ParaDes4
                            ParaDes(RowPos).Description = ""

                            RowPos += 1
                            ParaDes(RowPos).Key = "ZN1"
                            ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).riga(4).ParaDes1
                            ParaDes(RowPos).Description = ""

                            RowPos += 1
                            ParaDes(RowPos).Key = "ZN2"
                            ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).riga(4).ParaDes2
                            ParaDes(RowPos).Description = ""

                            RowPos += 1
                            ParaDes(RowPos).Key = "Format"
                            ' tipo 12, 13, 22 and 23 display as whole numbers ("0"); the other
                            ' limit types allow up to three decimals ("0.###").
                            Select Case CalibrationObjects(cntOggetto).tipo
                                Case 12, 13, 22, 23

                                    ParaDes(RowPos).Value = "0"

                                Case 14 To 19, 24 To 29

                                    ParaDes(RowPos).Value = "0.###"

                            End Select
                            ParaDes(RowPos).Description = ""


                            RowPos += 1
                            ParaDes(RowPos).Key = "Unit"
                            ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).Unita
                            ParaDes(RowPos).Description = ""

                            ' Skips the generic width, offset and sign fields and the breakpoint
                            ' block. Limit rows therefore contain only the fields above plus the
                            ' Var_ fields added at Esci.
                            GoTo Esci

                    End Select


                    ' Generic layout fields for every non-limit object: byte and bit length,
                    ' single-value width, byte and bit offset, sign and unit.
                    RowPos += 1
                    ParaDes(RowPos).Key = "NByte"
                    ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).lunghezza_in_bytes.QByte
                    ParaDes(RowPos).Description = ""

                    RowPos += 1
                    ParaDes(RowPos).Key = "NBit"
                    ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).lunghezza_in_bytes.QBit
                    ParaDes(RowPos).Description = ""

                    RowPos += 1
                    ParaDes(RowPos).Key = "NByteSingleValue"
                    ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).BytesSingolaVar
                    ParaDes(RowPos).Description = ""

                    RowPos += 1
                    ParaDes(RowPos).Key = "OffsetByte"
                    ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).byte_inizio.QByte - 1
                    ParaDes(RowPos).Description = ""

                    RowPos += 1
                    ParaDes(RowPos).Key = "OffsetBit"
                    ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).byte_inizio.QBit
                    ParaDes(RowPos).Description = ""

                    RowPos += 1
                    ParaDes(RowPos).Key = "Signed"
                    ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).Signed
                    ParaDes(RowPos).Description = ""

                    RowPos += 1
                    ParaDes(RowPos).Key = "Var_Unit"
                    ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).Unita
                    ParaDes(RowPos).Description = ""

                    ' tipo 2, 4 and 7 go to CalibrationCurves; tipo 3, 5 and 8 go to
                    ' CalibrationMaps, or CalibrationCuboids when ThreeD_type is set; anything
                    ' else, including 50, goes to CalibrationValues.
                    Select Case CalibrationObjects(cntOggetto).tipo

                        Case 2, 4, 7

                            Authority_Pro = True

                            RowPos += 1
                            ParaDes(RowPos).Key = "FactoryName"
                            FacName = FacName_Aux + CalibrationObjects(cntOggetto).riga(1).VarName
                            ' When CheckDev() is true, names longer than one character get "[0]"
                            ' unless they already end in "]". So "ABC" becomes "ABC[0]", "ABC[2]"
                            ' is kept, and "A" is left alone.
                            If CheckDev() Then
                                If Len(FacName) > 1 Then
                                    If Right(FacName, 1) <> "]" Then FacName = FacName + "[0]"
                                End If
                            End If
                            If FacName0 = "" Then FacName0 = FacName
                            ParaDes(RowPos).Value = FacName
                            ParaDes(RowPos).Description = ""

                            For J As Integer = 1 To 2
                                RowPos += 1
                                ParaDes(RowPos).Key = "VarNameL" + Trim(Str(J - 1))
                                ParaDes(RowPos).Value = FacName
                                ParaDes(RowPos).Description = ""
                            Next

                            If CalibrationObjects(cntOggetto).tipo = 2 Then
                                EquiSpa = (CalibrationObjects(cntOggetto).riga(1).ParaDes1 > 0)
                            Else
                                EquiSpa = False
                            End If

                            RowPos += 1
                            ParaDes(RowPos).Key = "EquiSpaced"
                            ParaDes(RowPos).Value = EquiSpa
                            ParaDes(RowPos).Description = ""

                            ScalingBP1 = FindOrAddScalingId(cntOggetto, 3)

                            TableName = "CalibrationCurves"

                        Case 5, 8

                            Authority_Pro = True

                            RowPos += 1
                            ParaDes(RowPos).Key = "FactoryName"
                            ' A 3-D object gets an empty factory name. FacName0 then stays empty,
                            ' so a later object can still supply the type's factory name.
                            If CalibrationObjects(cntOggetto).ThreeD_type Then
                                FacName = ""
                            Else
                                FacName = FacName_Aux + CalibrationObjects(cntOggetto).riga(1).VarName
                                If CheckDev() Then
                                    If Len(FacName) > 1 Then
                                        If Right(FacName, 1) <> "]" Then FacName = FacName + "[0]"
                                    End If
                                End If
                            End If
                            If FacName0 = "" Then FacName0 = FacName
                            ParaDes(RowPos).Value = FacName
                            ParaDes(RowPos).Description = ""

                            For J As Integer = 1 To 2
                                RowPos += 1
                                ParaDes(RowPos).Key = "VarNameL" + Trim(Str(J - 1))
                                ParaDes(RowPos).Value = FacName
                                ParaDes(RowPos).Description = ""
                            Next

                            EquiSpa = False
                            RowPos += 1
                            ParaDes(RowPos).Key = "EquiSpaced"
                            ParaDes(RowPos).Value = EquiSpa
                            ParaDes(RowPos).Description = ""

                            ScalingBP1 = FindOrAddScalingId(cntOggetto, 3)
                            ScalingBP2 = FindOrAddScalingId(cntOggetto, 4)

                            If CalibrationObjects(cntOggetto).ThreeD_type Then
                                TableName = "CalibrationCuboids"
                                ScalingBP3 = FindOrAddScalingId(cntOggetto, 1)
                            Else
                                TableName = "CalibrationMaps"
                            End If

                        Case 3

                            Authority_Pro = True

                            RowPos += 1
                            ParaDes(RowPos).Key = "FactoryName"
                            If CalibrationObjects(cntOggetto).ThreeD_type Then
                                FacName = ""
                            Else
                                FacName = FacName_Aux + CalibrationObjects(cntOggetto).riga(1).VarName
                                If CheckDev() Then
                                    If Len(FacName) > 1 Then
                                        If Right(FacName, 1) <> "]" Then FacName = FacName + "[0]"
                                    End If
                                End If
                            End If
                            If FacName0 = "" Then FacName0 = FacName
                            ParaDes(RowPos).Value = FacName
                            ParaDes(RowPos).Description = ""

                            For J As Integer = 1 To 2
                                RowPos += 1
                                ParaDes(RowPos).Key = "VarNameL" + Trim(Str(J - 1))
                                ParaDes(RowPos).Value = FacName
                                ParaDes(RowPos).Description = ""
                            Next

                            EquiSpa = (CalibrationObjects(cntOggetto).riga(1).TMP_PRO_DES_ParaDes0 = 2)

                            RowPos += 1
                            ParaDes(RowPos).Key = "EquiSpaced"
                            ParaDes(RowPos).Value = EquiSpa
                            ParaDes(RowPos).Description = ""

                            ScalingBP1 = FindOrAddScalingId(cntOggetto, 3)
                            ScalingBP2 = FindOrAddScalingId(cntOggetto, 4)

                            If CalibrationObjects(cntOggetto).ThreeD_type Then
                                TableName = "CalibrationCuboids"
                                ScalingBP3 = FindOrAddScalingId(cntOggetto, 1)
                            Else
                                TableName = "CalibrationMaps"
                            End If

                        Case Else

                            Authority_Pro = False

                            RowPos += 1
                            ParaDes(RowPos).Key = "FactoryName"
                            FacName = FacName_Aux + CalibrationObjects(cntOggetto).riga(2).VarName
                            If FacName0 = "" Then FacName0 = FacName
                            ParaDes(RowPos).Value = FacName
                            ParaDes(RowPos).Description = ""

                            For J As Integer = 1 To 2
                                RowPos += 1
                                ParaDes(RowPos).Key = "VarNameL" + Trim(Str(J - 1))
                                ParaDes(RowPos).Value = FacName
                                ParaDes(RowPos).Description = ""
                            Next

                            TableName = "CalibrationValues"

                    End Select

                    ' Appends breakpoint fields after the layout fields: one axis for curves, two
                    ' for maps, and a third for 3-D objects. Each axis's Count entry goes at the
                    ' position after the one FillParameterRows leaves in RowPos.
                    Select Case CalibrationObjects(cntOggetto).tipo
                        Case 2, 4, 7

                            LblL1 = CalibrationObjects(cntOggetto).riga(3).VarName

                            FillParameterRows(RowPos, ParaDes, cntOggetto, 3, "BreakPoint1_", LblL1, ScalingBP1, True)

                            RowPos += 1
                            ParaDes(RowPos).Key = "BreakPoint1_Count"
                            ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).riga(3).TMP_PRO_DES_ParaDes0
                            ParaDes(RowPos).Description = ""

                        Case 3, 5, 8

                            LblL1 = CalibrationObjects(cntOggetto).riga(3).VarName
                            FillParameterRows(RowPos, ParaDes, cntOggetto, 3, "BreakPoint1_", LblL1, ScalingBP1, True)

                            RowPos += 1
                            ParaDes(RowPos).Key = "BreakPoint1_Count"
                            ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).riga(3).TMP_PRO_DES_ParaDes0
                            ParaDes(RowPos).Description = ""

                            LblL2 = CalibrationObjects(cntOggetto).riga(4).VarName
                            FillParameterRows(RowPos, ParaDes, cntOggetto, 4, "BreakPoint2_", LblL2, ScalingBP2, True)

                            RowPos += 1
                            ParaDes(RowPos).Key = "BreakPoint2_Count"
                            ParaDes(RowPos).Value = CalibrationObjects(cntOggetto).riga(4).TMP_PRO_DES_ParaDes0
                            ParaDes(RowPos).Description = ""

                            If (CalibrationObjects(cntOggetto).ThreeD_type) Then
                                ParaDes_BP3 = CalibrationObjects(cntOggetto).riga(1).VarName
                                FillParameterRows(RowPos, ParaDes, cntOggetto, 1, "BreakPoint3_", ParaDes_BP3, ScalingBP3, True)
                            End If
                    End Select


Esci:
                    ' -------- Aggiune la riga della variabile ---------
                    ScalingVar = FindOrAddScalingId(cntOggetto, 2)
                    FillParameterRows(RowPos, ParaDes, cntOggetto, 2, "Var_", CalibrationObjects(cntOggetto).riga(2).VarName, ScalingVar, Authority_Pro)

                    ' Limit objects go to the fixed CalibrationLimits table, since their branch
                    ' never sets TableName; all others use the table chosen in their branch.
                    Select Case CalibrationObjects(cntOggetto).tipo
                        Case 12 To 19, 22 To 29
                            UpdateRowFields("CalibrationLimits", "", "", ParaDes)
                        Case Else
                            UpdateRowFields(TableName, "", "", ParaDes)
                    End Select

                End If

                ' Runs for every object, including those filtered out above, so the bar reaches
                ' GroupCount + CurveCount.
                Row_N += 1

                If Not ApplicationHost.CalibrationSession.IsBatchMode Then
                    ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = Row_N
                End If
                If Not ApplicationHost.CalibrationSession.IsBatchMode Then
                    ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.ProgressBar.Refresh()
                End If

            Next

            ' The CalibrationTypes row is written last, once FacName0 is known; it stores the
            ' denormalized ID, the name exactly as passed in, and the category.
            Array.Clear(ParaDes, 0, UBound(ParaDes))

            ParaDes(0).Key = "ID"
            ParaDes(0).Value = Temp
            ParaDes(0).Description = ""

            ParaDes(1).Key = "Name"
            ParaDes(1).Value = CalType
            ParaDes(1).Description = ""

            ParaDes(2).Key = "FactoryName"
            ParaDes(2).Value = FacName0
            ParaDes(2).Description = ""

            ParaDes(3).Key = "Category"
            ParaDes(3).Value = cat
            ParaDes(3).Description = ""

            UpdateRowFields("CalibrationTypes", "", "", ParaDes)

            ' Hides the progress bar and re-enables the dialog disabled at the start; batch mode
            ' skips both.
            If Not ApplicationHost.CalibrationSession.IsBatchMode Then
                ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Visible = False
            End If
            If Not ApplicationHost.CalibrationSession.IsBatchMode Then
                ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.ProgressBar.Refresh()
            End If
            If Not ApplicationHost.CalibrationSession.IsBatchMode Then
                ApplicationHost.CalibrationSession.ProgressDialog.Enabled = True
            End If

            ' Reached after all rows are written; False is returned only by the ForceMc exit near
            ' the top.
            Return True

        End Function

    End Module
End Namespace
