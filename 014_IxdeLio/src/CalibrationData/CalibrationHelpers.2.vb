' Parses a calibration descriptor, given as an array of text lines, into the module-level
' GroupDefinitions and CalibrationObjects arrays, and places each object in a byte/bit address
' space. A first pass keeps lines longer than two characters, tags each one as a group header, a
' continuation line or an object line, and pre-sizes the arrays from those counts. A second pass
' walks the tagged lines. Each header is registered through ParseGroupNames. Each object's
' description lines and four descriptor rows, read by EvneZa.LEGGI_RIGA_DESCRITTORE_SU_FILE,
' become one entry whose start, length, element size and limits depend on its tipo. Every object
' takes the group list of the most recent header, paired types share storage through
' ObjectIndexByType, and relative limits are resolved by ComputeRowLimits. A call resets
' GroupCount, CurveCount and those arrays first, so the result of an earlier call is replaced.
Imports CalneZa

Namespace CalibrationData
Partial Module CalibrationHelpers



    ''' <summary>
    ''' Returns True after every line has been consumed and the arrays have been trimmed to
    ''' GroupCount and CurveCount. When ComputeRowLimits rejects a row, the method shows message 172
    ''' and leaves through Exit Function. That returns the function's default value, False, and
    ''' leaves the module arrays partly filled and untrimmed. A Nothing array fails on righe.Length.
    ''' An empty array yields no groups, no objects and True.
    ''' </summary>
    Public Function ParseDescriptorLines(ByVal righe() As String) As Boolean

        ' i numbers the description lines of the object being read, starting at 1. MaxNum counts
        ' the header lines found in the first pass.
        Dim i As Short, MaxNum As Short
        Dim bRet As Boolean
        Dim j, b, t, k, s As Integer
        ' First GroupDefinitions index that is new when the array is grown to MaxNum, so that only
        ' the new entries get a fresh nome array.
        Dim numero_gruppi_totale_import As Integer
        ' Whole bytes carried out of the bit cursor when a bit-sized object pushes QBit to 8 or
        ' more.
        Dim Col As Byte
        Dim Riga As String
        ' conta_group_canm is the CalibrationObjects index being filled and always equals
        ' CurveCount. conta_byte_prec counts the kept non-header lines in the first pass.
        Dim conta_group_canm, conta_byte_prec As Integer
        ' Estimated object count, used only to pre-size CalibrationObjects before the second pass.
        Dim numero_oggetti_previsti As Integer
        Dim temp1 As String
        Dim temp2, temp3 As Integer
        ' Loop variable of the second pass. It is also advanced inside the loop body, once for
        ' each extra line an object consumes.
        Dim nuova_riga As Integer
        ' Number of group entries that ParseGroupNames placed in StructTemp for the current
        ' header, read from index 1.
        Dim MaxGuiObj As Integer
        ' Allocation cursor. QByte is the next free byte and QBit the next free bit inside it.
        ' Each object's byte_inizio is copied from the cursor, and the cursor is then moved past
        ' the object.
        Dim tempByteBitClass As New ByteBitClass
        Dim Result5 As MsgBoxResult
        ' Kept lines with their tag. Label holds the right-trimmed text, and Value is 3 for a
        ' header, 1 for a line starting with a space and 2 for one starting with @ or #.
        Dim ActGuiSort() As DescriptorLine, ActGuiSort_count As Integer
        ' Scratch buffer that ParseGroupNames fills for one header. Its entries are compared by
        ' nome(1) and copied into GroupDefinitions.
        Dim StructTemp() As EvneZa.GRUPPO_TIPO = {}
        ' Byte length computed for the current object. It is added to the cursor and stored in
        ' lunghezza_in_bytes.QByte.
        Dim nwr As Short
        ' Group indices of the most recent header. Index 0 is a placeholder, and real
        ' GroupDefinitions indices follow from 1.
        Dim group_loc() As Integer
        ' IsGroupAlreadyImported marks a parsed group whose nome(1) matched an existing
        ' definition, so that it is referenced rather than added again.
        Dim start_condition_ok As Boolean, IsGroupAlreadyImported As Boolean, group_Index As Integer
        ' Per-group tally of member objects, computed after all lines have been parsed.
        Dim conta_oggetti As Integer
        ' Which of the four descriptor rows (1 to 4) ComputeRowLimits should resolve for the
        ' current object.
        Dim indice_riga As Integer
        Dim nome_oggetto As String

        MaxNum = 0
        numero_oggetti_previsti = 0
        conta_byte_prec = 0
        bRet = False
        ' Discards all module state from any earlier call. Both GroupDefinitions and
        ' CalibrationObjects use 1-based entries, so slot 0 exists but never holds a parsed item.
        ReDim GroupDefinitions(0)
        GroupDefinitions(0).Initialize()
        ReDim CalibrationObjects(0)
        ' Indexed by tipo 0..30. Only types 12 to 30 write their object index here. Any other slot
        ' stays 0, which points at the unused object 0.
        ReDim ObjectIndexByType(30)
        ReDim LimitValues(30)
        ReDim group_loc(0)
        ' The cursor starts at byte 1, bit 0, so the first byte-aligned object starts at QByte 1.
        tempByteBitClass.QByte = 1
        tempByteBitClass.QBit = 0
        ' GroupCount and CurveCount are both 1-based "highest used index" counters, grown as
        ' headers and objects are parsed.
        GroupCount = 0
        CurveCount = 0
        ' One more slot than there are input lines, so that 1-based filling fits even if every
        ' line is kept. For example, 3 lines give indices 0..3.
        ReDim ActGuiSort(righe.Length)
        start_condition_ok = True
        ' First pass. It only classifies and counts lines. start_condition_ok is still True for
        ' every line here.
        For k = 0 To (righe.Length - 1)
            ' Trailing spaces are removed first, so a line needs at least three characters left to
            ' be kept. Leading spaces are kept, because a leading space marks a continuation line.
            Riga = RTrim(righe(k))
            If Len(Riga) > 2 Then

                If start_condition_ok Then
                    ' The counter is incremented before the write, so slot 0 stays unused and kept
                    ' lines occupy 1..ActGuiSort_count.
                    ActGuiSort_count = ActGuiSort_count + 1
                    ActGuiSort(ActGuiSort_count).Label = Riga
                    'verifico se riga è "[GROUP]"
                    If (Len(UCase(Riga)) > (Len("[GROUP]") + 4)) Then
                        ' A line becomes a header only if it is longer than Len("[GROUP]") + 4 =
                        ' 11 characters and contains [GROUP] in any letter case. "[GROUP] Engine"
                        ' (14 characters) qualifies. A bare "[GROUP]" or "[group] AB" (10
                        ' characters) does not, and is counted and parsed as an object line
                        ' instead.
                        If InStr(UCase(Riga), "[GROUP]") > 0 Then
                            ActGuiSort(ActGuiSort_count).Value = 3
                            MaxNum = MaxNum + 1
                        End If
                    End If
                    ' Every kept non-header line counts toward conta_byte_prec. This includes
                    ' continuation lines and descriptor rows, not only the first line of each
                    ' object.
                    If Not (ActGuiSort(ActGuiSort_count).Value = 3) Then
                        'qui conto il totale dei parametri del file importato per redimere correttamente l'array
                        conta_byte_prec = conta_byte_prec + 1
                        ' The tag depends only on the first character. Any other first character
                        ' leaves Value at its default. In the second pass any non-3 Value can
                        ' start an object, and only Value 1 is tested, to detect continuation
                        ' lines.
                        Select Case Left(ActGuiSort(ActGuiSort_count).Label, 1)
                            Case " "
                                ActGuiSort(ActGuiSort_count).Value = 1
                            Case "@", "#"
                                ActGuiSort(ActGuiSort_count).Value = 2
                        End Select
                    End If
                End If
            End If
        Next k
        ' Drops the unused tail, so UBound(ActGuiSort) equals ActGuiSort_count from here on.
        ReDim Preserve ActGuiSort(ActGuiSort_count)

        ' GroupDefinitions has only slot 0 at this point, so it grows whenever at least one header
        ' was seen. Each new slot gets an 11-element nome array (indices 0..10).
        If MaxNum > UBound(GroupDefinitions) Then
            numero_gruppi_totale_import = (UBound(GroupDefinitions) + 1)
            ReDim Preserve GroupDefinitions(MaxNum)
            For j = numero_gruppi_totale_import To MaxNum
                GroupDefinitions(j).nome = New String(10) {}
            Next
        End If
        'qui ridimensiono la matrice per evitare la perdita inutile di porte
        numero_oggetti_previsti = CInt(conta_byte_prec / 5)
        ' An object uses at least five kept lines: one description line plus four descriptor rows.
        ' The estimate is therefore the non-header line count divided by 5, rounded by CInt. For
        ' example, 23 lines give 4.6, which becomes 5 slots, and 22 lines give 4. The loop below
        ' still grows the array if more objects appear.
        If numero_oggetti_previsti > UBound(CalibrationObjects) Then ReDim Preserve CalibrationObjects(numero_oggetti_previsti)

        ' Slot 0 is not touched here. After the fresh ReDim every slot is 0 anyway.
        For j = 1 To UBound(ObjectIndexByType)
            ObjectIndexByType(j) = 0
        Next
        ' ReDim without Preserve replaces each nome array with a new one holding 11 empty entries,
        ' for every slot from 1 up.
        For j = 1 To UBound(GroupDefinitions)
            ReDim GroupDefinitions(j).nome(10)
        Next j
        ' Gives every pre-sized slot, including the unused slot 0, a new object with zero length
        ' and start. The 12/22-style pairing checks below rely on this. When a partner type is
        ' missing, they read object 0 and see a length of 0.
        For b = 0 To UBound(CalibrationObjects)
            CalibrationObjects(b) = New OggettoDescrittoreClass
            CalibrationObjects(b).groupNList = New Integer(0) {}
            CalibrationObjects(b).tipo = 0
            For t = 1 To UBound(CalibrationObjects(b).DescrizioneOggetto)
                CalibrationObjects(b).DescrizioneOggetto(t) = ""
            Next
            CalibrationObjects(b).Unita = ""
            For s = 1 To 4
                CalibrationObjects(b).riga(s).Reset()
            Next
            CalibrationObjects(b).byte_inizio.QByte = 0
            CalibrationObjects(b).byte_inizio.QBit = 0
            CalibrationObjects(b).lunghezza_in_bytes.QByte = 0
            CalibrationObjects(b).lunghezza_in_bytes.QBit = 0
            CalibrationObjects(b).BytesSingolaVar = 1
            CalibrationObjects(b).Signed = False
            CalibrationObjects(b).GiaLetto = False
            CalibrationObjects(b).ThreeD_type = False
            CalibrationObjects(b).tipoBP = 0
            CalibrationObjects(b).tipondim = 0
        Next
        ' Objects that appear before any header get the list {0, 0}. It holds no group index of 1
        ' or more, so the final tally never counts them in a group.
        ReDim group_loc(1)
        group_loc(1) = 0
        ReDim StructTemp(0)
        StructTemp(0).Initialize()

        '******************************************************************************************************************************************
        '******************************************************************************************************************************************
        For nuova_riga = 1 To ActGuiSort_count
            ' Second pass. An object's extra lines are consumed by advancing nuova_riga inside the
            ' body, and Next then moves on to the first line after that object.
            Riga = GetItemOrDefault(ActGuiSort, nuova_riga).Label

            ' The literal """""" is a string of two double-quote characters. Only lines containing
            ' two adjacent quotes are sent to SuperDebugPrint, and parsing is otherwise
            ' unaffected.
            If Riga.Contains("""""") Then CommonModuleAC.SuperDebugPrint(Riga)
            ' Header lines set the group context. Every other line starts a new object, whatever
            ' its tag.
            If (GetItemOrDefault(ActGuiSort, nuova_riga).Value = 3) Then

                ' StructTemp is filled from index 1 to MaxGuiObj, and each entry's nome(1) serves
                ' as its identity below.
                MaxGuiObj = ParseGroupNames(ActGuiSort, nuova_riga, ActGuiSort_count, StructTemp)
                ' A new array is created here, so objects already parsed keep the group list they
                ' were given. Arrays are reference types, so every object parsed after this header
                ' shares this one array instance.
                ReDim group_loc(0)
                For group_Index = 1 To MaxGuiObj
                    IsGroupAlreadyImported = False
                    ' The match is case-insensitive on nome(1) and stops at the first hit. A group
                    ' named again under a later header is therefore referenced by its existing
                    ' index and is not duplicated.
                    For j = 1 To GroupCount
                        If UCase(GroupDefinitions(j).nome(1)) = UCase(StructTemp(group_Index).nome(1)) Then
                            ReDim Preserve group_loc(UBound(group_loc) + 1)
                            group_loc(UBound(group_loc)) = j
                            IsGroupAlreadyImported = True
                            Exit For
                        End If
                    Next

                    If Not IsGroupAlreadyImported Then
                        ' When nome(1) is empty, the first non-empty name among nome(2) to
                        ' nome(10) is promoted into it, so that the group still has an identity.
                        If StructTemp(group_Index).nome(1) = "" Then
                            For b = 2 To 10
                                If Not StructTemp(group_Index).nome(b) = "" Then
                                    StructTemp(group_Index).nome(1) = StructTemp(group_Index).nome(b)
                                    Exit For
                                End If
                            Next
                        End If

                        ' A group with all ten names empty is dropped. It neither increments
                        ' GroupCount nor appears in group_loc.
                        If Not StructTemp(group_Index).nome(1) = "" Then
                            GroupCount = GroupCount + 1
                            ' The pre-sizing from MaxNum usually leaves room already. This branch
                            ' only grows the array when one header yields more new groups than the
                            ' first pass counted headers.
                            If UBound(GroupDefinitions) < GroupCount Then
                                ReDim Preserve GroupDefinitions(GroupCount)
                                GroupDefinitions(GroupCount).nome = New String(10) {}

                            End If
                            ' The new definition is appended at GroupCount, and its index is added
                            ' to the list that the following objects will inherit.
                            GroupDefinitions(GroupCount) = StructTemp(group_Index)
                            ReDim Preserve group_loc(UBound(group_loc) + 1)
                            group_loc(UBound(group_loc)) = GroupCount
                        End If
                    End If
                Next
            Else
                'qui trovo l'oggetto che voglio leggere, per parametri doppi o tripli dovrò incrementare questo valore
                i = 0
                'definisco l'indice dell'oggetto sulla maschera
                CurveCount = CurveCount + 1
                '******************************************************************************************************************************************
                If (UBound(CalibrationObjects) < CurveCount) Then
                    ' Beyond the pre-sized count, the array grows by exactly one slot per object,
                    ' and the new slot gets a freshly constructed instance.
                    ReDim Preserve CalibrationObjects(CurveCount)
                    CalibrationObjects(CurveCount) = New OggettoDescrittoreClass
                End If
                '******************************************************************************************************
                '******************************************************************************************************
                conta_group_canm = CurveCount
                ' The default is one byte per element. Most tipo branches below override it.
                CalibrationObjects(conta_group_canm).BytesSingolaVar = 1
                ' The object stores a reference to group_loc, which it shares with the other
                ' objects parsed under the same header.
                CalibrationObjects(conta_group_canm).groupNList = group_loc
                '******************************************************************************************************
                '******************************************************************************************************
LoopCaricaImport:
                ' Target of the GoTo for continuation lines. i numbers the description lines, so
                ' the first line of an object fills DescrizioneOggetto(1), the next fills (2), and
                ' so on.
                i = i + 1
                'qui elaboro il parametro
                StringModule.EstrapolaStringaFraDelimitatori(1, Riga, " ", " ", temp1, temp2, temp3, False)
                ' Val returns 0 for text that doesn't begin with a number, so such a line gets
                ' tipo 0 and ends in Case Else below. Each continuation line is parsed the same
                ' way and overwrites tipo, so the last description line decides the type.
                CalibrationObjects(conta_group_canm).tipo = Val(temp1)
                ' The object's name is the rest of the line after position temp3, as returned by
                ' the delimiter search, with surrounding spaces trimmed.
                nome_oggetto = Trim(Right(Riga, Len(Riga) - temp3))

                ' A trailing bracketed part is split off as the unit. For example, in "Speed limit
                ' [rpm]" (17 characters) the last "[" is at position 13. Unita becomes Mid(name,
                ' 14, 17 - 13 - 1) = "rpm", and the name becomes "Speed limit".
                If nome_oggetto.EndsWith("]") Then
                    'cerco parentesi quadra di apertura
                    Dim iOpenParenthesis As Integer = InStrRev(nome_oggetto, "[", -1)
                    ' The bracket must not be the first character. Otherwise, for example with
                    ' "[rpm]", there would be no name left. If no "[" exists, InStrRev returns 0
                    ' and the name stays whole.
                    If iOpenParenthesis > 1 And iOpenParenthesis < nome_oggetto.Length Then
                        CalibrationObjects(conta_group_canm).Unita = Mid(nome_oggetto, iOpenParenthesis + 1, nome_oggetto.Length - iOpenParenthesis - 1)
                        nome_oggetto = Left(nome_oggetto, iOpenParenthesis - 1).TrimEnd
                    End If
                End If

                ' Each description line is stored at its own index i, after
                ' DesNormalizzaGeneraleConSpazi has transformed it.
                CalibrationObjects(conta_group_canm).DescrizioneOggetto(i) = StringModule.DesNormalizzaGeneraleConSpazi(nome_oggetto)

                '******************************************************************************************************
                'carico i rimanenti descrittori della linea
                'LINEA2
                nuova_riga = nuova_riga + 1
                Riga = GetItemOrDefault(ActGuiSort, nuova_riga).Label
                ' A line starting with a space continues the description, so control jumps back,
                ' increments i and parses that line the same way.
                If GetItemOrDefault(ActGuiSort, nuova_riga).Value = 1 Then GoTo LoopCaricaImport

                ' The first line that is not a continuation is descriptor row 1. The next three
                ' lines, read unconditionally, become rows 2, 3 and 4. Each object therefore
                ' consumes its description lines plus exactly four lines.
                Riga = GetItemOrDefault(ActGuiSort, nuova_riga).Label
                '******************************************************************************************************
                '******************************************************************************************************
                EvneZa.LEGGI_RIGA_DESCRITTORE_SU_FILE(Riga, 1, CalibrationObjects(conta_group_canm))
                '******************************************************************************************************
                '******************************************************************************************************
                'LINEA3
                nuova_riga = nuova_riga + 1
                Riga = GetItemOrDefault(ActGuiSort, nuova_riga).Label
                ' Row 2 carries the element width or bit count used below, and the Assoluto flag
                ' that decides how limits are taken.
                EvneZa.LEGGI_RIGA_DESCRITTORE_SU_FILE(Riga, 2, CalibrationObjects(conta_group_canm))
                'LINEA4
                nuova_riga = nuova_riga + 1
                Riga = GetItemOrDefault(ActGuiSort, nuova_riga).Label
                ' For table types, row 3's TMP_PRO_DES_ParaDes0 is the first breakpoint count. Its
                ' ParaDes1 and ParaDes2 are used directly as MinEdit and MaxEdit for absolute
                ' limits.
                EvneZa.LEGGI_RIGA_DESCRITTORE_SU_FILE(Riga, 3, CalibrationObjects(conta_group_canm))
                'INIZIO5X5 CARICAMENTO STRUTTURA_DESCRITTORE
                nuova_riga = nuova_riga + 1
                Riga = GetItemOrDefault(ActGuiSort, nuova_riga).Label
                ' Row 4's TMP_PRO_DES_ParaDes0 is the second breakpoint count for the
                ' two-dimensional table types.
                EvneZa.LEGGI_RIGA_DESCRITTORE_SU_FILE(Riga, 4, CalibrationObjects(conta_group_canm))
                '******************************************************************************************************
                '******************************************************************************************************
                start_condition_ok = True
                ' Bit-sized types 9 and 52 may continue inside a partly used byte. Every other
                ' type first rounds the cursor up to a whole byte. For example, byte 5, bit 3
                ' becomes byte 6, bit 0. For all byte-sized branches below, QBit is therefore 0,
                ' and only QByte needs advancing.
                Select Case CalibrationObjects(conta_group_canm).tipo
                    Case 9, 52
                    Case Else
                        If tempByteBitClass.QBit > 0 Then
                            tempByteBitClass.QByte = tempByteBitClass.QByte + 1
                            tempByteBitClass.QBit = 0
                        End If
                End Select

                ' The start is taken from the cursor after alignment. The paired types 12 to 30
                ' may replace it below with their partner's start.
                CalibrationObjects(conta_group_canm).byte_inizio.QByte = tempByteBitClass.QByte
                CalibrationObjects(conta_group_canm).byte_inizio.QBit = tempByteBitClass.QBit
                ' Each branch sets the element size and signedness, resolves limits when the type
                ' has them, stores the length, and advances the cursor by the space the object
                ' occupies.
                Select Case CalibrationObjects(conta_group_canm).tipo
                    Case 50
                        CalibrationObjects(conta_group_canm).BytesSingolaVar = 1
                        CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = CalibrationObjects(conta_group_canm).riga(1).TMP_PRO_DES_ParaDes0
                        ' Type 50 takes its byte length from row 1, but any value below 8 is
                        ' replaced by 32. For example, 5 gives 32 bytes, and 10 stays 10.
                        If CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte < 8 Then CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = 32
                        tempByteBitClass.QByte = tempByteBitClass.QByte + CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte
                        tempByteBitClass.QBit = 0
                        nwr = CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte
                    Case 51
                        CalibrationObjects(conta_group_canm).BytesSingolaVar = 1
                        ' Type 51 uses row 1's length unchanged, with no minimum. These objects
                        ' are also left out of the per-group object counts at the end.
                        CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = CalibrationObjects(conta_group_canm).riga(1).TMP_PRO_DES_ParaDes0
                        tempByteBitClass.QByte = tempByteBitClass.QByte + CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte
                        tempByteBitClass.QBit = 0
                    Case 52
                        CalibrationObjects(conta_group_canm).BytesSingolaVar = 0
                        CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = 0
                        ' Type 52 is a bit field. Its length is stored in QBit with QByte 0, and
                        ' the cursor advances by that many bits.
                        CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QBit = CalibrationObjects(conta_group_canm).riga(1).TMP_PRO_DES_ParaDes0
                        tempByteBitClass.QBit = tempByteBitClass.QBit + CalibrationObjects(conta_group_canm).riga(1).TMP_PRO_DES_ParaDes0
                        If tempByteBitClass.QBit >= 8 Then
                            ' Whole bytes are split off the bit cursor. CByte rounds QBit / 8, and
                            ' the decrement turns that into a floor. For example, QBit 15 gives
                            ' 1.875, which rounds to 2; 16 > 15, so Col becomes 1, and the cursor
                            ' moves 1 byte with QBit left at 7.
                            Col = CByte(tempByteBitClass.QBit / 8)
                            If (Col * 8) > tempByteBitClass.QBit Then Col = Col - 1
                            tempByteBitClass.QByte = tempByteBitClass.QByte + Col
                            tempByteBitClass.QBit = tempByteBitClass.QBit - (Col * 8)
                        End If
                    Case 6
                        CalibrationObjects(conta_group_canm).BytesSingolaVar = 1
                        ' Type 6 takes its byte length directly from row 1.
                        CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = CalibrationObjects(conta_group_canm).riga(1).TMP_PRO_DES_ParaDes0
                        tempByteBitClass.QByte = tempByteBitClass.QByte + CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte
                        tempByteBitClass.QBit = 0
                    Case 1, 10
                        With CalibrationObjects(conta_group_canm)
                            ' Row 2 selects the element width. A value of 4 gives 4 bytes and 1
                            ' gives 1 byte, and any other value, including 0, gives 2 bytes. Row
                            ' 1's ParaDes2 = 1 marks the value as signed.
                            Select Case .riga(2).TMP_PRO_DES_ParaDes0
                                Case 4
                                    .BytesSingolaVar = 4
                                    nwr = 4
                                    If .riga(1).ParaDes2 = 1 Then
                                        .Signed = True
                                    Else
                                        .Signed = False
                                    End If
                                Case 1
                                    .BytesSingolaVar = 1
                                    nwr = 1
                                    If .riga(1).ParaDes2 = 1 Then
                                        .Signed = True
                                    Else
                                        .Signed = False
                                    End If
                                Case Else
                                    .BytesSingolaVar = 2
                                    nwr = 2
                                    If .riga(1).ParaDes2 = 1 Then
                                        .Signed = True
                                    Else
                                        .Signed = False
                                    End If
                            End Select

                            ' Absolute limits come straight from row 3's ParaDes1 and ParaDes2.
                            ' Relative limits point row 2 at the object registered for the type in
                            ' row 2's ParaDes1, and ComputeRowLimits derives the range from it.
                            If .riga(2).Assoluto Then
                                .riga(2).MinEdit = .riga(3).ParaDes1
                                .riga(2).MaxEdit = .riga(3).ParaDes2
                            Else
                                ' ParaDes1 must lie in 0..30, the bounds of ObjectIndexByType. The
                                ' referenced type must have been parsed earlier. Otherwise the
                                ' slot is 0 and the link points at the unused object 0.
                                .riga(2).indice_correlato = ObjectIndexByType(.riga(2).ParaDes1)
                                indice_riga = 2
                                ' Any failure stops the whole parse. Message 172 names the object
                                ' through DescrizioneOggetto(MAXFISSO + 1), and the method returns
                                ' False.
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If
                            ' The length is the element width, so a single value is stored. For
                            ' example, a 4-byte setting moves the cursor from byte 12 to byte 16.
                            CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = nwr
                            tempByteBitClass.QByte = tempByteBitClass.QByte + nwr
                            tempByteBitClass.QBit = 0
                        End With
                    Case 9
                        With CalibrationObjects(conta_group_canm)
                            ' Type 9 is a bit-packed value, and its bit count is taken from row 2
                            ' rather than row 1.
                            .BytesSingolaVar = 0
                            If .riga(1).ParaDes2 = 1 Then
                                .Signed = True
                            Else
                                .Signed = False
                            End If
                            If .riga(2).Assoluto Then
                                .riga(2).MinEdit = .riga(3).ParaDes1
                                .riga(2).MaxEdit = .riga(3).ParaDes2
                            Else
                                .riga(2).indice_correlato = ObjectIndexByType(.riga(2).ParaDes1)
                                indice_riga = 2
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If
                            CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = 0
                            ' The bit count goes into QBit, and the cursor is normalized the same
                            ' way as for type 52.
                            CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QBit = .riga(2).TMP_PRO_DES_ParaDes0
                            tempByteBitClass.QBit = tempByteBitClass.QBit + .riga(2).TMP_PRO_DES_ParaDes0
                            If tempByteBitClass.QBit >= 8 Then
                                Col = CByte(tempByteBitClass.QBit / 8)
                                If (Col * 8) > tempByteBitClass.QBit Then Col = Col - 1
                                tempByteBitClass.QByte = tempByteBitClass.QByte + Col
                                tempByteBitClass.QBit = tempByteBitClass.QBit - (Col * 8)
                            End If
                        End With
                    Case 7
                        With CalibrationObjects(conta_group_canm)
                            .BytesSingolaVar = 1
                            .tipondim = 1
                            .tipoBP = 2
                            .Signed = False
                            ' Type 7 is a one-dimensional table with byte elements, holding a
                            ' breakpoint and a value per point. Row 3 gives n points and the table
                            ' occupies n * 2 bytes, so 16 points take 32 bytes.
                            nwr = CShort(.riga(3).TMP_PRO_DES_ParaDes0 * 2)
                            .Bp1Count = .riga(3).TMP_PRO_DES_ParaDes0
                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = ObjectIndexByType(.riga(2).ParaDes1)
                                'CONTROLLO CHE IL RIFERIMENTO SIA A UN CARATTERE
                                indice_riga = 2
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If

                            ' riduci_i_limiti receives lunghezza_in_bytes before this branch
                            ' assigns the object's own length, so it sees the value the object
                            ' held on entry.
                            .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)
                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = ObjectIndexByType(.riga(3).ParaDes1)
                                indice_riga = 3
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If

                            ' Row 3's limits are resolved and reduced in the same way as row 2's.
                            .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)
                            .lunghezza_in_bytes.QByte = nwr
                            tempByteBitClass.QByte = tempByteBitClass.QByte + nwr
                        End With
                    Case 8
                        With CalibrationObjects(conta_group_canm)
                            'td2d
                            .BytesSingolaVar = 1
                            .tipondim = 2
                            .tipoBP = 2
                            .Signed = False
                            nwr = 0
                            ' Type 8 is a two-dimensional byte table with n1 + n2 breakpoints and
                            ' n1 * n2 values. For example, row 3 = 4 and row 4 = 5 give 9 + 20 =
                            ' 29 bytes.
                            nwr = nwr + (.riga(3).TMP_PRO_DES_ParaDes0 + .riga(4).TMP_PRO_DES_ParaDes0)
                            nwr = nwr + .riga(3).TMP_PRO_DES_ParaDes0 * .riga(4).TMP_PRO_DES_ParaDes0
                            .Bp1Count = .riga(3).TMP_PRO_DES_ParaDes0
                            .Bp2Count = .riga(4).TMP_PRO_DES_ParaDes0
                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = ObjectIndexByType(.riga(2).ParaDes1)
                                'CONTROLLO CHE IL RIFERIMENTO SIA A UN CARATTERE
                                indice_riga = 2
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If
                            ' Rows 2, 3 and 4 are each resolved (when relative) and then reduced,
                            ' one row after another, and a failure on any of them aborts the
                            ' parse.
                            .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)
                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = ObjectIndexByType(.riga(3).ParaDes1)
                                'CONTROLLO CHE IL RIFERIMENTO SIA A UN CARATTERE
                                indice_riga = 3
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If
                            .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)
                            If Not .riga(4).Assoluto Then
                                .riga(4).indice_correlato = ObjectIndexByType(.riga(4).ParaDes1)
                                'CONTROLLO CHE IL RIFERIMENTO SIA A UN CARATTERE
                                indice_riga = 4
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If
                            .riga(4).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)
                            ' Type 8 always stores plain two-axis tables, so the 3-D flag is
                            ' cleared even if an earlier stage set it.
                            .ThreeD_type = False
                            .lunghezza_in_bytes.QByte = nwr
                            tempByteBitClass.QByte = tempByteBitClass.QByte + nwr
                            'prox descrittore
                        End With
                    Case 3
                        With CalibrationObjects(conta_group_canm)
                            'td3d
                            '****************************************
                            .BytesSingolaVar = 1
                            .tipondim = 2
                            .tipoBP = 1
                            .Signed = False
                            ' Row 1's TMP_PRO_DES_ParaDes0 selects the layout of type 3. Layout 1
                            ' marks a 3-D table, unless all four of row 1's ParaDes values are 0.
                            ' In that case the object is demoted to layout 0 and its start is
                            ' pushed one byte further on.
                            If .riga(1).TMP_PRO_DES_ParaDes0 = 1 Then
                                .ThreeD_type = True
                                If .riga(1).ParaDes1 = 0 And .riga(1).ParaDes3 = 0 And .riga(1).ParaDes2 = 0 And .riga(1).ParaDes4 = 0 Then
                                    .riga(1).TMP_PRO_DES_ParaDes0 = 0
                                    ' The skipped byte is added both to the object's start and to
                                    ' the cursor. For example, with n1 = n2 = 8 the object starts
                                    ' one byte later and spans 80 bytes, so the cursor moves 81 in
                                    ' total, the same as layout 1.
                                    CalibrationObjects(conta_group_canm).byte_inizio.QByte = CalibrationObjects(conta_group_canm).byte_inizio.QByte + 1
                                    tempByteBitClass.QByte = tempByteBitClass.QByte + 1
                                    .ThreeD_type = False
                                End If
                            Else
                                .ThreeD_type = False
                            End If
                            ' Layout 0 stores n1 + n2 breakpoints plus n1 * n2 values, and layout
                            ' 1 stores one byte more. Layout 2 stores only the n1 * n2 values and
                            ' is marked equally spaced. For n1 = n2 = 8 that gives 80, 81 or 64
                            ' bytes.
                            Select Case .riga(1).TMP_PRO_DES_ParaDes0
                                Case 0
                                    nwr = 0
                                    nwr = nwr + (.riga(3).TMP_PRO_DES_ParaDes0 + .riga(4).TMP_PRO_DES_ParaDes0)
                                    nwr = nwr + .riga(3).TMP_PRO_DES_ParaDes0 * .riga(4).TMP_PRO_DES_ParaDes0
                                    .Equispaziato = False
                                Case 1
                                    nwr = 0
                                    nwr = nwr + (.riga(3).TMP_PRO_DES_ParaDes0 + .riga(4).TMP_PRO_DES_ParaDes0)
                                    nwr = nwr + .riga(3).TMP_PRO_DES_ParaDes0 * .riga(4).TMP_PRO_DES_ParaDes0
                                    nwr = nwr + 1
                                    .Equispaziato = False
                                Case 2
                                    nwr = .riga(3).TMP_PRO_DES_ParaDes0 * .riga(4).TMP_PRO_DES_ParaDes0
                                    .Equispaziato = True
                            End Select
                            .Bp1Count = .riga(3).TMP_PRO_DES_ParaDes0
                            .Bp2Count = .riga(4).TMP_PRO_DES_ParaDes0
                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = ObjectIndexByType(.riga(2).ParaDes1)
                                'CONTROLLO CHE IL RIFERIMENTO SIA A UN CARATTERE
                                indice_riga = 2
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If
                            .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)
                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = ObjectIndexByType(.riga(3).ParaDes1)
                                'CONTROLLO CHE IL RIFERIMENTO SIA A UN CARATTERE
                                indice_riga = 3
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If
                            .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)
                            If Not .riga(4).Assoluto Then
                                .riga(4).indice_correlato = ObjectIndexByType(.riga(4).ParaDes1)
                                'CONTROLLO CHE IL RIFERIMENTO SIA A UN CARATTERE
                                indice_riga = 4
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If
                            .riga(4).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)
                            ' Row 1's limits are resolved only for a table that remains 3-D.
                            ' Unlike rows 2 to 4, this row is not passed to riduci_i_limiti.
                            If .ThreeD_type Then
                                If Not .riga(1).Assoluto Then
                                    .riga(1).indice_correlato = ObjectIndexByType(.riga(1).ParaDes1)
                                    'CONTROLLO CHE IL RIFERIMENTO SIA A UN CARATTERE
                                    indice_riga = 1
                                    If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                        Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                        Exit Function
                                    End If
                                End If
                            End If
                            .lunghezza_in_bytes.QByte = nwr
                            tempByteBitClass.QByte = tempByteBitClass.QByte + nwr
                        End With
                    Case 2
                        With CalibrationObjects(conta_group_canm)
                            'assex
                            '*************************************************
                            .BytesSingolaVar = 1
                            .tipondim = 1
                            .tipoBP = 1
                            .Signed = False
                            ' Row 1's ParaDes1 selects the layout of type 2. Mode 0 stores a
                            ' breakpoint and a value per point, giving n * 2 bytes. Modes 1, 2 and
                            ' 3 are equally spaced and store values only, giving n bytes. For n =
                            ' 10 that is 20 or 10 bytes.
                            Select Case .riga(1).ParaDes1
                                Case 0
                                    nwr = CShort(.riga(3).TMP_PRO_DES_ParaDes0 * 2)
                                Case 1
                                    .Equispaziato = True
                                    nwr = CShort(.riga(3).TMP_PRO_DES_ParaDes0)
                                Case 2
                                    .Equispaziato = True
                                    nwr = CShort(.riga(3).TMP_PRO_DES_ParaDes0)
                                Case 3
                                    .Equispaziato = True
                                    nwr = CShort(.riga(3).TMP_PRO_DES_ParaDes0)
                                Case Else
                                    'errore
                            End Select

                            .Bp1Count = .riga(3).TMP_PRO_DES_ParaDes0

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = ObjectIndexByType(.riga(2).ParaDes1)
                                'CONTROLLO CHE IL RIFERIMENTO SIA A UN CARATTERE
                                indice_riga = 2
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If
                            .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)
                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = ObjectIndexByType(.riga(3).ParaDes1)
                                'CONTROLLO CHE IL RIFERIMENTO SIA A UN CARATTERE
                                indice_riga = 3
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If
                            .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)
                            .lunghezza_in_bytes.QByte = nwr
                            tempByteBitClass.QByte = tempByteBitClass.QByte + nwr
                        End With
                    Case 4
                        With CalibrationObjects(conta_group_canm)
                            '**********************************************************************************************
                            .tipondim = 1
                            .tipoBP = 1
                            ' Type 4 is a one-dimensional table like type 7, but each element is 2
                            ' bytes wide. The limit reductions below therefore use a width of 2.
                            .BytesSingolaVar = 2
                            .Signed = False
                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = ObjectIndexByType(.riga(2).ParaDes1)
                                'CONTROLLO CHE IL RIFERIMENTO SIA A UN CARATTERE
                                indice_riga = 2
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If
                            .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)
                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = ObjectIndexByType(.riga(3).ParaDes1)
                                'CONTROLLO CHE IL RIFERIMENTO SIA A UN CARATTERE
                                indice_riga = 3
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If
                            .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)
                            ' Both breakpoints and values are 2 bytes wide: n * 2 * 2. For
                            ' example, 6 points take 24 bytes.
                            nwr = CShort(.riga(3).TMP_PRO_DES_ParaDes0 * 2 * 2)
                            .Bp1Count = .riga(3).TMP_PRO_DES_ParaDes0
                            .lunghezza_in_bytes.QByte = nwr
                            tempByteBitClass.QByte = tempByteBitClass.QByte + nwr
                        End With
                    Case 5
                        'Asse2
                        '******************************************************
                        With CalibrationObjects(conta_group_canm)
                            .tipondim = 2
                            .tipoBP = 1
                            .BytesSingolaVar = 2
                            .Signed = False
                            nwr = 0
                            ' Type 5 is a two-dimensional table with 2-byte elements: (n1 + n2) *
                            ' 2 breakpoint bytes plus n1 * n2 * 2 value bytes. For example, row 3
                            ' = 4 and row 4 = 5 give 18 + 40 = 58 bytes.
                            nwr = nwr + (.riga(3).TMP_PRO_DES_ParaDes0 + .riga(4).TMP_PRO_DES_ParaDes0) * 2
                            nwr = nwr + (.riga(3).TMP_PRO_DES_ParaDes0 * .riga(4).TMP_PRO_DES_ParaDes0 * 2)
                            .Bp1Count = .riga(3).TMP_PRO_DES_ParaDes0
                            .Bp2Count = .riga(4).TMP_PRO_DES_ParaDes0
                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = ObjectIndexByType(.riga(2).ParaDes1)
                                'CONTROLLO CHE IL RIFERIMENTO SIA A UN CARATTERE
                                indice_riga = 2
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If
                            .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)
                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = ObjectIndexByType(.riga(3).ParaDes1)
                                'CONTROLLO CHE IL RIFERIMENTO SIA A UN CARATTERE
                                indice_riga = 3
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If
                            .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)
                            If Not .riga(4).Assoluto Then
                                .riga(4).indice_correlato = ObjectIndexByType(.riga(4).ParaDes1)
                                'CONTROLLO CHE IL RIFERIMENTO SIA A UN CARATTERE
                                indice_riga = 4
                                If Not ComputeRowLimits(conta_group_canm, indice_riga) Then
                                    Result5 = IdGenerator.ShowLanguageMessage(MessageCaptions.ExportMessages.ErrorTitle, MessageCaptions.ExportMessages.ErrorSection, Constants.ExportOptions.MessageKind, MsgBoxStyle.OkOnly, 172, New String() {CalibrationObjects(conta_group_canm).DescrizioneOggetto(Constants.ExportOptions.MAXFISSO + 1)})
                                    Exit Function
                                End If
                            End If
                            .riga(4).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)
                            .ThreeD_type = False
                            .lunghezza_in_bytes.QByte = nwr
                            tempByteBitClass.QByte = tempByteBitClass.QByte + nwr
                            'prox descrittore
                        End With
                    Case 12
                        CalibrationObjects(conta_group_canm).BytesSingolaVar = 2
                        ' Types 12 and 22 form a pair. Each registers itself in ObjectIndexByType
                        ' so that its partner, and relative-limit lookups, can find it. Their
                        ' limits are always taken absolutely from row 3.
                        ObjectIndexByType(CalibrationObjects(conta_group_canm).tipo) = conta_group_canm
                        CalibrationObjects(conta_group_canm).riga(3).MinEdit = CalibrationObjects(conta_group_canm).riga(3).ParaDes1
                        CalibrationObjects(conta_group_canm).riga(3).MaxEdit = CalibrationObjects(conta_group_canm).riga(3).ParaDes2
                        ' If the partner has already been laid out with a non-zero length, this
                        ' object takes the partner's start and length, and the cursor does not
                        ' move, so both occupy the same bytes. Otherwise it gets 4 fresh bytes at
                        ' the cursor.
                        If CalibrationObjects(ObjectIndexByType(22)).lunghezza_in_bytes.QByte > 0 Then
                            CalibrationObjects(conta_group_canm).byte_inizio.QByte = CalibrationObjects(ObjectIndexByType(22)).byte_inizio.QByte
                            CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = CalibrationObjects(ObjectIndexByType(22)).lunghezza_in_bytes.QByte

                        Else
                            CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = 4
                            nwr = 4
                            tempByteBitClass.QByte = tempByteBitClass.QByte + nwr
                        End If
                    Case 22
                        ' This is the mirror of type 12. Whichever of the two appears first
                        ' allocates the 4 bytes, and the later one reuses them.
                        CalibrationObjects(conta_group_canm).BytesSingolaVar = 2
                        ObjectIndexByType(CalibrationObjects(conta_group_canm).tipo) = conta_group_canm
                        CalibrationObjects(conta_group_canm).riga(3).MinEdit = CalibrationObjects(conta_group_canm).riga(3).ParaDes1
                        CalibrationObjects(conta_group_canm).riga(3).MaxEdit = CalibrationObjects(conta_group_canm).riga(3).ParaDes2
                        If CalibrationObjects(ObjectIndexByType(12)).lunghezza_in_bytes.QByte > 0 Then
                            CalibrationObjects(conta_group_canm).byte_inizio.QByte = CalibrationObjects(ObjectIndexByType(12)).byte_inizio.QByte
                            CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = CalibrationObjects(ObjectIndexByType(12)).lunghezza_in_bytes.QByte
                        Else
                            CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = 4
                            nwr = 4
                            tempByteBitClass.QByte = tempByteBitClass.QByte + nwr
                        End If
                    Case 13
                        ' For types 13 and 23, row 1's ParaDes2 = 0 selects 2-byte elements and 4
                        ' bytes of storage, and any other value selects 1-byte elements and 2
                        ' bytes. Storage is shared with partner 23 in the same way as for 12/22.
                        If CalibrationObjects(conta_group_canm).riga(1).ParaDes2 = 0 Then
                            CalibrationObjects(conta_group_canm).BytesSingolaVar = 2
                            nwr = 4
                        Else
                            CalibrationObjects(conta_group_canm).BytesSingolaVar = 1
                            nwr = 2
                        End If

                        ObjectIndexByType(CalibrationObjects(conta_group_canm).tipo) = conta_group_canm
                        CalibrationObjects(conta_group_canm).riga(3).MinEdit = CalibrationObjects(conta_group_canm).riga(3).ParaDes1
                        CalibrationObjects(conta_group_canm).riga(3).MaxEdit = CalibrationObjects(conta_group_canm).riga(3).ParaDes2
                        If CalibrationObjects(ObjectIndexByType(23)).lunghezza_in_bytes.QByte > 0 Then
                            CalibrationObjects(conta_group_canm).byte_inizio.QByte = CalibrationObjects(ObjectIndexByType(23)).byte_inizio.QByte
                            CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = CalibrationObjects(ObjectIndexByType(23)).lunghezza_in_bytes.QByte
                        Else
                            CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = nwr
                            tempByteBitClass.QByte = tempByteBitClass.QByte + nwr
                        End If
                    Case 23
                        ' This is the mirror of type 13. The width test is repeated here, but when
                        ' partner 13 exists its start and length replace the value just computed.
                        If CalibrationObjects(conta_group_canm).riga(1).ParaDes2 = 0 Then
                            CalibrationObjects(conta_group_canm).BytesSingolaVar = 2
                            nwr = 4
                        Else
                            CalibrationObjects(conta_group_canm).BytesSingolaVar = 1
                            nwr = 2
                        End If

                        ObjectIndexByType(CalibrationObjects(conta_group_canm).tipo) = conta_group_canm
                        CalibrationObjects(conta_group_canm).riga(3).MinEdit = CalibrationObjects(conta_group_canm).riga(3).ParaDes1
                        CalibrationObjects(conta_group_canm).riga(3).MaxEdit = CalibrationObjects(conta_group_canm).riga(3).ParaDes2
                        If CalibrationObjects(ObjectIndexByType(13)).lunghezza_in_bytes.QByte > 0 Then
                            CalibrationObjects(conta_group_canm).byte_inizio.QByte = CalibrationObjects(ObjectIndexByType(13)).byte_inizio.QByte
                            CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = CalibrationObjects(ObjectIndexByType(13)).lunghezza_in_bytes.QByte
                        Else
                            CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = nwr
                            tempByteBitClass.QByte = tempByteBitClass.QByte + nwr
                        End If
                    ' Types 14 to 20 pair with tipo + 10 (24 to 30). For example, a type 14 object
                    ' at byte 40 takes bytes 40 to 43 and leaves the cursor at 44. A later type 24
                    ' object finds it and reuses byte 40 and length 4.
                    Case 14, 15, 16, 17, 18, 19, 20
                        CalibrationObjects(conta_group_canm).BytesSingolaVar = 2
                        nwr = 4
                        ObjectIndexByType(CalibrationObjects(conta_group_canm).tipo) = conta_group_canm
                        CalibrationObjects(conta_group_canm).riga(3).MinEdit = CalibrationObjects(conta_group_canm).riga(3).ParaDes1
                        CalibrationObjects(conta_group_canm).riga(3).MaxEdit = CalibrationObjects(conta_group_canm).riga(3).ParaDes2
                        If CalibrationObjects(ObjectIndexByType(CalibrationObjects(conta_group_canm).tipo + 10)).lunghezza_in_bytes.QByte > 0 Then
                            CalibrationObjects(conta_group_canm).byte_inizio.QByte = CalibrationObjects(ObjectIndexByType(CalibrationObjects(conta_group_canm).tipo + 10)).byte_inizio.QByte
                            CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = CalibrationObjects(ObjectIndexByType(CalibrationObjects(conta_group_canm).tipo + 10)).lunghezza_in_bytes.QByte

                        Else
                            CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = nwr
                            tempByteBitClass.QByte = tempByteBitClass.QByte + nwr
                        End If
                    ' Types 24 to 30 look up their partner at tipo - 10. The lookup stays inside
                    ' the 0..30 bounds of ObjectIndexByType.
                    Case 24, 25, 26, 27, 28, 29, 30
                        CalibrationObjects(conta_group_canm).BytesSingolaVar = 2
                        nwr = 4

                        ObjectIndexByType(CalibrationObjects(conta_group_canm).tipo) = conta_group_canm
                        CalibrationObjects(conta_group_canm).riga(3).MinEdit = CalibrationObjects(conta_group_canm).riga(3).ParaDes1
                        CalibrationObjects(conta_group_canm).riga(3).MaxEdit = CalibrationObjects(conta_group_canm).riga(3).ParaDes2
                        If CalibrationObjects(ObjectIndexByType(CalibrationObjects(conta_group_canm).tipo - 10)).lunghezza_in_bytes.QByte > 0 Then
                            CalibrationObjects(conta_group_canm).byte_inizio.QByte = CalibrationObjects(ObjectIndexByType(CalibrationObjects(conta_group_canm).tipo - 10)).byte_inizio.QByte
                            CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = CalibrationObjects(ObjectIndexByType(CalibrationObjects(conta_group_canm).tipo - 10)).lunghezza_in_bytes.QByte

                        Else
                            CalibrationObjects(conta_group_canm).lunghezza_in_bytes.QByte = nwr
                            tempByteBitClass.QByte = tempByteBitClass.QByte + nwr
                        End If

                    ' Any other tipo, including 0 from a non-numeric token, gets no length. The
                    ' object keeps the aligned cursor as its start, and the cursor does not move
                    ' past it.
                    Case Else
                        start_condition_ok = False
                End Select
            End If
        Next nuova_riga
        ' Counts, for each group, the objects whose shared groupNList the helper reports as
        ' containing that group's index. An object listed under several headers' groups counts
        ' once in each.
        For b = 1 To GroupCount
            conta_oggetti = 0
            For j = 1 To CurveCount
                If ArrayModule.GroupArrayINTContieneCommon(CalibrationObjects(j).groupNList, b) Then
                    ' Type 51 objects still belong to their groups, but numero_oggetti leaves them
                    ' out.
                    If Not CalibrationObjects(j).tipo = 51 Then
                        conta_oggetti = conta_oggetti + 1
                    End If
                End If
            Next
            GroupDefinitions(b).numero_oggetti = CShort(conta_oggetti)
        Next

        ' The trim happens only at the end. Pre-sized slots beyond CurveCount, and group slots
        ' from headers that were dropped or matched existing groups, are discarded here.
        ReDim Preserve CalibrationObjects(CurveCount)
        ReDim Preserve GroupDefinitions(GroupCount)
        ' This point is reached only when no ComputeRowLimits call failed. Every early exit
        ' returns False instead.
        bRet = True
        Return bRet
    End Function ' qui esce dalla procedura


End Module
End Namespace
