' Imports a CDFX calibration file into the calibration currently held by the class. It resolves a
' descriptor, reads it through Leggi_descrittore_dtb, then walks the MSRSW XML tree and writes
' each recognised instance's values and axis points into Tabella_array_0based and its history into
' historys. Instance names are matched against OGGETTI_ARRAY by one chosen key field, while match
' counts for all three key fields are gathered on the side. When another key field would match
' more names, the user may switch key, and the import restarts from the prova label with its
' counters reset. The descriptor name, byte buffer and history array are instance fields shared
' with the rest of the partial class.
Imports System.Xml
Imports GallaNor
Imports CalneZa


Partial Public Class Calibration

    ''' <summary>
    ''' Returns False on a missing or rejected descriptor, an unreadable file, a cancelled system
    ''' choice or a declined key-field switch, and True otherwise, even when some names went
    ''' unmatched. The five ByRef counters report how many SW-INSTANCE names the file holds, how
    ''' many were found under the chosen key, and how many each of FactoryName, DisplayName and
    ''' ASAPName would find.
    ''' </summary>
    Public Function ReadCdfx(on_Line_mode As Boolean, silent_mode As Boolean, ByVal parentform As System.Windows.Forms.Form, ByVal tuttiString As String, ByVal finestra As Integer, ByVal db As DataSet, ByVal filename As String, ByVal reset As Boolean, ByVal CDFXKeyFiled As KeyFieldEnum, ByRef variablecount As Integer, ByRef variablecount_InCDFXFile As Integer, ByRef variablecount_FactoryName As Integer, ByRef variablecount_DisplayName As Integer, ByRef variablecount_ASAPName As Integer) As Boolean
        'scansione file cdfx.
prova:
        ' Counters are zeroed after the prova label, so a restart with a different key field
        ' recounts from scratch instead of adding to the earlier pass.
        variablecount_InCDFXFile = 0
        variablecount_FactoryName = 0
        variablecount_DisplayName = 0
        variablecount_ASAPName = 0
        variablecount = 0
        ' nome_descrittore is a field, so once a descriptor is chosen, later calls and restarts
        ' skip this prompt. With no descriptor in the selected category, message 260 is shown and
        ' the name stays empty, so the check below returns False. With exactly one descriptor, it
        ' is taken without asking.
        If nome_descrittore = "" Then
            Dim descriptornames As New List(Of String)
            Call GetDescriptorListOfTheSelectedCategory(db, CByte(Me.SelectedCategoryIndex), descriptornames)
            If descriptornames.Count = 0 Then
                Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 260, New String() {""})
            ElseIf descriptornames.Count = 1 Then
                nome_descrittore = descriptornames(0)
            Else
                ' If PickDescriptor yields an empty string, the check below stops the import.
                nome_descrittore = Me.PickDescriptor(parentform, descriptornames)
            End If
            If nome_descrittore = "" Then
                Return False
            End If
        End If
        Dim rows() As DataRow
        ' The descriptor ID is looked up in its DesNormalizzaNomeC form, the same form passed to
        ' Leggi_descrittore_dtb. If no CalibrationTypes row matches, datirilettihex keeps its
        ' default False and the import ends before the file is opened.
        rows = db.Tables("CalibrationTypes").Select("ID = '" & DesNormalizzaNomeC(nome_descrittore) & "'")
        Dim Address As String
        Dim datirilettihex As Boolean
        If rows.Length > 0 Then
            Address = rows(0)("Address")
            datirilettihex = Leggi_descrittore_dtb(on_Line_mode, silent_mode, parentform, tuttiString, db, DesNormalizzaNomeC(nome_descrittore), finestra, False)
        End If
        If Not datirilettihex Then Return False


        Dim indice As Integer
        ' With reset, the byte image is recreated at the descriptor's size and the history array
        ' becomes 1000 fresh entries. Without it, values from the file are written over what the
        ' buffer and histories already hold, so elements absent from the file keep their earlier
        ' contents.
        If reset Then
            Erase Tabella_array_0based
            ReDim Tabella_array_0based(0 To BasicCalibrationInfo.num_bytes_descrittore - 1)
            ReDim Preserve historys(0 To 1000 - 1)
            For indice = 0 To historys.Length - 1
                historys(indice) = New calibrationHistoryClass
            Next
        End If

        Dim XmlDoc As New XmlDocument
        ' Clearing XmlResolver stops the loader from resolving external DTDs or entities
        ' referenced by the file. Any load or parse exception is swallowed and reported only as a
        ' False result.
        XmlDoc.XmlResolver = Nothing

        Try
            XmlDoc.Load(filename)
        Catch ex As Exception
            Return False
        End Try
        ' Only a root element named MSRSW is visited. A file with any other root matches nothing,
        ' leaves variablecount_InCDFXFile at 0 and still returns True.
        Dim allNodes As XmlNodeList = XmlDoc.DocumentElement.SelectNodes("/MSRSW")
        For Each node As XmlNode In allNodes
            For Each Level1Child As XmlNode In node.ChildNodes
                Dim nomeLevel1Child As String = Level1Child.Name
                Select Case nomeLevel1Child
                    ' SHORT-NAME and CATEGORY at this level are passed over; only SW-SYSTEMS is
                    ' processed.
                    Case "SHORT-NAME"
                    Case "CATEGORY"
                    Case "SW-SYSTEMS"
                        ' i selects which SW-SYSTEM child is imported. It defaults to 0, so a file
                        ' with a single system is read without prompting.
                        Dim i As Integer = 0
                        If Level1Child.ChildNodes.Count > 1 Then
                            ' When several systems exist, the user picks one from a single-select
                            ' list whose Index column holds the child position and whose System
                            ' column holds its SHORT-NAME.
                            Dim frm_1 As New FrmListaStringhePlain
                            CalneZa.EvneZa.Carico_lingua_form(TextDataSet, _languageCode, frm_1, "frmListaStringhePlain", False)
                            frm_1.SearchVisible = False
                            frm_1.My_MultiSelectFlag = False
                            frm_1.My_RecordsCount = 0
                            frm_1.My_Record = Nothing
                            frm_1.My_List = New DataTable
                            frm_1.My_Rowfilter = ""
                            frm_1.My_List.Columns.Add(AggiungiCampo("Index", 3, Nothing))
                            frm_1.My_List.Columns.Add(AggiungiCampo("System", 10, Nothing))
                            frm_1.My_List.Columns(0).Caption = ""
                            frm_1.My_List.Columns(1).Caption = "System"

                            'System options
                            frm_1.Text = CalneZa.EvneZa.GetMenuItem(TextDataSet, "frmWinEditor", _languageCode, "CDFXSYSTEMOPTIONS", "", Nothing, False)

                            For indice = 0 To Level1Child.ChildNodes.Count - 1
                                For Each Level2Child As XmlNode In Level1Child.ChildNodes.Item(indice).ChildNodes
                                    Dim nomeLevel2Child As String = Level2Child.Name
                                    Select Case nomeLevel2Child
                                        Case "SHORT-NAME"
                                            Dim riga As DataRow
                                            riga = frm_1.My_List.NewRow
                                            riga("Index") = indice
                                            riga("System") = Level2Child.InnerText
                                            frm_1.My_List.Rows.Add(riga)
                                            ' Exit For stops at the first SHORT-NAME of a system,
                                            ' so each system adds at most one row. A system
                                            ' without a SHORT-NAME gets no row and cannot be
                                            ' chosen.
                                            Exit For
                                    End Select
                                Next
                            Next

                            ' Only the System column is named for display here; the Index value is
                            ' still read back from the selected record.
                            ReDim frm_1.My_ColumnNamesToShowInTheVariableList(0, 1)
                            frm_1.My_ColumnNamesToShowInTheVariableList(0, 0) = "System"
                            frm_1.My_ColumnNamesToShowInTheVariableList(0, 1) = "System"

                            frm_1.CaricaValori()
                            Dim dummyboolean As Boolean
                            ' IsPickerShowing is set for the duration of the modal dialog and then
                            ' restored to its prior value rather than cleared, so a flag already
                            ' set further up is kept.
                            dummyboolean = Me.IsPickerShowing
                            Me.IsPickerShowing = True
                            frm_1.ShowDialog(parentform)
                            Me.IsPickerShowing = dummyboolean
                            ' A dialog closed without a selection leaves My_Record as the Nothing
                            ' set above, and the import is aborted.
                            If frm_1.My_Record Is Nothing Then
                                frm_1.Dispose()
                                Return False
                            End If

                            ' Example: selecting the row whose Index is 2 makes the loop below
                            ' walk Level1Child.ChildNodes(2).
                            i = Val(frm_1.My_Record(0).Item("Index"))
                            frm_1.Dispose()

                        End If

                        For Each Level2Child As XmlNode In Level1Child.ChildNodes(i).ChildNodes
                            Dim nomeLevel2Child As String = Level2Child.Name
                            Select Case nomeLevel2Child
                                Case "SHORT-NAME"
                                Case "SW-INSTANCE-SPEC"
                                    For Each Level3Child As XmlNode In Level2Child.ChildNodes
                                        Select Case Level3Child.Name
                                            Case "SW-INSTANCE-TREE"
                                                For Each Level4Child As XmlNode In Level3Child.ChildNodes
                                                    Dim nomeLevel4Child As String = Level4Child.Name
                                                    Select Case nomeLevel4Child
                                                        Case "SHORT-NAME"
                                                        Case "CATEGORY"
                                                        Case "SW-INSTANCE-TREE-ORIGIN"
                                                            For Each Level5Child As XmlNode In Level4Child.ChildNodes
                                                                Dim nomeLevel5child As String = Level5Child.Name
                                                                Select Case nomeLevel5child
                                                                    Case "SYMBOLIC-FILE"
                                                                    Case "DATA-FILE"
                                                                End Select
                                                            Next
                                                        ' Each SW-INSTANCE is one calibration element. Its
                                                        ' children are handled in document order, so
                                                        ' SHORT-NAME must come before the value, axis and
                                                        ' history containers for them to be attached to the
                                                        ' matched element.
                                                        Case "SW-INSTANCE"

                                                            ' These locals start over for every SW-INSTANCE.
                                                            ' valueindex_in_our_databse stays 0 when the name
                                                            ' finds no match, and the value and axis branches
                                                            ' below treat 0 as having no target.
                                                            Dim variablename_in_cdfx_file As String = ""
                                                            Dim variablenameindex_in_our_database As Integer = 0
                                                            Dim valueindex_in_our_databse As Integer = 0
                                                            Dim tableByteOffset As Integer = 0
                                                            For Each L6 As XmlNode In Level4Child.ChildNodes
                                                                Dim item As String = L6.Name
                                                                Select Case item
                                                                    Case "SHORT-NAME"
                                                                        ' Each SHORT-NAME counts toward
                                                                        ' variablecount_InCDFXFile whether or not it is
                                                                        ' found. The search starts at OGGETTI_ARRAY index 1,
                                                                        ' so slot 0 is never matched, and the first element
                                                                        ' whose trimmed key equals the trimmed name wins.
                                                                        variablename_in_cdfx_file = L6.InnerText.Trim()
                                                                        variablecount_InCDFXFile += 1
                                                                        For variablenameindex_in_our_database = 1 To UBound(Me.OGGETTI_ARRAY)
                                                                            Select Case CDFXKeyFiled
                                                                                Case KeyFieldEnum.FactoryName
                                                                                    If CType(Me.OGGETTI_ARRAY(variablenameindex_in_our_database), OggettoDescrittoreClass).FactoryName.Trim() = variablename_in_cdfx_file Then
                                                                                        valueindex_in_our_databse = variablenameindex_in_our_database
                                                                                        variablecount += 1
                                                                                        Exit For
                                                                                    End If
                                                                                Case KeyFieldEnum.DisplayName
                                                                                    ' DisplayName matching uses entry
                                                                                    ' DisplayIdentifierIndex + 1 of
                                                                                    ' DisplayIdentifierOggetto, the same entry used by
                                                                                    ' the DisplayName tally below.
                                                                                    If CType(Me.OGGETTI_ARRAY(variablenameindex_in_our_database), OggettoDescrittoreClass).DisplayIdentifierOggetto(DisplayIdentifierIndex + 1).Trim() = variablename_in_cdfx_file Then
                                                                                        valueindex_in_our_databse = variablenameindex_in_our_database
                                                                                        variablecount += 1
                                                                                        Exit For
                                                                                    End If
                                                                                Case KeyFieldEnum.ASAPName
                                                                                    If CType(Me.OGGETTI_ARRAY(variablenameindex_in_our_database), OggettoDescrittoreClass).ASAPName.Trim() = variablename_in_cdfx_file Then
                                                                                        valueindex_in_our_databse = variablenameindex_in_our_database
                                                                                        variablecount += 1
                                                                                        Exit For
                                                                                    End If
                                                                            End Select
                                                                        Next
                                                                        ' The three loops below repeat the search once per
                                                                        ' key field regardless of CDFXKeyFiled, only to
                                                                        ' tally how many file names each key would match;
                                                                        ' they leave valueindex_in_our_databse unchanged.
                                                                        ' Example: a name equal to an element's FactoryName
                                                                        ' and ASAPName but to no DisplayName adds 1 to
                                                                        ' variablecount_FactoryName and 1 to
                                                                        ' variablecount_ASAPName.
                                                                        For variablenameindex_in_our_database = 1 To UBound(Me.OGGETTI_ARRAY)
                                                                            If CType(Me.OGGETTI_ARRAY(variablenameindex_in_our_database), OggettoDescrittoreClass).FactoryName.Trim() = variablename_in_cdfx_file Then
                                                                                variablecount_FactoryName += 1
                                                                                Exit For
                                                                            End If
                                                                        Next
                                                                        For variablenameindex_in_our_database = 1 To UBound(Me.OGGETTI_ARRAY)
                                                                            If CType(Me.OGGETTI_ARRAY(variablenameindex_in_our_database), OggettoDescrittoreClass).DisplayIdentifierOggetto(DisplayIdentifierIndex + 1).Trim() = variablename_in_cdfx_file Then
                                                                                variablecount_DisplayName += 1
                                                                                Exit For
                                                                            End If
                                                                        Next
                                                                        For variablenameindex_in_our_database = 1 To UBound(Me.OGGETTI_ARRAY)
                                                                            If CType(Me.OGGETTI_ARRAY(variablenameindex_in_our_database), OggettoDescrittoreClass).ASAPName.Trim() = variablename_in_cdfx_file Then
                                                                                variablecount_ASAPName += 1
                                                                                Exit For
                                                                            End If
                                                                        Next

                                                                    Case "CATEGORY"
                                                                        Dim categoryText As String = L6.InnerText

                                                                    Case "SW-VALUE-CONT"

                                                                        ' Values of unmatched instances are skipped, so the
                                                                        ' buffer is written only for names resolved above.
                                                                        If valueindex_in_our_databse <= 0 Then Exit Select

                                                                        ' tableByteOffset is set from OffsetValori for the
                                                                        ' element and set to the same value again at each
                                                                        ' SW-VALUES-PHYS below, so each values block begins
                                                                        ' from that offset.
                                                                        tableByteOffset = OffsetValori(Me.OGGETTI_ARRAY(valueindex_in_our_databse))

                                                                        Dim idx_numerazione As Integer = 2
                                                                        ' idx_numerazione is passed to the numeric writer as
                                                                        ' its selector argument. It is 2 normally and 3 when
                                                                        ' ArrayIsSharedAxis is true for the element's tipo;
                                                                        ' axis data below uses 3 and 4 instead.
                                                                        If ECTCalibrationMethods.ArrayIsSharedAxis(CType(Me.OGGETTI_ARRAY(valueindex_in_our_databse), OggettoDescrittoreClass).tipo) Then
                                                                            idx_numerazione = 3
                                                                        End If
                                                                        For Each L7 As XmlNode In L6.ChildNodes
                                                                            Dim item2 As String = L7.Name
                                                                            Select Case item2
                                                                                Case "SW-VALUES-PHYS"

                                                                                    tableByteOffset = OffsetValori(Me.OGGETTI_ARRAY(valueindex_in_our_databse))
                                                                                    For Each L8 As XmlNode In L7.ChildNodes
                                                                                        Dim item3 As String = L8.Name
                                                                                        Select Case item3
                                                                                            ' V items, and the V items inside VG, go through the
                                                                                            ' numeric writer with the shared tableByteOffset and
                                                                                            ' selector. VT text goes through the string writer,
                                                                                            ' which takes neither.
                                                                                            Case "V"
                                                                                                'inserire in byte inbuffer 
                                                                                                DaNomeVariabileEValoreNumericaAssegnaByteInBufferBinarioDellaTabella(finestra, Me.OGGETTI_ARRAY(valueindex_in_our_databse), idx_numerazione, tableByteOffset, variablename_in_cdfx_file, L8.InnerText, Me.Tabella_array_0based)
                                                                                            Case "VT"
                                                                                                DaNomeVariabileEValoreStringaAssegnaByteInBufferBinario(finestra, Me.OGGETTI_ARRAY(valueindex_in_our_databse), variablename_in_cdfx_file, L8.InnerText, Me.Tabella_array_0based)
                                                                                            Case "VG"
                                                                                                'v senza label per la lista
                                                                                                'inserire in byte inbuffer 
                                                                                                For Each L9 As XmlNode In L8.ChildNodes
                                                                                                    Dim item4 As String = L9.Name
                                                                                                    Select Case item4
                                                                                                        ' LABEL entries inside a VG group are skipped; only
                                                                                                        ' its V children are written.
                                                                                                        Case "LABEL"
                                                                                                        Case "V"
                                                                                                            'inserire in byte inbuffer 
                                                                                                            DaNomeVariabileEValoreNumericaAssegnaByteInBufferBinarioDellaTabella(finestra, Me.OGGETTI_ARRAY(valueindex_in_our_databse), idx_numerazione, tableByteOffset, variablename_in_cdfx_file, L9.InnerText, Me.Tabella_array_0based)

                                                                                                    End Select
                                                                                                Next
                                                                                        End Select
                                                                                    Next
                                                                            End Select
                                                                        Next
                                                                    ' Axis points start at offset 0 rather than at
                                                                    ' OffsetValori. They are not read for unmatched
                                                                    ' elements or for elements flagged Equispaziato.
                                                                    Case "SW-AXIS-CONTS"
                                                                        tableByteOffset = 0
                                                                        Dim val As Integer = -1
                                                                        If valueindex_in_our_databse <= 0 Then Exit Select
                                                                        If CType(Me.OGGETTI_ARRAY(valueindex_in_our_databse), OggettoDescrittoreClass).Equispaziato Then Exit Select
                                                                        For Each L7 As XmlNode In L6.ChildNodes
                                                                            Dim item2 As String = L7.Name
                                                                            Select Case item2
                                                                                Case "SW-AXIS-CONT"
                                                                                    Dim onemode As OggettoDescrittoreClass = Me.OGGETTI_ARRAY(valueindex_in_our_databse)
                                                                                    ' val numbers the axis containers: the first
                                                                                    ' SW-AXIS-CONT gets 3 and every later one gets 4.
                                                                                    ' Example: three axis containers are written with 3,
                                                                                    ' 4 and 4. tableByteOffset is not reset between
                                                                                    ' containers.
                                                                                    If val = -1 Then
                                                                                        val = 3
                                                                                    Else
                                                                                        val = 4
                                                                                    End If

                                                                                    For Each L8 As XmlNode In L7.ChildNodes
                                                                                        Dim item3 As String = L8.Name
                                                                                        Select Case item3
                                                                                            Case "CATEGORY"
                                                                                                Dim cat As String = L8.InnerText
                                                                                            Case "SW-VALUES-PHYS"
                                                                                                For Each L9 As XmlNode In L8.ChildNodes
                                                                                                    Dim item4 As String = L9.Name
                                                                                                    Select Case item4
                                                                                                        Case "V"
                                                                                                            'inserire in byte inbuffer 
                                                                                                            DaNomeVariabileEValoreNumericaAssegnaByteInBufferBinarioDellaTabella(finestra, onemode, val, tableByteOffset, variablename_in_cdfx_file, L9.InnerText, Me.Tabella_array_0based)
                                                                                                    End Select
                                                                                                Next
                                                                                        End Select
                                                                                    Next

                                                                            End Select
                                                                        Next

                                                                    ' The check excludes only negative indexes. An
                                                                    ' instance whose name found no match keeps index 0,
                                                                    ' so its history is written to slot 0.
                                                                    Case "SW-CS-HISTORY"
                                                                        If valueindex_in_our_databse < 0 Then Exit Select
                                                                        ' When the element index lies beyond the array, the
                                                                        ' array grows to valueindex_in_our_databse + 1001
                                                                        ' elements, and the new slots get empty histories so
                                                                        ' none is left Nothing. Example: index 1500 with
                                                                        ' 1000 slots grows the array to 2501.
                                                                        If Me.historys.Length < valueindex_in_our_databse + 1 Then
                                                                            Dim idx As Integer
                                                                            Dim oldsize As Integer
                                                                            oldsize = Me.historys.Length
                                                                            ReDim Preserve Me.historys(0 To valueindex_in_our_databse + 1000)
                                                                            For idx = oldsize To Me.historys.Length - 1
                                                                                Me.historys(idx) = New calibrationHistoryClass
                                                                            Next

                                                                        End If
                                                                        ' The whole SW-CS-HISTORY node is handed to the
                                                                        ' calibrationHistoryClass constructor, replacing any
                                                                        ' history already in that slot.
                                                                        Me.historys(valueindex_in_our_databse) = New calibrationHistoryClass(L6)

                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                        End Select
                                    Next
                            End Select
                        Next

                End Select
            Next
        Next

        ' After parsing, historys is made exactly as long as OGGETTI_ARRAY. Missing slots get
        ' empty histories and surplus ones are dropped, including any added by the growth above.
        ' Example: 1000 histories against 250 elements leaves 250.
        If Me.historys.Length < Me.OGGETTI_ARRAY.Length Then
            Dim idx As Integer
            Dim oldsize As Integer
            oldsize = Me.historys.Length
            ReDim Preserve Me.historys(0 To Me.OGGETTI_ARRAY.Length - 1)
            For idx = oldsize To Me.historys.Length - 1
                Me.historys(idx) = New calibrationHistoryClass
            Next
        ElseIf Me.historys.Length > Me.OGGETTI_ARRAY.Length Then
            ReDim Preserve Me.historys(0 To Me.OGGETTI_ARRAY.Length - 1)
        End If

        ' A key-field switch is offered only when some names went unmatched and at least one key
        ' field would have matched more names than the current one. Otherwise the method returns
        ' True and keeps the partial import.
        If variablecount < variablecount_InCDFXFile Then
            If variablecount < variablecount_FactoryName Or variablecount < variablecount_DisplayName Or variablecount < variablecount_ASAPName Then
                Dim qualedefault As String
                qualedefault = ""
                Select Case CDFXKeyFiled
                    Case KeyFieldEnum.FactoryName
                        qualedefault = CalneZa.EvneZa.GetMenuItem(DictionaryDataSet, "Dictionary", _languageCode, "FactoryName", "", Nothing, False)
                    Case KeyFieldEnum.DisplayName
                        qualedefault = CalneZa.EvneZa.GetMenuItem(DictionaryDataSet, "Dictionary", _languageCode, "DisplayName", "", Nothing, False)
                    Case KeyFieldEnum.ASAPName
                        qualedefault = CalneZa.EvneZa.GetMenuItem(DictionaryDataSet, "Dictionary", _languageCode, "ASAPName", "", Nothing, False)
                End Select

                ' Message 270 is shown with silent mode forced off, so this question appears even
                ' when silent_mode is True; its argument is the localised name of the key field in
                ' use. Example: 50 names, 30 found by FactoryName and 48 by ASAPName lead to this
                ' prompt.
                Dim ris = Filtered_Gestione_MsgBox(False, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.YesNo, 270, New String() {qualedefault})
                If ris = MsgBoxResult.Yes Then
                    Dim newfieldnumber As KeyFieldEnum
                    ' SelectKeyField receives all four counts so the keys can be compared.
                    ' Undefined means nothing was chosen.
                    newfieldnumber = SelectKeyField(parentform, variablecount_InCDFXFile, variablecount_FactoryName, variablecount_DisplayName, variablecount_ASAPName)
                    If newfieldnumber = KeyFieldEnum.Undefined Then
                        Return False
                    Else
                        CDFXKeyFiled = newfieldnumber
                        ' Jumping back to prova repeats the whole import with the new key.
                        ' Counters are zeroed, Leggi_descrittore_dtb is called again, the buffer
                        ' and histories are reset again if reset is True, and the file is reloaded
                        ' and parsed. The chosen descriptor is kept, but a file with several
                        ' systems asks for the system again.
                        GoTo prova
                    End If


                Else
                    Return False
                End If
            Else
                ' Reached when no other key field would match more names. This path returns True
                ' just like the fully matched path above.
                GoTo asd
            End If
        End If

        Return True
asd:

        Return True
    End Function


End Class
