' Helpers for calibration descriptors read device DataSet tables filtered by CalibrationTypeID.
' They size the descriptor's byte layout, fill OggettoDescrittoreClass objects with scaling,
' formula, increment and limit data, and sort those objects by start offset. Other routines build
' DataTable filter strings, decide whether calibrations count as validated, and turn S-record
' files and ASCII or XML tables into byte arrays or binary files. They also write a name/date/time
' header and checksum bytes into table buffers. ConvertiRigaArray calls
' RicavaOggettiDescrittore_GetScala first and stops if it fails, and both table converters rely on
' ConvertiTabellaInArrayBase0 for ASCII parsing.
Imports System.IO
Imports System.Runtime.InteropServices
Imports CalneZa.ArrayModule
Imports CalneZa.StringModule

Partial Public Module ECTCalibrationMethods

    ' returns the number of bytes of the descriptor
    Public Function DimensioneDescrittore(ByVal DeviceDataSet As DataSet, ByVal CalibrationTypeID As String) As Integer

        ' ris keeps the furthest end (OffsetByte + NByte) over every matching row of every table,
        ' so gaps are counted and overlaps are not. Example: rows at offset 0 with 4 bytes and
        ' offset 10 with 2 bytes give 12. With no matching rows the result is 0.
        Dim ris As Integer = 0


        ' campi singoli
        For Each CalibrationLimitsRow As DataRow In DeviceDataSet.Tables("CalibrationLimits").Select("CalibrationTypeID='" & CalibrationTypeID & "'")
            If ris < CInt(CalibrationLimitsRow("OffsetByte")) + CInt(CalibrationLimitsRow("NByte")) Then
                ris = CInt(CalibrationLimitsRow("OffsetByte")) + CInt(CalibrationLimitsRow("NByte"))
            End If
        Next

        ' campi valorizzati
        For Each CalibrationValuesRow As DataRow In DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID='" & CalibrationTypeID & "'")
            If ris < CInt(CalibrationValuesRow("OffsetByte")) + CInt(CalibrationValuesRow("NByte")) Then
                ris = CInt(CalibrationValuesRow("OffsetByte")) + CInt(CalibrationValuesRow("NByte"))
            End If
        Next

        ' campi valorizzati con assi (punti di lavoro)
        If DeviceDataSet.Tables.Contains("CalibrationSharedAxes") Then
            For Each CalibrationSharedAxesRow As DataRow In DeviceDataSet.Tables("CalibrationSharedAxes").Select("CalibrationTypeID='" & CalibrationTypeID & "'")
                If ris < CInt(CalibrationSharedAxesRow("OffsetByte")) + CInt(CalibrationSharedAxesRow("NByte")) Then
                    ris = CInt(CalibrationSharedAxesRow("OffsetByte")) + CInt(CalibrationSharedAxesRow("NByte"))
                End If
            Next
        End If
        ' curve
        For Each CalibrationCurvesRow As DataRow In DeviceDataSet.Tables("CalibrationCurves").Select("CalibrationTypeID='" & CalibrationTypeID & "'")
            If ris < CInt(CalibrationCurvesRow("OffsetByte")) + CInt(CalibrationCurvesRow("NByte")) Then
                ris = CInt(CalibrationCurvesRow("OffsetByte")) + CInt(CalibrationCurvesRow("NByte"))
            End If
        Next

        ' mappe
        For Each CalibrationMapsRow As DataRow In DeviceDataSet.Tables("CalibrationMaps").Select("CalibrationTypeID='" & CalibrationTypeID & "'")
            If ris < CInt(CalibrationMapsRow("OffsetByte")) + CInt(CalibrationMapsRow("NByte")) Then
                ris = CInt(CalibrationMapsRow("OffsetByte")) + CInt(CalibrationMapsRow("NByte"))
            End If
        Next

        ' cuboidi
        For Each CalibrationCuboidsRow As DataRow In DeviceDataSet.Tables("CalibrationCuboids").Select("CalibrationTypeID='" & CalibrationTypeID & "'")
            If ris < CInt(CalibrationCuboidsRow("OffsetByte")) + CInt(CalibrationCuboidsRow("NByte")) Then
                ris = CInt(CalibrationCuboidsRow("OffsetByte")) + CInt(CalibrationCuboidsRow("NByte"))
            End If
        Next


        Return ris
    End Function
    ' riordina gli ogg. per byte di inizio dentro il descrittore
    Public Sub RiordinaOggettiInBaseAOffset(ByVal Oggetti() As OggettoDescrittoreClass)
        ' Oggetti is 1-based: objects sit in slots 1..Ubond and slot 0 is ignored. puntatoreLista
        ' is 0-based, and its entry i stands for Oggetti(i + 1).
        Dim Ubond As Integer = UBound(Oggetti)


        Dim puntatoreLista(0 To Ubond - 1) As QtypElement


        For i As Integer = 0 To Ubond - 1
            puntatoreLista(i).Index = i
            ' The sort key is the start byte plus the bit as a fraction, so bits order objects
            ' within one byte. Example: byte 3, bit 4 gives 3.5, which sorts after byte 3, bit 0
            ' (3.0).
            puntatoreLista(i).Value = Val(Oggetti(i + 1).byte_inizio.QByte + Oggetti(i + 1).byte_inizio.QBit / 8)
        Next
        ' After this call, puntatoreLista(i).Index is used as the 0-based position of the i-th
        ' object in offset order.
        QuickSortNumbers(puntatoreLista, 0, Ubond - 1)

        ' riordina lista oggetti

        Dim TempListaOggetti(Ubond) As OggettoDescrittoreClass
        ' These placeholders are all overwritten by the copy loop below; slot 0 stays Nothing.
        For i As Integer = 1 To UBound(TempListaOggetti)
            TempListaOggetti(i) = New OggettoDescrittoreClass
        Next

        For i As Integer = 0 To Ubond - 1
            ' The reordering goes through a temporary array because writing straight into Oggetti
            ' would overwrite entries that still have to be read.
            TempListaOggetti(i + 1) = Oggetti(puntatoreLista(i).Index + 1)

        Next

        For i As Integer = 0 To Ubond - 1
            ' Oggetti is passed ByVal, but arrays are reference types, so the caller's array comes
            ' out reordered.
            Oggetti(i + 1) = TempListaOggetti(i + 1)
        Next


    End Sub
    ' converte riga da tab dei limiti a quello di calibrazione
    Public Function ConvertiRigaArray(ByVal DeviceDataSet As DataSet, ByVal CalibrationTypeID As String, ByVal Riga As DataRow, ByVal PrefixAndUnderscore As String, ByVal IndiceRiga As Integer, ByRef Oggetti() As OggettoDescrittoreClass, ByVal indiceoggetto As Integer) As Boolean
        Dim Increments() As DataRow
        Dim typeRiga As Short

        ' sulle tabelle specifiche setup e learn c'è sempre anche il campo 
        typeRiga = Oggetti(indiceoggetto).tipo
        ' For object types 72 and 74, only the "Var_" columns are processed; any other prefix
        ' returns True and leaves the object unchanged.
        If typeRiga = 72 OrElse typeRiga = 74 Then
            If PrefixAndUnderscore <> "Var_" Then
                Return True
            End If
        End If

        ' Scaling or formula data is loaded first; if that fails, nothing below (label, limits,
        ' reference channel) is written.
        If Not RicavaOggettiDescrittore_GetScala(DeviceDataSet, CalibrationTypeID, Riga, PrefixAndUnderscore, Oggetti(indiceoggetto), IndiceRiga) Then
            Return False
        End If


        If PrefixAndUnderscore = "Var_" Then

            ' Increment data is read only for the "Var_" prefix when the row has an IncrementID
            ' column. An empty ID leaves the increment fields and IncrementiDefiniti as they were.
            If Riga.Table.Columns.Contains("Var_IncrementID") Then
                ' Var_IncrementID
                Dim IncrementID As String = CStr(Riga("Var_IncrementID"))
                ' update 16-1-2008 
                If IncrementID <> "" Then
                    Increments = DeviceDataSet.Tables("Increments").Select("ID='" & IncrementID & "'")
                    ' An IncrementID with no matching Increments row makes the conversion fail;
                    ' when several rows match, the first one is used.
                    If Increments.Length < 1 Then
                        Return False
                        ' 1-alg. 2-%
                    Else
                        Dim deltaincrementoinadc As Boolean = False
                        ' A Type of 1 sets db_PercentChange to True; any other Type sets it to
                        ' False.
                        If CInt(Increments(0)("Type")) = 1 Then
                            deltaincrementoinadc = True
                        End If
                        Oggetti(indiceoggetto).db_PercentChange = deltaincrementoinadc
                        Oggetti(indiceoggetto).db_IncrementoIngBase = CDbl(Increments(0)("AlgebraicSmallIncrement"))
                        Oggetti(indiceoggetto).db_IncrementoIngShift = CDbl(Increments(0)("AlgebraicLargeIncrement"))
                        Oggetti(indiceoggetto).db_IncrementoPercBase = CDbl(Increments(0)("PercentageSmallIncrement"))
                        Oggetti(indiceoggetto).db_IncrementoPercShift = CDbl(Increments(0)("PercentageLargeIncrement"))
                        Oggetti(indiceoggetto).IncrementiDefiniti = True
                    End If
                End If
            End If

        End If


        ' nome descrittore						
        Oggetti(indiceoggetto).riga(IndiceRiga).VarName = CStr(Riga(PrefixAndUnderscore & "Label"))

        ' campo limiti modificato
        If CDbl(Riga(PrefixAndUnderscore & "Min")) <> CDbl(Riga(PrefixAndUnderscore & "MinEdit")) Or CDbl(Riga(PrefixAndUnderscore & "Max")) <> CDbl(Riga(PrefixAndUnderscore & "MaxEdit")) Then
            ' If either bound differs from its edited value, both edited bounds are stored and the
            ' flag is set. Example: Min 0/MinEdit 0 with Max 100/MaxEdit 80 stores 0 and 80 with
            ' the flag True.
            Oggetti(indiceoggetto).riga(IndiceRiga).MinEdit = CDbl(Riga(PrefixAndUnderscore & "MinEdit"))
            Oggetti(indiceoggetto).riga(IndiceRiga).MaxEdit = CDbl(Riga(PrefixAndUnderscore & "MaxEdit"))
            Oggetti(indiceoggetto).riga(IndiceRiga).MinMaxEditflag = True
        Else
            ' With unedited limits the originals are copied, but MinMaxEditflag is not cleared, so
            ' a flag set earlier on this row stays set.
            Oggetti(indiceoggetto).riga(IndiceRiga).MinEdit = CDbl(Riga(PrefixAndUnderscore & "Min"))
            Oggetti(indiceoggetto).riga(IndiceRiga).MaxEdit = CDbl(Riga(PrefixAndUnderscore & "Max"))
        End If

        ' campo a riferimento tabella virtuale
        If CStr(Riga(PrefixAndUnderscore & "ReferenceChannel")) <> "" Then
            ' A reference channel name takes precedence. Without one, "-1" is written only when
            ' edited limits were flagged; otherwise StatTabOFactoryName is left as it was.
            Oggetti(indiceoggetto).riga(IndiceRiga).StatTabOFactoryName = CStr(Riga(PrefixAndUnderscore & "ReferenceChannel"))
        Else
            ' campo ECT non a rif e con limiti modificati --> ContienteCostVirt=-1
            If Oggetti(indiceoggetto).riga(IndiceRiga).MinMaxEditflag Then
                Oggetti(indiceoggetto).riga(IndiceRiga).StatTabOFactoryName = "-1"
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' For the listed type codes the axis data lives in CalibrationSharedAxes. The row is found by
    ''' the FactoryName under the given prefix, and the caller gets that row with the prefix
    ''' "BreakPoint1_" and the shared-axes flag set. The result is Nothing when the table is missing
    ''' or the name matches zero or several rows. Other types return the input row and prefix
    ''' unchanged.
    ''' </summary>
    Public Function GetBpRow(ByVal nometabella As String, ByVal riga As DataRow, ByVal prefisso As String, ByRef prefissoCorretto As String, ByRef tipoConAssiCondivisi As Boolean) As DataRow
        Dim tipocorretto As Integer = CInt(riga("Type"))
        If tipocorretto = 62 OrElse tipocorretto = 63 OrElse tipocorretto = 64 OrElse tipocorretto = 65 OrElse tipocorretto = 67 OrElse tipocorretto = 68 Then
            tipoConAssiCondivisi = True
            prefissoCorretto = "BreakPoint1_"

            ' Starting from an empty array means a missing CalibrationSharedAxes table falls
            ' through to the Nothing result.
            Dim righeAsse() As DataRow = {}
            If riga.Table.DataSet.Tables.Contains("CalibrationSharedAxes") Then
                righeAsse = riga.Table.DataSet.Tables("CalibrationSharedAxes").Select("FactoryName='" & CStr(riga(prefisso & "FactoryName")) & "'")
            End If
            If righeAsse.Length = 1 Then
                Return righeAsse(0)
            Else
                Return Nothing
            End If
        Else
            tipoConAssiCondivisi = False
            prefissoCorretto = prefisso
            Return riga
        End If
    End Function

    'genero la stringa filtro per la selezione della parte LEARN della tabella CalibrationValues
    Public Function SelectionFilter(ByVal dt As DataTable, ByVal CalibrationTypeID As String, ByVal OnlyOpen As Boolean, ByVal OnlyWithAsapName As Boolean, ByVal commonExtraFilter As String) As String
        ' The result is a DataTable.Select expression, and commonExtraFilter is appended verbatim,
        ' so it must bring its own connector such as " AND (...)". Example: ID "X" with OnlyOpen
        ' gives "CalibrationTypeID='X' AND (Open = True)".
        Dim FilterOfOpenFields As String = ""
        If OnlyOpen Then
            FilterOfOpenFields = " AND (Open = True)"
        End If
        Dim FilterOfWithAsapName As String = ""
        ' The ASAPName clause is added only when the column exists, because Select fails on an
        ' expression naming an unknown column.
        If dt.Columns.Contains("ASAPName") And OnlyWithAsapName Then
            FilterOfWithAsapName = " AND (ASAPName <> '')"
        End If
        Return "CalibrationTypeID='" & CalibrationTypeID & "'" & FilterOfOpenFields & FilterOfWithAsapName & commonExtraFilter
    End Function


    ' modificato con controllo esito validazione in 4.12.653 (4.13.580-->4.14.699)
    Public Function CalibrazioniValide(ByVal db As DataSet) As Boolean

        ' Decision order: no CalibrationTypes table gives False. No ELFData table or an empty
        ' ELFName gives True. Otherwise the stored validation flag decides, and a missing
        ' ValidationResult table gives False.
        If Not db.Tables.Contains("CalibrationTypes") Then
            Return False
        End If

        If Not db.Tables.Contains("ELFData") Then
            Return True
        End If

        ' Rows(0) requires ELFData to hold at least one row.
        If UCase(StringaNonNull(db.Tables("ELFData").Rows(0), "ELFName")) = "" Then
            Return True
        End If


        If db.Tables.Contains("ValidationResult") Then
            ' Only the first row of ValidationResult is consulted.
            Return CBool(db.Tables("ValidationResult").Rows(0)("CalibrationsValidationResult"))
        End If


        Return False

    End Function

    ' funzione di conversione file s19 in array a partire da indirizzo di memoria di inizio memstartingaddress fino a fine(che è incluso)
    Public Function ConvertiDaSrecord(ByVal OpenedFile As String, ByRef Buffer() As Byte, ByRef errormessage As String, ByVal memStartAddress As UInt32, ByVal memEndAddress As UInt32) As Integer

        ' A fixed temporary file receives the converted image. Any leftover copy is deleted first
        ' so an old image is never read back.
        Dim PathFileBin As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\" & "Bin.tmp"
        If File.Exists(PathFileBin) Then
            File.Delete(PathFileBin)
        End If


        ' 0 - 6 bytes per 6 bytes non fillare con Oxff
        Dim ris As Integer = s19tobin_doConversionEB(OpenedFile, PathFileBin, 0, memStartAddress, memEndAddress)

        ' A return of 0 from s19tobin_doConversionEB means success. The same code is passed back
        ' to the caller, and on failure Buffer is left untouched.
        If ris = 0 Then

            ' lettura file binario
            Buffer = My.Computer.FileSystem.ReadAllBytes(PathFileBin)
            errormessage = ""
        Else

            ' errormessage is pre-filled with 255 spaces so s19tobin_getErrorMsg has a string of
            ' the size it is told to fill.
            Dim buff_size As Integer = 255

            errormessage = Space(buff_size)
            ' il testo dell'errore è in errormessage
            s19tobin_getErrorMsg(ris, errormessage, buff_size)

        End If


        ' cancellazione file binario temporaneo
        If File.Exists(PathFileBin) Then
            ' The temporary file is removed on both the success and the error path.
            File.Delete(PathFileBin)
        End If

        Return ris
    End Function

    ' aggiunge a buffer tabella header di 32 char e inserisce data e ora
    Public Sub AggiornaIntestazioneBufferTabella(ByVal NomeTabellaRichiesto As String, ByVal LunghezzaMassima As Integer, ByVal offset As Integer, ByVal BufferTabella_Scaricata() As Byte, ByRef Nometabella As String, ByRef DataTabella As String, ByRef OraTabella As String)
        ' aggiunge nome + data + ora in header
        Dim Temp As String

        ' The header is the name on the left, space padding, then " " + date and " " + time at the
        ' right end, all within LunghezzaMassima characters. Date and time are added only when at
        ' least 17 characters remain after the name. Example: length 32 with name "TAB1" leaves
        ' 28, so date and time are appended and spaces fill to 32.
        If LunghezzaMassima = 0 Then
            Return
        End If

        Nometabella = NomeTabellaRichiesto.Trim
        If Nometabella.Length > LunghezzaMassima Then
            Nometabella = Strings.Left(Nometabella, LunghezzaMassima)
        End If

        If LunghezzaMassima - 17 >= Nometabella.Length Then
            DataTabella = " " & DataMeseGiornoAnno()
            OraTabella = " " & OreMinuti()
            Dim zerofiller = ""
            If Nometabella.Length + DataTabella.Length + OraTabella.Length < LunghezzaMassima Then
                zerofiller = Space(LunghezzaMassima - (Nometabella.Length + DataTabella.Length + OraTabella.Length))
            End If
            ' When there is no room, DataTabella and OraTabella are not assigned and keep the
            ' caller's values.
            Temp = Nometabella & zerofiller & DataTabella & OraTabella
        Else
            Temp = Nometabella
        End If


        Dim LunghezzaMaxDescrittore As Integer = LunghezzaMassima
        If LunghezzaMaxDescrittore = 0 Then LunghezzaMaxDescrittore = 32

        ' copio il descrittore nella stringa temporanea
        Temp = Strings.Left(Temp + Space(LunghezzaMaxDescrittore), LunghezzaMaxDescrittore)
        Temp = Temp.PadRight(LunghezzaMaxDescrittore, " "c)


        ' copio  temporanea nel buffer interi del descrittore 
        For i As Integer = 0 To LunghezzaMaxDescrittore - 1
            If UBound(BufferTabella_Scaricata) >= offset + i Then
                ' Each character is written as its Asc code. Positions past the end of the buffer
                ' are skipped, so a header near the end is truncated rather than raising an error.
                BufferTabella_Scaricata(offset + i) = Asc(Mid(Temp, i + 1, 1))
            End If
        Next


    End Sub

    ' inserisce checksum nel buffer della tabella
    Public Sub AggiornaCheckSumBufferTabella(ByVal BufferTabella() As Byte, ByVal CheckSumArray() As Byte, ByVal Size As Integer, ByVal Offset As Integer)

        ' Size bytes are copied from CheckSumArray to BufferTabella from Offset on, and target
        ' positions beyond the buffer are skipped. CheckSumArray must hold at least Size entries.
        For i As Integer = 0 To Size - 1
            If UBound(BufferTabella) >= Offset + i Then
                BufferTabella(Offset + i) = CheckSumArray(i)
            End If
        Next

    End Sub

    ' estrare checksum del buffer della tabella
    Public Sub LeggiCheckSumBufferTabella(ByVal BufferTabella() As Byte, ByVal CheckSumArray() As Byte, ByVal Size As Integer, ByVal Offset As Integer)
        ' This is the reverse of AggiornaCheckSumBufferTabella. CheckSumArray is filled in place,
        ' and entries whose source position lies beyond the buffer keep their old values.
        For i As Integer = 0 To Size - 1
            If UBound(BufferTabella) >= Offset + i Then
                CheckSumArray(i) = BufferTabella(Offset + i)
            End If
        Next
    End Sub

    ' converte tabella ascii in byte con indici base 0 fino a lunghezza max file
    Public Function ConvertiTabellaInArrayBase0(ByVal TabFilename As String, ByRef VETTORE() As Byte) As Boolean
        Dim ris As Boolean = False

        Dim Valore As Integer
        Dim PosVet As Integer = -1

        ' Lines are split on CR, LF and tab, the separators CalibrationASCIIFormatOrXML admits. An
        ' empty line yields a single empty word, which is skipped.
        Dim linee() = My.Computer.FileSystem.ReadAllText(TabFilename).Split(CChar(vbCr), CChar(vbLf), CChar(vbTab))

        ' predimensiono il vettore che conterrà la tabella leggermente più grande
        ReDim VETTORE(0 To CInt(FileLen(TabFilename)))
        ' The array was presized to the file length plus one because every number takes at least
        ' one character, so the count of values cannot exceed it.
        For indriga As Integer = 0 To UBound(linee)
            ' trasformazione riga eventualmente con valori a più spazi in 1 spazio e eliminazione spazi iniziali e finali
            Dim Line As String = Trim(linee(indriga))
            ' Collapses runs of spaces, so "1    2" becomes "1 2".
            Do
                Line = Line.Replace("  ", " ")
            Loop While Line.Contains("  ")


            Dim Words() = Split(Line, " ") ' conversione riga in array parole separate dallo spazio
            For i As Integer = 0 To UBound(Words)
                If Words(i) <> "" Then
                    Try
                        ' Each word becomes one byte. A non-numeric word, or a value outside
                        ' 0..255 (CByte overflow), throws and makes the function return False;
                        ' VETTORE is then left at its presized length.
                        Valore = CInt(Words(i))
                        PosVet += 1
                        VETTORE(PosVet) = CByte(Valore)

                    Catch ex As Exception
                        SuperDebugPrint("catch: " & ex.Message)
                        Return False
                    End Try

                End If
            Next

        Next

        ' The array is trimmed to the number of values parsed; a file with no numbers gives PosVet
        ' -1 and an empty array.
        ReDim Preserve VETTORE(0 To PosVet)

        Return True
    End Function


    ' converte tabella ascii in binario con indici base 0 
    Public Function ConvertiTabellaInBinarioBase0(ByVal TabFilename As String, ByVal BinFileName As String) As Boolean
        Dim Vettore() As Byte = {}

        ' The XML variants hold the data as Base64 in the Data column of the first CDFA row. Any
        ' failure, such as a missing table, bad Base64 or a write error, returns False.
        Select Case IO.Path.GetExtension(TabFilename).ToUpper
            Case ".TABX", ".LRNX", ".ECFX"
                Try


                    Dim tds As New DataSet
                    tds.ReadXml(TabFilename)
                    Dim curve As String = CStr(tds.Tables("CDFA").Rows(0)("Data"))
                    Vettore = System.Convert.FromBase64String(curve)


                    ' scrittura file
                    My.Computer.FileSystem.WriteAllBytes(BinFileName, Vettore, False)
                    Return True
                Catch ex As Exception
                    Return False
                End Try


            Case Else ' fino a 4.8.60 i formati lrn ecf e tab erano solo ascii
                If ConvertiTabellaInArrayBase0(TabFilename, Vettore) Then

                    ' The delete is attempted and its failure ignored; WriteAllBytes with append
                    ' False overwrites the target anyway.
                    If File.Exists(BinFileName) Then
                        Try
                            File.Delete(BinFileName)
                        Catch ex As Exception
                            ' failed to delete
                        End Try
                    End If

                    ' scrittura file
                    My.Computer.FileSystem.WriteAllBytes(BinFileName, Vettore, False)
                    Return True
                Else
                    Return False
                End If
        End Select

    End Function


    ' riconosce il formato di una tabella lrn,tab,ecf 
    ' se è un file ascii
    ' se c'è solo 0 1 2 3 4 5 6 7 8 9 13(vbcr) 32, 9 (tab)
    '  se è in ecf con 5 linee di descrizione che contengano ad esempio "				A line comment for further information" allora fallisce
    ' se non fallisce ed è in formato ascii, converti ed escludi nel caso in cui ci sono antes 

    Public Function CalibrationASCIIFormatOrXML(ByVal nomefile As String) As Boolean
        ' XML extensions are accepted on the extension alone, without reading the file. Only .LRN,
        ' .ECF and .TAB go on to content checks.
        Dim VETTORE() As Byte

        ' admitted ASCII extensions
        Dim arraychar As List(Of String) = New List(Of String) From {".LRN", ".ECF", ".TAB"}


        Dim estensione As String = Path.GetExtension(nomefile).ToUpper
        Select Case estensione
            Case ".TABX", ".LRNX", ".ECFX"
                Return True
            Case Else
                If Not arraychar.Contains(estensione) Then
                    Return False
                End If
        End Select


        VETTORE = File.ReadAllBytes(nomefile)


        ' An empty file is never treated as a valid ASCII table.
        If VETTORE.Length = 0 Then
            Return False
        End If


        For i As Integer = 0 To VETTORE.Length - 1
            Select Case VETTORE(i)
                ' Any byte other than tab, LF, CR, space or the digits rejects the file, so signs,
                ' letters and comment text all fail.
                Case 9, 10, 13, 32, 48 To 57 ' 48-57 0-9, 10 13 newline 32 spazio, 9 tab
                Case Else
                    Return False
            End Select
        Next i


        ' se rientra e non ha trovato nessun byte non ascii ammissibile vedi se è convertibile in array

        Dim Tempdati() As Byte = {}

        ' The file must also parse fully into bytes; the parsed values are discarded and only the
        ' success flag is returned.
        Return ConvertiTabellaInArrayBase0(nomefile, Tempdati)


    End Function

    Public Function RicavaOggettiDescrittore_GetScala(ByVal DeviceDataSet As DataSet, ByVal CalibrationTypeID As String, ByVal Riga As DataRow, ByVal prefisso As String, ByRef Oggetto As OggettoDescrittoreClass, ByVal IndiceRiga As Integer) As Boolean
        Dim formulaRiga As DataRow = Nothing
        Dim FormulaID As String = ""
        ' A non-empty FormulaID takes priority over scaling, but only if the CalibrationFormulas
        ' table exists; otherwise the scaling path is used.
        If Riga.Table.Columns.Contains(prefisso & "FormulaID") Then FormulaID = CStr(Riga(prefisso & "FormulaID"))
        If FormulaID <> "" And DeviceDataSet.Tables.Contains("CalibrationFormulas") Then
            Dim formularighe() As DataRow = DeviceDataSet.Tables("CalibrationFormulas").Select("(ID='" & FormulaID & "') AND (CalibrationTypeID='" & CalibrationTypeID & "')")
            ' Exactly one formula row must match both ID and CalibrationTypeID. The formula path
            ' fixes Assoluto False, ParaDes1 1, ParaDes4 0 and limit mode 0, and stores both
            ' formula strings.
            If formularighe.Length = 1 Then
                formulaRiga = formularighe(0)

                Dim DeltaIncrementInAdc As Boolean
                DeltaIncrementInAdc = False

                Oggetto.riga(IndiceRiga).Assoluto = DeltaIncrementInAdc
                Oggetto.riga(IndiceRiga).ParaDes1 = 1D
                Oggetto.riga(IndiceRiga).ParaDes4 = 0D
                Oggetto.riga(IndiceRiga).Tipo_di_aggancio_al_limite = 0

                Oggetto.riga(IndiceRiga).dtbFormula = CStr(formulaRiga("Formula"))
                Oggetto.riga(IndiceRiga).dtbFormulaInversa = CStr(formulaRiga("InverseFormula"))


            Else

                Return False
            End If
        Else

            ' scaling
            Dim scalingRows() As DataRow

            ' The scaling path requires the ScalingID column and exactly one matching
            ' CalibrationScalings row.
            Dim ScalingID As String = CStr(Riga(prefisso & "ScalingID"))

            scalingRows = DeviceDataSet.Tables("CalibrationScalings").Select("ID='" & ScalingID & "'")


            ' trovata 1 grandezza fisica
            If scalingRows.Length = 1 Then
                Dim DeltaIncrementInAdc As Boolean
                ' Scaling Type 1 loads the gains and offsets G1, O1, G2 and O2 into ParaDes1..4.
                ' Any other type stores LimitType in ParaDes1 and LimitMode in both ParaDes4 and
                ' Tipo_di_aggancio_al_limite.
                DeltaIncrementInAdc = CInt(scalingRows(0)("Type")) = 1
                Oggetto.riga(IndiceRiga).Assoluto = DeltaIncrementInAdc
                ' aggancio al limite / conversione fisica ADC
                If DeltaIncrementInAdc Then ' convert to physic
                    Oggetto.riga(IndiceRiga).ParaDes1 = CDbl(scalingRows(0)("G1"))
                    Oggetto.riga(IndiceRiga).ParaDes2 = CDbl(scalingRows(0)("O1"))
                    Oggetto.riga(IndiceRiga).ParaDes3 = CDbl(scalingRows(0)("G2"))
                    Oggetto.riga(IndiceRiga).ParaDes4 = CDbl(scalingRows(0)("O2"))
                Else ' convert to adc
                    Oggetto.riga(IndiceRiga).ParaDes1 = CInt(scalingRows(0)("LimitType"))
                    Oggetto.riga(IndiceRiga).ParaDes4 = CInt(scalingRows(0)("LimitMode"))
                    Oggetto.riga(IndiceRiga).Tipo_di_aggancio_al_limite = CShort(scalingRows(0)("LimitMode"))
                End If

                ' The range correction mode is always written to riga(1), whatever IndiceRiga is,
                ' and copied to the object level. The last scaling processed therefore sets it,
                ' and the formula path never changes it.
                Oggetto.riga(1).RangeCorrectionModeForEquiSpacedBPInRow = CDbl(scalingRows(0)("RangeCorrectionModeForEquiSpacedBP"))
                Oggetto.RangeCorrectionModeForEquiSpacedBP = CInt(Oggetto.riga(1).RangeCorrectionModeForEquiSpacedBPInRow)

            Else
                Return False
            End If
        End If

        Return True
    End Function

    ' ricava la formula dall'ID formula per il descrittore indicato
    Public Function GetFormulaDaFormulaID(ByVal FormulaID As String, ByVal dbdevice As DataSet, ByVal descrittore As String) As String
        ' The result is an empty string when no unique row matches or when any exception is
        ' raised, for example a missing CalibrationFormulas table.
        Dim ris As String = ""
        Try
            Dim formularighe() As DataRow = dbdevice.Tables("CalibrationFormulas").Select("(CalibrationTypeID='" & descrittore & "') AND (ID='" & FormulaID & "')")
            If formularighe.Length = 1 Then
                ris = CStr(formularighe(0)("Formula"))
            End If
        Catch ex As Exception
        End Try
        Return ris
    End Function

    ' ricava un codice leggibile dal tipo: main, learn, setup
    Public Function CalibrationTypeName(ByVal tipo As Integer) As String

        ' Only codes 1 to 3 have names; 0 and every other value give "?".
        Select Case tipo
            Case 0
                Return "?"
            Case 1
                Return "Main"
            Case 2
                Return "Learn"
            Case 3
                Return "Setup"
            Case Else
                Return "?"
        End Select
    End Function


End Module
