' Writes values from an XML export into the objects of a loaded calibration.
' ApplyCalibrationFromXml reads four tables of single values, shared axes, curves and maps, and
' matches each row to a descriptor object by factory, variable or ASAP name. It hands single
' values to WriteObjectValue and arrays to ApplyObjectValues. ApplyObjectValues writes axes and
' cells through the grid helper according to the object's type code, then redraws the object. The
' module also holds EditorDirectory and XmlFormatsEnabled, which the file-opening code reads.
Imports AppState
Imports App.Calibration
Imports CalibrationEditor
Imports CalibrationEditorUi
Imports TalvaLor.Calibration
Imports CalneZa

Namespace CalibrationFiles
Partial Module CalibrationLoader
    ''' <summary>
    ''' Base name for blank calibrations: LoadCalibrationDescriptor appends the type's extension to
    ''' it when no file is read.
    ''' </summary>
    Public EditorDirectory As String
    ''' <summary>
    ''' Gates the XML entries in the file filter built by OpenCalibrationFile.
    ''' </summary>
    Public XmlFormatsEnabled As Boolean = False 'false : attivazione sperimentale

#Region "Importazione valori da file XML"
    ''' <summary>
    ''' Returns the number of rows applied. It is 0 when the file cannot be read, has no
    ''' CalibrationValues table, or lacks AsapName while that key is requested. Example: 10 value
    ''' rows with 7 found, plus 2 map rows found, give 9.
    ''' </summary>
    Public Function ApplyCalibrationFromXml(ByVal NumObjChiamante As Integer, ByVal filecdfxxml As String, ByVal tipo As TalvaLor.Calibration.KeyFieldEnum) As Integer
        Dim Nblocks As Integer = 0
        Dim XmlValues As New DataSet
        Try
            ' ReadSchema uses any schema in the file; any read error returns 0.
            XmlValues.ReadXml(filecdfxxml, XmlReadMode.ReadSchema)
        Catch ex As Exception
            Return Nblocks
        End Try
        ' Only CalibrationValues is checked for presence; the other three tables are read without
        ' such a check.
        If Not XmlValues.Tables.Contains("CalibrationValues") Then Return Nblocks
        ' Matching by ASAP name needs the AsapName column; factory and variable name matching do
        ' not.
        If tipo = KeyFieldEnum.AsapName And Not XmlValues.Tables("CalibrationValues").Columns.Contains("AsapName") Then Return Nblocks

        'valori singoli
        For Each riga As DataRow In XmlValues.Tables("CalibrationValues").Rows
            ' Row keys are trimmed, and an empty key never matches, so rows without the chosen
            ' name are skipped.
            Dim factoryName As String = CStr(riga("FactoryName")).Trim
            Dim varName As String = CStr(riga("VarName")).Trim
            Dim asapName As String = ""
            If riga.Table.Columns.Contains("AsapName") Then asapName = CStr(riga("AsapName")).Trim
            Dim valore As String = CStr(riga("Var_Value")).Trim
            ' Objects are searched linearly from index 1, and Exit For stops at the first match,
            ' so a duplicated name updates only the lowest-numbered object.
            For indice As Integer = 1 To CalibrationGlobals.Calibrations(NumObjChiamante).num_oggetti
                Dim oggetto As OggettoDescrittoreClass = CalibrationGlobals.Calibrations(NumObjChiamante).OGGETTI_ARRAY(indice)
                Dim oggettoFactory As String = oggetto.FactoryName.Trim
                ' Object variable names come from DisplayIdentifierOggetto at LanguageId + 1, so
                ' VarName matching depends on the current language.
                Dim oggettoVar As String = oggetto.DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1).Trim
                Dim oggettoAsap As String = oggetto.ASAPName.Trim
                If tipo = KeyFieldEnum.FactoryName Then
                    If factoryName <> "" And oggettoFactory = factoryName Then
                        ' Single values go through WriteObjectValue as text, while the array
                        ' tables below go through ApplyObjectValues.
                        CalibrationGridHelper.WriteObjectValue(NumObjChiamante, indice, Nothing, "", True, valore, True)
                        Nblocks += 1
                        Exit For
                    End If
                ElseIf tipo = KeyFieldEnum.VarName Then
                    If varName <> "" And oggettoVar = varName Then
                        CalibrationGridHelper.WriteObjectValue(NumObjChiamante, indice, Nothing, "", True, valore, True)
                        Nblocks += 1
                        Exit For
                    End If
                ElseIf tipo = KeyFieldEnum.AsapName Then
                    If asapName <> "" And oggettoAsap = asapName Then
                        CalibrationGridHelper.WriteObjectValue(NumObjChiamante, indice, Nothing, "", True, valore, True)
                        Nblocks += 1
                        Exit For
                    End If
                End If
                oggetto = Nothing
            Next
        Next

        'assi condivisi
        For Each riga As DataRow In XmlValues.Tables("CalibrationSharedAxes").Rows
            Dim factoryName As String = CStr(riga("FactoryName")).Trim
            Dim varName As String = CStr(riga("VarName")).Trim
            Dim asapName As String = ""
            If riga.Table.Columns.Contains("AsapName") Then asapName = CStr(riga("AsapName")).Trim
            Dim arrayIndex As Integer = CInt(riga("ArrayIndex"))
            ' Shared axes and curves need exactly one top row and one data row with the same
            ' ArrayIndex; their semicolon-separated values become the X axis and the cells, with
            ' an empty Y axis. Any other count skips the row without counting it.
            Dim topRows() As DataRow = XmlValues.Tables("CalibrationArrayTopRow").Select("ArrayIndex=" & arrayIndex.ToString)
            Dim dataRows() As DataRow = XmlValues.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & arrayIndex.ToString)
            If topRows.Length = 1 And dataRows.Length = 1 Then
                Dim topValues As String = CStr(topRows(0)("Values"))
                Dim Axis_2X() As String = Split(topValues, ";")
                Dim Axis_2Y(-1) As String
                Dim dataValues As String = CStr(dataRows(0)("Values"))
                Dim Axis_Val() As String = Split(dataValues, ";")
                For indice As Integer = 1 To CalibrationGlobals.Calibrations(NumObjChiamante).num_oggetti
                    Dim oggetto As OggettoDescrittoreClass = CalibrationGlobals.Calibrations(NumObjChiamante).OGGETTI_ARRAY(indice)
                    Dim oggettoFactory As String = oggetto.FactoryName.Trim
                    Dim oggettoVar As String = oggetto.DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1).Trim
                    Dim oggettoAsap As String = oggetto.ASAPName.Trim
                    If tipo = KeyFieldEnum.FactoryName Then
                        If factoryName <> "" And oggettoFactory = factoryName Then
                            ApplyObjectValues(NumObjChiamante, indice, Axis_2X, Axis_2Y, Axis_Val)
                            Nblocks += 1
                            Exit For
                        End If
                    ElseIf tipo = KeyFieldEnum.VarName Then
                        If varName <> "" And oggettoVar = varName Then
                            ApplyObjectValues(NumObjChiamante, indice, Axis_2X, Axis_2Y, Axis_Val)
                            Nblocks += 1
                            Exit For
                        End If
                    ElseIf tipo = KeyFieldEnum.AsapName Then
                        If asapName <> "" And oggettoAsap = asapName Then
                            ApplyObjectValues(NumObjChiamante, indice, Axis_2X, Axis_2Y, Axis_Val)
                            Nblocks += 1
                            Exit For
                        End If
                    End If
                    oggetto = Nothing
                Next
            End If
        Next

        'curve
        For Each riga As DataRow In XmlValues.Tables("CalibrationCurves").Rows
            Dim factoryName As String = CStr(riga("FactoryName")).Trim
            Dim varName As String = CStr(riga("VarName")).Trim
            Dim asapName As String = ""
            If riga.Table.Columns.Contains("AsapName") Then asapName = CStr(riga("AsapName")).Trim
            Dim arrayIndex As Integer = CInt(riga("ArrayIndex"))
            Dim topRows() As DataRow = XmlValues.Tables("CalibrationArrayTopRow").Select("ArrayIndex=" & arrayIndex.ToString)
            Dim dataRows() As DataRow = XmlValues.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & arrayIndex.ToString)
            If topRows.Length = 1 And dataRows.Length = 1 Then
                Dim topValues As String = CStr(topRows(0)("Values"))
                Dim Axis_2X() As String = Split(topValues, ";")
                Dim Axis_2Y(-1) As String
                Dim dataValues As String = CStr(dataRows(0)("Values"))
                Dim Axis_Val() As String = Split(dataValues, ";")
                For indice As Integer = 1 To CalibrationGlobals.Calibrations(NumObjChiamante).num_oggetti
                    Dim oggetto As OggettoDescrittoreClass = CalibrationGlobals.Calibrations(NumObjChiamante).OGGETTI_ARRAY(indice)
                    Dim oggettoFactory As String = oggetto.FactoryName
                    Dim oggettoVar As String = oggetto.DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1)
                    Dim oggettoAsap As String = oggetto.ASAPName.Trim
                    If tipo = KeyFieldEnum.FactoryName Then
                        If factoryName <> "" And oggettoFactory = factoryName Then
                            ApplyObjectValues(NumObjChiamante, indice, Axis_2X, Axis_2Y, Axis_Val)
                            Nblocks += 1
                            Exit For
                        End If
                    ElseIf tipo = KeyFieldEnum.VarName Then
                        If varName <> "" And oggettoVar = varName Then
                            ApplyObjectValues(NumObjChiamante, indice, Axis_2X, Axis_2Y, Axis_Val)
                            Nblocks += 1
                            Exit For
                        End If
                    ElseIf tipo = KeyFieldEnum.AsapName Then
                        If asapName <> "" And oggettoAsap = asapName Then
                            ApplyObjectValues(NumObjChiamante, indice, Axis_2X, Axis_2Y, Axis_Val)
                            Nblocks += 1
                            Exit For
                        End If
                    End If
                    oggetto = Nothing
                Next
            End If
        Next

        'mappe
        For Each riga As DataRow In XmlValues.Tables("CalibrationMaps").Rows
            Dim factoryName As String = CStr(riga("FactoryName")).Trim
            Dim varName As String = CStr(riga("VarName")).Trim
            Dim asapName As String = ""
            If riga.Table.Columns.Contains("AsapName") Then asapName = CStr(riga("AsapName")).Trim
            Dim arrayIndex As Integer = CInt(riga("ArrayIndex"))
            Dim bp1Count As Integer = CInt(riga("BreakPoint1_Count"))
            Dim bp2Count As Integer = CInt(riga("BreakPoint2_Count"))
            Dim topRows() As DataRow = XmlValues.Tables("CalibrationArrayTopRow").Select("ArrayIndex=" & arrayIndex.ToString)
            Dim dataRows() As DataRow = XmlValues.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & arrayIndex.ToString)
            ' Maps need one top row and exactly BreakPoint2_Count data rows. Each data row gives
            ' one Y breakpoint in RowHeader and BreakPoint1_Count cells, copied row after row into
            ' Axis_Val. Example: counts 3 and 2 with rows 1;2;3 and 4;5;6 give Axis_Val
            ' 1,2,3,4,5,6. A row with fewer cells than BreakPoint1_Count makes ConstrainedCopy
            ' throw.
            If topRows.Length = 1 And dataRows.Length = bp2Count Then
                Dim topValues As String = CStr(topRows(0)("Values"))
                Dim Axis_2X() As String = Split(topValues, ";")
                Dim Axis_2Y(-1) As String
                Array.Resize(Axis_2Y, bp2Count)
                Dim Axis_Val(-1) As String
                Array.Resize(Axis_Val, bp1Count * bp2Count)
                Dim posizione As Integer = 0
                Dim r As Integer
                Dim rowValues As String
                For r = 0 To dataRows.Length - 1
                    Axis_2Y(r) = CStr(dataRows(r)("RowHeader"))
                    rowValues = CStr(dataRows(r)("Values"))
                    Array.ConstrainedCopy(Split(rowValues, ";"), 0, Axis_Val, posizione, bp1Count)
                    posizione += bp1Count
                Next
                For indice As Integer = 1 To CalibrationGlobals.Calibrations(NumObjChiamante).num_oggetti
                    Dim oggetto As OggettoDescrittoreClass = CalibrationGlobals.Calibrations(NumObjChiamante).OGGETTI_ARRAY(indice)
                    Dim oggettoFactory As String = oggetto.FactoryName
                    Dim oggettoVar As String = oggetto.DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1)
                    Dim oggettoAsap As String = oggetto.ASAPName.Trim
                    If tipo = KeyFieldEnum.FactoryName Then
                        If factoryName <> "" And oggettoFactory = factoryName Then
                            ApplyObjectValues(NumObjChiamante, indice, Axis_2X, Axis_2Y, Axis_Val)
                            Nblocks += 1
                            Exit For
                        End If
                    ElseIf tipo = KeyFieldEnum.VarName Then
                        If varName <> "" And oggettoVar = varName Then
                            ApplyObjectValues(NumObjChiamante, indice, Axis_2X, Axis_2Y, Axis_Val)
                            Nblocks += 1
                            Exit For
                        End If
                    ElseIf tipo = KeyFieldEnum.AsapName Then
                        If asapName <> "" And oggettoAsap = asapName Then
                            ApplyObjectValues(NumObjChiamante, indice, Axis_2X, Axis_2Y, Axis_Val)
                            Nblocks += 1
                            Exit For
                        End If
                    End If
                    oggetto = Nothing
                Next
            End If
        Next
        Return Nblocks
    End Function

#End Region

#Region "caricamento/creazione calibrazione da file"

    ''' <summary>
    ''' Writes X axis, Y axis and cell text into object CliXY according to its type code. Grid row 0
    ''' holds X breakpoints, column 0 holds Y breakpoints, and cells are 1-based. Missing entries
    ''' are skipped, so short arrays leave later cells unchanged, and type codes not listed write
    ''' nothing.
    ''' </summary>
    Public Sub ApplyObjectValues(ByVal NumObjChiamante As Integer, ByVal CliXY As Integer, ByVal Axis_2X() As String, ByVal Axis_2Y() As String, ByVal Axis_Val() As String) 'carica xY nella tabella (input diretto X or BP3)
        Dim elem As Integer
        Dim RiCo As Integer
        Dim Co As Integer
        Dim aggiornamentoautomatico As Boolean = False
        Dim oggetto As OggettoDescrittoreClass = CalibrationGlobals.Calibrations(NumObjChiamante).OGGETTI_ARRAY(CliXY)

        With oggetto
            Select Case .tipo
                Case 60, 61
                    ' These codes take only values, one per column of a single row of Bp1Count
                    ' cells.
                    ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(1, .Bp1Count, _
                                                    CalibrationGlobals.Calibrations(NumObjChiamante).GridTotRows, CalibrationGlobals.Calibrations(NumObjChiamante).GridTotCols)
                    elem = CalibrationGridHelper.GetDataTypeCode(NumObjChiamante, CliXY, 1, 1)
                    For RiCo = 0 To .Bp1Count - 1
                        If Axis_Val.Length > RiCo Then CalibrationGridHelper.ClampAndWriteValue(NumObjChiamante, CliXY, elem, 1, RiCo + 1, StringModule.ValTollerante_EsaDecSeparatori(Axis_Val(RiCo), False), False)
                    Next
                Case 2, 4, 7, 62, 64, 67, 72, 74
                    ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(1, .Bp1Count, _
                                                    CalibrationGlobals.Calibrations(NumObjChiamante).GridTotRows, CalibrationGlobals.Calibrations(NumObjChiamante).GridTotCols)
                    ' Arrays with shared axes get only values; otherwise the X axis is written
                    ' only when breakpoints are not virtual and RangeCorrectionModeForEquiSpacedBP
                    ' is 0, followed by the values.
                    If .ArrayConAssiCondivisi Then
                        elem = CalibrationGridHelper.GetDataTypeCode(NumObjChiamante, CliXY, 1, 1)
                        For RiCo = 0 To .Bp1Count - 1
                            If Axis_Val.Length > RiCo Then CalibrationGridHelper.ClampAndWriteValue(NumObjChiamante, CliXY, elem, 1, RiCo + 1, StringModule.ValTollerante_EsaDecSeparatori(Axis_Val(RiCo), False), False)
                        Next
                    Else
                        If .BpVirtuali = False Then
                            Select Case .RangeCorrectionModeForEquiSpacedBP
                                Case 0
                                    elem = CalibrationGridHelper.GetDataTypeCode(NumObjChiamante, CliXY, 0, 1)
                                    For RiCo = 0 To .Bp1Count - 1
                                        If Axis_2X.Length > RiCo Then CalibrationGridHelper.ClampAndWriteValue(NumObjChiamante, CliXY, elem, 0, RiCo + 1, StringModule.ValTollerante_EsaDecSeparatori(Axis_2X(RiCo), False), False)
                                    Next
                                Case 1
                                Case 2
                                Case 3
                            End Select
                        End If
                        For RiCo = 0 To .Bp1Count - 1
                            elem = CalibrationGridHelper.GetDataTypeCode(NumObjChiamante, CliXY, 1, 1)
                            If Axis_Val.Length > RiCo Then CalibrationGridHelper.ClampAndWriteValue(NumObjChiamante, CliXY, elem, 1, RiCo + 1, StringModule.ValTollerante_EsaDecSeparatori(Axis_Val(RiCo), False), False)
                        Next
                    End If
                Case 3, 5, 8, 63, 65, 68, 73, 75

                    ' Maps are sized Bp2Count rows by Bp1Count columns. Cells are filled row-major
                    ' from Axis_Val with k = (row - 1) * Bp1Count + (column - 1); with Bp1Count 3,
                    ' cell (2,1) takes Axis_Val(3).
                    ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(.Bp2Count, .Bp1Count, _
                                                    CalibrationGlobals.Calibrations(NumObjChiamante).GridTotRows, CalibrationGlobals.Calibrations(NumObjChiamante).GridTotCols)
                    If .BpVirtuali Then
                        elem = CalibrationGridHelper.GetDataTypeCode(NumObjChiamante, CliXY, 1, 1)
                        Dim k As Integer = -1
                        For RiCo = 1 To .Bp2Count
                            For Co = 1 To .Bp1Count
                                k += 1
                                If Axis_Val.Length > k Then CalibrationGridHelper.ClampAndWriteValue(NumObjChiamante, CliXY, elem, RiCo, Co, StringModule.ValTollerante_EsaDecSeparatori(Axis_Val(k), False), False)
                            Next
                        Next
                    Else
                        ' Axes are written only for non-equispaced maps: ThreeD_type writes both
                        ' axes, otherwise each axis is skipped when axes are shared.
                        If .Equispaziato = False Then
                            If .ThreeD_type = False Then
                                If .ArrayConAssiCondivisi Then
                                Else
                                    elem = CalibrationGridHelper.GetDataTypeCode(NumObjChiamante, CliXY, 0, 1)
                                    For RiCo = 0 To .Bp1Count - 1
                                        If Axis_2X.Length > RiCo Then CalibrationGridHelper.ClampAndWriteValue(NumObjChiamante, CliXY, elem, 0, RiCo + 1, StringModule.ValTollerante_EsaDecSeparatori(Axis_2X(RiCo), False), False)
                                    Next
                                End If
                                If .ArrayConAssiCondivisi Then
                                Else
                                    elem = CalibrationGridHelper.GetDataTypeCode(NumObjChiamante, CliXY, 1, 0)
                                    For RiCo = 0 To .Bp2Count - 1
                                        If Axis_2Y.Length > RiCo Then CalibrationGridHelper.ClampAndWriteValue(NumObjChiamante, CliXY, elem, RiCo + 1, 0, StringModule.ValTollerante_EsaDecSeparatori(Axis_2Y(RiCo), False), False)
                                    Next
                                End If
                            Else
                                'caso tridimensionale
                                For RiCo = 0 To .Bp1Count - 1
                                    elem = CalibrationGridHelper.GetDataTypeCode(NumObjChiamante, CliXY, 0, 1)
                                    If Axis_2X.Length > RiCo Then CalibrationGridHelper.ClampAndWriteValue(NumObjChiamante, CliXY, elem, 0, RiCo + 1, StringModule.ValTollerante_EsaDecSeparatori(Axis_2X(RiCo), False), False)
                                Next
                                For RiCo = 0 To .Bp2Count - 1
                                    elem = CalibrationGridHelper.GetDataTypeCode(NumObjChiamante, CliXY, 1, 0)
                                    If Axis_2Y.Length > RiCo Then CalibrationGridHelper.ClampAndWriteValue(NumObjChiamante, CliXY, elem, RiCo + 1, 0, StringModule.ValTollerante_EsaDecSeparatori(Axis_2Y(RiCo), False), False)
                                Next
                            End If
                        Else
                        End If
                        elem = CalibrationGridHelper.GetDataTypeCode(NumObjChiamante, CliXY, 1, 1)

                        Dim k As Integer = -1
                        For RiCo = 1 To .Bp2Count
                            For Co = 1 To .Bp1Count
                                k += 1
                                If Axis_Val.Length > k Then CalibrationGridHelper.ClampAndWriteValue(NumObjChiamante, CliXY, elem, RiCo, Co, StringModule.ValTollerante_EsaDecSeparatori(Axis_Val(k), False), False)
                            Next
                        Next
                    End If

                Case 6
                Case 66
                Case 69
                Case 70
                Case 71
            End Select
            ' The object is redrawn after every call, including type codes that wrote nothing.
            CalibrationGridHelper.LoadCalibrationObject(MainWindow, NumObjChiamante, CliXY, False)
            If aggiornamentoautomatico Then CalibrationGridHelper.RefreshSelectionWithoutEvents(NumObjChiamante)
            If aggiornamentoautomatico Then CalibrationGridHelper.UpdateToolbarState(NumObjChiamante, CliXY)
        End With
        oggetto = Nothing
    End Sub

#End Region

End Module
End Namespace
