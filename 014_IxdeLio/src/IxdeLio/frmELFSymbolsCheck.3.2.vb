' Fills the ELF symbol pick-lists on this form as the user types a variable name, and colours the
' NewName box to show whether the name resolves. Each refresh builds a new DataTable from the ELF
' variable arrays in AppContext.ElfData. It keeps only symbols whose address lies in the
' calibration resident-memory range of ProjectContext and whose name starts with the typed text,
' then binds the table to a ListaElfa grid. An exact match collapses the list to that one symbol,
' after which SistemaSizeArray is called with sizes derived from it. Symbols already referenced in
' ProjectContext.FilteredTable get "X" in Used, and the grid selection is moved to a match or a
' nearby row, while CorrettezzaFormaleParentesi separately checks bracketed indices in a name.
Imports CalneZa
Imports DorroLio
Imports AppState
Imports SettingsRoot

Namespace IxdeLio
Partial Public Class frmELFSymbolsCheck
    Inherits Form

#Region "Lista 0"


    ''' <summary>
    ''' Passes the key on unchanged as the prefix to the structured search and adds no logic of its
    ''' own.
    ''' </summary>
    Public Sub AggiornaListaVariabiliIndice0(ByVal Chiave As String, ByVal NomeDiversoDaDatabase As Boolean)
        AggiornaListaVariabiliIndice0_prefisso(Chiave, NomeDiversoDaDatabase)
    End Sub

    ''' <summary>
    ''' Refreshes the structured list in PrimaryElfVariables for a typed prefix. Matches come from
    ''' the compact ELF list, which carries array element counts and last-element names, and
    ''' ElfData.Naviga2 is tried when no symbol matches by prefix. NomeDiversoDaDatabase decides
    ''' whether the sizes passed to SistemaSizeArray follow the editing grid's NByte or the symbol's
    ''' own byte span.
    ''' </summary>
    Public Sub AggiornaListaVariabiliIndice0_prefisso(ByVal Prefisso As String,
                                                      ByVal NomeDiversoDaDatabase As Boolean)
        Dim CheckRigaAnalizzata As Boolean
        Dim CheckPadres As Boolean
        Dim CheckFratellosuTabellasuRigaAnalizzata As Boolean
        Dim FratelloQuery As String
        Dim PrefissoLike As String

        CheckRigaAnalizzata = False
        CheckPadres = False
        CheckFratellosuTabellasuRigaAnalizzata = False
        FratelloQuery = ""
        ' Upper-case copy used later for the case-insensitive search when several rows are listed.
        PrefissoLike = UCase(Prefisso)


        ' An empty prefix only hides the list and resets the box colour, and it leaves the result
        ' counters untouched.
        If Prefisso = "" Then
            NewName.BackColor = System.Drawing.SystemColors.Control

            PrimaryElfVariables.ListaElfa.Visible = False
            Exit Sub
        Else
            PrimaryElfVariables.ListaElfa.Visible = True
        End If

        PrimaryElfVariables.ResultsCount.Text = "0"
        Dim MaxItem As Long

        ' Val reads the leading number of the text, so a blank or non-numeric entry gives 0 and
        ' falls back to 100, which is also written back to the box. From here on MaxItem is at
        ' least 1.
        MaxItem = Val(PrimaryElfVariables.MaxResultCount.Text)
        If MaxItem < 1 Then
            MaxItem = 100
            PrimaryElfVariables.MaxResultCount.Text = "100"
        End If

        Dim ListaBruta As System.Data.DataSet = New System.Data.DataSet

        ' Scratch record reused for every match. After the scan it holds the last symbol copied
        ' into it, or what Naviga2 left in it, and the size calculations below read from it.
        Dim tableFromList As ElfClass.ELFChildType
        tableFromList = New ElfClass.ELFChildType
        tableFromList.NewName = ""

        Dim current_index As Integer


        ' Column names are read back by name further down (FactoryName, Address, Used,
        ' ELFVarType), so renaming one means changing those lookups too.
        Using FullTable As System.Data.DataTable = New System.Data.DataTable("ListaCompleta")

            Dim Colonna As System.Data.DataColumn

            Colonna = AggiungiCampo("Used", 10, Nothing)
            Colonna.Caption = AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT112", Nothing)
            FullTable.Columns.Add(Colonna)

            Colonna = AggiungiCampo("FactoryName", 10, Nothing)
            Colonna.Caption = AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT100", Nothing)
            FullTable.Columns.Add(Colonna)

            Colonna = AggiungiCampo("Address", 10, Nothing)
            Colonna.Caption = AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT101", Nothing)
            FullTable.Columns.Add(Colonna)

            Colonna = AggiungiCampo("NByte", 4, Nothing)
            Colonna.Caption = AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT102", Nothing)
            FullTable.Columns.Add(Colonna)

            Colonna = AggiungiCampo(Structured_Colonna_VAR_ArrayElementsCount, 4, Nothing)
            Colonna.Caption = AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT106", Nothing)
            FullTable.Columns.Add(Colonna)

            Colonna = AggiungiCampo("ELFVarType", 10, Nothing)
            Colonna.Caption = AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT103", Nothing)
            FullTable.Columns.Add(Colonna)

            Colonna = AggiungiCampo(Structured_Colonna_VAR_lastElement, 10, Nothing)
            Colonna.Caption = AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT104", Nothing)
            FullTable.Columns.Add(Colonna)


            If Prefisso <> "" Then

                ' A symbol is kept only if its address lies inside the inclusive calibration
                ' resident-memory range and its name starts with the prefix, compared
                ' case-sensitively.
                For cIndex = 0 To AppContext.ElfData.ListaVariabiliElfOriginaleCompatta.Length - 1
                    If AppContext.ElfData.ListaVariabiliElfOriginaleCompatta(cIndex).oggettobase.DaDll.Address >= ProjectContext.Application_InizioMemoriaResidente_Calibrazione And
                    AppContext.ElfData.ListaVariabiliElfOriginaleCompatta(cIndex).oggettobase.DaDll.Address <= ProjectContext.Application_FineMemoriaResidente_Calibrazione Then
                        If AppContext.ElfData.ListaVariabiliElfOriginaleCompatta(cIndex).oggettobase.DaDll.Name.StartsWith(Prefisso) Then

                            tableFromList.Originale.DaDll.Address = AppContext.ElfData.ListaVariabiliElfOriginaleCompatta(cIndex).oggettobase.DaDll.Address
                            tableFromList.Originale.DaDll.Name = AppContext.ElfData.ListaVariabiliElfOriginaleCompatta(cIndex).oggettobase.DaDll.Name
                            tableFromList.Originale.DaDll.byteSize = AppContext.ElfData.ListaVariabiliElfOriginaleCompatta(cIndex).oggettobase.DaDll.byteSize
                            tableFromList.Originale.DaDll.flagELFVarType = AppContext.ElfData.ListaVariabiliElfOriginaleCompatta(cIndex).oggettobase.DaDll.flagELFVarType

                            tableFromList.NewName = AppContext.ElfData.ListaVariabiliElfOriginaleCompatta(cIndex).oggettobase.DaDll.Name
                            tableFromList.NewNameAddress = AppContext.ElfData.ListaVariabiliElfOriginaleCompatta(cIndex).oggettobase.DaDll.Address

                            ' A count of zero or less is treated as a single element, so the
                            ' last-element address below equals the start address.
                            If AppContext.ElfData.ListaVariabiliElfOriginaleCompatta(cIndex).ArrayElementsCount > 0 Then
                                tableFromList.ArrayElementsCount = AppContext.ElfData.ListaVariabiliElfOriginaleCompatta(cIndex).ArrayElementsCount
                            Else
                                tableFromList.ArrayElementsCount = 1
                            End If


                            If Not AppContext.ElfData.ListaVariabiliElfOriginaleCompatta(cIndex).LastName Is Nothing Then
                                ' For a start of 0x1000, an element size of 4 and 10 elements,
                                ' LastNameAddress is 0x1000 + 4 * 9 = 0x1024.
                                tableFromList.LastName = AppContext.ElfData.ListaVariabiliElfOriginaleCompatta(cIndex).LastName
                                ' LastNameAddress is the start address of the last element:
                                ' start plus element size times (element count - 1).
                                tableFromList.LastNameAddress = AppContext.ElfData.ListaVariabiliElfOriginaleCompatta(cIndex).oggettobase.DaDll.Address + tableFromList.Originale.DaDll.byteSize * (tableFromList.ArrayElementsCount - 1)
                            Else
                                ' Without a last-element name the symbol is described as a single
                                ' item whose first and last name and address coincide.
                                tableFromList.LastName = tableFromList.NewName
                                tableFromList.LastNameAddress = tableFromList.NewNameAddress
                            End If

                            ' The cap is tested before the current match is added, so at most
                            ' MaxItem rows are collected. Once the table is full, the loop ends
                            ' even if an exact name would come later.
                            If FullTable.Rows.Count = MaxItem Then
                                Exit For
                            End If

                            ' An exact name discards the partial matches gathered so far and
                            ' leaves a one-row table. tableFromList still holds this symbol for
                            ' the size calculation below.
                            If tableFromList.Originale.DaDll.Name = Prefisso Then
                                FullTable.Rows.Clear()
                                AggiungiElementoElfAListADataSet(tableFromList, FullTable)

                                Exit For
                            End If

                            AggiungiElementoElfAListADataSet(tableFromList, FullTable)

                        End If
                    End If
                Next

            End If

            ' No prefix match in the calibration range, so the code falls back to ElfData.Naviga2.
            ' MaxItem is at least 1 here, so only the row count decides.
            If FullTable.Rows.Count = 0 And MaxItem > 0 Then
                current_index = -1
                tableFromList.NewName = ""

                Dim find_opzioni As Boolean
                find_opzioni = True
                ' The search parameters depend on the table being edited: threshold 8 for
                ' Channels, 4 for CalibrationValues, and otherwise 2 with the options flag set.
                Dim find_threshold As Integer = 2

                Dim current_type As String

                current_type = ProjectContext.FilteredTable.TableName

                Select Case current_type
                    Case = "Channels"
                        find_threshold = 8
                        find_opzioni = False
                    Case = "CalibrationValues"
                        find_threshold = 4
                        find_opzioni = False
                End Select

                ' current_index starts at -1 and tableFromList.NewName is cleared, so the check
                ' below can tell whether this call produced a result.
                AppContext.ElfData.Naviga2(Prefisso,
                                           find_opzioni,
                                           find_threshold,
                                           current_index,
                                           FratelloQuery,
                                           tableFromList)

                ' The symbol found here is listed only when current_index has moved past -1 and
                ' FratelloQuery equals the prefix exactly. Any other outcome adds no row.
                If current_index > -1 And Not CheckPadres And Not CheckFratellosuTabellasuRigaAnalizzata Then
                    If FratelloQuery = Prefisso Then
                        AggiungiElementoElfAListADataSet(tableFromList, FullTable)
                    End If
                End If
            End If

            ' The table is handed to the DataSet inside the Using block, and all later code
            ' reaches it through ListaBruta.Tables("ListaCompleta").
            ListaBruta.Tables.Add(FullTable)

        End Using

        ' Lists over a fixed 100 rows are hidden with a wait cursor while they are bound, and both
        ' are restored after binding. The threshold is fixed and does not follow MaxItem.
        If ListaBruta.Tables("ListaCompleta").Rows.Count > 100 Then
            PrimaryElfVariables.ListaElfa.Visible = False
            Cursor = Cursors.WaitCursor
        End If

        Dim TMPindexRowFromName As Integer

        TMPindexRowFromName = -1

        ' With one row, the box turns green only if the displayed name, in which ].SL[ has already
        ' become ][, equals the prefix. Otherwise the prefix is only partial and the box turns
        ' red.
        If ListaBruta.Tables("ListaCompleta").Rows.Count = 1 Then
            If CStr(ListaBruta.Tables("ListaCompleta").Rows(0).Item("FactoryName")) <> Prefisso Then
                NewName.BackColor = System.Drawing.Color.Red
            Else
                NewName.BackColor = System.Drawing.Color.LightGreen
                CheckRigaAnalizzata = True

                Dim NewLabNSize As Integer
                Dim NewLabLastElement As Integer
                Dim NewVARsize As Integer
                Dim NewVARNElementi As Integer

                ' NewLabNSize is the byte span from the first element's start to the end of the
                ' last element, and NewLabLastElement is element size times count. With start
                ' 0x1000, size 4 and 10 elements, the span is 0x1024 + 4 - 0x1000 = 40 and the
                ' product is also 40. Without a last-element name the span shrinks to 4 while the
                ' product stays 40.
                NewLabNSize = tableFromList.LastNameAddress + tableFromList.Originale.DaDll.byteSize - tableFromList.NewNameAddress
                NewLabLastElement = tableFromList.Originale.DaDll.byteSize * tableFromList.ArrayElementsCount
                NewVARsize = 1
                NewVARNElementi = 1
                ' NewVARsize stays 1 when the editing grid has no current row. Otherwise it takes
                ' the row's NByte cell, or the computed product when the filtered table has no
                ' NByte column.
                If Not CurrentTableGrid.CurrentRow Is Nothing Then
                    If ProjectContext.FilteredTable.Columns.Contains("NByte") Then
                        NewVARsize = CInt(CurrentTableGrid.CurrentRow.Cells("NByte").Value)
                    Else
                        NewVARsize = NewLabLastElement
                    End If
                End If

                ' When the name matches the database, the count passed on equals the row size.
                ' When it differs, the count is the symbol's span and the size is the product
                ' capped at the span, so a span of 4 and a product of 40 give a size of 4.
                If NomeDiversoDaDatabase = False Then
                    NewVARNElementi = NewVARsize
                Else
                    NewVARNElementi = NewLabNSize
                    NewVARsize = NewLabLastElement
                    If NewVARsize > NewVARNElementi Then NewVARsize = NewVARNElementi
                End If

                SistemaSizeArray(tableFromList.Originale.DaDll.byteSize, NewVARNElementi, tableFromList.ArrayElementsCount, GetCurrentIndex(tableFromList.NewName), NewVARsize)

                ' The single row is the match, so it becomes the row to select in the grid.
                TMPindexRowFromName = 0

            End If
        ElseIf ListaBruta.Tables("ListaCompleta").Rows.Count > 1 Then
            Dim indiceRiga As Integer

            Dim TrovatoInAssoluta As Boolean = False

            ' The first row whose name equals the prefix ignoring case is chosen for selection,
            ' and the loop stops there. It counts as a match only if the case is identical too, so
            ' a row with different case found first leaves the box red even if an exact row
            ' follows.
            For indiceRiga = 0 To ListaBruta.Tables("ListaCompleta").Rows.Count - 1
                If UCase(CStr(ListaBruta.Tables("ListaCompleta").Rows(indiceRiga).Item("FactoryName"))) = PrefissoLike Then
                    TMPindexRowFromName = indiceRiga
                    If CStr(ListaBruta.Tables("ListaCompleta").Rows(indiceRiga).Item("FactoryName")) = Prefisso Then
                        TrovatoInAssoluta = True
                    End If
                    Exit For
                End If
            Next

            If TrovatoInAssoluta Then
                NewName.BackColor = System.Drawing.Color.LightGreen

                Dim NewLabNSize As Integer
                Dim NewLabLastElement As Integer
                Dim NewVARsize As Integer
                Dim NewVARNElementi As Integer
                CheckRigaAnalizzata = True

                ' Same derivation as in the single-row branch, based on the symbol left in
                ' tableFromList.
                NewLabNSize = tableFromList.LastNameAddress + tableFromList.Originale.DaDll.byteSize - tableFromList.NewNameAddress

                NewLabLastElement = tableFromList.Originale.DaDll.byteSize * tableFromList.ArrayElementsCount

                NewVARsize = 1
                NewVARNElementi = 1
                If Not CurrentTableGrid.CurrentRow Is Nothing Then
                    If ProjectContext.FilteredTable.Columns.Contains("NByte") Then
                        NewVARsize = CInt(CurrentTableGrid.CurrentRow.Cells("NByte").Value)
                    Else
                        NewVARsize = NewLabLastElement
                    End If
                End If

                If NomeDiversoDaDatabase = False Then
                    NewVARNElementi = NewVARsize
                Else
                    NewVARNElementi = NewLabNSize
                    NewVARsize = NewLabLastElement
                    If NewVARsize > NewVARNElementi Then NewVARsize = NewVARNElementi
                End If

                SistemaSizeArray(tableFromList.Originale.DaDll.byteSize, NewVARNElementi, tableFromList.ArrayElementsCount, GetCurrentIndex(tableFromList.NewName), NewVARsize)
            Else
                NewName.BackColor = System.Drawing.Color.Red
            End If
        Else
            NewName.BackColor = System.Drawing.Color.Red
        End If
        ' Se trovato verifica che la variabile non sia gia utilizzata da altra riga(/i)
        If CheckRigaAnalizzata Then
            ' Compares NewName.Text, not the prefix, against every other row of the editing grid,
            ' skipping the current row through CurrentRow.Index, so a current row must exist
            ' whenever a match was found. The first duplicate turns the box orange.
            For IndexRowFromName = 0 To CurrentTableGrid.Rows.Count - 1
                If Not IndexRowFromName = CurrentTableGrid.CurrentRow.Index Then
                    If NewName.Text = CStr(CurrentTableGrid.Rows(IndexRowFromName).Cells("FactoryName").Value) Then
                        NewName.BackColor = System.Drawing.Color.Orange
                        Exit For
                    End If
                End If
            Next
        End If

        Dim indiceRowFromName As Integer
        Dim indiceRowReplace As Integer

        indiceRowFromName = -1
        indiceRowReplace = -1


        'Ricerca per OffsetByte
        If ProjectContext.FilteredTable.Columns.Contains("OffsetByte") Then
            ' Offset search: the current row's OffsetByte is compared with each listed symbol's
            ' address minus the base address of the current calibration type. It runs only when
            ' the column exists, CurrentRowIndex is inside the grid and exactly one
            ' CalibrationTypes row has the current ID.
            If CurrentTableGrid.Rows.Count > CurrentRowIndex Then
                Dim OffSetCorrente = CInt(CurrentTableGrid.Rows(CurrentRowIndex).Cells("OffsetByte").Value)
                Dim rowTrovate As DataRow() = tLmHPEnPd1uvUpevOZpk.CalibrationStore.Database.Tables("CalibrationTypes").Select("ID = '" & ProjectContext.CurrentCalibrationTypeID & "'")

                If rowTrovate.Length = 1 Then
                    Dim CalibrationTypesBaseAddress As Long

                    CalibrationTypesBaseAddress = CLng(ValEsa(CStr(rowTrovate(0).Item("Address"))))

                    For indice = 0 To ListaBruta.Tables("ListaCompleta").Rows.Count - 1
                        ' Address cells hold "0x" plus hex text and are converted back with
                        ' ValEsa. With a base of 0x2000, a symbol at 0x2010 has offset 16, and the
                        ' first equal offset wins.
                        Dim tmpOffset As Integer = CInt(ValEsa(CStr(ListaBruta.Tables("ListaCompleta").Rows(indice).Item("Address"))) - CalibrationTypesBaseAddress)
                        If tmpOffset = OffSetCorrente Then
                            indiceRowFromName = indice
                            Exit For
                        End If
                    Next

                End If
            End If
        End If

        ' Marks a listed symbol as Used when a row of the filtered table has that FactoryName and
        ' also passes the table's current RowFilter, so rows hidden by the filter do not count.
        For indiceRiga = 0 To ListaBruta.Tables("ListaCompleta").Rows.Count - 1
            Dim CLeggiAnalizza As String = ""

            'Aggiorna lo stato Usato 
            If ProjectContext.FilteredTable.DefaultView.RowFilter <> "" Then
                CLeggiAnalizza = " AND " & ProjectContext.FilteredTable.DefaultView.RowFilter
            End If
            Dim righeusate As DataRow() = ProjectContext.FilteredTable.Select("FactoryName = " & Chr(39) & CStr(ListaBruta.Tables("ListaCompleta").Rows(indiceRiga).Item("FactoryName")) & Chr(39) & CLeggiAnalizza)

            If righeusate.Length > 0 Then
                ListaBruta.Tables("ListaCompleta").Rows(indiceRiga).Item("Used") = "X"
                ' Without an offset match, indiceRowReplace ends as the index of the last used row
                ' in the list.
                If indiceRowFromName = -1 Then indiceRowReplace = indiceRiga
            End If

        Next

        Dim ListaCol As New List(Of String)
        CollegaTabellaAGriglia_conOrdinamento(ListaBruta.Tables("ListaCompleta"), PrimaryElfVariables.ListaElfa, ListaCol)
        PrimaryElfVariables.ListaElfa.Columns("ELFVarType").Visible = False

        ' Selection order: the name match from above, then the offset match when it lies beyond
        ' row 0, then the row after the last used one if such a row exists, else the first row.
        ' Table row indices are used directly as grid row indices.
        If Not TMPindexRowFromName < 0 Then
            PrimaryElfVariables.ListaElfa.CurrentCell = PrimaryElfVariables.ListaElfa.Rows(TMPindexRowFromName).Cells("FactoryName")
        ElseIf indiceRowFromName > 0 Then
            PrimaryElfVariables.ListaElfa.CurrentCell = PrimaryElfVariables.ListaElfa.Rows(indiceRowFromName).Cells("FactoryName")
        ElseIf Not indiceRowReplace < 0 Then
            If indiceRowReplace + 1 < PrimaryElfVariables.ListaElfa.Rows.Count Then
                PrimaryElfVariables.ListaElfa.CurrentCell = PrimaryElfVariables.ListaElfa.Rows(indiceRowReplace + 1).Cells("FactoryName")
            End If
        Else

            If PrimaryElfVariables.ListaElfa.Rows.Count > 0 Then
                PrimaryElfVariables.ListaElfa.CurrentCell = PrimaryElfVariables.ListaElfa.Rows(0).Cells("FactoryName")
            End If
        End If

        If ListaBruta.Tables("ListaCompleta").Rows.Count > 100 Then
            Cursor = Cursors.Default
            PrimaryElfVariables.ListaElfa.Visible = True

        End If

        ' The count shown is the grid's row count after binding, so an exact match shows 1.
        PrimaryElfVariables.ResultsCount.Text = Trim(Str(PrimaryElfVariables.ListaElfa.Rows.Count))
        VerificaAbilitazioneComandoAggiorna()

    End Sub

    ''' <summary>
    ''' Flat-list counterpart for FlatVariablesList. It scans the full, non-compact ELF list without
    ''' array or last-element data, and it has no Naviga2 fallback and no duplicate check against
    ''' the editing grid. On an exact name it calls SistemaSizeArray with the size typed in SizeLab.
    ''' </summary>
    Sub AggiornaListaVariabiliBruta_Prefisso(ByVal Prefisso As String,
                                        ByVal NomeDiversoDaDatabase As Boolean)


        Dim CheckPadres As Boolean
        Dim current_index As Integer
        Dim arrayElementsCount As Integer


        CheckPadres = False

        FlatVariablesList.ResultsCount.Text = "0"

        Dim MaxItem As Long
        ' MaxResultCount is normalised before the empty-prefix test here, so it is corrected to
        ' 100 even when the prefix is cleared.
        MaxItem = Val(FlatVariablesList.MaxResultCount.Text)
        If MaxItem < 1 Then
            MaxItem = 100
            FlatVariablesList.MaxResultCount.Text = "100"
        End If


        If Prefisso = "" Then
            FlatVariablesList.ListaElfa.Visible = False
            Exit Sub
        Else
            FlatVariablesList.ListaElfa.Visible = True
        End If


        Dim ListaBruta As System.Data.DataSet = New System.Data.DataSet


        Using FullTable As System.Data.DataTable = New System.Data.DataTable("ListaBruta")

            Dim Colonna As System.Data.DataColumn

            Colonna = AggiungiCampo("Used", 10, Nothing)
            Colonna.Caption = AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT112", Nothing)
            FullTable.Columns.Add(Colonna)

            Colonna = AggiungiCampo("FactoryName", 10, Nothing)
            Colonna.Caption = AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT100", Nothing)
            FullTable.Columns.Add(Colonna)

            Colonna = AggiungiCampo("Address", 10, Nothing)
            Colonna.Caption = AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT101", Nothing)
            FullTable.Columns.Add(Colonna)

            Colonna = AggiungiCampo("NByte", 4, Nothing)
            Colonna.Caption = AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT102", Nothing)
            FullTable.Columns.Add(Colonna)

            Colonna = AggiungiCampo("ELFVarType", 10, Nothing)
            Colonna.Caption = AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT103", Nothing)
            FullTable.Columns.Add(Colonna)


            If Prefisso <> "" Then
                ' Uses the same address-range and starts-with filter as the structured list,
                ' testing the prefix with InStr = 1 because InStr is 1-based.
                For cIndex = 0 To UBound(AppContext.ElfData.ListaVariabiliElfOriginale, 1)
                    If AppContext.ElfData.ListaVariabiliElfOriginale(cIndex).DaDll.Address >= ProjectContext.Application_InizioMemoriaResidente_Calibrazione And
                    AppContext.ElfData.ListaVariabiliElfOriginale(cIndex).DaDll.Address <= ProjectContext.Application_FineMemoriaResidente_Calibrazione Then

                        If InStr(AppContext.ElfData.ListaVariabiliElfOriginale(cIndex).DaDll.Name, Prefisso) = 1 Then

                            ' An exact name clears the earlier partial matches before it is added,
                            ' and then the scan ends, so an exact name always yields a one-row
                            ' table.
                            If AppContext.ElfData.ListaVariabiliElfOriginale(cIndex).DaDll.Name = Prefisso Then
                                FullTable.Rows.Clear()
                            End If
                            Dim FullTableRow As System.Data.DataRow
                            FullTableRow = FullTable.NewRow

                            FullTableRow.Item("FactoryName") = AppContext.ElfData.ListaVariabiliElfOriginale(cIndex).DaDll.Name
                            FullTableRow.Item("Address") = "0x" & FixedSizeHex(AppContext.ElfData.ListaVariabiliElfOriginale(cIndex).DaDll.Address)
                            FullTableRow.Item("NByte") = CStr(AppContext.ElfData.ListaVariabiliElfOriginale(cIndex).DaDll.byteSize)
                            FullTableRow.Item("ELFVarType") = CStr(AppContext.ElfData.ListaVariabiliElfOriginale(cIndex).DaDll.flagELFVarType).Trim
                            FullTable.Rows.Add(FullTableRow)

                            If AppContext.ElfData.ListaVariabiliElfOriginale(cIndex).DaDll.Name = Prefisso Then
                                Exit For
                            End If

                        End If
                    End If

                    ' Tested after every symbol, matched or not, so the table stops at MaxItem
                    ' rows and an exact name further on is not reached.
                    If FullTable.Rows.Count = MaxItem Then
                        Exit For
                    End If

                Next

            End If

            ListaBruta.Tables.Add(FullTable)

        End Using

        If ListaBruta.Tables("ListaBruta").Rows.Count > 100 Then
            FlatVariablesList.ListaElfa.Visible = False
            Cursor = Cursors.WaitCursor
        End If

        Dim IndexRowFromName As Integer
        Dim indexRowReplace As Integer

        IndexRowFromName = -1
        indexRowReplace = -1

        ' Marks Used rows as in the structured list, but here indexRowReplace follows the last
        ' used row even when an exact name exists.
        For indexRow = 0 To ListaBruta.Tables("ListaBruta").Rows.Count - 1

            Dim CLeggiAnalizza As String = ""

            'Aggiorna lo stato Usato 
            If ProjectContext.FilteredTable.DefaultView.RowFilter <> "" Then
                CLeggiAnalizza = " AND " & ProjectContext.FilteredTable.DefaultView.RowFilter
            End If
            Dim righeusate As DataRow() = ProjectContext.FilteredTable.Select("FactoryName = " & Chr(39) & CStr(ListaBruta.Tables("ListaBruta").Rows(indexRow).Item("FactoryName")) & Chr(39) & CLeggiAnalizza)
            If righeusate.Length > 0 Then
                ListaBruta.Tables("ListaBruta").Rows(indexRow).Item("Used") = "X"
                indexRowReplace = indexRow
            End If

            'Test Nome = Setta Flag CheckPadres
            If Prefisso = CStr(ListaBruta.Tables("ListaBruta").Rows(indexRow).Item("FactoryName")) Then
                CheckPadres = True
                IndexRowFromName = indexRow
                ' An exact name leaves a one-row table, so this is row 0. Its NByte text becomes
                ' arrayElementsCount and current_index is set to 1, and both feed SistemaSizeArray
                ' below.
                arrayElementsCount = CInt(Val(ListaBruta.Tables("ListaBruta").Rows(indexRow).Item("NByte")))
                current_index = 1
                Exit For
            End If

        Next

        Dim listaCol As New List(Of String)
        CollegaTabellaAGriglia_conOrdinamento(ListaBruta.Tables("ListaBruta"), FlatVariablesList.ListaElfa, listaCol)
        FlatVariablesList.ListaElfa.Columns("ELFVarType").Visible = False

        ' Selects the exact match, else the row after the last used one if it exists. Unlike the
        ' structured list, there is no fallback to the first row.
        If Not IndexRowFromName < 0 Then
            FlatVariablesList.ListaElfa.CurrentCell = FlatVariablesList.ListaElfa.Rows(IndexRowFromName).Cells("FactoryName")
        Else
            If indexRowReplace + 1 < FlatVariablesList.ListaElfa.Rows.Count Then
                FlatVariablesList.ListaElfa.CurrentCell = FlatVariablesList.ListaElfa.Rows(indexRowReplace + 1).Cells("FactoryName")
            End If
        End If

        If ListaBruta.Tables("ListaBruta").Rows.Count > 100 Then
            Cursor = Cursors.Default
            FlatVariablesList.ListaElfa.Visible = True
        End If

        If CheckPadres Then
            NewName.BackColor = System.Drawing.Color.LightGreen

            Dim NewVARsize As Integer

            ' Val reads the leading number of the size label's text, so a blank label gives 0.
            NewVARsize = CInt(Val(SizeLab.Text))

            'Operazioni di sistemazione 
            SistemaSizeArray(arrayElementsCount,
                             arrayElementsCount,
                             current_index,
                             1,
                             NewVARsize)


        Else
            NewName.BackColor = System.Drawing.Color.Red
        End If

        FlatVariablesList.ResultsCount.Text = Trim(Str(FlatVariablesList.ListaElfa.Rows.Count))
        VerificaAbilitazioneComandoAggiorna()

    End Sub


#End Region


    ''' <summary>
    ''' Appends one row built from a found ELF child. FactoryName turns each "].SL[" into "][", so
    ''' "a[1].SL[2]" is shown as "a[1][2]". The table must already have all seven columns created by
    ''' AggiornaListaVariabiliIndice0_prefisso, including the array-count and last-element ones.
    ''' </summary>
    Public Sub AggiungiElementoElfAListADataSet(ByVal figliotrovato As ElfClass.ELFChildType, ByRef FullTable As DataTable)
        Dim FullTableRow As System.Data.DataRow
        FullTableRow = FullTable.NewRow

        FullTableRow.Item("FactoryName") = figliotrovato.NewName.Replace("].SL[", "][")
        FullTableRow.Item("Address") = "0x" & FixedSizeHex(figliotrovato.Originale.DaDll.Address)
        FullTableRow.Item("NByte") = CStr(figliotrovato.Originale.DaDll.byteSize)
        FullTableRow.Item(Structured_Colonna_VAR_ArrayElementsCount) = figliotrovato.ArrayElementsCount
        FullTableRow.Item(Structured_Colonna_VAR_lastElement) = figliotrovato.LastName
        FullTableRow.Item("ELFVarType") = CStr(figliotrovato.Originale.DaDll.flagELFVarType).Trim

        FullTable.Rows.Add(FullTableRow)
    End Sub


    ''' <summary>
    ''' Checks that each "[" is followed by a "]" with non-empty content, which after Trim must come
    ''' back unchanged from MASCHERA_INPUT_STRINGA_CUSTOM given the digit set. Each search resumes
    ''' after its own previous hit, so brackets are paired in order.
    ''' </summary>
    Public Function CorrettezzaFormaleParentesi(ByVal prefisso As String) As Boolean
        Dim pos_prima As Integer = 0
        Dim pos_dopo As Integer = 0
        Dim strCont As String
        Do
            pos_prima = InStr(pos_prima + 1, prefisso, "[")
            pos_dopo = InStr(pos_dopo + 1, prefisso, "]")

            ' Neither bracket kind is found any more, so every pair seen so far was valid.
            If pos_prima = 0 And pos_dopo = 0 Then Return True

            ' Rejects a "]" placed before its "[" or right after it (an empty index), and also a
            ' "[" with no "]" left, because pos_dopo is then 0. For "a[]" the test 2 > 3 - 2
            ' holds, so the name fails.
            If pos_prima > pos_dopo - 2 Then Return False
            ' Trace for "a[12][3]": the first pass takes positions 2 and 5 with content "12", the
            ' second takes 6 and 8 with content "3", and the third finds neither bracket and
            ' returns True.
            strCont = Trim(Mid(prefisso, pos_prima + 1, pos_dopo - pos_prima - 1))
            If MASCHERA_INPUT_STRINGA_CUSTOM(strCont, "0123456789", "") <> strCont Then Return False
        Loop While pos_prima > 0

        Return True
    End Function


End Class
End Namespace
