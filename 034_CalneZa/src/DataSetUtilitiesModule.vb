Public Module DataSetUtilitiesModule


    ''' <summary>
    ''' Effettua il sort di una datatable già costruita sulla colonna sortcolumn
    ''' </summary>
    ''' <param name="dt"></param>
    ''' <param name="sortcolumn">Nome della colonna da utilizzare per il sort</param>
    ''' <remarks>La DataTable viene modificata (Passatta via riferimento)</remarks>
    Public Sub SortDataTable(ByRef dt As DataTable, ByVal sortcolumn As String, Optional ByVal sortstring As String = " ASC")
        ' Only a column named "Address" is rewritten, in place on the caller's rows, before
        ' sorting. Every value must be non-null and accepted by CULng. sortstring is appended with
        ' no separator, so it must start with a space, e.g. "Address" & " DESC".
        If sortcolumn = "Address" Then
            ' Reduce dimension number
            For Each dr As DataRow In dt.Rows
                If CStr(dr(sortcolumn)) <> "" Then
                    ' Controlla se il numero contenuto è a dimensione fissa 0x########
                    If CStr(dr(sortcolumn)) <> "0x" & FixedSizeHex(CULng(ValTollerante_EsaDecSeparatori(CStr(dr(sortcolumn))))) Then
                        dr(sortcolumn) = "0x" & FixedSizeHex(CULng(ValTollerante_EsaDecSeparatori(CStr(dr(sortcolumn)))))
                    End If
                End If
            Next
        End If
        ' Do ordering
        Call DataTableSelect(dt, "", sortcolumn & sortstring)
    End Sub

    ''' <summary>
    ''' Effettua la selezione del contenuto della DataTable
    ''' </summary>
    ''' <param name="SourceDataTable">DataTable da selezionare (Passatta via riferimento) </param>
    ''' <param name="filterExpression">Espressione filtro</param>
    ''' <param name="sort">ORDER BY clause</param>
    ''' <remarks>La DataTable viene modificata  (Passatta via riferimento)</remarks>
    Public Sub DataTableSelect(ByRef SourceDataTable As DataTable, ByVal filterExpression As String, ByVal sort As String)
        Dim drNewRows As DataRow()
        ' VB string comparison treats Nothing as "", so an empty sort string also takes the
        ' unsorted branch.
        If sort <> Nothing Then
            drNewRows = SourceDataTable.Select(filterExpression, sort)
            ' The ByRef table is replaced by a new table with the same schema, so any other
            ' reference to the old table still sees the old rows. Select returns only current
            ' rows, which means pending deletions are dropped and every copied row ends up in
            ' Added state.
            SourceDataTable = DataRowToDataTable(drNewRows, SourceDataTable.Clone)
        Else
            drNewRows = SourceDataTable.Select(filterExpression)
            SourceDataTable = DataRowToDataTable(drNewRows, SourceDataTable.Clone)
        End If
    End Sub
    Public Sub DataTableSelect(ByRef SourceDataTable As DataTable, ByVal filterExpression As String)
        Call DataTableSelect(SourceDataTable, filterExpression, Nothing)
    End Sub

    ''' <summary>
    ''' Esegue lo shortening della tabella 
    ''' </summary>
    ''' <param name="sourceTable">Dataa Table</param>
    ''' <param name="ignoreCase">case sensitive</param>
    ''' <remarks>La DataTable viene modificata (Passatta via riferimento) </remarks>
    Public Function shortenTables(ByVal sourceTable As DataTable, ByVal ignoreCase As Boolean) As Boolean
        Dim ritorno As Boolean = False
        ' Keeps the first row of each ID and blanks every later duplicate. With ignoreCase True,
        ' IDs "A", "b", "a", "B" keep "A" and "b" and the function returns True. No ID may be
        ' DBNull.
        For i As Integer = 0 To sourceTable.Rows.Count - 1
            Dim name As String = CStr(sourceTable.Rows(i).Item("ID"))
            For j As Integer = i + 1 To sourceTable.Rows.Count - 1
                If String.Compare(name, CStr(sourceTable.Rows(j).Item("ID")), ignoreCase) = 0 Then
                    sourceTable.Rows(j).Item("ID") = ""
                    ritorno = True
                End If
            Next
        Next
        ' all element found to "" must be eliminated
        For i As Integer = sourceTable.Rows.Count - 1 To 0 Step -1
            If CStr(sourceTable.Rows(i).Item("ID")) = "" Then
                sourceTable.Rows.RemoveAt(i)
            End If
        Next
        If (ritorno) Then
            ' AcceptChanges commits every pending change in the table, not just these removals.
            sourceTable.AcceptChanges()
        End If

        shortenTables = ritorno

    End Function

    ''' <summary>
    ''' Effettua la copia di tutte le righe della tabella sourceTable in targetTable
    ''' </summary>
    ''' <param name="sourceTable">da</param>
    ''' <param name="targetTable">a</param>
    ''' <param name="filter">Filtro da applicare</param>
    Public Sub CopyTables(ByVal sourceTable As DataTable, ByVal targetTable As DataTable, Optional ByVal filter As String = "")
        ' ItemArray is copied by position, so the target needs at least as many columns, in the
        ' same order and with compatible types. The target is emptied first.
        targetTable.Rows.Clear()
        Dim selected() As DataRow
        selected = sourceTable.Select(filter)
        For Each row As DataRow In selected

            Dim newRow As DataRow = targetTable.NewRow
            newRow.ItemArray = row.ItemArray
            targetTable.Rows.Add(newRow)
        Next
    End Sub


    ''' <summary>
    ''' Utility che converte un array di DataRow in un DataTable. Uno dei casi applicativi è il ritorno all'interno delle proprietà di 
    ''' una form
    ''' </summary>
    ''' <param name="arrDataRow">Array delle dataRow</param>
    ''' <param name="dtTarget">DataTable target clonata (Senza righe) (dtTarget=SourceTable.Clone)</param>
    ''' <returns>DataTable target compilata (La stessa passata in parametro) </returns>
    ''' <remarks></remarks>
    Public Function DataRowToDataTable(ByVal arrDataRow() As DataRow, ByVal dtTarget As DataTable) As DataTable

        ' Better a clone of a table where there are no rows
        If arrDataRow.Length > 0 Then
            ' Only the first row is checked. If the column count differs, the target comes back
            ' with no rows and no error is raised.
            If arrDataRow(0).ItemArray.Length <> dtTarget.Columns.Count Then
                Return dtTarget
            End If
        End If

        ' Inserting row in destination datatable
        Dim newRow As DataRow
        For Each dr As DataRow In arrDataRow
            newRow = dtTarget.NewRow
            newRow.ItemArray = dr.ItemArray
            dtTarget.Rows.Add(newRow)
        Next
        Return dtTarget
    End Function

    ''' <summary>
    ''' Fornisce il contenuto di un field controllando che non sia DBNUll(Esegue conversione esplicita).
    ''' Se non esiste la colonna ritorna il valore di NULL corrispondente al tipo della colonna della tabella 
    ''' se non è possibile definire nessun tipo ritorna una stringa vuota
    ''' </summary>
    ''' <param name="Riga">Riga della datatable </param>
    ''' <param name="NomeCampo">Nome del Field</param>
    ''' <returns>Valore del field controllato</returns>
    ''' <remarks></remarks>
    Public Function ContenutoCriticoStringa(ByVal Riga As System.Data.DataRow, ByVal NomeCampo As String) As String
        If Riga.Table.Columns.Contains(NomeCampo) = True Then
            If IsDBNull(Riga(NomeCampo)) = True Then
                ' Falls back on the column's DefaultValue, which must not be DBNull or the
                ' conversion throws. DateTime columns keep a DBNull default after
                ' VerificaFormaleCampiDelleTabelleDelDataset. The same applies to the Boolean,
                ' Integer and Double variants.
                Return CStr(Riga.Table.Columns(NomeCampo).DefaultValue)
            Else
                Return CStr(Riga(NomeCampo))
            End If
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Fornisce il contenuto di un field controllando che non sia DBNUll(Esegue conversione esplicita)
    ''' Se non esiste la colonna ritorna il valore di NULL corrispondente al tipo della colonna della tabella 
    ''' se non è possibile definire nessun tipo ritorna Nothing
    ''' </summary>
    ''' <param name="Riga">Riga della datatable </param>
    ''' <param name="NomeCampo">Nome del Field</param>
    ''' <returns>Valore del field controllato</returns>
    ''' <remarks></remarks>
    Public Function ContenutoCriticoBooleano(ByVal Riga As System.Data.DataRow, ByVal NomeCampo As String) As Boolean
        If Riga.Table.Columns.Contains(NomeCampo) = True Then
            If IsDBNull(Riga(NomeCampo)) = True Then
                Return CBool(Riga.Table.Columns(NomeCampo).DefaultValue)
            Else
                Return CBool(Riga(NomeCampo))
            End If
        Else
            ' Nothing becomes False here, so a missing column cannot be told apart from a stored
            ' False.
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Fornisce il contenuto di un field controllando che non sia DBNUll(Esegue conversione esplicita)
    ''' Se non esiste la colonna ritorna il valore di NULL corrispondente al tipo della colonna della tabella 
    ''' se non è possibile definire nessun tipo ritorna Nothing
    ''' </summary>
    ''' <param name="Riga">Riga della datatable </param>
    ''' <param name="NomeCampo">Nome del Field</param>
    ''' <returns>Valore del field controllato</returns>
    ''' <remarks></remarks>
    Public Function ContenutoCriticoIntero(ByVal Riga As System.Data.DataRow, ByVal NomeCampo As String) As Integer
        If Riga.Table.Columns.Contains(NomeCampo) = True Then
            If IsDBNull(Riga(NomeCampo)) = True Then
                Return CInt(Riga.Table.Columns(NomeCampo).DefaultValue)
            Else
                Return CInt(Riga(NomeCampo))
            End If
        Else
            ' Nothing becomes 0 here, so a missing column cannot be told apart from a stored 0.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Fornisce il contenuto di un field controllando che non sia DBNUll(Esegue conversione esplicita)
    ''' Se non esiste la colonna ritorna il valore di NULL corrispondente al tipo della colonna della tabella 
    ''' se non è possibile definire nessun tipo ritorna Nothing
    ''' </summary>
    ''' <param name="Riga">Riga della datatable </param>
    ''' <param name="NomeCampo">Nome del Field</param>
    ''' <returns>Valore del field controllato</returns>
    ''' <remarks></remarks>
    Public Function ContenutoCriticoDouble(ByVal Riga As System.Data.DataRow, ByVal NomeCampo As String) As Double
        If Riga.Table.Columns.Contains(NomeCampo) = True Then
            If IsDBNull(Riga(NomeCampo)) = True Then
                Return CDbl(Riga.Table.Columns(NomeCampo).DefaultValue)
            Else
                Return CDbl(Riga(NomeCampo))
            End If
        Else
            ' Nothing becomes 0.0 here, so a missing column cannot be told apart from a stored
            ' 0.0.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Effettua il ritorno di una DataTable compatta (Senza duplicati) rispetto alle colonne definite in FieldNames
    ''' </summary>
    ''' <param name="SourceTable">DataTable di partenza</param>
    ''' <param name="FieldNames">Elenco colonne su cui fare compresione</param>
    ''' <returns>Datatable Compatta</returns>
    ''' <remarks>La DataTAble originale non viene modificata</remarks>
    Public Function SelectDistinct(ByVal SourceTable As DataTable, ByVal ParamArray FieldNames As String()) As DataTable
        ' Returns the source instance itself, not a copy.
        If FieldNames Is Nothing OrElse FieldNames.Length = 0 Then Return SourceTable

        ' Every slot starts as Nothing, so the first row is always added.
        Dim lastValues(FieldNames.Length - 1) As Object
        Dim newTable As New DataTable
        Dim fn As String
        For Each fn In FieldNames
            newTable.Columns.Add(fn, SourceTable.Columns(fn).DataType)
        Next

        Dim dr As DataRow
        ' Sorting on all fields puts equal combinations next to each other, so each row only needs
        ' comparing with the previous one. For example, (1,a), (2,b), (1,a) gives (1,a), (2,b).
        ' Field names go into the sort expression without brackets.
        For Each dr In SourceTable.Select("", String.Join(", ", FieldNames))
            If Not fieldValuesAreEqual(lastValues, dr, FieldNames) Then
                newTable.Rows.Add(createRowClone(dr, newTable.NewRow, FieldNames))
                setLastValues(lastValues, dr, FieldNames)
            End If
        Next

        Return newTable
    End Function

    Private Function fieldValuesAreEqual(ByVal lastValues() As Object, ByVal currentrow As DataRow, ByVal fieldNames() As String) As Boolean
        Dim i As Integer
        fieldValuesAreEqual = True
        For i = 0 To fieldNames.Length - 1
            ' Boxed values compare by value, and DBNull equals DBNull, so null values group
            ' together.
            If lastValues(i) Is Nothing OrElse Not lastValues(i).Equals(currentrow(fieldNames(i))) Then
                fieldValuesAreEqual = False
                Exit For
            End If
        Next
    End Function

    Private Function createRowClone(ByVal sourcerow As DataRow, ByVal newrow As DataRow, ByVal fieldNames() As String) As DataRow
        Dim field As String
        For Each field In fieldNames
            newrow(field) = sourcerow(field)
        Next
        Return newrow
    End Function

    Private Sub setLastValues(ByVal lastValues() As Object, ByVal sourcerow As DataRow, ByVal fieldNames() As String)
        Dim i As Integer
        For i = 0 To fieldNames.Length - 1
            lastValues(i) = sourcerow(fieldNames(i))
        Next
    End Sub


    ''' <summary>
    ''' Verifica la dichiarazione dei campi del db data una datatable 
    ''' </summary>
    ''' <param name="db"></param>
    ''' <remarks></remarks>
    Public Sub VerificaFormaleCampiDelleTabelleDelDataset(ByVal db As DataSet)
        'Controllo tutte le strutture delle tabelle
        For Each myTabellas As System.Data.DataTable In db.Tables
            For Each mycol As DataColumn In myTabellas.Columns
                If mycol.AllowDBNull = False Then
                    mycol.AllowDBNull = True
                End If
                ' Only columns without a default get one: String gets "", Boolean gets False,
                ' DateTime gets nothing, and any other type gets 0, which must be convertible to
                ' that type.
                If IsDBNull(mycol.DefaultValue) = True Then
                    If mycol.DataType.Equals(System.Type.GetType("System.String")) = True Then
                        mycol.DefaultValue = ""
                    ElseIf mycol.DataType.Equals(System.Type.GetType("System.Boolean")) = True Then
                        mycol.DefaultValue = False
                    ElseIf mycol.DataType.Equals(System.Type.GetType("System.DateTime")) = True Then
                        'nothing
                    Else
                        mycol.DefaultValue = 0
                    End If
                End If
                If mycol.DataType.Equals(System.Type.GetType("System.String")) = True AndAlso mycol.MaxLength >= 0 Then
                    mycol.MaxLength = -1
                End If
            Next
            ' Correzione records dopo correzione colonne
            For Each myrow As DataRow In myTabellas.Rows
                For Each mycol As DataColumn In myTabellas.Columns
                    If IsDBNull(myrow(mycol)) = True Then
                        If mycol.DataType.Equals(System.Type.GetType("System.String")) = True Then
                            myrow.Item(mycol) = ""
                        ElseIf mycol.DataType.Equals(System.Type.GetType("System.Boolean")) = True Then
                            myrow.Item(mycol) = False
                        ElseIf mycol.DataType.Equals(System.Type.GetType("System.DateTime")) = True Then
                            'nothing
                        Else
                            myrow.Item(mycol) = 0
                        End If
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' dato un elenco di valori di una colonna ritorna la posizione della colonna _ID_del record selezionato contenente un valore dato
    ''' N.B l'elenco deve essere ordinato su quella determinata colonna
    ''' </summary>
    ''' <param name="Tabella"></param>
    ''' <param name="CampoFiltro"></param>
    ''' <param name="ContenutoCampoFiltro"></param>
    ''' <param name="CampoSort"></param>
    ''' <param name="IndiceCampoCorrente"></param>
    ''' <returns></returns>
    Public Function GetIDPosInStringList(ByVal Tabella As DataTable, _
                                            ByVal CampoFiltro As String, _
                                            ByVal ContenutoCampoFiltro As String, _
                                            ByVal CampoSort As String, _
                                            ByVal IndiceCampoCorrente As Integer) As Integer
        Dim righeFiltrate() As DataRow
        ' Only quotes inside the value are doubled; CampoFiltro goes into the expression as is.
        ' The result is a position in the filtered list sorted on CampoSort, not a row index: with
        ' sorted values 3, 7, 9 and IndiceCampoCorrente 7 the result is 1.
        righeFiltrate = Tabella.Select(CampoFiltro & "='" & Replace(ContenutoCampoFiltro, "'", "''") & "'", CampoSort)
        For inn As Integer = 0 To righeFiltrate.Length - 1
            If CType(righeFiltrate(inn).Item(CampoSort), Integer) = IndiceCampoCorrente Then
                Return inn
            End If
        Next
        Return -1 ' Non Trovato
    End Function

    ''' <summary>
    ''' dato un elenco di valori di una colonna ritorna la posizione della colonna _ID_del record selezionato contenente un valore dato
    ''' N.B l'elenco deve essere ordinato su quella determinata colonna
    ''' </summary>
    ''' <param name="Tabella"></param>
    ''' <param name="CampoSort"></param>
    ''' <param name="IndiceCampoCorrente"></param>
    ''' <returns></returns>
    Public Function GetIDPosInList(ByVal Tabella As DataTable, _
                                    ByVal CampoSort As String, _
                                    ByVal IndiceCampoCorrente As Integer) As Integer
        Dim righeFiltrate() As DataRow
        righeFiltrate = Tabella.Select("", CampoSort)
        For inn As Integer = 0 To righeFiltrate.Length - 1
            If CType(righeFiltrate(inn).Item(CampoSort), Integer) = IndiceCampoCorrente Then
                Return inn
            End If
        Next
        Return -1 ' Non Trovato
    End Function

    ''' <summary>
    ''' Aggiunge le colonne case indeprndent
    ''' </summary>
    ''' <param name="tmpdataset"></param>
    ''' <remarks></remarks>
    Public Sub AddFillertoDataset(ByRef tmpdataset As DataSet)
        For Each mytable As DataTable In tmpdataset.Tables
            AddFillerToTable(mytable)
        Next
    End Sub

    Public Sub AddFillerToTable(ByRef tabella As DataTable)
        If tabella.Columns.Contains("_ELVENO_SF_FILLER_") = False Then
            Dim newCol As New DataColumn()
            newCol.ColumnName = "_ELVENO_SF_FILLER_"
            newCol.DataType = GetType(Boolean)
            newCol.DefaultValue = False
            tabella.Columns.Add(newCol)
            ' This AcceptChanges also commits every pending row change in the table, not only the
            ' new column.
            tabella.AcceptChanges()
        End If
    End Sub


    ''' <summary>
    ''' Gestione filler per cancellare i record cancellati logicamente
    ''' </summary>
    ''' <param name="tmpdataset"></param>
    ''' <remarks></remarks>
    Public Sub CleanUpDataset(ByRef tmpdataset As DataSet)
        For Each mytable As DataTable In tmpdataset.Tables
            CleanUpDatatable(mytable, True)
        Next
    End Sub

    ''' <summary>
    ''' Elimina le righe marcate nel campo filler
    ''' </summary>
    ''' <param name="Tabella"></param>
    ''' <param name="RemoveField"></param>
    ''' <remarks></remarks>
    Public Sub CleanUpDatatable(ByRef Tabella As DataTable, ByVal RemoveField As Boolean)
        Dim someDeleted As Boolean
        Dim deletedRow As DataRow
        If Tabella.Columns.Contains("_ELVENO_SF_FILLER_") = True Then
            ' Calling Delete on a row in Added state takes it out of Rows at once, which would
            ' break the For Each. So the scan exits after each delete and starts again. Rows
            ' already marked Deleted are skipped, and the cost grows quadratically with the number
            ' of flagged rows.
            Do
                someDeleted = False
                For Each deletedRow In Tabella.Rows
                    If Not deletedRow.RowState = DataRowState.Deleted Then
                        ' The flag column defaults to False, but a DBNull flag would make CBool
                        ' throw.
                        If CBool(deletedRow("_ELVENO_SF_FILLER_")) = True Then
                            deletedRow.Delete()
                            someDeleted = True
                            Exit For
                        End If
                    End If
                Next
            Loop While someDeleted
            If RemoveField = True Then
                Tabella.Columns.Remove("_ELVENO_SF_FILLER_")
            End If
            ' AcceptChanges is what physically removes rows marked Deleted. If it throws, the
            ' error is ignored and those rows stay marked.
            Try
                Tabella.AcceptChanges()
            Catch

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Effettua la Riamozione del campo mapped eventualmente utilizzato per effettuare il confronto
    ''' tra la versione e l'originale
    ''' </summary>
    ''' <param name="db"></param>
    ''' <param name="NomeTabella">Nome da cercare (solo chiamata specifica per singola tabella)</param>
    ''' <remarks></remarks>
    Public Sub EliminaCampoMapped(ByVal db As DataSet, ByVal NomeTabella As String)
        If db.Tables.Contains(NomeTabella) = True Then
            If db.Tables(NomeTabella).Columns.Contains("Mapped") = True Then
                db.Tables(NomeTabella).Columns.Remove("Mapped")
            End If
        End If
    End Sub

    Public Sub CopiaDataRow(ByVal SRow As DataRow, ByRef TRow As DataRow)
        For Each myCol As DataColumn In SRow.Table.Columns
            If TRow.Table.Columns.Contains(myCol.ColumnName) = True Then
                ' Copies by column name, and columns present in only one of the two rows are
                ' skipped.
                TRow(myCol.ColumnName) = SRow(myCol.ColumnName)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Ritorna il valore booleano del field o il valore di default se il filed non è presente nella riga
    ''' </summary>
    ''' <param name="riga">la riga da valutare</param>
    ''' <param name="fieldname">nome del field interessato</param>
    ''' <param name="defaultvalue">il valore di default se riel field non è presente</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BoolFieldIfExists(ByVal riga As DataRow, _
                                      ByVal fieldname As String, _
                                      ByVal defaultvalue As Boolean) As Boolean
        If riga.Table.Columns.Contains(fieldname) Then
            ' A DBNull value makes the cast throw; defaultvalue is returned only when the column
            ' is missing.
            Return (CType(riga(fieldname), Boolean))
        Else
            Return (defaultvalue)
        End If
    End Function
    ''' <summary>
    ''' Ritorna il valore booleano del field o il valore di default se il filed non è presente nella riga
    ''' </summary>
    ''' <param name="riga">la riga da valutare</param>
    ''' <param name="fieldname">nome del field interessato</param>
    ''' <param name="defaultvalue">il valore di default se riel field non è presente</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BoolFieldIfExists(ByVal riga As DataRowView, _
                                      ByVal fieldname As String, _
                                      ByVal defaultvalue As Boolean) As Boolean
        If riga.Row.Table.Columns.Contains(fieldname) Then
            Return (CType(riga(fieldname), Boolean))
        Else
            Return (defaultvalue)
        End If
    End Function
    ''' <summary>
    ''' ritorna il valore del campo double di una riga di una datatable. Se il campo è DbNull ritorna 0.0D
    ''' </summary>
    ''' <param name="ricordo">la riga di cui leggere il campo</param>
    ''' <param name="nomeCampo">il nome del campo</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DoubleNonNull(ByVal ricordo As DataRow, _
                                 ByVal nomeCampo As String) As Double
        ' A missing column throws here instead of returning 0.0.
        If (IsDBNull((ricordo(nomeCampo)))) Then
            Return (0.0)
        Else
            Return (CDbl(ricordo(nomeCampo)))
        End If
    End Function

End Module
