' Removes a calibration type and its dependent rows from the shared project DataSet, fills
' parameter key/value rows for a calibration object, appends semicolon-separated description
' fields to a list, and computes scale factors. DeleteCalibrationType and the Case Else branch of
' FillParameterRows work on ProjectSession.AppDataContainer.ProjectDataSet. FillParameterRows also
' reads and can overwrite entries of the CalibrationObjects array. Deletion reports each change to
' ChangeTracker.CalibrationSession and drives the progress dialog only outside batch mode. The two
' scale routines touch no shared state and return every result through ByRef parameters.
Imports CalneZa
Imports CalneZa.Utility

Namespace CalibrationData
Partial Module CalibrationHelpers
    ''' <summary>
    ''' viene eliminata la Calibration: vengono eleiminti anche tutti i Maps associati
    ''' </summary>
    ''' <param name="pID"></param>
    ''' <remarks></remarks>

    Public Sub DeleteCalibrationType(ByVal pID$)

        ' The ID is upper-cased once here, so the CalibrationTypes comparison below only has to
        ' upper-case the stored side. Doubling each single quote keeps the ID inside the Select
        ' string literal: O'K becomes 'O''K'.
        pID = UCase(pID)
        Dim filterID As String = Replace(pID, "'", "''")
        ' After AcceptChanges every row is Unchanged, so each Delete below only marks its row
        ' Deleted. The row stays in its table until the AcceptChanges at the end removes all
        ' marked rows together.
        ProjectSession.AppDataContainer.ProjectDataSet.AcceptChanges()
        Dim toRealizeDeleteCount%
        ' The Select filters below compare case-insensitively only while CaseSensitive is False.
        ' The caller's setting is kept here and restored just before the final commit.
        Dim temp = ProjectSession.AppDataContainer.ProjectDataSet.CaseSensitive
        ProjectSession.AppDataContainer.ProjectDataSet.CaseSensitive = False
        ' A table missing from the DataSet is skipped. The same block repeats for each dependent
        ' table, in the order formulas, limits, values, curves, maps, cuboids and shared axes.
        If ProjectSession.AppDataContainer.ProjectDataSet.Tables.Contains("CalibrationFormulas") = True Then
            toRealizeDeleteCount = 0
            If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = 0
            ' Maximum is the table's full row count, while Value counts only the matched rows
            ' deleted so far. With 3 matches among 40 rows, the bar ends at 3 of 40.
            If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Maximum = _
                ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationFormulas").Rows.Count
            ' Select returns an array of the matching rows. Delete inside the loop therefore does
            ' not change the set being iterated.
            Dim roD As DataRow() = ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationFormulas").Select("CalibrationTypeID = '" & filterID & "'")
            For Each elemDaCanc As DataRow In roD
                elemDaCanc.Delete()
                ' The session is flagged as modified once per deleted row, so a table with no
                ' match leaves the flag as it was until the final call.
                ChangeTracker.CalibrationSession.SetModified(True)
                toRealizeDeleteCount += 1
                If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = toRealizeDeleteCount
            Next
        End If

        ' Limits rows of the type are removed with the same filter and progress handling as the
        ' formulas.
        If ProjectSession.AppDataContainer.ProjectDataSet.Tables.Contains("CalibrationLimits") = True Then
            toRealizeDeleteCount = 0
            If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = 0
            If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Maximum = _
                ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationLimits").Rows.Count
            Dim roD As DataRow() = ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationLimits").Select("CalibrationTypeID = '" & filterID & "'")
            For Each elemDaCanc As DataRow In roD
                elemDaCanc.Delete()
                ChangeTracker.CalibrationSession.SetModified(True)
                toRealizeDeleteCount += 1
                If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = toRealizeDeleteCount
            Next
        End If

        ' Values rows of the type are marked deleted in the same way.
        If ProjectSession.AppDataContainer.ProjectDataSet.Tables.Contains("CalibrationValues") = True Then
            toRealizeDeleteCount = 0
            If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = 0
            If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Maximum = _
                ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationValues").Rows.Count
            Dim roD As DataRow() = ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationValues").Select("CalibrationTypeID = '" & filterID & "'")
            For Each elemDaCanc As DataRow In roD
                elemDaCanc.Delete()
                ChangeTracker.CalibrationSession.SetModified(True)
                toRealizeDeleteCount += 1
                If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = toRealizeDeleteCount
            Next
        End If

        ' Curves rows of the type are marked deleted in the same way.
        If ProjectSession.AppDataContainer.ProjectDataSet.Tables.Contains("CalibrationCurves") = True Then
            toRealizeDeleteCount = 0
            If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = 0
            If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Maximum = _
                ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationCurves").Rows.Count
            Dim roD As DataRow() = ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationCurves").Select("CalibrationTypeID = '" & filterID & "'")
            For Each elemDaCanc As DataRow In roD
                elemDaCanc.Delete()
                ChangeTracker.CalibrationSession.SetModified(True)
                toRealizeDeleteCount += 1
                If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = toRealizeDeleteCount
            Next
        End If

        ' Maps rows of the type are marked deleted in the same way.
        If ProjectSession.AppDataContainer.ProjectDataSet.Tables.Contains("CalibrationMaps") = True Then
            toRealizeDeleteCount = 0
            If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = 0
            If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Maximum = _
                ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationMaps").Rows.Count
            Dim roD As DataRow() = ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationMaps").Select("CalibrationTypeID = '" & filterID & "'")
            For Each elemDaCanc As DataRow In roD
                elemDaCanc.Delete()
                ChangeTracker.CalibrationSession.SetModified(True)
                toRealizeDeleteCount += 1
                If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = toRealizeDeleteCount
            Next
        End If

        ' Cuboids rows of the type are marked deleted in the same way.
        If ProjectSession.AppDataContainer.ProjectDataSet.Tables.Contains("CalibrationCuboids") = True Then
            toRealizeDeleteCount = 0
            If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = 0
            If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Maximum = _
                ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationCuboids").Rows.Count
            Dim roD As DataRow() = ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationCuboids").Select("CalibrationTypeID = '" & filterID & "'")
            For Each elemDaCanc As DataRow In roD
                elemDaCanc.Delete()
                ChangeTracker.CalibrationSession.SetModified(True)
                toRealizeDeleteCount += 1
                If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = toRealizeDeleteCount
            Next
        End If

        ' Shared-axes rows of the type are the last dependent rows marked deleted before the type
        ' row itself.
        If ProjectSession.AppDataContainer.ProjectDataSet.Tables.Contains("CalibrationSharedAxes") = True Then
            toRealizeDeleteCount = 0
            If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = 0
            If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Maximum = _
                ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationSharedAxes").Rows.Count
            Dim roD As DataRow() = ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationSharedAxes").Select("CalibrationTypeID = '" & filterID & "'")
            For Each elemDaCanc As DataRow In roD
                elemDaCanc.Delete()
                ChangeTracker.CalibrationSession.SetModified(True)
                toRealizeDeleteCount += 1
                If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = toRealizeDeleteCount
            Next
        End If

        'anche i types
        toRealizeDeleteCount = 0
        If ApplicationHost.CalibrationSession.IsBatchMode = False Then ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar.Value = 0
        ' The type row is found by scanning Rows and comparing trimmed upper-case text rather than
        ' by Select, so an ID stored with surrounding spaces still matches. Exit For stops after
        ' the first match, so only one type row is deleted.
        If ProjectSession.AppDataContainer.ProjectDataSet.Tables.Contains("CalibrationTypes") = True Then
            For Each elemDaCanc As DataRow In ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationTypes").Rows
                ' CStr throws on a DBNull ID, so every CalibrationTypes row reached before the
                ' match needs a non-null ID.
                If Trim(UCase(CStr(elemDaCanc("ID")))) = Trim(UCase(pID)) Then
                    elemDaCanc.Delete()
                    ChangeTracker.CalibrationSession.SetModified(True)
                    Exit For
                End If
            Next
        End If

        ' CaseSensitive is restored before AcceptChanges physically removes every row marked
        ' Deleted above.
        ProjectSession.AppDataContainer.ProjectDataSet.CaseSensitive = temp
        ProjectSession.AppDataContainer.ProjectDataSet.AcceptChanges()
        ' The session is marked modified and its status refreshed even when no row matched the ID.
        ChangeTracker.CalibrationSession.SetModified(True)
        ChangeTracker.CalibrationSession.RefreshStatus()
    End Sub

    ''' <summary>
    ''' indice_e_righe_tabella points at the last filled slot, and each entry increments it before
    ''' writing. Eight entries are written with the label and seven without, so starting at 4 with
    ''' the label ends at 12. rows must have room for them.
    ''' </summary>
    Public Sub FillParameterRows(ByRef indice_e_righe_tabella%, ByRef rows() As ColumnUpdate, index_sSource%, indexInsert%,
                          paramPrefix$, pLabel$, ByVal pComIDComputeSelectedDataSource$, Optional AggiungiParamDescName As Boolean = True)
        If AggiungiParamDescName = True Then
            indice_e_righe_tabella += 1
            rows(indice_e_righe_tabella).Key = paramPrefix & "Label"
            rows(indice_e_righe_tabella).Value = pLabel
            rows(indice_e_righe_tabella).Description = ""
        End If

        indice_e_righe_tabella += 1
        rows(indice_e_righe_tabella).Key = paramPrefix & "ScalingID"
        rows(indice_e_righe_tabella).Value = pComIDComputeSelectedDataSource
        rows(indice_e_righe_tabella).Description = ""


        indice_e_righe_tabella += 1
        rows(indice_e_righe_tabella).Key = paramPrefix & "Format"

        ' The Format entry depends on the object's tipo. Tipo 6 and 50 get a run of '#' as long as
        ' the QByte part of the byte length, so 4 gives "####".
        Select Case CalibrationObjects(index_sSource).tipo
            Case 6, 50
                'qui metto # nei valori di rows(indice_e_righe_tabella).Value
                rows(indice_e_righe_tabella).Value = ""
                rows(indice_e_righe_tabella).Value = CStr(rows(indice_e_righe_tabella).Value).PadLeft(CalibrationObjects(index_sSource).lunghezza_in_bytes.QByte, "#"c)
            ' Tipo 12, 13, 22 and 23 get the integer pattern "0", and the other listed codes get
            ' "0.###".
            Case 12, 13, 14, 15, 16, 17, 18, 19,
                22, 23, 24, 25, 26, 27, 28, 29
                Select Case CalibrationObjects(index_sSource).tipo
                    Case 12, 13, 22, 23
                        rows(indice_e_righe_tabella).Value = "0"
                    Case 14, 15, 16, 17, 18, 19,
                        24, 25, 26, 27, 28, 29
                        rows(indice_e_righe_tabella).Value = "0.###"
                End Select
            ' For any other tipo, the Format comes from the scaling row whose ID is the selected
            ' data source. The CalibrationScalings table must exist here. If no row matches, the
            ' default "0.###" stays.
            Case Else
                'in default 3 decimali
                rows(indice_e_righe_tabella).Value = "0.###"
                Dim selectedRows As DataRow() = ProjectSession.AppDataContainer.ProjectDataSet.Tables("CalibrationScalings").Select("ID='" & Replace(pComIDComputeSelectedDataSource, "'", "''") & "'")
                If selectedRows.Length > 0 Then
                    ' A Type 2 scaling only switches to "0" when its LimitType is 12 or 13.
                    If CInt(selectedRows(0)("Type")) = 2 Then
                        Dim limitType As Integer = CInt(selectedRows(0)("LimitType"))

                        If limitType = 12 Or limitType = 13 Then   ' INTEGER
                            rows(indice_e_righe_tabella).Value = "0"
                        End If

                    ElseIf CInt(selectedRows(0)("Type")) = 1 Then
                        Dim adjG1 As Double = CDbl(selectedRows(0)("G1"))
                        Dim adjO1 As Double = CDbl(selectedRows(0)("O1"))


                        Dim adjG2 As Double = CDbl(selectedRows(0)("G2"))
                        Dim adjO2 As Double = CDbl(selectedRows(0)("O2"))

                        ' An all-zero G1, O1, G2 and O2 leaves the row's ParaDes values untouched.
                        ' Any non-zero one copies all four, with G1 to ParaDes1, O1 to ParaDes2,
                        ' G2 to ParaDes3 and O2 to ParaDes4. This happens before the min/max call
                        ' on the same row.
                        If adjG1 <> 0 Or adjO1 <> 0 Or
                            adjG2 <> 0 Or adjO2 <> 0 Then
                            'ho una config particolare, fai override
                            CalibrationObjects(index_sSource).riga(indexInsert).ParaDes1 = adjG1
                            CalibrationObjects(index_sSource).riga(indexInsert).ParaDes3 = adjG2
                            CalibrationObjects(index_sSource).riga(indexInsert).ParaDes2 = adjO1
                            CalibrationObjects(index_sSource).riga(indexInsert).ParaDes4 = adjO2
                        End If
                    End If
                End If
        End Select

        rows(indice_e_righe_tabella).Description = ""

        Dim LostMin As Double, LostMax As Double

        ' LostMin and LostMax are passed together with the object's single-variable bytes, byte
        ' length, Signed and FloatValue. Their values after the call become the Min and Max
        ' entries.
        CalibrationObjects(index_sSource).riga(indexInsert).RigaMinMaxIngCalcolato(CalibrationObjects(index_sSource).BytesSingolaVar, CalibrationObjects(index_sSource).lunghezza_in_bytes,
                               CalibrationObjects(index_sSource).Signed, CalibrationObjects(index_sSource).FloatValue, LostMin, LostMax)


        indice_e_righe_tabella += 1
        rows(indice_e_righe_tabella).Key = paramPrefix & "Min"
        rows(indice_e_righe_tabella).Value = LostMin

        indice_e_righe_tabella += 1
        rows(indice_e_righe_tabella).Key = paramPrefix & "Max"
        rows(indice_e_righe_tabella).Value = LostMax
        rows(indice_e_righe_tabella).Description = ""

        indice_e_righe_tabella += 1
        rows(indice_e_righe_tabella).Key = paramPrefix & "MinEdit"
        rows(indice_e_righe_tabella).Value = CalibrationObjects(index_sSource).riga(indexInsert).MinEdit
        rows(indice_e_righe_tabella).Description = ""

        indice_e_righe_tabella += 1
        rows(indice_e_righe_tabella).Key = paramPrefix & "MaxEdit"
        rows(indice_e_righe_tabella).Value = CalibrationObjects(index_sSource).riga(indexInsert).MaxEdit
        rows(indice_e_righe_tabella).Description = ""

        indice_e_righe_tabella += 1
        rows(indice_e_righe_tabella).Key = paramPrefix & "ReferenceChannel"
        ' A stored name of "-1", after trimming, writes an empty ReferenceChannel. Any other name
        ' is written trimmed.
        If Trim(CalibrationObjects(index_sSource).riga(indexInsert).StatTabOFactoryName) = "-1" Then
            rows(indice_e_righe_tabella).Value = ""
        Else
            rows(indice_e_righe_tabella).Value = Trim(CalibrationObjects(index_sSource).riga(indexInsert).StatTabOFactoryName)
        End If
        rows(indice_e_righe_tabella).Description = ""

    End Sub

    ''' <summary>
    ''' Gain and offset map a raw count to a real value as real = gain * count + offset. extraOffset
    ''' and extraFactor always come back as 0 and 1.
    ''' </summary>
    Public Sub ComputeLinearScale(ByVal minValueCount As Int64, ByVal maxValueCount As Int64, ByVal minReal As Double, ByVal maxReal As Double, ByRef gain As Double, ByRef offset As Double, ByRef extraOffset As Double, ByRef extraFactor As Double)
        gain = 1
        offset = 0
        extraOffset = 0
        extraFactor = 1
        'G1=(MaxRealDisp-MinRealDisp)/(MaxD -MinD)
        '------------------------------------------------------------------valori delta
        Dim diffRealValue As Double
        diffRealValue = (maxReal - minReal)
        ' If diffRealValue 0 then exit
        If diffRealValue = 0 Then Exit Sub
        Dim diffCountValue As Double
        ' The subtraction runs in Int64 before the result is converted to Double. VB checks
        ' integer overflow by default, so counts spanning more than the Int64 range throw
        ' OverflowException.
        diffCountValue = maxValueCount - minValueCount

        If Math.Abs(diffCountValue) = 0 Then Exit Sub

        extraOffset = 0
        extraFactor = 1
        ' Example: counts 0..255 and real 0..100 give gain 100/255 ≈ 0.392 and offset 0. Offset is
        ' minReal less gain times minValueCount.
        gain = (diffRealValue) / (diffCountValue)
        ' Counts 100..300 with real -10..30 give gain 40/200 = 0.2 and offset -10 - 0.2*100 = -30.
        ' Count 300 then maps back to 30.
        offset = minReal - gain * minValueCount
    End Sub

    ''' <summary>
    ''' Tokens are appended to pVerTab00CSV with ";" between them: start byte.bit, length byte.bit,
    ''' FactoryName, up to two descriptions and up to two display identifiers. The line ends with
    ''' CRLF.
    ''' </summary>
    Public Sub BuildDescriptionLine(ByVal Nome$, ByVal pVerTab00CSV As List(Of String), objDecriptor As CalneZa.OggettoDescrittoreClass, ByRef pRigaDescription As String())

        pVerTab00CSV.Add(objDecriptor.byte_inizio.QByte & "." & objDecriptor.byte_inizio.QBit)
        pVerTab00CSV.Add(";")
        pVerTab00CSV.Add(objDecriptor.lunghezza_in_bytes.QByte & "." & objDecriptor.lunghezza_in_bytes.QBit)
        pVerTab00CSV.Add(";")
        pVerTab00CSV.Add(objDecriptor.FactoryName)
        pVerTab00CSV.Add(";")

        For x As Integer = 0 To 1
            ' Blank descriptions are skipped. A non-blank one gets the unit in brackets when a
            ' unit is set. Semicolons in the text or the unit become spaces so they cannot split a
            ' field.
            If Trim(objDecriptor.DescrizioneOggetto(x + 1)) <> "" Then
                Dim pStrUM$ = ""
                If objDecriptor.Unita <> "" Then
                    pStrUM = " [" & objDecriptor.Unita & "]"
                Else
                    pStrUM = ""
                End If
                pVerTab00CSV.Add(Replace(objDecriptor.DescrizioneOggetto(x + 1) & pStrUM, ";", " "))
                pVerTab00CSV.Add(";")
            End If
        Next

        For x As Integer = 0 To 1
            If Trim(objDecriptor.DisplayIdentifierOggetto(x + 1)) <> "" Then
                pVerTab00CSV.Add(Replace(objDecriptor.DisplayIdentifierOggetto(x + 1), ";", " "))
                pVerTab00CSV.Add(";")
            End If
        Next
        ' The last token is always a ";", since FactoryName is always followed by one. Removing it
        ' leaves no trailing separator. Start 3.0, length 2.0, name X and one description Speed in
        ' km/h give 3.0;2.0;X;Speed [km/h] and then CRLF.
        pVerTab00CSV.RemoveAt(pVerTab00CSV.Count - 1)
        pVerTab00CSV.Add(vbCrLf)

    End Sub

    ''' <summary>
    ''' indice2ordBA picks the layout: 0 starts at tempVMin, 1 starts at 0, and 2 centres on zero.
    ''' Any other value leaves every output untouched. OUToffset and OUTintervall come back as 0 and
    ''' 1 in each handled case.
    ''' </summary>
    Public Sub ComputeScaleParams(ByVal tempVMin As Double, ByVal tempVMax As Double, ByVal indice2ordBA%, ByVal indice As Integer, ByVal indice3ord As Integer, ByRef OUTslope As Double, ByRef OUTdecoruns As Double, ByRef OUToffset As Double, ByRef OUTintervall As Double)
        Dim hl As Double
        Dim l As Double
        Dim b As Double

        Select Case indice2ordBA
            Case 0
                hl = (tempVMax - tempVMin)
                l = tempVMin

                ' indice 1 shrinks the span by b = span/(indice3ord+1) and raises the start by b.
                ' indice 2 only shrinks the span, and other values keep it whole. VMin 10, VMax
                ' 60, indice 1 and indice3ord 4 give b 10, span 40, start 20 and slope 40/255 ≈
                ' 0.157.
                Select Case indice
                    Case 1
                        b = hl / (indice3ord + 1)
                        hl = hl - b
                        l = l + b
                    Case 2
                        b = hl / (indice3ord + 1)
                        hl = hl - b
                End Select


                ' The slope spreads the remaining span over 255 steps. An indice3ord of -1 makes b
                ' infinite under Double division instead of raising an error.
                OUTslope = hl / (255) 'floating scaling
                OUTdecoruns = l
                OUToffset = 0
                OUTintervall = 1
                Exit Sub

            Case 1
                hl = (tempVMax - tempVMin)
                ' In this mode the start is 0 whatever tempVMin is, so only the span is taken from
                ' the limits.
                l = 0

                Select Case indice
                    Case 1
                        b = hl / (indice3ord + 1)
                        hl = hl - b
                        l = l + b
                    Case 2
                        b = hl / (indice3ord + 1)
                        hl = hl - b
                End Select

                OUTslope = hl / (255) 'floating scaling
                OUTdecoruns = l
                OUToffset = 0
                OUTintervall = 1
                Exit Sub
            Case 2
                hl = (tempVMax - tempVMin)

                ' In the centred mode, indice 1 and 2 both just shrink the span, because the start
                ' is recomputed from the span afterwards.
                Select Case indice
                    Case 1
                        b = hl / (indice3ord + 1)
                        hl = hl - b
                    Case 2
                        b = hl / (indice3ord + 1)
                        hl = hl - b
                End Select


                ' The start sits at minus half the span, and the slope divides by 256. VMin 0,
                ' VMax 100 and indice 0 give start -50 and slope 0.390625.
                l = -(hl / 2)
                OUTslope = hl / (256) 'floating scaling
                OUTdecoruns = l
                OUToffset = 0
                OUTintervall = 1
                Exit Sub
        End Select
    End Sub


End Module

End Namespace
