' Builds the symbol pick lists of FrmELFSymbolsCheck from the ELF symbol arrays in ElfClassObject,
' driven by a name prefix. The flat list (ListaComplessainVB6) and the structured list with array
' counts (ListaStrutturatainVB6) are each rebuilt into a temporary DataTable. Rows are filtered by
' prefix and by the address window SelectedTableStartAddress..SelectedTableEndAddress, capped by
' the panel's MaxResultCount, then bound to that panel's grid. Each rebuild marks names already
' present in CurrentTable, picks a row to select, colours NewName by whether the exact name
' exists, passes sizes to SistemaSizeArray and ends with VerificaAbilitazioneComandoAggiorna. A
' bracket-syntax check and the row builder used by the structured list complete the file.
Imports DorroLio
Imports CalneZa


Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits Form

   

    ''' <summary>
    ''' Rebuilds the flat list for Prefisso from ListaVariabiliElfOriginale in array order. An empty
    ''' prefix only hides the grid and leaves the count at 0, without calling
    ''' VerificaAbilitazioneComandoAggiorna.
    ''' </summary>
    Public Sub AggiornaListaVariabiliBruta_Prefisso(ByVal Prefisso As String, ByVal NomeDiversoDaDatabase As Boolean)
        ListaComplessainVB6.ResultsCount.Text = "0"


        Dim maxnumeroelementi As Long
        ' Val of non-numeric text gives 0, so a blank, textual or negative entry falls back to a
        ' cap of 100, which is also written back into the box.
        maxnumeroelementi = Val(ListaComplessainVB6.MaxResultCount.Text)
        If maxnumeroelementi < 1 Then
            maxnumeroelementi = 100
            ListaComplessainVB6.MaxResultCount.Text = "100"
        End If
        Dim blnVariabileTrovata As Boolean
        Dim lngBytesizeVariable As Integer
        Dim intCurrentIndex As Int32
        If Prefisso = "" Then
            ListaComplessainVB6.ListaElfa.Visible = False
        Else
            ListaComplessainVB6.ListaElfa.Visible = True

            blnVariabileTrovata = False
            Dim tmpds As New DataSet
            Using ListaBruta As New DataTable("ListaBruta")
                Dim nuovacolonna As DataColumn
                nuovacolonna = CalneZa.CommonModuleAC.AggiungiCampo("Used", 10, Nothing)
                nuovacolonna.Caption = GetLangItem("frmELFSymbolsCheck", "TXT112", Nothing)
                ListaBruta.Columns.Add(nuovacolonna)


                nuovacolonna = CalneZa.CommonModuleAC.AggiungiCampo("FactoryName", 10, Nothing)
                nuovacolonna.Caption = GetLangItem("frmELFSymbolsCheck", "TXT100", Nothing)
                ListaBruta.Columns.Add(nuovacolonna)

                nuovacolonna = CalneZa.CommonModuleAC.AggiungiCampo("Address", 10, Nothing)
                nuovacolonna.Caption = GetLangItem("frmELFSymbolsCheck", "TXT101", Nothing)
                ListaBruta.Columns.Add(nuovacolonna)

                nuovacolonna = CalneZa.CommonModuleAC.AggiungiCampo("NByte", 4, Nothing)
                nuovacolonna.Caption = GetLangItem("frmELFSymbolsCheck", "TXT102", Nothing)
                ListaBruta.Columns.Add(nuovacolonna)

                nuovacolonna = CalneZa.CommonModuleAC.AggiungiCampo("ELFVarType", 10, Nothing)
                nuovacolonna.Caption = GetLangItem("frmELFSymbolsCheck", "TXT103", Nothing)
                ListaBruta.Columns.Add(nuovacolonna)

                If Prefisso <> "" Then
                    Dim i As Integer
                    For i = 0 To UBound(ElfClassObject.ListaVariabiliElfOriginale)
                        ' Only symbols whose address lies between SelectedTableStartAddress and
                        ' SelectedTableEndAddress, inclusive, are listed.
                        If CLng(ElfClassObject.ListaVariabiliElfOriginale(i).DaDll.Address) >= SelectedTableStartAddress And CLng(ElfClassObject.ListaVariabiliElfOriginale(i).DaDll.Address) <= SelectedTableEndAddress Then
                            ' InStr returns 1 only when the name begins with Prefisso, so names
                            ' that merely contain it further on are skipped.
                            If InStr(ElfClassObject.ListaVariabiliElfOriginale(i).DaDll.Name, Prefisso) = 1 Then
                                ' On an exact match the rows gathered so far are dropped, and with
                                ' the Exit For below the table ends with that single row. For
                                ' example, prefix "Temp" with "Temp1" and "Temp2" seen before
                                ' "Temp" leaves one row, "Temp".
                                If ElfClassObject.ListaVariabiliElfOriginale(i).DaDll.Name = Prefisso Then
                                    ListaBruta.Rows.Clear()
                                End If

                                Dim nuovariga As DataRow
                                nuovariga = ListaBruta.NewRow
                                nuovariga("FactoryName") = ElfClassObject.ListaVariabiliElfOriginale(i).DaDll.Name
                                nuovariga("Address") = "0x" & FixedSizeAddressHex(ElfClassObject.ListaVariabiliElfOriginale(i).DaDll.Address, 4)
                                nuovariga("NByte") = CStr(ElfClassObject.ListaVariabiliElfOriginale(i).DaDll.byteSize)
                                nuovariga("ELFVarType") = CStr(ElfClassObject.ListaVariabiliElfOriginale(i).DaDll.flagELFVarType).Trim
                                ListaBruta.Rows.Add(nuovariga)
                                If ElfClassObject.ListaVariabiliElfOriginale(i).DaDll.Name = Prefisso Then
                                    Exit For
                                End If
                            End If
                        End If

                        ' Checked after every scanned symbol, matched or not; rows grow by at most
                        ' one per symbol, so equality is enough to stop exactly at the cap.
                        If ListaBruta.Rows.Count = maxnumeroelementi Then
                            Exit For
                            'Maggiore di 15000 righe: errore della grid
                        End If

                    Next
                End If
                tmpds.Tables.Add(ListaBruta)

            End Using

            ' With more than 100 rows the grid is hidden and the wait cursor shown while rows are
            ' marked and bound; both are restored after the selection step.
            If tmpds.Tables("ListaBruta").Rows.Count > 100 Then
                ListaComplessainVB6.ListaElfa.Visible = False
                Me.Cursor = Cursors.WaitCursor
            End If

            Dim RigaDaAttivare As Int32 = -1
            Dim UltimaRigaUsata As Int32 = -1
            Dim cntr As Integer
            ' Marks with "X" in Used each row whose name already exists in CurrentTable under its
            ' current RowFilter, and remembers the last such row. The filter is ANDed onto the
            ' name test, and single quotes in names are doubled so the Select expression stays
            ' valid.
            For cntr = 0 To tmpds.Tables("ListaBruta").Rows.Count - 1

                Dim CondizioneSuFiltro As String = ""
                If CurrentTable.DefaultView.RowFilter <> "" Then
                    CondizioneSuFiltro = " AND " & CurrentTable.DefaultView.RowFilter
                End If
                Dim TrovatoElemento() As DataRow = CurrentTable.Select("FactoryName = '" & CStr(tmpds.Tables("ListaBruta").Rows(cntr)("FactoryName")).Replace("'", "''") & "'" & CondizioneSuFiltro)
                If TrovatoElemento.Length > 0 Then
                    tmpds.Tables("ListaBruta").Rows(cntr)("Used") = "X"
                    UltimaRigaUsata = cntr
                End If

                ' An exact match is always the only row in the table, so stopping here loses no
                ' Used marks. Its NByte becomes the size later passed to SistemaSizeArray, with
                ' element index 1.
                If Prefisso = CStr(tmpds.Tables("ListaBruta").Rows(cntr)("FactoryName")) Then
                    blnVariabileTrovata = True
                    RigaDaAttivare = cntr
                    lngBytesizeVariable = Val(tmpds.Tables("ListaBruta").Rows(cntr)("NByte"))
                    intCurrentIndex = 1
                    Exit For
                End If
            Next
            Dim FullTable As New List(Of String)

            ' FullTable is a fresh empty list handed to the binder; ELFVarType stays in the data
            ' but is hidden from view.
            CollegaTabellaAGriglia_conOrdinamento(tmpds.Tables("ListaBruta"), ListaComplessainVB6.ListaElfa, FullTable)
            ListaComplessainVB6.ListaElfa.Columns("ELFVarType").Visible = False

            ' Selection order: the exact match, otherwise the row after the last used one, if it
            ' exists. For example, rows 0 to 5 with rows 0 to 2 used selects row 3; with no used
            ' row UltimaRigaUsata is -1, so row 0 is selected.
            If RigaDaAttivare >= 0 Then
                ListaComplessainVB6.ListaElfa.CurrentCell = ListaComplessainVB6.ListaElfa.Rows(RigaDaAttivare).Cells("FactoryName")
            Else
                If UltimaRigaUsata + 1 < ListaComplessainVB6.ListaElfa.Rows.Count Then
                    ListaComplessainVB6.ListaElfa.CurrentCell = ListaComplessainVB6.ListaElfa.Rows(UltimaRigaUsata + 1).Cells("FactoryName")
                End If
            End If

            If tmpds.Tables("ListaBruta").Rows.Count > 100 Then
                Me.Cursor = Cursors.Default
                ListaComplessainVB6.ListaElfa.Visible = True
            End If


            ' Green means the exact name exists in the address window. Its byte size is passed as
            ' both element size and current size, with one element at index 1 and SizeLab's value
            ' as the last argument.
            If blnVariabileTrovata Then
                NewName.BackColor = Color.LightGreen
                Dim currentSize As Integer
                currentSize = Val(SizeLab.Text)
                SistemaSizeArray(lngBytesizeVariable, lngBytesizeVariable, intCurrentIndex, 1, currentSize)
            Else
                NewName.BackColor = Color.Red
            End If
            ' Shows how many rows the grid holds after binding, not the cap.
            ListaComplessainVB6.ResultsCount.Text = Trim(Str(ListaComplessainVB6.ListaElfa.Rows.Count))

            VerificaAbilitazioneComandoAggiorna()
        End If
    End Sub

    ''' <summary>
    ''' Forwards to the prefix version with the same arguments.
    ''' </summary>
    Public Sub AggiornaListaVariabiliIndice0(Chiave As String, NomeDiversoDaDatabase As Boolean)
        AggiornaListaVariabiliIndice0_prefisso(Chiave, NomeDiversoDaDatabase)
    End Sub

    ''' <summary>
    ''' Rebuilds the structured list for Prefisso from ListaVariabiliElfOriginaleCompatta, where one
    ''' entry can stand for a whole array, so rows carry an element count and a last element name.
    ''' When no symbol starts with the prefix, ElfClassObject.Naviga2 is asked to resolve the name
    ''' instead. Exact-match detection, sizes for SistemaSizeArray, a duplicate check against
    ''' CurrentTableGrid and an offset-based preselection follow.
    ''' </summary>
    Public Sub AggiornaListaVariabiliIndice0_prefisso(ByVal Prefisso As String, ByVal NomeDiversoDaDatabase As Boolean)
        Dim blnVariabileTrovata As Boolean = False
        Dim blnRicercaIniziata As Boolean = False
        Dim blnRicercaConclusa As Boolean = False
        Dim strCurrentName As String = ""
        Dim PrefixUpperCase As String
        ' Upper-case copy, used when several rows remain, to find the prefix regardless of case.
        PrefixUpperCase = UCase(Prefisso)
        ' An empty prefix resets NewName to the system control colour and hides the grid, leaving
        ' the previous ResultsCount text in place.
        If Prefisso = "" Then
            NewName.BackColor = SystemColors.Control
            ListaStrutturatainVB6.ListaElfa.Visible = False
        Else
            ListaStrutturatainVB6.ListaElfa.Visible = True
            ListaStrutturatainVB6.ResultsCount.Text = "0"


            Dim maxnumeroelementi As Long
            maxnumeroelementi = Val(ListaStrutturatainVB6.MaxResultCount.Text)
            If maxnumeroelementi < 1 Then
                maxnumeroelementi = 100
                ListaStrutturatainVB6.MaxResultCount.Text = "100"
            End If

            Dim tmpds As New DataSet

            ' A single ELFChildType is reused for every matching symbol. Each match overwrites its
            ' fields before its row is added, so after the scan it holds the last symbol copied
            ' into it, and the size calculations below read that.
            Dim figliotrovato As ElfClass.ELFChildType
            figliotrovato = New ElfClass.ELFChildType
            figliotrovato.NewName = ""


            Using listacompleta As New DataTable("ListaCompleta")
                Dim nuovacolonna As DataColumn
                nuovacolonna = CalneZa.CommonModuleAC.AggiungiCampo("Used", 10, Nothing)
                nuovacolonna.Caption = GetLangItem("frmELFSymbolsCheck", "TXT112", Nothing)
                listacompleta.Columns.Add(nuovacolonna)

                nuovacolonna = CalneZa.CommonModuleAC.AggiungiCampo("FactoryName", 10, Nothing)
                nuovacolonna.Caption = GetLangItem("frmELFSymbolsCheck", "TXT100", Nothing)
                listacompleta.Columns.Add(nuovacolonna)

                nuovacolonna = CalneZa.CommonModuleAC.AggiungiCampo("Address", 10, Nothing)
                nuovacolonna.Caption = GetLangItem("frmELFSymbolsCheck", "TXT101", Nothing)
                listacompleta.Columns.Add(nuovacolonna)

                nuovacolonna = CalneZa.CommonModuleAC.AggiungiCampo("NByte", 4, Nothing)
                nuovacolonna.Caption = GetLangItem("frmELFSymbolsCheck", "TXT102", Nothing)
                listacompleta.Columns.Add(nuovacolonna)


                nuovacolonna = CalneZa.CommonModuleAC.AggiungiCampo(Structured_Colonna_VAR_ArrayElementsCount, 4, Nothing)
                nuovacolonna.Caption = GetLangItem("frmELFSymbolsCheck", "TXT106", Nothing)
                listacompleta.Columns.Add(nuovacolonna)

                nuovacolonna = CalneZa.CommonModuleAC.AggiungiCampo("ELFVarType", 10, Nothing)
                nuovacolonna.Caption = GetLangItem("frmELFSymbolsCheck", "TXT103", Nothing)
                listacompleta.Columns.Add(nuovacolonna)

                nuovacolonna = CalneZa.CommonModuleAC.AggiungiCampo(Structured_Colonna_VAR_lastElement, 10, Nothing)
                nuovacolonna.Caption = GetLangItem("frmELFSymbolsCheck", "TXT104", Nothing)
                listacompleta.Columns.Add(nuovacolonna)


                If Prefisso <> "" Then


                    Dim i As Integer
                    For i = 0 To ElfClassObject.ListaVariabiliElfOriginaleCompatta.Length - 1
                        If CLng(ElfClassObject.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.Address) >= SelectedTableStartAddress And CLng(ElfClassObject.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.Address) <= SelectedTableEndAddress Then
                            ' String.StartsWith is case-sensitive here; the address window is the
                            ' same inclusive one the flat list uses.
                            If ElfClassObject.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.Name.StartsWith(Prefisso) Then
                                figliotrovato.Originale.DaDll.Address = ElfClassObject.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.Address
                                figliotrovato.Originale.DaDll.Name = ElfClassObject.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.Name
                                figliotrovato.Originale.DaDll.byteSize = ElfClassObject.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.byteSize
                                figliotrovato.Originale.DaDll.flagELFVarType = ElfClassObject.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.flagELFVarType
                                figliotrovato.NewName = ElfClassObject.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.Name
                                figliotrovato.NewNameAddress = ElfClassObject.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.Address

                                ' A count of zero or less is stored as 1, so a plain variable
                                ' counts as a one-element array and the count factor in the size
                                ' products below is at least 1.
                                If ElfClassObject.ListaVariabiliElfOriginaleCompatta(i).ArrayElementsCount > 0 Then
                                    figliotrovato.ArrayElementsCount = ElfClassObject.ListaVariabiliElfOriginaleCompatta(i).ArrayElementsCount
                                Else
                                    figliotrovato.ArrayElementsCount = 1
                                End If

                                ' Without a last element, the symbol itself is the last element,
                                ' so the span equals one element. With one, LastNameAddress is the
                                ' last element's start: start plus element size times (count - 1).
                                If ElfClassObject.ListaVariabiliElfOriginaleCompatta(i).LastName IsNot Nothing Then
                                    figliotrovato.LastName = ElfClassObject.ListaVariabiliElfOriginaleCompatta(i).LastName
                                    ' For example, address 0x1000, byteSize 4 and 10 elements give
                                    ' LastNameAddress 0x1000 + 4 × 9 = 0x1024.
                                    figliotrovato.LastNameAddress = ElfClassObject.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.Address + figliotrovato.Originale.DaDll.byteSize * (figliotrovato.ArrayElementsCount - 1)
                                Else
                                    figliotrovato.LastName = figliotrovato.NewName
                                    figliotrovato.LastNameAddress = figliotrovato.NewNameAddress
                                End If


                                ' Unlike the flat list, the cap is tested before adding, so a
                                ' symbol reached once the table is full is not added, even an
                                ' exact match.
                                If listacompleta.Rows.Count = maxnumeroelementi Then
                                    Exit For
                                    'Maggiore di 15000 righe: errore della grid
                                End If

                                ' An exact match replaces all earlier rows with itself and ends
                                ' the scan, leaving figliotrovato describing that symbol.
                                If figliotrovato.Originale.DaDll.Name = Prefisso Then
                                    listacompleta.Rows.Clear()
                                    AggiungiElementoElfAListADataSet(figliotrovato, listacompleta)
                                    Exit For
                                End If
                                AggiungiElementoElfAListADataSet(figliotrovato, listacompleta)

                            End If
                        End If
                    Next

                End If

                ' No symbol started with the prefix, so Naviga2 is tried instead. Its type code
                ' and case rule depend on CurrentTable's name: 2 and case-sensitive by default, 8
                ' for Channels and 4 for CalibrationValues, both case-insensitive. Its results are
                ' read back from FatherEptr, strCurrentName and figliotrovato.
                If listacompleta.Rows.Count = 0 And maxnumeroelementi > 0 Then
                    Dim FatherEptr As Integer = -1
                    figliotrovato.NewName = ""
                    Dim blnCaseSensitiveSearch As Boolean = True
                    Dim lngType As Integer = 2
                    Select Case CurrentTable.TableName
                        Case "Channels"
                            lngType = 8
                            blnCaseSensitiveSearch = False
                        Case "CalibrationValues"
                            lngType = 4
                            blnCaseSensitiveSearch = False
                    End Select
                    ElfClassObject.Naviga2(Prefisso, blnCaseSensitiveSearch, lngType, FatherEptr, strCurrentName, figliotrovato)


                    ' blnRicercaIniziata and blnRicercaConclusa are still False here, so a row is
                    ' added only when FatherEptr is above -1 and the resolved name equals Prefisso
                    ' exactly.
                    If FatherEptr > -1 And Not blnRicercaIniziata And Not blnRicercaConclusa Then
                        If strCurrentName = Prefisso Then
                            AggiungiElementoElfAListADataSet(figliotrovato, listacompleta)

                        End If

                    End If
                End If

                tmpds.Tables.Add(listacompleta)
            End Using
            If tmpds.Tables("ListaCompleta").Rows.Count > 100 Then
                ListaStrutturatainVB6.ListaElfa.Visible = False
                Me.Cursor = Cursors.WaitCursor
            End If

            Dim RigaDaAttivare As Int32 = -1
            ' With one row, the name must match exactly (case-sensitive) to count as found.
            ' currentSize is the span from the first element's start to the last element's end,
            ' and totalsize is element size times count. For example, 0x1000, 4 bytes, 10
            ' elements, last at 0x1024: currentSize = 0x1024 + 4 - 0x1000 = 40, and totalsize is
            ' 40. Without a last element, currentSize is just 4.
            If tmpds.Tables("ListaCompleta").Rows.Count = 1 Then
                If CStr(tmpds.Tables("ListaCompleta").Rows(0)("FactoryName")) <> Prefisso Then
                    NewName.BackColor = Color.Red
                Else
                    NewName.BackColor = Color.LightGreen
                    blnVariabileTrovata = True

                    Dim currentSize As Integer
                    currentSize = CInt(figliotrovato.LastNameAddress + figliotrovato.Originale.DaDll.byteSize - figliotrovato.NewNameAddress)

                    Dim totalsize As Integer
                    totalsize = CInt(figliotrovato.Originale.DaDll.byteSize * figliotrovato.ArrayElementsCount)

                    Dim NCurrent As Integer = 1
                    Dim NcurrentDifferito As Integer = 1

                    ' NCurrent starts at 1. With a selected grid row it takes that row's NByte if
                    ' CurrentTable has that column, otherwise totalsize.
                    If Not CurrentTableGrid.CurrentRow Is Nothing Then

                        If CurrentTable.Columns.Contains("NByte") Then
                            NCurrent = CInt(CurrentTableGrid.CurrentRow.Cells("NByte").Value)
                        Else
                            NCurrent = totalsize

                        End If
                    End If

                    ' When the name matches the database, the grid's size is used for both
                    ' arguments. Otherwise the span becomes the deferred size, and NCurrent is
                    ' totalsize clamped to it; for example, a span of 4 and a totalsize of 40 give
                    ' 4 and 4.
                    If Not NomeDiversoDaDatabase Then
                        NcurrentDifferito = NCurrent
                    Else
                        NcurrentDifferito = currentSize
                        NCurrent = totalsize
                        If NCurrent > NcurrentDifferito Then
                            NCurrent = NcurrentDifferito
                        End If
                    End If
                    ' Arguments: element size, deferred size, element count, the index
                    ' GetCurrentIndex derives from the name, and current size.
                    SistemaSizeArray(figliotrovato.Originale.DaDll.byteSize, NcurrentDifferito, figliotrovato.ArrayElementsCount, GetCurrentIndex(figliotrovato.NewName), NCurrent)
                    RigaDaAttivare = 0
                End If
            ElseIf tmpds.Tables("ListaCompleta").Rows.Count > 1 Then
                Dim Autotrovato As Boolean = False
                For i As Integer = 0 To tmpds.Tables("ListaCompleta").Rows.Count - 1

                    If UCase(CStr(tmpds.Tables("ListaCompleta").Rows(i)("FactoryName"))) = PrefixUpperCase Then
                        RigaDaAttivare = i
                        If CStr(tmpds.Tables("ListaCompleta").Rows(i)("FactoryName")) = Prefisso Then
                            Autotrovato = True
                        End If
                        Exit For
                    End If
                Next
                ' Same size logic as the single-row branch; RigaDaAttivare already points at the
                ' matched row.
                If Autotrovato Then
                    NewName.BackColor = Color.LightGreen
                    blnVariabileTrovata = True

                    Dim currentSize As Integer
                    currentSize = CInt(figliotrovato.LastNameAddress + figliotrovato.Originale.DaDll.byteSize - figliotrovato.NewNameAddress)

                    Dim totalsize As Integer
                    totalsize = CInt(figliotrovato.Originale.DaDll.byteSize * figliotrovato.ArrayElementsCount)

                    Dim NCurrent As Integer = 1
                    Dim NcurrentDifferito As Integer = 1

                    If Not CurrentTableGrid.CurrentRow Is Nothing Then

                        If CurrentTable.Columns.Contains("NByte") Then
                            NCurrent = CInt(CurrentTableGrid.CurrentRow.Cells("NByte").Value)
                        Else
                            NCurrent = totalsize

                        End If
                    End If

                    If Not NomeDiversoDaDatabase Then
                        NcurrentDifferito = NCurrent
                    Else
                        NcurrentDifferito = currentSize
                        NCurrent = totalsize
                        If NCurrent > NcurrentDifferito Then
                            NCurrent = NcurrentDifferito
                        End If
                    End If
                    SistemaSizeArray(figliotrovato.Originale.DaDll.byteSize, NcurrentDifferito, figliotrovato.ArrayElementsCount, GetCurrentIndex(figliotrovato.NewName), NCurrent)
                Else
                    NewName.BackColor = Color.Red

                End If


            Else
                NewName.BackColor = Color.Red
            End If

            ' Orange overrides green when another grid row, not the current one, already holds
            ' NewName's text as its FactoryName. With no current row, every row is compared.
            If blnVariabileTrovata Then
                Dim rowchecking As Int32
                For rowchecking = 0 To CurrentTableGrid.Rows.Count - 1
                    If CurrentTableGrid.CurrentRow Is Nothing OrElse Not rowchecking = CurrentTableGrid.CurrentRow.Index Then
                        If NewName.Text = CStr(CurrentTableGrid.Rows(rowchecking).Cells("FactoryName").Value) Then
                            NewName.BackColor = Color.Orange
                            Exit For
                        End If
                    End If
                Next
            End If

            Dim UltimaRigaUsata As Int32 = -1


            Dim RigaDaAttivareDaOffset As Integer = -1

            ' Preselects the list row whose address, minus the calibration type's base address,
            ' equals the OffsetByte of grid row CurrentRecordIndex. For example, base 0x4000 and row
            ' address 0x4010 give offset 16. This needs exactly one CalibrationTypes row with that
            ' ID.
            If CurrentTable.Columns.Contains("OffsetByte") Then
                ' Row CurrentRecordIndex is read only when the grid has more rows than that index.
                ' Its OffsetByte is compared with each list row's offset, and the first equal row
                ' wins.
                If CurrentTableGrid.Rows.Count > CurrentRecordIndex Then
                    Dim Rigaoggi As Integer
                    Rigaoggi = CInt(CurrentTableGrid.Rows(CurrentRecordIndex).Cells("OffsetByte").Value)

                    Dim TrovatoElementoD() As DataRow = DeviceDataSet.Tables("CalibrationTypes").Select("ID = '" & SelectedTable & "'")
                    If TrovatoElementoD.Length = 1 Then
                        Dim currenttrovato As Long
                        ' The type's Address and each row's 0x-prefixed Address text are both
                        ' converted with ValEsa before subtracting.
                        currenttrovato = CLng(ValEsa(CStr(TrovatoElementoD(0)("Address"))))

                        Dim numeroElemento As Integer
                        For numeroElemento = 0 To tmpds.Tables("ListaCompleta").Rows.Count - 1
                            Dim offsetCalcolato As Integer
                            offsetCalcolato = CInt(CDec(ValEsa(CStr(tmpds.Tables("ListaCompleta").Rows(numeroElemento)("Address")))) - currenttrovato)
                            If offsetCalcolato = Rigaoggi Then
                                RigaDaAttivareDaOffset = numeroElemento
                                Exit For
                            End If

                        Next

                    End If

                End If
            End If

            Dim cntr As Integer
            ' Marks names already present in CurrentTable under its RowFilter with "X", as in the
            ' flat list. The last used row is tracked only when no offset row was found, so it
            ' cannot compete with that row.
            For cntr = 0 To tmpds.Tables("ListaCompleta").Rows.Count - 1
                Dim CondizioneSuFiltro As String = ""
                If CurrentTable.DefaultView.RowFilter <> "" Then
                    CondizioneSuFiltro = " AND " & CurrentTable.DefaultView.RowFilter
                End If
                Dim TrovatoElemento() As DataRow = CurrentTable.Select("FactoryName = '" & CStr(tmpds.Tables("ListaCompleta").Rows(cntr)("FactoryName")).Replace("'", "''") & "'" & CondizioneSuFiltro)
                If TrovatoElemento.Length > 0 Then
                    tmpds.Tables("ListaCompleta").Rows(cntr)("Used") = "X"
                    If RigaDaAttivareDaOffset = -1 Then
                        UltimaRigaUsata = cntr
                    End If
                End If
            Next


            Dim FullTable As New List(Of String)

            CollegaTabellaAGriglia_conOrdinamento(tmpds.Tables("ListaCompleta"), ListaStrutturatainVB6.ListaElfa, FullTable)
            ListaStrutturatainVB6.ListaElfa.Columns("ELFVarType").Visible = False

            ' Selection order: the exact or case-insensitive match, then the offset row, then the
            ' row after the last used one, else row 0. An offset row at index 0 fails the > 0 test
            ' but is still selected, because UltimaRigaUsata stayed -1 and the last branch picks
            ' row 0. If the last used row is the final one, no cell is set.
            If RigaDaAttivare >= 0 Then
                ListaStrutturatainVB6.ListaElfa.CurrentCell = ListaStrutturatainVB6.ListaElfa.Rows(RigaDaAttivare).Cells("FactoryName")
            ElseIf RigaDaAttivareDaOffset > 0 Then
                ListaStrutturatainVB6.ListaElfa.CurrentCell = ListaStrutturatainVB6.ListaElfa.Rows(RigaDaAttivareDaOffset).Cells("FactoryName")
            Else
                If UltimaRigaUsata >= 0 Then
                    If UltimaRigaUsata + 1 < ListaStrutturatainVB6.ListaElfa.Rows.Count Then
                        ListaStrutturatainVB6.ListaElfa.CurrentCell = ListaStrutturatainVB6.ListaElfa.Rows(UltimaRigaUsata + 1).Cells("FactoryName")
                    End If
                Else
                    If ListaStrutturatainVB6.ListaElfa.Rows.Count > 0 Then
                        ListaStrutturatainVB6.ListaElfa.CurrentCell = ListaStrutturatainVB6.ListaElfa.Rows(0).Cells("FactoryName")
                    End If
                End If

            End If
            If tmpds.Tables("ListaCompleta").Rows.Count > 100 Then
                Me.Cursor = Cursors.Default
                ListaStrutturatainVB6.ListaElfa.Visible = True
            End If

            ' Shows how many rows the grid holds after binding.
            ListaStrutturatainVB6.ResultsCount.Text = Trim(Str(ListaStrutturatainVB6.ListaElfa.Rows.Count))

            VerificaAbilitazioneComandoAggiorna()

        End If
    End Sub

    ''' <summary>
    ''' Checks that each "[" pairs, in order of appearance, with a later "]" enclosing at least one
    ''' character, and that MASCHERA_INPUT_STRINGA_CUSTOM with the digit set returns the trimmed
    ''' text between them unchanged. For example, "a[3]" finds "[" at 2 and "]" at 4, checks "3",
    ''' then finds neither and returns True. "a[]" fails since 2 &gt; 3 - 2, and "a]1[" fails since
    ''' 4 &gt; 2 - 2.
    ''' </summary>
    Public Function CorrettezzaFormaleParentesi(prefisso As String) As Boolean
        Dim punto1 As Integer = 0
        Dim punto2 As Integer = 0

        Do
            ' Each pass searches from one character past the previous hit, so the n-th "[" is
            ' paired with the n-th "]".
            punto1 = InStr(punto1 + 1, prefisso, "[")
            punto2 = InStr(punto2 + 1, prefisso, "]")
            If punto1 = 0 And punto2 = 0 Then Return True
            ' This also rejects a "[" with no further "]", since punto2 is then 0.
            If punto1 > punto2 - 2 Then Return False

            Dim Numerotxt As String
            Numerotxt = Trim(Mid(prefisso, punto1 + 1, punto2 - punto1 - 1))
            If MASCHERA_INPUT_STRINGA_CUSTOM(Numerotxt, "0123456789", "") <> Numerotxt Then Return False
        Loop While punto1 > 0
        Return True
    End Function

    ''' <summary>
    ''' Appends one row to FullTable from figliotrovato; Used is left empty for the caller's marking
    ''' pass.
    ''' </summary>
    Public Sub AggiungiElementoElfAListADataSet(figliotrovato As ElfClass.ELFChildType, ByRef FullTable As DataTable)

        Dim nuovariga As DataRow
        nuovariga = FullTable.NewRow
        ' "].SL[" becomes "][", so "Tab[1].SL[2]" is shown as "Tab[1][2]". This is why a row's
        ' FactoryName can differ from the raw symbol name.
        nuovariga("FactoryName") = figliotrovato.NewName.Replace("].SL[", "][")
        ' Address and byte size come from Originale, so they describe the first element, not the
        ' last.
        nuovariga("Address") = "0x" & FixedSizeAddressHex(figliotrovato.Originale.DaDll.Address, 4)
        nuovariga("NByte") = CStr(figliotrovato.Originale.DaDll.byteSize)
        nuovariga(Structured_Colonna_VAR_ArrayElementsCount) = figliotrovato.ArrayElementsCount
        nuovariga(Structured_Colonna_VAR_lastElement) = figliotrovato.LastName
        nuovariga("ELFVarType") = CStr(figliotrovato.Originale.DaDll.flagELFVarType).Trim
        FullTable.Rows.Add(nuovariga)

    End Sub
End Class
End Namespace
