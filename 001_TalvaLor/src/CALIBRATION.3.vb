' Builds the in-memory calibration descriptor from a DataSet. The method below fills the
' class-wide OGGETTI_ARRAY with object copies returned by RicavaOggettiSenzaBuchi and fills
' GRUPPI_ARRAY from the Groups table; both arrays are used from index 1. A first pass over the
' objects sizes the limit objects, pairing low and high partners through IndiceOggettoLim, and
' loads the values of objects named in formulas. A second pass reads the name-and-date text and
' resolves each value row against the limit recorded for its LimitType, so it relies on the first
' pass having run. Afterwards the method reconciles descriptor size with table size, counts
' objects per group, settles visibility of empty groups and rebuilds the name lookup dictionaries.
Imports GallaNor.BRISATIXComunicationModule
Imports CalneZa
Imports CalneZa.ECTCalibrationMethods
Imports GallaNor.BRISATIXCalibrationConfiguration

Partial Public Class Calibration

    ''' <summary>
    ''' Returns True once every object and group has been set up, and False as soon as a limit
    ''' calculation, a name read, a length check or a conversion fails. On failure the shared arrays
    ''' keep whatever was written up to that point. HideMsg suppresses the warning and error boxes
    ''' raised here, with one exception: the table-size message shown when the descriptor is larger
    ''' than the table is not gated by it. tuttiString is used only as the name and ID of the single
    ''' default group created when there are no group rows.
    ''' </summary>
    Public Function Leggi_descrittore_dtb(ByVal on_line_mode As Boolean, ByVal silent_mode As Boolean, ByVal parentform As Form, ByVal tuttiString As String, ByRef db As DataSet, ByVal descriptor_Coded_name As String, ByVal finestra_corrente As Integer, HideMsg As Boolean) As Boolean

        ' Set while reading the name-and-date text and copied to IllegalNameAndDateField; it only
        ' changes when a name object is actually read.
        Dim nomeIllegale As Boolean = False
        ' Cleared up front so that a name object from an earlier load does not survive. It is
        ' reassigned only when an AsciiTemp object is met in the second pass.
        oggetto_NomeEData = Nothing
        Dim i_index As Integer
        Dim dimensione As Integer()
        Dim n_bytes_descr As Integer
        Dim buffer_stringa_finale As String = ""
        Dim IndirizzoInizioTabella As ULong
        Dim nome_device As String = ""
        Dim num_gruppi_descrittore As Integer
        Dim Object_index As Integer
        Dim caricare_questa_tabella As Boolean
        Dim obj_index_max As Integer 'numero dell'ultimo oggetto selezionato
        ' A non-empty result forces the name-and-date text to be read from the table even when
        ' TabelType is not 0.
        Dim StCodifyied As String = _communication.ContenutoCampoGetPassSt(db)
        Dim i_ind As Integer
        Dim num_byte_dati As Integer
        Dim bufferVar As Short()
        Dim conversione As Double
        Dim i_index1 As Integer
        Dim i_index2 As Integer
        Dim newGroupList As String
        ' Keyed by FactoryName; RicavaVariabiliFormule fills it, FloatValue objects found in it
        ' get their decoded value stored, and the whole dictionary is handed to every
        ' Calcola_conv_da_padre call.
        Dim VariabiliFormule As Dictionary(Of String, CalibrationValueStructureAndContent)

        num_gruppi_descrittore = 0
        Object_index = 0
        ' Base address of the selected table, passed unchanged to every read and limit calculation
        ' in this method.
        IndirizzoInizioTabella = BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()
        nome_device = BasicCalibrationInfo.Devicename
        ' Never changed afterwards, so every read below is made with this flag set to True.
        caricare_questa_tabella = True
        ReDim dimensione(0)
        n_bytes_descr = 0
        ' Both counters are class-level and are rebuilt from zero on each load; num_gruppi grows
        ' by one per group row below.
        num_gruppi = 0
        num_oggetti = 0

        ' scansioniamo la lista dei gruppi definiti nel dataset "Groups"
        num_gruppi_descrittore = 0
        ' A DataSet without a Groups table leaves the count at 0, which later triggers creation of
        ' the single default group.
        If db.Tables.Contains("Groups") Then
            num_gruppi_descrittore = db.Tables("Groups").Select().Length
        End If

        ' Groups are stored from index 1, so the upper bound must reach the row count; with 3
        ' group rows the array needs bound 3 and slot 0 stays unused. The array only ever grows.
        If UBound(GRUPPI_ARRAY) < num_gruppi_descrittore Then
            ReDim Preserve GRUPPI_ARRAY(num_gruppi_descrittore)
        End If
        ' Called after every resize of GRUPPI_ARRAY in this method, so newly added slots are
        ' prepared before use.
        InizializzaNomiGruppiSeNonInizializzati()

        'IsolaPartiNomeTabella is called before reading the file to determine if it is CR3000 encrupted/ciphered. Here this
        'information (CurrentDeviceIsEncrypted) is reused
        Dim UseOpenFieldCrypted As Boolean = False
        ' And evaluates both operands, so the CalibrationValues table is looked up even for a
        ' device that is not encrypted.
        If BasicCalibrationInfo.CurrentDeviceIsEncrypted And db.Tables("CalibrationValues").Columns.Contains("Open") Then
            UseOpenFieldCrypted = True
        End If
        Dim outputObjects() As OggettoDescrittoreClass
        Dim outputObjectsNONumeric() As OggettoDescrittoreClass
        ' Bound -1 means empty; UBound then returns -1, which both the warning check and the
        ' object count below rely on.
        ReDim outputObjects(-1)
        ReDim outputObjectsNONumeric(-1)
        ' Fills the two output arrays passed by reference. The copy loop below starts at 1, so
        ' slot 0 of outputObjects is not loaded.
        RicavaOggettiSenzaBuchi(db, outputObjects, outputObjectsNONumeric, descriptor_Coded_name, Nothing, UseOpenFieldCrypted, False, "", False)
        Dim lista_warning As String
        ' Non-numeric objects do not stop the load: they are listed one per line as FactoryName
        ' followed by the description in the current display slot, shown in message 11, and
        ' processing continues.
        If UBound(outputObjectsNONumeric) > -1 Then
            lista_warning = vbCrLf

            For ci_index = 0 To UBound(outputObjectsNONumeric)
                lista_warning = lista_warning & outputObjectsNONumeric(ci_index).FactoryName & " (" & outputObjectsNONumeric(ci_index).DescrizioneOggetto(DisplayIdentifierIndex + 1) & ")"
                lista_warning = lista_warning & vbCrLf
            Next
            If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 11, lista_warning)
        End If

        ' The highest index doubles as the object count because objects sit at 1..UBound; for a
        ' bound of 5 there are 5 objects. With an empty result this is -1 and every per-object
        ' loop below runs zero times.
        Object_index = UBound(outputObjects)

        ' OGGETTI_ARRAY only grows. Slots above the new count can still hold objects from a
        ' previous load; num_oggetti is what bounds every later loop.
        If Object_index > UBound(OGGETTI_ARRAY) Then
            ReDim Preserve OGGETTI_ARRAY(Object_index)
        End If

        Dim cont As Integer

        For cont = 1 To UBound(outputObjects)
            OGGETTI_ARRAY(cont) = New OggettoDescrittoreClass
            ' Each slot receives the result of Clone rather than the element of outputObjects, so
            ' later changes to tipo, start and length here go to the stored object.
            OGGETTI_ARRAY(cont) = outputObjects(cont).Clone
        Next

        num_oggetti = Object_index

        ' A zero entry means no limit object of that type has been seen yet; every partner lookup
        ' in the first pass tests for a value greater than 0.
        For i_ind = 1 To UBound(IndiceOggettoLim)
            IndiceOggettoLim(i_ind) = 0  ' resetto vettore degli indici dell'oggetto strutturante il limite superiore o inferiore
        Next

        ' Each group slot from 1 upward is reset before the group rows are loaded into it.
        For i_ind = 1 To UBound(GRUPPI_ARRAY)
            GRUPPI_ARRAY(i_ind).Initialize()
        Next

        Dim Ordered_rows As DataRow()
        Dim indexG As Integer
        'Lavoriamo sui gruppi generali su tutta la tabella.
        Ordered_rows = If(db.Tables.Contains("Groups"), db.Tables("Groups").Select(), New DataRow() {})

        For indexG = 0 To Ordered_rows.Length - 1
            Dim GRow As DataRow = Ordered_rows(indexG)

            ' Groups are numbered from 1, matching the index used in GRUPPI_ARRAY and stored in
            ' each object's groupNList.
            num_gruppi = num_gruppi + 1
            If UBound(GRUPPI_ARRAY) < num_gruppi Then
                ReDim Preserve GRUPPI_ARRAY(num_gruppi)
            End If
            InizializzaNomiGruppiSeNonInizializzati()

            ' Name slots 1 to 10 come from columns VarNameL0 to VarNameL9; for example slot 3
            ' reads VarNameL2. Str(2) returns " 2" with a leading space, hence the Trim. A missing
            ' or blank column copies slot 1, so slot 1 must come first in the loop, and a blank
            ' slot 1 keeps whatever it held before.
            For STRISCIAW = 1 To 10
                If db.Tables("Groups").Columns.Contains("VarNameL" & Trim(Str(STRISCIAW - 1))) Then
                    If Trim(GRow("VarNameL" & Trim(Str(STRISCIAW - 1)))) <> "" Then
                        GRUPPI_ARRAY(num_gruppi).nome(STRISCIAW) = GRow("VarNameL" & Trim(Str(STRISCIAW - 1)))
                    Else
                        If STRISCIAW > 1 Then
                            GRUPPI_ARRAY(num_gruppi).nome(STRISCIAW) = GRUPPI_ARRAY(num_gruppi).nome(1)
                        End If
                    End If
                Else
                    If STRISCIAW > 1 Then
                        GRUPPI_ARRAY(num_gruppi).nome(STRISCIAW) = GRUPPI_ARRAY(num_gruppi).nome(1)
                    End If
                End If

            Next

            ' Upper-cased ID, compared with = against each object's groupList entries when group
            ' numbers are assigned, and used as the prefix in the child-group visibility check at
            ' the end.
            GRUPPI_ARRAY(num_gruppi).ID_Db = CStr(GRow("ID")).ToUpper
            ' Without a Visible column every group starts visible; only visible groups can receive
            ' objects in the mapping loops.
            If GRow.Table.Columns.Contains("Visible") Then
                GRUPPI_ARRAY(num_gruppi).GroupISVisible = GRow("Visible")
            Else
                GRUPPI_ARRAY(num_gruppi).GroupISVisible = True
            End If
            If GRow.Table.Columns.Contains("Notes") Then
                GRUPPI_ARRAY(num_gruppi).Notes = GRow("Notes")
            Else
                GRUPPI_ARRAY(num_gruppi).Notes = ""
            End If

        Next
        VariabiliFormule = New Dictionary(Of String, CalibrationValueStructureAndContent)
        RicavaVariabiliFormule(db, VariabiliFormule, descriptor_Coded_name)
        ' Entry 1 is set to -1, which the greater-than-zero checks treat the same as an absent
        ' limit.
        IndiceOggettoLim(1) = -1
        ' First pass. Each limit object records its index in IndiceOggettoLim under its own type.
        ' When its partner was met earlier with a positive length, it adopts the partner's start
        ' and length. For example, a HiLimit at index 3 with start 40 and length 4 makes a later
        ' Lowlimit at index 7 take start 40 and length 4. Otherwise it takes a default length.
        For i_index = 1 To Object_index
            Select Case OGGETTI_ARRAY(i_index).tipo
                'i tipi limite hanno dimensione di 4 bytes e settiamo il puntatore alla struttura limite
                Case TypeNumber.IntegerLimit
                    ' Integer limits use 2 bytes per variable; without a sized partner the object
                    ' length becomes 4 whatever length it came with.
                    OGGETTI_ARRAY(i_index).BytesSingolaVar = 2
                    IndiceOggettoLim(OGGETTI_ARRAY(i_index).tipo) = i_index

                    If IndiceOggettoLim(TypeNumber.IntegerMAXLimit) > 0 Then
                        If OGGETTI_ARRAY(IndiceOggettoLim(TypeNumber.IntegerMAXLimit)).lunghezza_in_bytes.QByte > 0 Then
                            OGGETTI_ARRAY(i_index).byte_inizio.QByte = OGGETTI_ARRAY(IndiceOggettoLim(TypeNumber.IntegerMAXLimit)).byte_inizio.QByte
                            OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = OGGETTI_ARRAY(IndiceOggettoLim(TypeNumber.IntegerMAXLimit)).lunghezza_in_bytes.QByte
                        Else
                            OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = 4
                            num_byte_dati = 4
                        End If
                    Else
                        OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = 4
                        num_byte_dati = 4
                    End If

                    ' Runs after the start and length are settled, since it receives only the
                    ' object index and reads those fields from the shared array. A failure aborts
                    ' the whole load.
                    If Not Calcola_limite(on_line_mode, i_index, nome_device, IndirizzoInizioTabella, caricare_questa_tabella, Tabella_array_0based) Then Return False

                Case TypeNumber.IntegerMAXLimit
                    OGGETTI_ARRAY(i_index).BytesSingolaVar = 2
                    IndiceOggettoLim(OGGETTI_ARRAY(i_index).tipo) = i_index

                    If IndiceOggettoLim(TypeNumber.IntegerLimit) > 0 Then
                        If OGGETTI_ARRAY(IndiceOggettoLim(TypeNumber.IntegerLimit)).lunghezza_in_bytes.QByte > 0 Then
                            OGGETTI_ARRAY(i_index).byte_inizio.QByte = OGGETTI_ARRAY(IndiceOggettoLim(TypeNumber.IntegerLimit)).byte_inizio.QByte
                            OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = OGGETTI_ARRAY(IndiceOggettoLim(TypeNumber.IntegerLimit)).lunghezza_in_bytes.QByte
                        Else
                            OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = 4
                            num_byte_dati = 4
                        End If
                    Else
                        OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = 4
                        num_byte_dati = 4
                    End If
                    If Not Calcola_limite(on_line_mode, i_index, nome_device, IndirizzoInizioTabella, caricare_questa_tabella, Tabella_array_0based) Then Return False

                Case TypeNumber.Lowlimit
                    ' A declared length of 1 selects single-byte variables and a default length of
                    ' 2; any other length selects 2-byte variables and a default length of 4. So a
                    ' 1-byte Lowlimit with no sized HiLimit before it ends up 2 bytes long.
                    If OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = 1 Then
                        OGGETTI_ARRAY(i_index).BytesSingolaVar = 1
                        num_byte_dati = 2
                    Else
                        OGGETTI_ARRAY(i_index).BytesSingolaVar = 2
                        num_byte_dati = 4
                    End If

                    IndiceOggettoLim(OGGETTI_ARRAY(i_index).tipo) = i_index
                    If IndiceOggettoLim(TypeNumber.HiLimit) > 0 Then
                        If OGGETTI_ARRAY(IndiceOggettoLim(TypeNumber.HiLimit)).lunghezza_in_bytes.QByte > 0 Then
                            OGGETTI_ARRAY(i_index).byte_inizio.QByte = OGGETTI_ARRAY(IndiceOggettoLim(TypeNumber.HiLimit)).byte_inizio.QByte
                            OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = OGGETTI_ARRAY(IndiceOggettoLim(TypeNumber.HiLimit)).lunghezza_in_bytes.QByte
                        Else
                            OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = num_byte_dati
                        End If
                    Else
                        OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = num_byte_dati
                    End If
                    If Not Calcola_limite(on_line_mode, i_index, nome_device, IndirizzoInizioTabella, caricare_questa_tabella, Tabella_array_0based) Then Return False

                Case TypeNumber.HiLimit
                    If OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = 1 Then
                        OGGETTI_ARRAY(i_index).BytesSingolaVar = 1
                        num_byte_dati = 2
                    Else
                        OGGETTI_ARRAY(i_index).BytesSingolaVar = 2
                        num_byte_dati = 4
                    End If

                    IndiceOggettoLim(OGGETTI_ARRAY(i_index).tipo) = i_index

                    If IndiceOggettoLim(TypeNumber.Lowlimit) > 0 Then
                        If OGGETTI_ARRAY(IndiceOggettoLim(TypeNumber.Lowlimit)).lunghezza_in_bytes.QByte > 0 Then
                            OGGETTI_ARRAY(i_index).byte_inizio.QByte = OGGETTI_ARRAY(IndiceOggettoLim(TypeNumber.Lowlimit)).byte_inizio.QByte
                            OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = OGGETTI_ARRAY(IndiceOggettoLim(TypeNumber.Lowlimit)).lunghezza_in_bytes.QByte
                        Else
                            OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = num_byte_dati
                        End If
                    Else
                        OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = num_byte_dati
                    End If
                    If Not Calcola_limite(on_line_mode, i_index, nome_device, IndirizzoInizioTabella, caricare_questa_tabella, Tabella_array_0based) Then Return False

                ' For this family the partner is found at the entry 10 above the object's own type
                ' value, so IndiceOggettoLim must reach that index. Every member uses 2-byte
                ' variables and defaults to 4 bytes.
                Case TypeNumber.UintLowLimit, TypeNumber.BiasLowLimit, TypeNumber.Width1LowLimit, TypeNumber.Width2LowLimit,
                     TypeNumber.Width3LowLimit, TypeNumber.Width4LowLimit, TypeNumber.Width5LowLimit
                    OGGETTI_ARRAY(i_index).BytesSingolaVar = 2
                    num_byte_dati = 4
                    IndiceOggettoLim(OGGETTI_ARRAY(i_index).tipo) = i_index

                    If IndiceOggettoLim(OGGETTI_ARRAY(i_index).tipo + 10) > 0 Then
                        If OGGETTI_ARRAY(IndiceOggettoLim(OGGETTI_ARRAY(i_index).tipo + 10)).lunghezza_in_bytes.QByte > 0 Then
                            OGGETTI_ARRAY(i_index).byte_inizio.QByte = OGGETTI_ARRAY(IndiceOggettoLim(OGGETTI_ARRAY(i_index).tipo + 10)).byte_inizio.QByte
                            OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = OGGETTI_ARRAY(IndiceOggettoLim(OGGETTI_ARRAY(i_index).tipo + 10)).lunghezza_in_bytes.QByte
                        Else
                            OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = num_byte_dati
                        End If
                    Else
                        OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = num_byte_dati
                    End If
                    If Not Calcola_limite(on_line_mode, i_index, nome_device, IndirizzoInizioTabella, caricare_questa_tabella, Tabella_array_0based) Then Return False

                ' Mirror of the low-limit family: the partner is found at the entry 10 below the
                ' object's own type value.
                Case TypeNumber.UintHiLimit, TypeNumber.BiasHiLimit, TypeNumber.Width1HiLimit, TypeNumber.Width2HiLimit,
                     TypeNumber.Width3HiLimit, TypeNumber.Width4HiLimit, TypeNumber.Width5HiLimit
                    OGGETTI_ARRAY(i_index).BytesSingolaVar = 2
                    num_byte_dati = 4

                    IndiceOggettoLim(OGGETTI_ARRAY(i_index).tipo) = i_index
                    If IndiceOggettoLim(OGGETTI_ARRAY(i_index).tipo - 10) > 0 Then
                        If OGGETTI_ARRAY(IndiceOggettoLim(OGGETTI_ARRAY(i_index).tipo - 10)).lunghezza_in_bytes.QByte > 0 Then
                            OGGETTI_ARRAY(i_index).byte_inizio.QByte = OGGETTI_ARRAY(IndiceOggettoLim(OGGETTI_ARRAY(i_index).tipo - 10)).byte_inizio.QByte
                            OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = OGGETTI_ARRAY(IndiceOggettoLim(OGGETTI_ARRAY(i_index).tipo - 10)).lunghezza_in_bytes.QByte
                        Else
                            OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = num_byte_dati
                        End If
                    Else
                        OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = num_byte_dati
                    End If
                    If Not Calcola_limite(on_line_mode, i_index, nome_device, IndirizzoInizioTabella, caricare_questa_tabella, Tabella_array_0based) Then Return False

                ' Only FloatValue objects referenced by a formula are read in this pass, so their
                ' values are available in VariabiliFormule before any conversion runs in the
                ' second pass.
                Case TypeNumber.FloatValue
                    If VariabiliFormule.ContainsKey(OGGETTI_ARRAY(i_index).FactoryName) Then
                        ' Four bytes, indices 0 to 3, so BitConverter.ToUInt32 can always read a
                        ' full 32-bit value from it, whatever the object's own width.
                        Dim nc_buffer_byte(3) As Byte

                        Leggi_1_valore_per_oggetto(on_line_mode, finestra_corrente, OGGETTI_ARRAY(i_index),
                                                   nc_buffer_byte,
                                                   BasicCalibrationInfo.Devicename,
                                                   BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), caricare_questa_tabella)

                        ' The four bytes are combined in the platform's byte order as used by
                        ' BitConverter.
                        Dim VALORE_INPUT As UInt32 = BitConverter.ToUInt32(nc_buffer_byte, 0)
                        With OGGETTI_ARRAY(i_index)
                            Dim inp As Byte
                            ' Variables of 2 bytes or more pass the whole 32-bit value to the
                            ' row-2 scaling; single-byte variables pass the value after conversion
                            ' to Byte.
                            If .BytesSingolaVar >= 2 Then
                                conversione = .riga(2).Scaling.Bintoing_X(CType(VALORE_INPUT, UInt64), .BytesSingolaVar, .Signed)
                            Else
                                inp = CByte(VALORE_INPUT)
                                conversione = .riga(2).Scaling.Bintoing_X(CType(inp, UInt64), .BytesSingolaVar, .Signed)
                            End If
                        End With
                        ' CUInt rounds the Double to the nearest integer with ties going to the
                        ' even value, so 12.5 becomes 12 and 13.5 becomes 14. A negative or
                        ' too-large result raises an OverflowException.
                        VALORE_INPUT = CUInt(conversione)

                        VariabiliFormule(OGGETTI_ARRAY(i_index).FactoryName).Value = VALORE_INPUT
                    End If
            End Select

            'qui settiamo tutti gli indici relativi ai gruppi

            Dim gruppo_trovato_bool As Boolean
            ' groupNList is rebuilt with the same bounds as groupList. Each entry receives the
            ' 1-based number of the first visible group whose ID equals it; entries with no match
            ' keep the Integer default 0.
            gruppo_trovato_bool = False

            ReDim OGGETTI_ARRAY(i_index).groupNList(UBound(OGGETTI_ARRAY(i_index).groupList))
            For i_index1 = 0 To UBound(OGGETTI_ARRAY(i_index).groupList)
                newGroupList = OGGETTI_ARRAY(i_index).groupList(i_index1)
                'lo cerchiamo nella lista dei gruppi
                For i_index2 = 1 To num_gruppi
                    If GRUPPI_ARRAY(i_index2).ID_Db = newGroupList And GRUPPI_ARRAY(i_index2).GroupISVisible Then
                        OGGETTI_ARRAY(i_index).groupNList(i_index1) = i_index2
                        gruppo_trovato_bool = True
                        Exit For
                    End If
                Next
            Next

            ' An object that matched no visible group, other than AsciiTemp and BooleanValue, is
            ' downgraded to AsciiValue if it occupies bytes and to EmptyValue otherwise. After the
            ' downgrade it no longer matches any case of the second pass.
            If Not gruppo_trovato_bool And OGGETTI_ARRAY(i_index).tipo <> TypeNumber.AsciiTemp And OGGETTI_ARRAY(i_index).tipo <> TypeNumber.BooleanValue Then
                If OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte > 0 Then
                    OGGETTI_ARRAY(i_index).tipo = TypeNumber.AsciiValue
                Else
                    OGGETTI_ARRAY(i_index).tipo = TypeNumber.EmptyValue
                End If
            End If

        Next

        'ricaviamo le info minime sulle diverse variabili che ci servono.
        For i_index = 1 To Object_index
            ' Second pass, now that every limit index is known. Each numeric type sets its
            ' tipondim and tipoBP values and resolves the rows it uses, and every row it uses is
            ' then narrowed by riduci_i_limiti.
            With OGGETTI_ARRAY(i_index)
                Select Case .tipo
                    Case TypeNumber.AsciiTemp

                        ' Index of the object's last byte; with start 10 and length 16 it is 25.
                        Dim byte_finaleNOMETAB As Integer = .byte_inizio.QByte + .lunghezza_in_bytes.QByte - 1 'to check if it is necessary reading at addresses out of range

                        'If calibration is off line, the check with num_bytes_tabella hase to be performed since the
                        'table is read all in one vector.
                        ' when the calibration is online check can be made only if response timeout is high

                        If BasicCalibrationInfo.TabelType = 1 AndAlso BasicCalibrationInfo.num_bytes_tabella <= byte_finaleNOMETAB Then
                            ' With TabelType 1 the last byte index must be below the table size:
                            ' with byte 25 as the last index, a 25-byte table fails, because its
                            ' valid indices are 0 to 24. Message 173 shows both sizes and the load
                            ' stops.
                            If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 173, "  " & Trim(Str(BasicCalibrationInfo.num_bytes_tabella)) & " < " & Trim(Str(byte_finaleNOMETAB)))
                            Return False
                        End If
                        ' In other cases the text fields are left as they were, yet the object is
                        ' still recorded as the name object below.
                        If BasicCalibrationInfo.TabelType = 0 Or StCodifyied <> "" Then
                            ' One Short element per byte of the field, sized to the object's
                            ' length.
                            ReDim bufferVar(OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte - 1)

                            If Not Leggi_n_bytes_per_oggetto(on_line_mode, OGGETTI_ARRAY(i_index), bufferVar, nome_device, IndirizzoInizioTabella, OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte, caricare_questa_tabella, Tabella_array_0based) Then
                                Return False
                            End If

                            buffer_stringa_finale = ""
                            For test_for_free_index = 0 To .lunghezza_in_bytes.QByte - 1
                                ' Each element is turned into one character with Chr, so the
                                ' string has exactly as many characters as the field has bytes.
                                buffer_stringa_finale = buffer_stringa_finale & Chr(bufferVar(test_for_free_index))
                            Next
                            ' The name counts as illegal when PULISCI_STRINGA returns anything
                            ' different from its input.
                            If PULISCI_STRINGA(buffer_stringa_finale, False) <> buffer_stringa_finale Then
                                nomeIllegale = True
                            Else
                                nomeIllegale = False
                            End If

                            ' The same text is passed to IsolaPartiNomeTabella together with the
                            ' name, date and time fields of the calibration.
                            IsolaPartiNomeTabella(buffer_stringa_finale, NomeInCalibrazione, DataInCalibrazione, OraInCalibrazione)
                            IllegalNameAndDateField = nomeIllegale
                        End If
                        ' Only one reference is kept, so if several AsciiTemp objects exist the
                        ' last one in index order wins.
                        oggetto_NomeEData = OGGETTI_ARRAY(i_index)
                        HaOggettoNomeEdata = True

                    Case TypeNumber.FloatValue
                        Dim requested_bytes As Integer = OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte

                        ' Only 1-, 2- and 4-byte values are accepted. Any other length shows
                        ' message 174 with the length and the description and stops the load.
                        If requested_bytes <> 1 AndAlso requested_bytes <> 2 AndAlso requested_bytes <> 4 Then
                            'Warning message
                            If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 174, Str(OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte), OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                            Return False
                        End If

                        ' A non-absolute row is tied to the object last recorded in
                        ' IndiceOggettoLim for its LimitType, which is why all limits are gathered
                        ' in the first pass. If Calcola_conv_da_padre fails, message 172 names the
                        ' object and the load stops. The same pattern repeats for each row of each
                        ' type below.
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        ' Only FloatValue and UIntValue rows are flagged this way in this method.
                        .riga(2).MinMaxEditflag = True
                        ' The limits are narrowed using the width, length, sign and float setting
                        ' of the object, whether or not the row is absolute.
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    Case TypeNumber.UIntValue
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).MinMaxEditflag = True
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    ' Integer values resolve rows 2 and 3; none of the rows here set
                    ' MinMaxEditflag.
                    Case TypeNumber.IntValue
                        .tipondim = 1
                        .tipoBP = 2
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(3).Assoluto Then
                            .riga(3).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 3, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    ' Sensitivity types resolve three rows, 2 to 4, each narrowed in turn.
                    Case TypeNumber.UintSensitivity
                        .tipondim = 2
                        .tipoBP = 2
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(3).Assoluto Then
                            .riga(3).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 3, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(4).Assoluto Then
                            .riga(4).indice_correlato = IndiceOggettoLim(.riga(4).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 4, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(4).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    Case TypeNumber.Coeff 'coefficenti
                        .tipondim = 1
                        .tipoBP = 1
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(3).Assoluto Then
                            .riga(3).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 3, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    Case TypeNumber.CoeffSensitivity
                        .tipondim = 2
                        .tipoBP = 1
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(3).Assoluto Then
                            .riga(3).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 3, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(4).Assoluto Then
                            .riga(4).indice_correlato = IndiceOggettoLim(.riga(4).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 4, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(4).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' For 3-D objects row 1 is also resolved against its limit, but unlike
                        ' rows 2 to 4 it is not narrowed.
                        If .ThreeD_type Then
                            If Not .riga(1).Assoluto Then
                                .riga(1).indice_correlato = IndiceOggettoLim(.riga(1).LimitType)
                                If Not Calcola_conv_da_padre(finestra_corrente, i_index, 1, VariabiliFormule) Then
                                    If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                    Return False
                                End If
                            End If
                        End If

                    ' Conversion types force 2-byte variables before narrowing, replacing any
                    ' width set earlier, and use rows 2 and 3.
                    Case TypeNumber.UintConv
                        .tipondim = 1
                        .tipoBP = 1
                        .BytesSingolaVar = 2
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(3).Assoluto Then
                            .riga(3).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 3, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    ' Same rows as the sensitivity types, 2 to 4, plus row 1 for 3-D objects,
                    ' again with 2-byte variables forced.
                    Case TypeNumber.UintNameAndCoeff
                        .tipondim = 2
                        .tipoBP = 1
                        .BytesSingolaVar = 2
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(3).Assoluto Then
                            .riga(3).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 3, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(4).Assoluto Then
                            .riga(4).indice_correlato = IndiceOggettoLim(.riga(4).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 4, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(4).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If .ThreeD_type Then
                            If Not .riga(1).Assoluto Then
                                .riga(1).indice_correlato = IndiceOggettoLim(.riga(1).LimitType)
                                If Not Calcola_conv_da_padre(finestra_corrente, i_index, 1, VariabiliFormule) Then
                                    If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                    Return False
                                End If
                            End If
                        End If

                    ' This type uses row 3 only, with 1-byte variables.
                    Case TypeNumber.ByteBooleanOTP
                        .tipondim = 1
                        .tipoBP = 1
                        .BytesSingolaVar = 1
                        If Not .riga(3).Assoluto Then
                            .riga(3).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 3, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    ' Row 3 only, with 2-byte variables forced.
                    Case TypeNumber.IntOrWord
                        .tipondim = 1
                        .tipoBP = 1
                        .BytesSingolaVar = 2
                        If Not .riga(3).Assoluto Then
                            .riga(3).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 3, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    ' Same row handling as IntValue, rows 2 and 3, with tipoBP set to 2.
                    Case TypeNumber.FloatIntValue
                        .tipondim = 1
                        .tipoBP = 2
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(3).Assoluto Then
                            .riga(3).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 3, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    ' Float counterpart of the sensitivity handling: rows 2 to 4, without the 3-D
                    ' row.
                    Case TypeNumber.FloatIntSensitivity
                        .tipondim = 2
                        .tipoBP = 2
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(3).Assoluto Then
                            .riga(3).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 3, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(4).Assoluto Then
                            .riga(4).indice_correlato = IndiceOggettoLim(.riga(4).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 4, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(4).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    ' Float coefficient: rows 2 and 3 only, with the width left as set earlier.
                    Case TypeNumber.FloatCoeff
                        .tipondim = 1
                        .tipoBP = 1
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(3).Assoluto Then
                            .riga(3).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 3, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    Case TypeNumber.FloatCoeffSensitivity
                        .tipondim = 2
                        .tipoBP = 1
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(3).Assoluto Then
                            .riga(3).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 3, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(4).Assoluto Then
                            .riga(4).indice_correlato = IndiceOggettoLim(.riga(4).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 4, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(4).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    ' Float conversion forces 2-byte variables and resolves rows 2 and 3, like
                    ' UintConv.
                    Case TypeNumber.FloatConv
                        .tipondim = 1
                        .tipoBP = 1
                        .BytesSingolaVar = 2
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(3).Assoluto Then
                            .riga(3).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 3, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    ' Rows 2 to 4 with 2-byte variables forced; there is no 3-D branch for this
                    ' type.
                    Case TypeNumber.FloatNameAndCoeff
                        .tipondim = 2
                        .tipoBP = 1
                        .BytesSingolaVar = 2
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(3).Assoluto Then
                            .riga(3).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 3, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        If Not .riga(4).Assoluto Then
                            .riga(4).indice_correlato = IndiceOggettoLim(.riga(4).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 4, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(4).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    ' The option and boolean types below use only row 2; their variable width is
                    ' forced to 1 or 2 bytes.
                    Case TypeNumber.BooleanOptionSelected
                        .tipondim = 1
                        .tipoBP = 1
                        .BytesSingolaVar = 1
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    Case TypeNumber.UintOrWordOptionSelected
                        .tipondim = 1
                        .tipoBP = 1
                        .BytesSingolaVar = 2
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    Case TypeNumber.BooleanOTPFieldType
                        .tipondim = 2
                        .tipoBP = 1
                        .BytesSingolaVar = 1
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    Case TypeNumber.UintOrWord
                        .tipondim = 2
                        .tipoBP = 1
                        .BytesSingolaVar = 2
                        If Not .riga(2).Assoluto Then
                            .riga(2).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, i_index, 2, VariabiliFormule) Then
                                If Not HideMsg Then Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 172, OGGETTI_ARRAY(i_index).DescrizioneOggetto(DisplayIdentifierIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                    ' These types are listed so that nothing is done for them here; like any
                    ' unlisted type, they still go through the group mapping that follows.
                    Case TypeNumber.BinaryPoint, TypeNumber.FloatBinaryPoint, TypeNumber.FloatHiLimit,
                         TypeNumber.FloatLowLimit, TypeNumber.FloatBiasLimit

                End Select

                Dim gruppo_trovato_bool2 As Boolean
                gruppo_trovato_bool2 = False

                ' Group numbers are mapped again by the same rule as in the first pass. The
                ' downgrade to AsciiValue or EmptyValue is also applied again after the per-type
                ' handling.
                ReDim OGGETTI_ARRAY(i_index).groupNList(UBound(OGGETTI_ARRAY(i_index).groupList))
                For i_index1 = 0 To UBound(OGGETTI_ARRAY(i_index).groupList)
                    For i_index2 = 1 To num_gruppi
                        If GRUPPI_ARRAY(i_index2).ID_Db = OGGETTI_ARRAY(i_index).groupList(i_index1) And GRUPPI_ARRAY(i_index2).GroupISVisible Then
                            OGGETTI_ARRAY(i_index).groupNList(i_index1) = i_index2
                            gruppo_trovato_bool2 = True
                            Exit For
                        End If
                    Next
                Next

                If Not gruppo_trovato_bool2 And OGGETTI_ARRAY(i_index).tipo <> TypeNumber.AsciiTemp And OGGETTI_ARRAY(i_index).tipo <> TypeNumber.BooleanValue Then
                    If OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte > 0 Then
                        OGGETTI_ARRAY(i_index).tipo = TypeNumber.AsciiValue
                    Else
                        OGGETTI_ARRAY(i_index).tipo = TypeNumber.EmptyValue
                    End If
                End If
            End With
        Next

        ' With no group rows, no object could match a group in either pass, so every object other
        ' than AsciiTemp and BooleanValue is already AsciiValue or EmptyValue when this default
        ' group is made.
        If num_gruppi = 0 Then

            'questo crea un gruppo di default unico quando non viene specificato alcun
            'raggruppamento

            num_gruppi = 1
            If UBound(GRUPPI_ARRAY) < num_gruppi Then
                ReDim Preserve GRUPPI_ARRAY(num_gruppi)
            End If
            InizializzaNomiGruppiSeNonInizializzati()

            ' All name slots from 0 to 10 receive tuttiString, and so does the ID.
            For k_index = 0 To 10
                GRUPPI_ARRAY(num_gruppi).nome(k_index) = tuttiString
            Next
            GRUPPI_ARRAY(num_gruppi).ID_Db = tuttiString
            ' The array {0, 1} lists group 1. Every object receives this same array instance, so
            ' changing one object's groupNList element changes it for all of them.
            ReDim dimensione(1)
            dimensione(1) = num_gruppi
            For i_index = 1 To num_oggetti
                OGGETTI_ARRAY(i_index).groupNList = dimensione
            Next

            ' This count is overwritten by the per-group counting loop below, which also covers
            ' this group.
            GRUPPI_ARRAY(num_gruppi).numero_oggetti = num_oggetti

        End If

        ' The byte size required by the descriptor is stored for later comparison with the table
        ' size.
        n_bytes_descr = DimensioneDescrittore(db, descriptor_Coded_name)

        'parametro usato per verifica nel caso il descrittore sia inferiore alla dimensione della tabella
        BasicCalibrationInfo.num_bytes_descrittore = n_bytes_descr

        ' A descriptor larger than the table enlarges the table buffer, keeping its content, and
        ' raises the recorded table size. With a 100-byte table and a 120-byte descriptor the
        ' buffer bound becomes 119 and the size 120. The message appears only when a table size
        ' was already known.
        If n_bytes_descr > BasicCalibrationInfo.num_bytes_tabella Then
            If BasicCalibrationInfo.num_bytes_tabella > 0 Then
                Filtered_Gestione_MsgBox(silent_mode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 38, " (" & Str(BasicCalibrationInfo.num_bytes_tabella) & " <" & Str(n_bytes_descr) & ")")
            End If

            If UBound(Tabella_array_0based) < n_bytes_descr - 1 Then
                ReDim Preserve Tabella_array_0based(n_bytes_descr - 1)
            End If
            BasicCalibrationInfo.num_bytes_tabella = n_bytes_descr

        ElseIf n_bytes_descr < BasicCalibrationInfo.num_bytes_tabella Then
            num_oggetti = num_oggetti + 1
            If UBound(OGGETTI_ARRAY) < num_oggetti Then
                ReDim Preserve OGGETTI_ARRAY(num_oggetti)
                ' ReDim Preserve adds empty slots at the top, so the walk goes down from the top
                ' filling Nothing slots and stops at the first existing object. Growing from bound
                ' 10 to 12 creates slots 12 and 11 only.
                For k_index = UBound(OGGETTI_ARRAY) To 0 Step -1
                    If OGGETTI_ARRAY(k_index) IsNot Nothing Then Exit For
                    OGGETTI_ARRAY(k_index) = New OggettoDescrittoreClass
                Next
            Else
                ' When the slot already exists it is replaced, so nothing from an earlier load
                ' carries over into the tail object.
                OGGETTI_ARRAY(num_oggetti) = New OggettoDescrittoreClass
            End If
            i_index = num_oggetti
            OGGETTI_ARRAY(i_index).tipo = 51
            ' Descriptions are blanked from index 1 upward, which leaves index 0 untouched.
            For k_index = 1 To UBound(OGGETTI_ARRAY(i_index).DescrizioneOggetto)
                OGGETTI_ARRAY(i_index).DescrizioneOggetto(k_index) = ""
            Next

            OGGETTI_ARRAY(i_index).byte_inizio.QByte = n_bytes_descr
            OGGETTI_ARRAY(i_index).lunghezza_in_bytes.QByte = BasicCalibrationInfo.num_bytes_tabella - n_bytes_descr
        End If

        ' Counts for each group the objects that GroupArrayINTContiene reports as belonging to it
        ' for the current window, skipping objects turned into AsciiValue. EmptyValue objects are
        ' still counted.
        For indexG = 1 To num_gruppi

            obj_index_max = 0
            For i_index = 1 To num_oggetti
                If GroupArrayINTContiene(OGGETTI_ARRAY(i_index).groupNList, finestra_corrente, indexG) Then
                    'se la variabile non è diventata etichetta
                    If OGGETTI_ARRAY(i_index).tipo <> TypeNumber.AsciiValue Then
                        obj_index_max = obj_index_max + 1
                    End If
                End If
            Next
            GRUPPI_ARRAY(indexG).numero_oggetti = obj_index_max

        Next
        ' A group left with no counted objects is shown only when another group's ID starts with
        ' its ID followed by a dot and that group has objects. For example, an empty "A" stays
        ' visible if "A.B" or "A.B.C" has items. This can make a group visible even if its Visible
        ' column was false, and groups with objects keep their earlier visibility.
        For indexG = 1 To num_gruppi
            If GRUPPI_ARRAY(indexG).numero_oggetti = 0 Then
                Dim foundVisibleChild As Boolean = False
                For indexG2 = 1 To num_gruppi
                    If indexG2 <> indexG Then
                        If GRUPPI_ARRAY(indexG2).ID_Db.StartsWith(GRUPPI_ARRAY(indexG).ID_Db & ".") AndAlso GRUPPI_ARRAY(indexG2).numero_oggetti > 0 Then
                            foundVisibleChild = True
                            Exit For
                        End If
                    End If
                Next

                GRUPPI_ARRAY(indexG).GroupISVisible = foundVisibleChild
            End If
        Next

        ' Maps each trimmed, non-empty FactoryName to its object index. For duplicates the lowest
        ' index wins, and a Nothing name is replaced by an empty string so later code can read it.
        FactoryNameDictionary = New Dictionary(Of String, Integer)
        For i_index = 1 To num_oggetti
            If OGGETTI_ARRAY(i_index).FactoryName IsNot Nothing Then
                Dim KEY_NAME As String = OGGETTI_ARRAY(i_index).FactoryName.Trim

                If KEY_NAME <> "" Then
                    If Not FactoryNameDictionary.ContainsKey(KEY_NAME) Then
                        FactoryNameDictionary.Add(KEY_NAME, i_index)
                    End If
                End If
            Else
                OGGETTI_ARRAY(i_index).FactoryName = ""
            End If
        Next

        ' Same rule for the display identifier in the current display slot: the first index per
        ' trimmed value wins, blanks are skipped and Nothing becomes an empty string.
        DisplayIdentifierDictionary = New Dictionary(Of String, Integer)

        For i_index = 1 To num_oggetti
            If OGGETTI_ARRAY(i_index).DisplayIdentifierOggetto(DisplayIdentifierIndex + 1) IsNot Nothing Then
                Dim KEY_NAME As String = OGGETTI_ARRAY(i_index).DisplayIdentifierOggetto(DisplayIdentifierIndex + 1).Trim
                If KEY_NAME <> "" Then
                    If Not DisplayIdentifierDictionary.ContainsKey(KEY_NAME) Then
                        DisplayIdentifierDictionary.Add(KEY_NAME, i_index)
                    End If
                End If
            Else
                OGGETTI_ARRAY(i_index).DisplayIdentifierOggetto(DisplayIdentifierIndex + 1) = ""
            End If

        Next

        ' Recorded as descriptor type 1 on every successful load.
        tipo_descrittore = 1  ' già di default
        Return True

    End Function

End Class
