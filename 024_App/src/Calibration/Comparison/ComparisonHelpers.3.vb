' Compares the current calibration with the one whose index is stored in its finestra_confronto
' field, both held in AppState.CalibrationGlobals.Calibrations, and colours an AdvTree of group
' nodes by the result. ColorMatchingNodes walks the tree and ApplyNodeColor gives each group node
' the difference colour or the equal colour, according to CompareGroups. Below equal groups,
' ColorChildNodes spreads the difference colour from any descendant already marked as different,
' and GetGroupColor picks which difference colour to use. The object-level functions pair an
' object with one in the compared calibration (by key or position, by type and start address, or
' by type alone), then compare raw bytes, scaled and formatted values, sample arrays or the
' per-type limiticalcolati entry. A negative finestra_confronto means no comparison, and the three
' Boolean comparison functions then return True, while two of them mark fully read objects through
' GiaLetto.
Imports CalneZa

Namespace Calibration.Comparison
Partial Module ComparisonHelpers

    ''' <summary>
    ''' Each qualifying group node is coloured before its own subtree is visited. So the
    ''' ColorChildNodes pass for a node reads the colours its children held before this walk reaches
    ''' them, and the later recursion then recolours those children through ApplyNodeColor.
    ''' </summary>
    Public Sub ColorMatchingNodes(ByVal calIndex As Integer, ByVal parentNode As DevComponents.AdvTree.Node, ByVal applyStyle As Boolean)

        For Each childNode As DevComponents.AdvTree.Node In parentNode.Nodes
            Dim rowKey As DescriptorReader.DescriptorLookup.GridRowKey = childNode.DataKey
            ' And binds tighter than Or, so this accepts Group nodes always and SubGroup nodes
            ' only while ShowHiddenNodes is set. Both operands are always evaluated.
            If rowKey.Kind = DescriptorReader.DescriptorLookup.NodeKind.Group Or rowKey.Kind = DescriptorReader.DescriptorLookup.NodeKind.SubGroup And App.Calibration.CalibrationGridHelper.ShowHiddenNodes Then
                Dim groupIndex As Integer = rowKey.Index
                ' The row key's Index selects the group in GRUPPI_ARRAY, and that group's NodeTag
                ' is what gets compared. Only when the group itself compares equal (ApplyNodeColor
                ' returns False) are its descendants scanned for differences, starting from
                ' sameValues True.
                If Not ApplyNodeColor(calIndex, AppState.CalibrationGlobals.Calibrations(calIndex).GRUPPI_ARRAY(groupIndex).NodeTag, childNode, applyStyle) Then
                    Dim sameValues As Boolean = True
                    ColorChildNodes(calIndex, childNode, sameValues, applyStyle)
                End If
            End If

            ' Recursion runs for every child, qualifying or not, so groups nested under non-group
            ' nodes are still reached.
            ColorMatchingNodes(calIndex, childNode, applyStyle)

        Next

    End Sub

    ''' <summary>
    ''' Callers pass finestra_confronto, so the choice depends on the compared calibration: when its
    ''' ReferenceCalibrationType is true the reference-specific difference colour is returned. A
    ''' negative index leaves the result at the default Drawing.Color.
    ''' </summary>
    Public Function GetGroupColor(ByVal calIndex As Integer) As Drawing.Color

        If calIndex < 0 Then
        Else
            If AppState.CalibrationGlobals.Calibrations(calIndex).ReferenceCalibrationType Then
                GetGroupColor = ECTConst.COLORE_GRUPPI_DIVERSI_DA_REFERENCE
            Else
                GetGroupColor = ECTConst.COLORE_GRUPPI_DIVERSI
            End If
        End If

    End Function

    ''' <summary>
    ''' CompareGroups decides the outcome for groupTag. The node's visual style (only when
    ''' applyStyle is set) and the BackColor stored in its DataKey row key are both set to either
    ''' the difference colour from GetGroupColor or COLORE_GRUPPI_VALORI. The row-key colour is
    ''' updated even when applyStyle is False, so ColorChildNodes can read it back later.
    ''' </summary>
    Public Function ApplyNodeColor(ByVal calIndex As Integer, ByVal groupTag As Integer, ByVal treeNode As DevComponents.AdvTree.Node, ByVal applyStyle As Boolean) As Boolean 'per ogni valore degli oggetti: true se gli oggetti hanno valori diversi; false se hanno valori uguali
        'setta background e datakey del nodo in base al confronto dei valori
        Dim compareIndex As Integer
        compareIndex = AppState.CalibrationGlobals.Calibrations(calIndex).finestra_confronto

        If Not CompareGroups(calIndex, groupTag) Then
            'valori diversi
            If applyStyle Then
                ' Each assignment is made only when the colour differs, so a node already in the
                ' right state is left untouched.
                If treeNode.Style.BackColor <> GetGroupColor(AppState.CalibrationGlobals.Calibrations(calIndex).finestra_confronto) Then
                    treeNode.Style.BackColor = GetGroupColor(AppState.CalibrationGlobals.Calibrations(calIndex).finestra_confronto)
                End If
            End If
            Dim rowKey As DescriptorReader.DescriptorLookup.GridRowKey
            rowKey = treeNode.DataKey
            ' The modified row key is written back to the node only when its colour changed.
            ' ColorChildNodes decides whether a group differs from this stored BackColor, not from
            ' the style.
            If rowKey.BackColor <> GetGroupColor(AppState.CalibrationGlobals.Calibrations(calIndex).finestra_confronto) Then
                rowKey.BackColor = GetGroupColor(AppState.CalibrationGlobals.Calibrations(calIndex).finestra_confronto)
                treeNode.DataKey = rowKey
            End If
            ApplyNodeColor = True
        Else
            'valori uguali
            If applyStyle Then
                If treeNode.Style.BackColor <> ECTConst.COLORE_GRUPPI_VALORI Then
                    treeNode.Style.BackColor = ECTConst.COLORE_GRUPPI_VALORI
                End If
            End If
            Dim rowKey As DescriptorReader.DescriptorLookup.GridRowKey
            rowKey = treeNode.DataKey
            If rowKey.BackColor <> ECTConst.COLORE_GRUPPI_VALORI Then
                rowKey.BackColor = ECTConst.COLORE_GRUPPI_VALORI
                treeNode.DataKey = rowKey
            End If
            ApplyNodeColor = False
        End If

    End Function

    ''' <summary>
    ''' sameValues is ByRef and shared by the whole recursion and every sibling loop. Once any
    ''' qualifying node's row key holds a colour other than COLORE_GRUPPI_VALORI, the flag stays
    ''' False and descent stops. That node, every later qualifying sibling and each enclosing node
    ''' in the recursion chain then get the difference colour. Example: for children A (equal
    ''' colour), B (other colour) and C, A is descended into, B flips the flag and is recoloured,
    ''' and C is recoloured whatever its colour.
    ''' </summary>
    Public Sub ColorChildNodes(ByVal calIndex As Integer, ByVal parentNode As DevComponents.AdvTree.Node, ByRef sameValues As Boolean, ByVal applyStyle As Boolean)
        Dim groupIndex As Integer

        'sameValues: valori uguali
        For Each childNode As DevComponents.AdvTree.Node In parentNode.Nodes
            Dim rowKey As DescriptorReader.DescriptorLookup.GridRowKey = childNode.DataKey
            If rowKey.Kind = DescriptorReader.DescriptorLookup.NodeKind.Group Or rowKey.Kind = DescriptorReader.DescriptorLookup.NodeKind.SubGroup And App.Calibration.CalibrationGridHelper.ShowHiddenNodes Then
                groupIndex = rowKey.Index
                ' The stored row-key colour is read here; no values are compared again.
                If rowKey.BackColor <> ECTConst.COLORE_GRUPPI_VALORI Then
                    sameValues = False
                End If
                If sameValues Then
                    'ricorsivo finchè non trova valori diversi
                    ColorChildNodes(calIndex, childNode, sameValues, applyStyle)
                End If
                ' Checked after the recursive call, so a difference found anywhere below this
                ' child also colours the child itself.
                If Not sameValues Then
                    'valori diversi, modifico se necessario
                    If applyStyle Then
                        If childNode.Style.BackColor <> GetGroupColor(AppState.CalibrationGlobals.Calibrations(calIndex).finestra_confronto) Then
                            childNode.Style.BackColor = GetGroupColor(AppState.CalibrationGlobals.Calibrations(calIndex).finestra_confronto)
                        End If
                    End If
                    If rowKey.BackColor <> GetGroupColor(AppState.CalibrationGlobals.Calibrations(calIndex).finestra_confronto) Then
                        rowKey.BackColor = GetGroupColor(AppState.CalibrationGlobals.Calibrations(calIndex).finestra_confronto)
                        childNode.DataKey = rowKey
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Objects are paired by key only when CompareMode_Class is 2: memberCompareMode 3 or 4 looks
    ''' up the trimmed FactoryName, and 5 or 6 looks up the trimmed display identifier, each in the
    ''' compared calibration's dictionary. An empty key, an unmatched key or any other mode gives
    ''' -1. Otherwise the same index is reused when the compared calibration has at least that many
    ''' objects: objIndex 7 against 10 objects gives 7, against 5 gives -1.
    ''' </summary>
    Public Function FindMatchingObjectIndex(ByVal calIndex As Integer, ByVal objIndex As Integer) As Integer 'Trova l'oggetto uguale (factory name, identificativo o indice) tra le due calibrazioni e ritorna l'indice dell'oggetto trovato
        Dim compareIndex As Integer = AppState.CalibrationGlobals.Calibrations(calIndex).finestra_confronto

        If compareIndex > -1 Then
            If AppState.CalibrationGlobals.Calibrations(calIndex).CompareMode_Class = 2 Then
                Select Case AppState.CalibrationGlobals.Calibrations(calIndex).memberCompareMode
                    Case 3, 4
                        Dim key As String
                        key = Trim(AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).FactoryName)
                        If key.Length > 0 Then
                            Dim foundIndex As Integer
                            If AppState.CalibrationGlobals.Calibrations(compareIndex).FactoryNameDictionary.TryGetValue(key, foundIndex) Then Return foundIndex
                        End If
                    Case 5, 6
                        Dim key As String
                        ' The identifier is taken at LanguageId + 1, so the key follows the
                        ' current language setting.
                        key = Trim(AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).DisplayIdentifierOggetto(AppState.CalibrationGlobals.LanguageId + 1))
                        If key.Length > 0 Then
                            Dim foundIndex As Integer
                            If AppState.CalibrationGlobals.Calibrations(compareIndex).DisplayIdentifierDictionary.TryGetValue(key, foundIndex) Then Return foundIndex
                        End If
                End Select
                ' Returning here keeps the key-based class mode from falling back to positional
                ' matching.
                Return -1
            End If
            ' The scans in this module run 1 To num_oggetti, so any objIndex up to num_oggetti is
            ' accepted.
            If AppState.CalibrationGlobals.Calibrations(compareIndex).num_oggetti >= objIndex Then Return objIndex
        End If
        Return -1

    End Function

    ''' <summary>
    ''' Pairs the object with the first object in the compared calibration that has the same tipo
    ''' and the same start QByte and QBit, then compares raw bytes. foundIndex returns that partner,
    ''' or -1 if there is none. No partner, a failed read or any differing byte gives False. With no
    ''' comparison window the function returns True and foundIndex stays -1.
    ''' </summary>
    Public Function IsBitwiseMatch(ByVal calIndex As Integer, ByVal objIndex As Integer, ByRef foundIndex As Integer) As Boolean

        Dim byteOffset As Integer
        Dim compareIndex As Integer
        Dim value1 As Byte, value2 As Byte
        Dim result As Boolean = True
        Dim valuesOk As Boolean = True
        Dim candidate As Integer
        Dim lastOffset As Integer
        Dim buffer(3) As Byte
        foundIndex = -1
        compareIndex = AppState.CalibrationGlobals.Calibrations(calIndex).finestra_confronto
        If compareIndex > -1 Then
            'comparison window available

            For candidate = 1 To AppState.CalibrationGlobals.Calibrations(compareIndex).num_oggetti
                If AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).tipo = AppState.CalibrationGlobals.Calibrations(compareIndex).OGGETTI_ARRAY(candidate).tipo _
                    And AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).byte_inizio.QByte = AppState.CalibrationGlobals.Calibrations(compareIndex).OGGETTI_ARRAY(candidate).byte_inizio.QByte And AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).byte_inizio.QBit = AppState.CalibrationGlobals.Calibrations(compareIndex).OGGETTI_ARRAY(candidate).byte_inizio.QBit Then
                    foundIndex = candidate
                    Exit For
                End If
            Next

            If foundIndex = -1 Then
                result = False
            Else
                ' For tipo 9, only the first byte read at the start address is compared. The
                ' buffer is shared, so value1 is taken from it before the compared object's read
                ' overwrites it.
                If AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).tipo = 9 Then
                    If Not App.Calibration.CalibrationGridHelper.ReadObjectBytes(calIndex, AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), buffer, AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).byte_inizio.QByte) Then
                        value1 = 0
                        value2 = 0
                        valuesOk = False
                    Else
                        value1 = buffer(0)
                    End If
                    If Not App.Calibration.CalibrationGridHelper.ReadObjectBytes(compareIndex, AppState.CalibrationGlobals.Calibrations(compareIndex).OGGETTI_ARRAY(foundIndex), buffer, AppState.CalibrationGlobals.Calibrations(compareIndex).OGGETTI_ARRAY(foundIndex).byte_inizio.QByte) Then
                        value1 = 0
                        value2 = 0
                        valuesOk = False
                    Else
                        value2 = buffer(0)
                    End If
                    ' Both values are zeroed on a failed read, so without the valuesOk check a
                    ' failure would look like a match.
                    If value1 <> value2 Or Not valuesOk Then
                        'valori diversi
                        result = False
                    Else
                        'valori uguali
                    End If
                Else
                    ' Each byte of the length is compared at the same offset from both start
                    ' addresses; a length of 3 checks offsets 0, 1 and 2. A zero length skips the
                    ' loop and returns True without setting GiaLetto.
                    lastOffset = AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).lunghezza_in_bytes.QByte - 1
                    'CONTROLLO OGNI BYTE??? SI MA VIENE INDICATO QUELLO CON VALORE DIVERSO
                    For byteOffset = 0 To lastOffset
                        If Not App.Calibration.CalibrationGridHelper.ReadValueFromBytes(calIndex, AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).byte_inizio.QByte + byteOffset, value1) Then
                            'ERROR DEVICE VALUE
                            value1 = 0
                            value2 = 0
                            valuesOk = False
                        End If
                        If Not App.Calibration.CalibrationGridHelper.ReadValueFromBytes(compareIndex, AppState.CalibrationGlobals.Calibrations(compareIndex).OGGETTI_ARRAY(foundIndex).byte_inizio.QByte + byteOffset, value2) Then
                            'ERROR DEVICE VALUE
                            value2 = 0
                            value1 = 0
                            valuesOk = False
                        End If
                        ' The loop exits on the first failed read, so reaching the last offset
                        ' with valuesOk means every read succeeded. GiaLetto is then set even if
                        ' that final byte turns out to differ.
                        If valuesOk Then
                            If byteOffset = lastOffset Then
                                AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).GiaLetto = True
                            End If
                        End If
                        If value1 <> value2 Or Not valuesOk Then
                            'valori diversi
                            result = False
                            Exit For
                        End If
                    Next
                End If
            End If
        Else
            'comparison window NOT available
        End If
        Return result
    End Function

    ''' <summary>
    ''' Pairs the object through FindMatchingObjectIndex and requires equal byte and bit lengths,
    ''' then compares either whole sample arrays or each variable's scaled, formatted value. It
    ''' returns False on no partner, a length mismatch, a failed read or the first difference. When
    ''' either object's tipo is 0, nothing is read and True is returned. With no comparison window
    ''' it returns True without assigning foundIndex.
    ''' </summary>
    Public Function CompareObjectValues(ByVal calIndex As Integer, ByVal objIndex As Integer, ByRef foundIndex As Integer) As Boolean

        Dim result As Boolean
        Dim byteOffset As Integer
        Dim compareIndex As Integer
        Dim valuesOk As Boolean
        Dim lastOffset As Integer
        Dim areaStart1 As Integer
        Dim areaEnd1 As Integer
        Dim areaStart2 As Integer
        Dim areaEnd2 As Integer
        Dim areaStart3 As Integer
        Dim areaEnd3 As Integer
        Dim areaStart4 As Integer
        Dim areaEnd4 As Integer
        Dim rowIndex As Integer

        Dim errorByte1 As Byte, errorByte2 As Byte
        Dim cellIndex As Integer
        Dim varStep As Integer
        ' The sample buffers hold indices 0 to 10000, and the cell loop below reads as many
        ' entries as the object's length in bytes.
        Dim samples1(10000) As Int16
        Dim samples2(10000) As Int16
        Dim value1 As Double
        Dim value2 As Double
        Dim format1 As String
        Dim format2 As String

        Dim rawValue1 As UInt32
        Dim rawValue2 As UInt32
        Dim buffer(3) As Byte

        result = True
        valuesOk = True
        compareIndex = AppState.CalibrationGlobals.Calibrations(calIndex).finestra_confronto
        If compareIndex > -1 Then
            'comparison window available
            Dim compareMode As Integer = AppState.CalibrationGlobals.Calibrations(calIndex).memberCompareMode
            foundIndex = FindMatchingObjectIndex(calIndex, objIndex)
            If foundIndex < 0 Then
                result = False
            ElseIf AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).lunghezza_in_bytes.QByte <> AppState.CalibrationGlobals.Calibrations(compareIndex).OGGETTI_ARRAY(foundIndex).lunghezza_in_bytes.QByte _
                    Or AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).lunghezza_in_bytes.QBit <> AppState.CalibrationGlobals.Calibrations(compareIndex).OGGETTI_ARRAY(foundIndex).lunghezza_in_bytes.QBit Then
                result = False
            ElseIf AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).tipo = 0 Or AppState.CalibrationGlobals.Calibrations(compareIndex).OGGETTI_ARRAY(foundIndex).tipo = 0 Then
            Else
                lastOffset = AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).lunghezza_in_bytes.QByte - 1
                ' AreeDiMemoriaPerXYZ fills four start/end pairs, which the variable loop uses to
                ' pick the riga entry that supplies the scaling and format for each offset.
                AppState.CalibrationGlobals.Calibrations(calIndex).AreeDiMemoriaPerXYZ(AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), areaStart1, areaEnd1, areaStart2, areaEnd2, areaStart3, areaEnd3, areaStart4, areaEnd4)
                ' tipo 9 turns the variable loop into a single pass at offset 0.
                If AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).tipo = 9 Then
                    varStep = 1
                    lastOffset = 0
                Else
                    ' Example: a 6-byte object with BytesSingolaVar 2 is read at offsets 0, 2 and
                    ' 4, and 4 is the last step because 4 + 2 exceeds lastOffset 5.
                    varStep = AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).BytesSingolaVar
                End If
                ' Sample arrays are compared for tipo 6 and for memberCompareMode 3 or 5, whatever
                ' the tipo; every other case is compared variable by variable.
                If AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).tipo = 6 Or compareMode = 3 Or compareMode = 5 Then

                    If Not App.Calibration.CalibrationGridHelper.ReadSampleArray(calIndex, AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), samples1, AppState.CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.Devicename, AppState.CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).lunghezza_in_bytes.QByte, True, AppState.CalibrationGlobals.Calibrations(calIndex).Tabella_array_0based) Then
                        'error device value cannot be ignored
                        errorByte1 = 0
                        errorByte2 = 0
                        valuesOk = False
                    End If
                    If Not App.Calibration.CalibrationGridHelper.ReadSampleArray(compareIndex, AppState.CalibrationGlobals.Calibrations(compareIndex).OGGETTI_ARRAY(foundIndex), samples2, AppState.CalibrationGlobals.Calibrations(compareIndex).BasicCalibrationInfo.Devicename, AppState.CalibrationGlobals.Calibrations(compareIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), AppState.CalibrationGlobals.Calibrations(compareIndex).OGGETTI_ARRAY(foundIndex).lunghezza_in_bytes.QByte, True, AppState.CalibrationGlobals.Calibrations(compareIndex).Tabella_array_0based) Then
                        errorByte1 = 0
                        errorByte2 = 0
                        valuesOk = False
                    End If
                    If Not valuesOk Then
                        'ERROR DEVICE VALUE
                        result = False
                    Else
                        'leggo cella per cella confrontando
                        For cellIndex = 0 To AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).lunghezza_in_bytes.QByte - 1
                            ' Cells are compared as raw Int16 values, with no scaling or
                            ' formatting.
                            If samples1(cellIndex) <> samples2(cellIndex) Then
                                result = False
                                Exit For
                            End If
                        Next
                    End If
                Else
                    'ciclo per ogni singola variabile
                    For byteOffset = 0 To lastOffset Step varStep
                        ' Ranges whose end is not past their start are ignored. Area 3 is tested
                        ' before area 2 and maps to row 2, while area 2 maps to row 3. An offset
                        ' in no range keeps the previous step's rowIndex, which starts at 0.
                        If (areaEnd1 - areaStart1) > 0 And (byteOffset >= areaStart1 And byteOffset <= areaEnd1) Then
                            rowIndex = 1
                        ElseIf (areaEnd3 - areaStart3) > 0 And (byteOffset >= areaStart3 And byteOffset <= areaEnd3) Then
                            rowIndex = 2
                        ElseIf (areaEnd2 - areaStart2) > 0 And (byteOffset >= areaStart2 And byteOffset <= areaEnd2) Then
                            rowIndex = 3
                        ElseIf (areaEnd4 - areaStart4) > 0 And (byteOffset >= areaStart4 And byteOffset <= areaEnd4) Then
                            rowIndex = 4
                        End If

                        format1 = ""
                        format2 = ""
                        ' Both objects are read at the same relative offset, and the row chosen
                        ' from this calibration's areas is used for the compared object too.
                        With AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)
                            format1 = .riga(rowIndex).Format
                            If App.Calibration.CalibrationGridHelper.ReadObjectBytes(calIndex, AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), buffer, .byte_inizio.QByte + byteOffset) Then
                                If .tipo = 9 Then
                                    rawValue1 = buffer(0)
                                    ' tipo 9 scales the first byte using the bit length in QBit.
                                    ' Other types build the raw value from the whole buffer and
                                    ' scale it by BytesSingolaVar.
                                    value1 = .riga(rowIndex).Scaling.bintoing_edit_bit(rawValue1, .lunghezza_in_bytes.QBit, .Signed)
                                Else
                                    rawValue1 = MathModule.CalcolavaloreDaArray(buffer)
                                    value1 = .riga(rowIndex).Scaling.Bintoing_X(rawValue1, .BytesSingolaVar, .Signed)

                                End If
                            Else
                                errorByte1 = 0
                                errorByte2 = 0
                                valuesOk = False
                            End If
                        End With

                        '**********************************
                        With AppState.CalibrationGlobals.Calibrations(compareIndex).OGGETTI_ARRAY(foundIndex)
                            format2 = .riga(rowIndex).Format
                            If App.Calibration.CalibrationGridHelper.ReadObjectBytes(compareIndex, AppState.CalibrationGlobals.Calibrations(compareIndex).OGGETTI_ARRAY(foundIndex), buffer, .byte_inizio.QByte + byteOffset) Then
                                If .tipo = 9 Then
                                    rawValue2 = buffer(0)
                                    value2 = .riga(rowIndex).Scaling.bintoing_edit_bit(rawValue2, .lunghezza_in_bytes.QBit, .Signed)
                                Else
                                    rawValue2 = MathModule.CalcolavaloreDaArray(buffer)
                                    value2 = .riga(rowIndex).Scaling.Bintoing_X(rawValue2, .BytesSingolaVar, .Signed)
                                End If
                            Else
                                errorByte1 = 0
                                errorByte2 = 0
                                valuesOk = False
                            End If
                        End With

                        '*************************************************************
                        If valuesOk Then
                            ' Set only on the last step of the loop with every read so far
                            ' successful; both objects are then marked.
                            If byteOffset + varStep > lastOffset Then
                                AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).GiaLetto = True
                                AppState.CalibrationGlobals.Calibrations(compareIndex).OGGETTI_ARRAY(foundIndex).GiaLetto = True
                            End If
                        End If
                        ' Values are compared as text: each is formatted with its own row's
                        ' Format, passed through TOGLI_ZERI_INIZIALI_E_FINALI and compared
                        ' case-sensitively, so raw values that produce the same string count as
                        ' equal. A failed read also counts as a difference.
                        If StrComp(CalneZa.StringModule.TOGLI_ZERI_INIZIALI_E_FINALI(CalneZa.StringModule.FORMATTA_VALORE(value1, format1)), CalneZa.StringModule.TOGLI_ZERI_INIZIALI_E_FINALI(CalneZa.StringModule.FORMATTA_VALORE(value2, format2)), vbBinaryCompare) <> 0 Or Not valuesOk Then
                            result = False
                            Exit For
                        End If
                    Next
                End If
                '*************************************************************
            End If
        Else
            'comparison window NOT available
        End If
        Return result

    End Function

    ''' <summary>
    ''' With memberCompareMode 0, nothing is searched and the function returns True with foundIndex
    ''' -1. Otherwise the first compared object with the same tipo becomes the partner, and if there
    ''' is none the result is False. The result then compares the limiticalcolati entry for that
    ''' tipo in both calibrations, not any data held on the two objects. With no comparison window
    ''' it returns True and foundIndex stays -1.
    ''' </summary>
    Public Function FindMatchingTypeIndex(ByVal calIndex As Integer, ByVal objIndex As Integer, ByRef foundIndex As Integer) As Boolean

        Dim compareIndex As Integer
        Dim candidate As Integer
        Dim result As Boolean = True

        foundIndex = -1
        compareIndex = AppState.CalibrationGlobals.Calibrations(calIndex).finestra_confronto
        If compareIndex > -1 Then
            'comparison window available

            If AppState.CalibrationGlobals.Calibrations(calIndex).memberCompareMode = 0 Then
                'E' significativa solo la voce dell'indice del commento
            Else
                For candidate = 1 To AppState.CalibrationGlobals.Calibrations(compareIndex).num_oggetti
                    If AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).tipo = AppState.CalibrationGlobals.Calibrations(compareIndex).OGGETTI_ARRAY(candidate).tipo Then
                        'gruppo addr riconosciuto anche uguale: lo salto
                        foundIndex = candidate
                        Exit For
                    End If
                Next

                If foundIndex = -1 Then
                    result = False
                Else
                    Dim objType As Integer
                    objType = AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).tipo
                    If AppState.CalibrationGlobals.Calibrations(calIndex).limiticalcolati(objType) = AppState.CalibrationGlobals.Calibrations(compareIndex).limiticalcolati(objType) Then
                        result = True
                    Else
                        result = False
                    End If
                    'confronto variabili gruppi
                End If
            End If

        End If
        Return result

    End Function

End Module
End Namespace
