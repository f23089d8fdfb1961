' Part of the Calibration class. It offers a modal picker that ranks three key-field candidates by
' match percentage, and it computes inclusive start/end index ranges for the axis blocks (X, Z),
' an optional T prefix and the value block (Y) of a descriptor object from its tipo and breakpoint
' counts. It also writes text or numeric values into a byte buffer at the descriptor's start byte.
' OffsetValori reuses AreeDiMemoriaPerXYZ to return only where the Y block begins. The numeric
' writer advances a caller-held offset so that repeated calls fill consecutive cells.
Imports System.Windows.Forms
Imports System.Data.OleDb


Imports CalneZa
Imports CalneZa.CommonModuleAC

Partial Public Class Calibration



    ''' <summary>
    ''' Builds a three-row table (factory name, display name, alias name), shows it modally and
    ''' returns the chosen KeyFieldEnum, or Undefined when nothing is picked. Integer operands with
    ''' / give a Double, so a matchcount of zero gives Infinity or NaN rather than an exception.
    ''' </summary>
    Private Function SelectKeyField(ByVal owner As Form, ByVal matchcount As Integer, ByVal Factories As Integer, ByVal DisplayNames As Integer, ByVal Aliases As Integer) As KeyFieldEnum
        Dim MyFrmListaStringhe As New FrmListaStringhePlain
        Dim row As DataRow
        Carico_lingua_form(TextDataSet, _languageCode, MyFrmListaStringhe, "frmListaStringhePlain", False)
        MyFrmListaStringhe.SearchVisible = False
        MyFrmListaStringhe.My_MultiSelectFlag = False
        MyFrmListaStringhe.My_RecordsCount = 0
        ' Must start as Nothing, because the test after ShowDialog treats a still-empty record as
        ' a cancelled choice.
        MyFrmListaStringhe.My_Record = Nothing

        MyFrmListaStringhe.My_List = New DataTable
        MyFrmListaStringhe.My_Rowfilter = ""
        ' Index stores the enum value that is read back from the selected record, so it must stay
        ' numeric and match KeyFieldEnum.
        MyFrmListaStringhe.My_List.Columns.Add(AggiungiCampo("Index", 3, Nothing))
        MyFrmListaStringhe.My_List.Columns.Add(AggiungiCampo("KeyField", 10, Nothing))
        MyFrmListaStringhe.My_List.Columns.Add(AggiungiCampo("MatchRate", 7, Nothing))


        MyFrmListaStringhe.Text = GetMenuItem(DictionaryDataSet, "Dictionary", _languageCode, "KeyField", "", Nothing, False)

        row = MyFrmListaStringhe.My_List.NewRow
        row("Index") = KeyFieldEnum.FactoryName
        row("Keyfield") = GetMenuItem(DictionaryDataSet, "Dictionary", _languageCode, "FactoryName", "", Nothing, False)
        ' Example: matchcount 40 and Factories 30 give (30/40)*100 = 75.
        row("MatchRate") = (Factories / matchcount) * 100

        MyFrmListaStringhe.My_List.Rows.Add(row)

        row = MyFrmListaStringhe.My_List.NewRow
        row("Index") = KeyFieldEnum.DisplayName
        row("KeyField") = GetMenuItem(DictionaryDataSet, "Dictionary", _languageCode, "DisplayName", "", Nothing, False)
        row("MatchRate") = (DisplayNames / matchcount) * 100
        MyFrmListaStringhe.My_List.Rows.Add(row)

        row = MyFrmListaStringhe.My_List.NewRow
        row("Index") = KeyFieldEnum.ASAPName
        row("KeyField") = GetMenuItem(DictionaryDataSet, "Dictionary", _languageCode, "ASAPName", "", Nothing, False)
        row("MatchRate") = (Aliases / matchcount) * 100
        MyFrmListaStringhe.My_List.Rows.Add(row)

        ' Requests descending order on MatchRate, which puts the best-matching key field at the
        ' top of the list.
        SortDataTable(MyFrmListaStringhe.My_List, "MatchRate", " DESC")

        ' A 2x2 array where each row pairs a table column name with its localized header. Only
        ' KeyField and MatchRate are listed here.
        ReDim MyFrmListaStringhe.My_ColumnNamesToShowInTheVariableList(1, 1)

        MyFrmListaStringhe.My_ColumnNamesToShowInTheVariableList(0, 0) = "KeyField"
        MyFrmListaStringhe.My_ColumnNamesToShowInTheVariableList(0, 1) = GetMenuItem(DictionaryDataSet, "Dictionary", _languageCode, "KeyField", "", Nothing, False)
        MyFrmListaStringhe.My_ColumnNamesToShowInTheVariableList(1, 0) = "MatchRate"
        MyFrmListaStringhe.My_ColumnNamesToShowInTheVariableList(1, 1) = GetMenuItem(DictionaryDataSet, "Dictionary", _languageCode, "MatchRate", "", Nothing, False)

        MyFrmListaStringhe.CaricaValori()
        Dim oldvisible As Boolean
        ' Saves the flag and restores it after the dialog closes, so a caller that already had it
        ' set keeps its value.
        oldvisible = IsPickerShowing
        IsPickerShowing = True
        MyFrmListaStringhe.ShowDialog(owner)
        IsPickerShowing = oldvisible

        ' Returns Undefined and disposes the form on this path too, so the form is released
        ' whichever way the dialog ends.
        If MyFrmListaStringhe.My_Record Is Nothing Then
            SelectKeyField = KeyFieldEnum.Undefined
            MyFrmListaStringhe.Dispose()
            Exit Function
        End If

        ' Multi-select is off, so only the first selected record is read.
        SelectKeyField = CType(MyFrmListaStringhe.My_Record(0).Item("Index"), KeyFieldEnum)
        MyFrmListaStringhe.Dispose()
    End Function

    ''' <summary>
    ''' Returns where the Y block starts for tipo 2, 3, 4, 5, 7 and 8, and 0 for every other tipo.
    ''' Example: tipo 7 with Bp1Count 5 gives Y0 = 5.
    ''' </summary>
    Public Function OffsetValori(ByVal oggetto As OggettoDescrittoreClass) As Integer
        Dim T0 As Integer
        Dim T1 As Integer
        Dim X0 As Integer
        Dim X1 As Integer
        Dim Y0 As Integer
        Dim Y1 As Integer
        Dim Z0 As Integer
        Dim Z1 As Integer
        ' ottengo gli indici, a partire dalla posizione zero, per estrarre i dati dell'oggetto passato allo scopo
        ' di trasferirli all'oggetto dalla DLL.

        Select Case oggetto.tipo
            Case 2, 3, 4, 5, 7, 8
                AreeDiMemoriaPerXYZ(oggetto, T0, T1, X0, X1, Y0, Y1, Z0, Z1)
                Return Y0
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Lays out X, then Z, then Y in consecutive blocks and returns each block's inclusive first
    ''' and last index. Tipos 60–75 start every present block at 0 instead.
    ''' </summary>
    Public Sub AreeDiMemoriaPerXYZ(ByVal oggetto As OggettoDescrittoreClass, ByRef T0 As Integer, ByRef T1 As Integer, ByRef X0 As Integer, ByRef X1 As Integer, ByRef Y0 As Integer, ByRef Y1 As Integer, ByRef Z0 As Integer, ByRef Z1 As Integer)
        ' aggiornato 31 10 2013
        Dim offsett As Integer

        offsett = 0
        ' -1 marks a block as absent. T stays -1 except in the 3D branches of tipo 3 and 5.
        T0 = -1
        T1 = -1
        Y0 = -1
        Y1 = -1
        X0 = -1
        X1 = -1
        Z0 = -1
        Z1 = -1
        With oggetto
            Select Case .tipo
                ' Example with Bp1Count 4: X covers 0..3 and Y covers 4..7.
                Case 7 ' 1 x
                    offsett = 0
                    X0 = offsett + 0
                    X1 = offsett + .Bp1Count - 1
                    offsett = offsett + .Bp1Count

                    Y0 = offsett + 0
                    Y1 = offsett + .Bp1Count - 1

                ' X holds Bp1Count entries from 0, and Y is a single entry at 0.
                Case 60 '1x
                    offsett = 0
                    X0 = offsett + 0
                    X1 = offsett + .Bp1Count - 1

                    offsett = 0
                    Y0 = offsett + 0
                    Y1 = offsett + 0

                Case 67
                    offsett = 0

                    X0 = offsett + 0
                    X1 = offsett + 0
                    offsett = 0

                    Y0 = offsett + 0
                    Y1 = offsett + .Bp1Count - 1

                ' Example with Bp1Count 3 and Bp2Count 2: X covers 0..2, Z covers 3..4 and Y
                ' covers 5..10, which is 3*2 = 6 values.
                Case 8

                    offsett = 0
                    X0 = offsett + 0
                    X1 = offsett + .Bp1Count - 1
                    offsett = offsett + .Bp1Count

                    Z0 = offsett + 0
                    Z1 = offsett + .Bp2Count - 1
                    offsett = offsett + .Bp2Count

                    Y0 = offsett + 0
                    Y1 = offsett + .Bp2Count * .Bp1Count - 1

                ' X and Z are single entries at 0, and Y holds the full Bp1Count*Bp2Count grid
                ' from 0.
                Case 68

                    offsett = 0
                    X0 = offsett + 0
                    X1 = offsett + 0
                    offsett = 0

                    Z0 = offsett + 0
                    Z1 = offsett + 0
                    offsett = 0

                    Y0 = offsett + 0
                    Y1 = offsett + .Bp2Count * .Bp1Count - 1

                Case 2

                    ' Only mode 0 reserves an X block ahead of Y. In any other mode X stays -1 and
                    ' Y starts at 0.
                    Select Case .RangeCorrectionModeForEquiSpacedBP
                        Case 0
                            offsett = 0
                            X0 = offsett + 0
                            X1 = offsett + .Bp1Count - 1
                            offsett = offsett + .Bp1Count
                        Case Else
                            offsett = 0
                    End Select


                    Y0 = offsett + 0
                    Y1 = offsett + .Bp1Count - 1
                Case 72
                    X0 = 0
                    X1 = 0
                    Y0 = 0
                    Y1 = .Bp1Count - 1

                Case 62
                    ' offsett is still 0 from the initialization above, so X is a single entry at
                    ' 0.
                    X0 = offsett + 0
                    X1 = offsett + 0
                    offsett = 0

                    Y0 = offsett + 0
                    Y1 = offsett + .Bp1Count - 1

                Case 3

                    ' When Equispaziato is True, X and Z stay -1 and Y starts at 0.
                    If .Equispaziato = False Then
                        If .ThreeD_type = False Then
                            offsett = 0
                            X0 = offsett + 0
                            X1 = offsett + .Bp1Count - 1
                            offsett = offsett + .Bp1Count
                            Z0 = offsett + 0
                            Z1 = offsett + .Bp2Count - 1
                            offsett = offsett + .Bp2Count
                        Else
                            ' T covers 0..1 and X then starts at 1. Z and Y follow as in the
                            ' non-3D branch, shifted by one.
                            T0 = offsett + 0
                            T1 = offsett + 1
                            offsett = 1
                            X0 = offsett + 0
                            X1 = offsett + .Bp1Count - 1
                            offsett = offsett + .Bp1Count
                            Z0 = offsett + 0
                            Z1 = offsett + .Bp2Count - 1
                            offsett = offsett + .Bp2Count
                        End If
                    End If

                    Y0 = offsett + 0
                    Y1 = offsett + .Bp2Count * .Bp1Count - 1

                Case 73

                    X0 = 0
                    X1 = 0
                    Z0 = 0
                    Z1 = 0
                    Y0 = 0
                    Y1 = .Bp2Count * .Bp1Count - 1

                Case 63 ' 1 x 1 y
                    offsett = 0
                    X0 = offsett + 0
                    X1 = offsett + 0
                    offsett = 0

                    Z0 = offsett + 0
                    Z1 = offsett + 0
                    offsett = 0

                    Y0 = offsett + 0
                    Y1 = offsett + .Bp2Count * .Bp1Count - 1

                ' Each block here is twice the breakpoint count. Example with Bp1Count 3: X covers
                ' 0..5 and Y covers 6..11.
                Case 4
                    offsett = 0
                    X0 = offsett + 0
                    X1 = offsett + .Bp1Count * 2 - 1
                    offsett = offsett + .Bp1Count * 2

                    Y0 = offsett + 0
                    Y1 = offsett + .Bp1Count * 2 - 1

                Case 74
                    X0 = 0
                    X1 = 0

                    Y0 = 0
                    Y1 = .Bp1Count * 2 - 1

                Case 61

                    offsett = 0
                    X0 = offsett + 0
                    X1 = offsett + .Bp1Count * 2 - 1
                    offsett = 0

                    Y0 = offsett + 0
                    Y1 = offsett + 0


                Case 64
                    offsett = 0

                    X0 = offsett + 0
                    X1 = offsett + 0
                    offsett = 0

                    Y0 = offsett + 0
                    Y1 = offsett + .Bp1Count * 2 - 1
                ' Like tipo 8, but every count is doubled. The 3D variant reserves T from 0 to 2
                ' and starts X at 2.
                Case 5

                    If .ThreeD_type = False Then
                        offsett = 0
                        X0 = offsett + 0
                        X1 = offsett + .Bp1Count * 2 - 1
                        offsett = offsett + .Bp1Count * 2

                        Z0 = offsett + 0
                        Z1 = offsett + .Bp2Count * 2 - 1
                        offsett = offsett + .Bp2Count * 2

                        Y0 = offsett + 0
                        Y1 = offsett + .Bp2Count * .Bp1Count * 2 - 1

                    Else

                        offsett = 0
                        T0 = offsett + 0
                        T1 = offsett + 2
                        offsett = 2
                        X0 = offsett + 0
                        X1 = offsett + .Bp1Count * 2 - 1
                        offsett = offsett + .Bp1Count * 2

                        Z0 = offsett + 0
                        Z1 = offsett + .Bp2Count * 2 - 1
                        offsett = offsett + .Bp2Count * 2

                        Y0 = offsett + 0
                        Y1 = offsett + .Bp2Count * .Bp1Count * 2 - 1
                    End If


                Case 75
                    X0 = 0
                    X1 = 0
                    Z0 = 0
                    Z1 = 0

                    Y0 = 0
                    Y1 = .Bp2Count * .Bp1Count * 2 - 1
                Case 65
                    offsett = 0
                    X0 = offsett + 0
                    X1 = offsett + 0
                    offsett = 0

                    Z0 = offsett + 0
                    Z1 = offsett + 0
                    offsett = 0

                    Y0 = offsett + 0
                    Y1 = offsett + .Bp2Count * .Bp1Count * 2 - 1

                ' Only Y is set, from 0 to lunghezza_in_bytes.QByte. X, Z and T stay -1.
                Case 1
                    offsett = 0

                    Y0 = offsett + 0
                    Y1 = offsett + .lunghezza_in_bytes.QByte

                ' Y is a single entry at 0.
                Case 9 ' 1 x
                    offsett = 0

                    Y0 = offsett + 0
                    Y1 = offsett + 0

                Case Else
                    offsett = 0

                    Y0 = offsett + 0
                    Y1 = offsett + .lunghezza_in_bytes.QByte
            End Select
        End With
    End Sub


    ''' <summary>
    ''' Writes the text as one byte per character, starting at byte_inizio. The text is padded with
    ''' spaces to QByte characters, and characters beyond QByte are not written. A character whose
    ''' Asc code falls outside 0..255 makes Convert.ToByte throw. The buffer must reach
    ''' byte_inizio+QByte.
    ''' </summary>
    Public Sub DaNomeVariabileEValoreStringaAssegnaByteInBufferBinario(ByVal finestra As Integer, ByVal oggetto As OggettoDescrittoreClass, ByVal nomevariabile As String, ByVal stringa As String, ByRef buffone() As Byte)
        Dim indice As Integer
        Dim defaultvalue As String

        With oggetto
            defaultvalue = stringa.PadRight(.lunghezza_in_bytes.QByte, " "c)
            ' scrivo in call unlock command il valore corretto della password in formato binario

            For indice = 0 To .lunghezza_in_bytes.QByte - 1
                buffone(.byte_inizio.QByte + indice) = Convert.ToByte(Asc(defaultvalue.Substring(indice, 1)))
            Next
        End With
    End Sub
    ''' <summary>
    ''' Parses valoreing, scales it through the descriptor row rigadescrittore and writes
    ''' BytesSingolaVar bytes at byte_inizio+offset. It then advances offset, so successive calls
    ''' fill consecutive table cells. Sizes other than 1, 2 or 4 write nothing and leave offset
    ''' unchanged.
    ''' </summary>
    Public Sub DaNomeVariabileEValoreNumericaAssegnaByteInBufferBinarioDellaTabella(ByVal finestra As Integer, ByVal oggetto As OggettoDescrittoreClass, ByVal rigadescrittore As Integer, ByRef offset As Integer, ByVal nomevariabile As String, ByVal valoreing As String, ByRef buffone() As Byte)
        Dim indice As Integer
        Dim defaultvalue As Double
        Dim arraybytes() As Byte

        With oggetto
            defaultvalue = ValTollerante_EsaDecSeparatori(valoreing, False)

            ' A 4-byte float goes through the row's Scaling to single precision before encoding.
            If .FloatValue = True And .BytesSingolaVar = 4 Then
                arraybytes = BitConverter.GetBytes(.riga(rigadescrittore).Scaling.IngToIng_Scaled_to_Orig_X_Single(CSng(defaultvalue), False))
                ' BitConverter returns the host's byte order, little-endian on the usual Windows
                ' targets. Reversing puts the most significant byte first for devices whose LSBMSB
                ' is False.
                If _communication.DevIDVAR(BasicCalibrationInfo.Devicename).LSBMSB = False Then
                    Array.Reverse(arraybytes)
                End If

                For indice = 0 To .BytesSingolaVar - 1
                    buffone(.byte_inizio.QByte + indice + offset) = arraybytes(indice)
                Next
                offset = offset + .BytesSingolaVar

            ElseIf .BytesSingolaVar = 4 Or .BytesSingolaVar = 2 Then
                Dim val As UInteger
                ' tipo 10 skips scaling. CUInt rounds to the nearest integer and throws for
                ' negative values or values too large for UInteger.
                If oggetto.tipo = 10 Then
                    val = CUInt(defaultvalue)
                Else
                    val = CType(.riga(rigadescrittore).Scaling.Ingtobin_X(defaultvalue, .BytesSingolaVar, .Signed, False), UInteger)
                End If
                arraybytes = BitConverter.GetBytes(val)
                If .BytesSingolaVar = 2 Then
                    ' Keeps the low-order two bytes before any reversal. Example: 0x1234 gives 34
                    ' 12 00 00, trimmed to 34 12, and reversed to 12 34.
                    Array.Resize(arraybytes, 2)
                End If
                If _communication.DevIDVAR(BasicCalibrationInfo.Devicename).LSBMSB = False Then
                    Array.Reverse(arraybytes)
                End If

                For indice = 0 To .BytesSingolaVar - 1
                    buffone(.byte_inizio.QByte + indice + offset) = arraybytes(indice)
                Next
                offset = offset + .BytesSingolaVar

            Else

                ' A single byte needs no byte-order handling. CType to Byte rounds and throws
                ' outside 0..255.
                If .BytesSingolaVar = 1 Then
                    ReDim arraybytes(0)
                    If oggetto.tipo = 10 Then
                        arraybytes(0) = CType(defaultvalue, Byte)
                    Else
                        arraybytes(0) = CByte(.riga(rigadescrittore).Scaling.Ingtobin_X(defaultvalue, .BytesSingolaVar, .Signed, False))
                    End If
                    For indice = 0 To .BytesSingolaVar - 1
                        buffone(.byte_inizio.QByte + indice + offset) = arraybytes(indice)
                    Next
                    ' The offset advances by one byte, matching the 2- and 4-byte branches.
                    offset = offset + .BytesSingolaVar
                End If
            End If

        End With
    End Sub

End Class
