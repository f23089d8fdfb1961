' Maintains calibration data held in the shared ProjectSession DataStore. UpdateRowFields appends
' one new row and fills its columns from ColumnUpdate entries, merging string values into
' separator-joined lists. FindOrAddScalingId builds a scaling signature from one row of a
' CalibrationObjects entry, either four coefficients or a link to a limit, and returns the ID of a
' matching CalibrationScalings row, adding a row when none matches. ImportCalibrationFile reads
' limit values from a chosen binary file, shows them for confirmation, then consolidates scalings,
' applies each limit row, and finally deletes this calibration type's CalibrationLimits rows and
' refreshes the editor.
Imports CalneZa

Namespace CalibrationData
    Partial Module CalibrationHelpers

        ''' <summary>
        ''' Adds one new row to table NomeTabella and writes each entry of campi into the column
        ''' named by its Key. Processing stops at the first entry with an empty Key, and keys that
        ''' are not columns of the table are skipped. Later entries with the same Key see the value
        ''' written by earlier ones, so repeated keys build a list joined by Description.
        ''' </summary>
        Public Sub UpdateRowFields(NomeTabella As String, NomeTemplate As String, NomeTabella6 As String, campi As ColumnUpdate())
            '
            Dim nuovaRiga As DataRow
            Dim valoreCorrente As String
            '
            nuovaRiga = ProjectSession.AppDataContainer.DataStore.Tables(NomeTabella).NewRow
            ' The row is added to the table before any field is written, so it stays in the table
            ' even when campi sets nothing.
            ProjectSession.AppDataContainer.DataStore.Tables(NomeTabella).Rows.Add(nuovaRiga)
            '
            For indiceCampo As Integer = 0 To UBound(campi)
                '
                If campi(indiceCampo).Key = "" Then
                    Exit For
                End If
                '
                If ProjectSession.AppDataContainer.DataStore.Tables(NomeTabella).Columns.Contains(campi(indiceCampo).Key) Then
                    '
                    If ProjectSession.AppDataContainer.DataStore.Tables(NomeTabella).Columns(campi(indiceCampo).Key).DataType.Equals(Type.GetType("System.String")) Then
                        Try
                            ' When the cell still holds DBNull, CStr throws, and the catch below
                            ' treats the cell as empty.
                            valoreCorrente = CStr(nuovaRiga(campi(indiceCampo).Key))
                        Catch
                            valoreCorrente = ""
                            CommonModuleAC.SuperDebugPrint("catch")
                        End Try
                        ' An empty cell, or an entry with no separator in Description, takes Value
                        ' outright and replaces whatever was there.
                        If valoreCorrente = "" Or campi(indiceCampo).Description = "" Then
                            nuovaRiga(campi(indiceCampo).Key) = campi(indiceCampo).Value
                        ElseIf InStr(valoreCorrente, campi(indiceCampo).Description) > 0 Then
                            Dim trovato As Boolean = False
                            Dim parti() As String = Split(valoreCorrente, campi(indiceCampo).Description)
                            For indiceParte As Integer = 0 To UBound(parti)
                                If UCase(parti(indiceParte)) = UCase(CStr(campi(indiceCampo).Value)) Then
                                    trovato = True
                                    Exit For
                                End If
                            Next
                            If Not trovato Then
                                nuovaRiga(campi(indiceCampo).Key) = CStr(nuovaRiga(campi(indiceCampo).Key)) & campi(indiceCampo).Description & CStr(campi(indiceCampo).Value)
                            End If
                        Else
                            ' The cell holds a single value with no separator. A
                            ' case-insensitively different Value is appended after Description,
                            ' which starts the list.
                            If UCase(CStr(nuovaRiga(campi(indiceCampo).Key))) <> UCase(CStr(campi(indiceCampo).Value)) Then
                                nuovaRiga(campi(indiceCampo).Key) = CStr(nuovaRiga(campi(indiceCampo).Key)) & campi(indiceCampo).Description & CStr(campi(indiceCampo).Value)
                            End If
                        End If
                    Else
                        ' Non-string columns are overwritten, with no merging.
                        nuovaRiga(campi(indiceCampo).Key) = campi(indiceCampo).Value
                    End If
                End If
            Next indiceCampo

        End Sub

        ''' <summary>
        ''' Returns the CalibrationScalings ID for row indiceRiga of CalibrationObjects(tabella). It
        ''' first reuses a matching existing row and otherwise adds a new one. It returns an empty
        ''' string when the row is absolute and all four coefficients are zero, unless an existing
        ''' zero-coefficient row was matched first.
        ''' </summary>
        Public Function FindOrAddScalingId(tabella As Integer, indiceRiga As Integer) As String

            Dim scalID As String
            Dim nuovoID As String
            ' Stays 0 unless tipo is 2, indiceRiga is 3 and the correction mode is not 3. It is
            ' part of the type-2 match key.
            Dim numeroBP As Integer
            Dim modoCorrezione As Integer = 0
            Dim g1 As Double = 0
            Dim o1 As Double = 0
            Dim g2 As Double = 0
            Dim o2 As Double = 0

            ' Only for tipo 2 and row 3 is the correction mode read from row 1's ParaDes1. A value
            ' of 3 is mapped to 0, and with it no breakpoint count is taken. Row 4 and every
            ' tipo-3 object keep mode 0.
            If CalibrationObjects(tabella).tipo = 2 Then
                'Ripristino il Flag equispaziato in base al presenta o meno il resto della moltitudine dei BP
                CalibrationObjects(tabella).Equispaziato = CalibrationObjects(tabella).riga(1).ParaDes1 > 0
                If indiceRiga = 3 Then
                    modoCorrezione = CInt(CalibrationObjects(tabella).riga(1).ParaDes1)
                    If modoCorrezione = 3 Then
                        modoCorrezione = 0
                    Else
                        numeroBP = CalibrationObjects(tabella).riga(3).TMP_PRO_DES_ParaDes0
                    End If
                End If
            ElseIf CalibrationObjects(tabella).tipo = 3 Then
                'Ripristino il Flag equispaziato in base al presenta o meno il resto della moltitudine dei BP
                CalibrationObjects(tabella).Equispaziato = CalibrationObjects(tabella).riga(1).TMP_PRO_DES_ParaDes0 = 2
            End If

            Dim nuovoG1 As Double
            Dim nuovoO1 As Double
            Dim nuovoG2 As Double
            Dim nuovoO2 As Double
            Dim tipoLimColScale As Integer
            Dim mode As String
            Dim limitMode As Integer

            ' Absolute rows are identified by their four coefficients (scaling Type 1). Other rows
            ' are identified by the limit they link to (Type 2).
            If CalibrationObjects(tabella).riga(indiceRiga).Assoluto = True Then

                tipoLimColScale = 1
                mode = ""
                limitMode = 0
                g1 = CalibrationObjects(tabella).riga(indiceRiga).ParaDes1
                o1 = CalibrationObjects(tabella).riga(indiceRiga).ParaDes2
                g2 = CalibrationObjects(tabella).riga(indiceRiga).ParaDes3
                o2 = CalibrationObjects(tabella).riga(indiceRiga).ParaDes4

                ' For equispaced rows 3 and 4, the coefficients are recomputed from the two values
                ' EvneZa.Bintoing_X returns for 0 and 255, so that the new scale maps 0..255 onto
                ' that span.
                If CalibrationObjects(tabella).Equispaziato Then
                    If indiceRiga = 3 Or indiceRiga = 4 Then
                        Select Case modoCorrezione
                            Case 0
                                ComputeLinearScale(0, 255, EvneZa.Bintoing_X(0, g1, o1, g2, o2, 1, False), EvneZa.Bintoing_X(255, g1, o1, g2, o2, 1, False), nuovoG1, nuovoO1, nuovoG2, nuovoO2)
                                g1 = nuovoG1
                                o1 = nuovoO1
                                g2 = nuovoG2
                                o2 = nuovoO2
                            ' Modes 1 and 2 trim one step, which is the span divided by the row's
                            ' TMP_PRO_DES_ParaDes0, from the low or the high end. For example, a
                            ' span of 0..100 with a count of 4 gives a step of 25. Mode 1 then
                            ' maps to 25..100 and mode 2 maps to 0..75.
                            Case 1
                                Dim ampiezza As Double
                                Dim passo As Double
                                ampiezza = EvneZa.Bintoing_X(255, g1, o1, g2, o2, 1, False) - EvneZa.Bintoing_X(0, g1, o1, g2, o2, 1, False)
                                passo = ampiezza / CalibrationObjects(tabella).riga(indiceRiga).TMP_PRO_DES_ParaDes0
                                ComputeLinearScale(0, 255, EvneZa.Bintoing_X(0, g1, o1, g2, o2, 1, False) + passo, EvneZa.Bintoing_X(255, g1, o1, g2, o2, 1, False), nuovoG1, nuovoO1, nuovoG2, nuovoO2)
                                g1 = nuovoG1
                                o1 = nuovoO1
                                g2 = nuovoG2
                                o2 = nuovoO2
                            Case 2
                                Dim ampiezza As Double
                                Dim passo As Double
                                ampiezza = EvneZa.Bintoing_X(255, g1, o1, g2, o2, 1, False) - EvneZa.Bintoing_X(0, g1, o1, g2, o2, 1, False)
                                passo = ampiezza / CalibrationObjects(tabella).riga(indiceRiga).TMP_PRO_DES_ParaDes0
                                ComputeLinearScale(0, 255, EvneZa.Bintoing_X(0, g1, o1, g2, o2, 1, False), EvneZa.Bintoing_X(255, g1, o1, g2, o2, 1, False) - passo, nuovoG1, nuovoO1, nuovoG2, nuovoO2)
                                g1 = nuovoG1
                                o1 = nuovoO1
                                g2 = nuovoG2
                                o2 = nuovoO2

                        End Select
                        'Dopo il contro sul limite uscito come assoluto lo resetto per altre eventuali ricerche
                        modoCorrezione = 0
                    End If
                End If
            Else
                tipoLimColScale = 2
                Dim indice As Integer
                indice = CalibrationObjects(tabella).riga(indiceRiga).indice_correlato
                ' The limit type is the tipo of the linked CalibrationObjects entry, taken as
                ' text. The four coefficients stay 0 for this kind of row.
                mode = CStr(CalibrationObjects(indice).tipo)
                limitMode = CalibrationObjects(tabella).riga(indiceRiga).Tipo_di_aggancio_al_limite
            End If


            scalID = "CalibrationScalings"
            For Each row As DataRow In ProjectSession.AppDataContainer.DataStore.Tables(scalID).Rows
                If CInt(row("Type")) = tipoLimColScale Then
                    If tipoLimColScale = 1 Then
                        ' Coefficients are compared with a tolerance of 0.001 rather than exactly,
                        ' so values that differ only by rounding reuse the same row.
                        If Math.Abs(CDbl(row("G1")) - g1) < 0.001 And Math.Abs(CDbl(row("O1")) - o1) < 0.001 And Math.Abs(CDbl(row("G2")) - g2) < 0.001 And Math.Abs(CDbl(row("O2")) - o2) < 0.001 Then
                            Return CStr(row("ID"))
                        End If
                    Else
                        ' Type-2 rows match on all four link fields. The breakpoint count and
                        ' correction mode distinguish the equispaced variants of the same limit.
                        If CStr(row("LimitType")) = mode And Val(row("LimitMode")) = limitMode And Val(row("RangeCorrectionModeForEquiSpacedBP")) = modoCorrezione And Val(row("EquiSpacedBPCount")) = numeroBP Then
                            Return CStr(row("ID"))
                        End If
                    End If
                End If
            Next

            '
            nuovoID = GenerateScalingId(tipoLimColScale, g1, o1, g2, o2, mode, limitMode, modoCorrezione, numeroBP)
            ' mode is "" only on the absolute path, so only an all-zero absolute scaling is
            ' rejected. Its generated ID is discarded, and no row is added.
            If g1 = 0 And o1 = 0 And g2 = 0 And o2 = 0 And mode = "" Then
                nuovoID = ""
                Return nuovoID
            End If
            '
            Dim row1 As DataRow
            row1 = ProjectSession.AppDataContainer.DataStore.Tables(scalID).NewRow

            row1("ID") = nuovoID
            ' Str puts a leading space before positive numbers, and Trim removes it, so Type is
            ' stored as "1" or "2".
            row1("Type") = Trim(Str(tipoLimColScale))
            row1("LimitType") = mode
            row1("LimitMode") = limitMode
            row1("RangeCorrectionModeForEquiSpacedBP") = modoCorrezione
            row1("EquiSpacedBPCount") = numeroBP
            row1("G1") = g1
            row1("O1") = o1
            row1("G2") = g2
            row1("O2") = o2

            ProjectSession.AppDataContainer.DataStore.Tables(scalID).Rows.Add(row1)
            Return nuovoID

        End Function

        ''' <summary>
        ''' Imports calibration limits for the current calibration type from a file chosen by the
        ''' user. The file is read twice: pass 0 only computes values and builds a summary for
        ''' confirmation, and pass 1 applies them. Answering No after pass 0 leaves the data
        ''' untouched.
        ''' </summary>
        Sub ImportCalibrationFile(fileName As String)

            Dim fileNams(0) As String
            Dim fileData() As Byte = New Byte() {}
            Dim fileType As String
            ' The file extension offered in the dialog follows the editor's TYPE_CATEGORY. Unknown
            ' categories fall back to .TAB.
            Select Case CInt(Trim(ApplicationHost.CalibrationSession.CurrentEditor().TYPE_CATEGORY.Text))
                Case 1
                    fileType = ".TAB"
                Case 3
                    fileType = ".ECF"
                Case 2
                    fileType = ".LRN"
                Case Else
                    fileType = ".TAB"
            End Select

ScegliFile:
            ' Cancelling the dialog ends the import. An empty name or a missing file reopens the
            ' dialog instead of failing.
            If DialogModule.ApriFile(ApplicationHost.CalibrationSession.OwnerForm, fileNams, IdGenerator.GetText("OPEN_TAB_TITLE", "STANDARD_OPEN"),
                       "", Right(fileType, 3), "", "", False) = False Then Exit Sub
            If UCase(fileNams(0)) = "" Then GoTo ScegliFile
            If System.IO.File.Exists(fileNams(0)) = False Then GoTo ScegliFile

            ECTCalibrationMethods.ConvertiTabellaInArrayBase0(fileNams(0), fileData)

            ' LimitValues has slots 0..30. Maxima go in slots 12..20 and minima ten slots higher,
            ' in 22..30. The array is not reset between passes, so pass 1 still sees values
            ' computed in pass 0.
            LimitValues = New Double(30) {}

            Dim riepilogo As String = ""
            For passaggio As Integer = 0 To 1
                For rg As Integer = 0 To ProjectSession.AppDataContainer.DataStore.Tables("CalibrationLimits").Rows.Count - 1
                    Dim rowlim As DataRow = ProjectSession.AppDataContainer.DataStore.Tables("CalibrationLimits").Rows(rg)
                    If CStr(rowlim("CalibrationTypeID")) = ApplicationHost.CalibrationSession.CalibrationTypeId Then
                        ' Each limit row gives its own start position in the file. Multi-byte
                        ' values are read in the byte order given by MC_LSBMSB of the first
                        ' Microchip row.
                        Dim offset As Integer = rowlim("OffsetByte")
                        Select Case CInt(rowlim("Type"))
                            Case 12 'ITest
                                Dim ZN As Double = MathModule.ValoreIndianoWord(fileData, offset, ProjectSession.AppDataContainer.DataStore.Tables("Microchip").Rows(0)("MC_LSBMSB"))
                                offset += 2
                                Dim DB As Double = MathModule.ValoreIndianoWord(fileData, offset, ProjectSession.AppDataContainer.DataStore.Tables("Microchip").Rows(0)("MC_LSBMSB"))

                                Dim DC As Double = rowlim("ZN1")
                                Dim ZN2 As Double = rowlim("ZN2")

                                ' A zero ZN2 is treated as 1, so the divisor depends only on ZN
                                ' and DC.
                                If ZN2 = 0 Then ZN2 = 1

                                Dim QC As Double

                                ' When the divisor word is zero, both values become 0 and no
                                ' division is done.
                                If ZN = 0 Then
                                    QC = 0
                                Else
                                    QC = 15000000.0 * DB / (ZN * 2 ^ DC * ZN2)
                                End If

                                Dim QD As Double

                                If ZN = 0 Then
                                    QD = 0
                                Else
                                    QD = QC + 3840000000.0 / (ZN * 2 ^ DC * ZN2)
                                End If

                                LimitValues(12) = QD 'Massimo
                                LimitValues(22) = QC 'MINIMO
                                If passaggio = 1 Then
                                    ConsolidateScalings(12, QC, QD, ApplicationHost.CalibrationSession.CalibrationTypeId)
                                    ApplyLimitRow(rowlim)
                                Else
                                    ' Types 22 and 23 have no data of their own and show the
                                    ' minimum stored by their 12 or 13 row. In pass 0 such a row
                                    ' shows 0 if it comes before that row in table order.
                                    riepilogo = riepilogo & vbNewLine & CStr(rowlim("FactoryName")) & " = " & Str(LimitValues(CInt(rowlim("Type"))))
                                End If

                            Case 22
                                If passaggio = 1 Then
                                    ApplyLimitRow(rowlim)
                                Else
                                    riepilogo = riepilogo & vbNewLine & CStr(rowlim("FactoryName")) & " = " & Str(LimitValues(CInt(rowlim("Type"))))
                                End If

                            Case 13 'DutTon
                                Dim VP As Double
                                Dim OO As Double
                                ' NByte 1 reads two single bytes. Any other value reads two words.
                                ' For example, VP 2 and OO 10 give a maximum of 522 and a minimum
                                ' of 10.
                                If CInt(rowlim("NByte")) = 1 Then
                                    VP = fileData(offset)
                                    offset += 1
                                    OO = fileData(offset)
                                Else
                                    VP = MathModule.ValoreIndianoWord(fileData, offset, ProjectSession.AppDataContainer.DataStore.Tables("Microchip").Rows(0)("MC_LSBMSB"))
                                    offset += 2
                                    OO = MathModule.ValoreIndianoWord(fileData, offset, ProjectSession.AppDataContainer.DataStore.Tables("Microchip").Rows(0)("MC_LSBMSB"))
                                End If
                                Dim MX As Double = VP * 256 + OO
                                Dim MN As Double = OO
                                LimitValues(13) = MX
                                LimitValues(23) = MN
                                If passaggio = 1 Then
                                    ConsolidateScalings(13, MN, MX, ApplicationHost.CalibrationSession.CalibrationTypeId)
                                    ApplyLimitRow(rowlim)
                                Else
                                    riepilogo = riepilogo & vbNewLine & CStr(rowlim("FactoryName")) & " = " & Str(LimitValues(CInt(rowlim("Type"))))
                                End If

                            Case 23
                                If passaggio = 1 Then
                                    ApplyLimitRow(rowlim)
                                Else
                                    riepilogo = riepilogo & vbNewLine & CStr(rowlim("FactoryName")) & " = " & Str(LimitValues(CInt(rowlim("Type"))))
                                End If

                            Case 14 To 20
                                ' Il valore riportato può essere negativo
                                Dim TV As Integer = CInt(rowlim("XD1"))
                                Dim WV As Double = CDbl(rowlim("XD2"))
                                Dim ampiezza As Double = MathModule.ValoreIndianoWord(fileData, offset, ProjectSession.AppDataContainer.DataStore.Tables("Microchip").Rows(0)("MC_LSBMSB"))
                                offset += 2

                                Dim valoreMinimo As Double = MathModule.ValoreIndianoWord(fileData, offset, ProjectSession.AppDataContainer.DataStore.Tables("Microchip").Rows(0)("MC_LSBMSB"))

                                ' XD1 sets the sign of the minimum. 0 forces it negative and 1
                                ' forces it positive. 2 hands a copy to
                                ' MathModule.CONV_COMP2_Limite_con_segno with mask &HFFFF and
                                ' keeps what that call leaves in the copy.
                                If TV = 0 Then valoreMinimo = -System.Math.Abs(valoreMinimo)
                                If TV = 1 Then valoreMinimo = System.Math.Abs(valoreMinimo)
                                If TV = 2 Then
                                    Dim valoreConSegno As Double = valoreMinimo
                                    MathModule.CONV_COMP2_Limite_con_segno(valoreConSegno, &HFFFFUL)
                                    valoreMinimo = valoreConSegno
                                End If

                                ' Both limits are scaled down by 10^XD2. For example, with width
                                ' 500, a raw minimum of 100, XD1 0 and XD2 1, the minimum is
                                ' -100/10 = -10 and the maximum is (500-100)/10 = 40.
                                Dim massimo As Double = (ampiezza + valoreMinimo) / 10 ^ WV 'massimo
                                Dim minimo As Double = valoreMinimo / 10 ^ WV 'minimo
                                LimitValues(CInt(rowlim("Type"))) = massimo
                                ' The minimum goes ten slots above the type. These are the slots
                                ' that rows of types 24 to 30 later report.
                                LimitValues(CInt(rowlim("Type")) + 10) = minimo

                                If passaggio = 1 Then
                                    ConsolidateScalings(CInt(rowlim("Type")), minimo, massimo, ApplicationHost.CalibrationSession.CalibrationTypeId)
                                    ApplyLimitRow(rowlim)
                                Else
                                    riepilogo = riepilogo & vbNewLine & CStr(rowlim("FactoryName")) & " = " & Str(LimitValues(CInt(rowlim("Type"))))
                                End If

                            Case 24 To 30
                                If passaggio = 1 Then
                                    ApplyLimitRow(rowlim)
                                Else
                                    riepilogo = riepilogo & vbNewLine & CStr(rowlim("FactoryName")) & " = " & Str(LimitValues(CInt(rowlim("Type"))))
                                End If

                        End Select

                    End If
                Next
                ' The confirmation comes after pass 0, so no scaling or limit row has been touched
                ' yet when the user declines.
                If passaggio = 0 Then
                    Dim parametri = New String() {riepilogo}
                    If IdGenerator.MostraInterfacciaMessaggi(MessageCaptions.ExportMessages.ConfirmTitle, _
                        MessageCaptions.ExportMessages.ConfirmText, Constants.ExportOptions.MessageIcon, MsgBoxStyle.YesNo, 30, parametri) = MsgBoxResult.No Then Exit Sub
                End If
            Next

            ApplicationHost.CalibrationSession.IsDirty = False

            ' This runs after every ApplyLimitRow call, so those calls still see the rows. Select
            ' returns an array, so deleting while looping does not disturb the enumeration.
            For Each rigaDaEliminare As DataRow In ProjectSession.AppDataContainer.DataStore.Tables("CalibrationLimits").Select("CalibrationTypeID = '" & ApplicationHost.CalibrationSession.CalibrationTypeId & "'")
                rigaDaEliminare.Delete()

            Next
            ' AcceptChanges works on the whole DataStore. It removes the deleted rows and marks
            ' every other pending change as unchanged.
            ProjectSession.AppDataContainer.DataStore.AcceptChanges()
            ChangeTracker.CalibrationSession.ComboLimite(True)
            ChangeTracker.CalibrationSession.RefreshLimits()

        End Sub

    End Module
End Namespace
