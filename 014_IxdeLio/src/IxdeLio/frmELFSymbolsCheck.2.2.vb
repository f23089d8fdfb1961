' Refreshes the ELF symbol list in this form for a search key, choosing either a structured
' refresh or a flat search from the selected tab. The flat pattern search scans the original ELF
' symbol list for symbols inside the project's flash range whose names match the key. It collects
' up to a row cap, marks symbols already present in the project's variables table, and binds the
' result to the grid. It then colours the name box green or red depending on whether the exact key
' was found. Both paths end with the same visibility and enablement checks, so those checks see
' the freshly built list.
Imports DorroLio.EFIDbModule
Imports CalneZa
Imports CalneZa.StringModule
Imports TALDARIO

Namespace IxdeLio
Partial Public Class frmELFSymbolsCheck
    Inherits System.Windows.Forms.Form


    'routine per l'aggiornamento della lista delle veriabili
    Public Sub AggiornaListaVariabili(ByVal Prefisso As String, ByVal NomeDiversoDaDatabase As Boolean)
        ' The tab named "Strutturata" selects the structured refresh, and any other tab selects
        ' the flat list.
        If ListsTabControl.SelectedTab.Name = "Strutturata" Then
            AggiornaListaVariabiliIndice0(Prefisso, NomeDiversoDaDatabase)
        Else
            AggiornaListaVariabiliBruta(Prefisso, NomeDiversoDaDatabase)
        End If

        ' These checks run after both branches, because they depend on the list that was just
        ' rebuilt.
        VerificavisibilityUseMaxSize()
        VerificavisibilityLayoutSize()
        VerificaVisibilityArrayPortionScrollBar()
        VerificaAbilitazioneArrayPortionScrollBar()
    End Sub


    Public Sub AggiornaListaVariabiliBruta(ByVal Chiave As String, ByVal NomeDiversoDaDatabase As Boolean)
        ' The checkbox selects matching with a Like pattern derived from the key, otherwise prefix
        ' matching.
        If SearchModeRegExp.Checked Then
            AggiornaListaVariabiliBruta_RegExp(Chiave, NomeDiversoDaDatabase)
        Else
            AggiornaListaVariabiliBruta_Prefisso(Chiave, NomeDiversoDaDatabase)
        End If

    End Sub
    Public Sub AggiornaListaVariabiliBruta_RegExp(ByVal Chiave As String, ByVal NomeDiversoDaDatabase As Boolean)
        ' The count is reset first, so an empty key leaves it at zero.
        FlatVariablesList.ResultsCount.Text = "0"

        ' Val gives 0 for empty or non-numeric text, so such input falls back to 100 and the box
        ' is rewritten to show it.
        Dim maxrows As Int64 = Val(FlatVariablesList.MaxResultCount.Text)
        If maxrows < 1 Then
            maxrows = 100
            FlatVariablesList.MaxResultCount.Text = "100"
        End If


        Dim modelloRegExp As String

        Dim TrovataLaVariabile As Boolean
        Dim ByteSingleValueMultiplier As Integer
        Dim elevatedSize As Integer
        ' An empty key only hides the grid, leaving the previous binding, selection and name
        ' colour as they were.
        If Chiave = "" Then
            FlatVariablesList.ListaElfa.Visible = False
        Else
            FlatVariablesList.ListaElfa.Visible = True

            ' The key becomes a pattern for Visual Basic's Like operator, not a .NET regular
            ' expression.
            modelloRegExp = SessionHelpers.ArraySettings.ToLikePattern(Chiave)


            TrovataLaVariabile = False
            Dim db As New DataSet
            Dim Campo As DataColumn
            Using temp_table As New DataTable("ListaBruta")

                Campo = AggiungiCampo("Used", ECTDataType.eString, Nothing)
                Campo.Caption = ResourceLocalizer.AppContext.GetTranslation("frmELFSymbolsCheck", "TXT112", Nothing)
                temp_table.Columns.Add(Campo)

                Campo = AggiungiCampo("FactoryName", ECTDataType.eString, Nothing)
                Campo.Caption = ResourceLocalizer.AppContext.GetTranslation("frmELFSymbolsCheck", "TXT100", Nothing)
                temp_table.Columns.Add(Campo)

                Campo = AggiungiCampo("Address", ECTDataType.eString, Nothing)
                Campo.Caption = ResourceLocalizer.AppContext.GetTranslation("frmELFSymbolsCheck", "TXT101", Nothing)
                temp_table.Columns.Add(Campo)

                Campo = AggiungiCampo("NByte", ECTDataType.eInteger, Nothing)
                Campo.Caption = ResourceLocalizer.AppContext.GetTranslation("frmELFSymbolsCheck", "TXT102", Nothing)
                temp_table.Columns.Add(Campo)

                Campo = AggiungiCampo("ELFVarType", ECTDataType.eString, Nothing)
                Campo.Caption = ResourceLocalizer.AppContext.GetTranslation("frmELFSymbolsCheck", "TXT103", Nothing)
                temp_table.Columns.Add(Campo)
                With Me
                    Dim ii As Integer

                    Dim tempRow As DataRow

                    If Chiave <> "" Then
                        For ii = 0 To UBound(ResourceLocalizer.AppContext.ElfData.ListaVariabiliElfOriginale)
                            ' Only symbols whose address lies in the flash range, inclusive at
                            ' both ends, are considered.
                            If ResourceLocalizer.AppContext.ElfData.ListaVariabiliElfOriginale(ii).DaDll.Address >= EditorSession.ProjectContext.FlashStartAddress And ResourceLocalizer.AppContext.ElfData.ListaVariabiliElfOriginale(ii).DaDll.Address <= EditorSession.ProjectContext.FlashEndAddress Then
                                Dim result As Boolean
                                result = ResourceLocalizer.AppContext.ElfData.ListaVariabiliElfOriginale(ii).DaDll.Name Like modelloRegExp


                                If result Then


                                    ' An exact name match discards earlier partial matches, so the
                                    ' exact symbol ends up as the only row.
                                    If ResourceLocalizer.AppContext.ElfData.ListaVariabiliElfOriginale(ii).DaDll.Name = Chiave Then
                                        temp_table.Rows.Clear()

                                    End If

                                    tempRow = temp_table.NewRow
                                    tempRow("FactoryName") = ResourceLocalizer.AppContext.ElfData.ListaVariabiliElfOriginale(ii).DaDll.Name
                                    tempRow("Address") = "0x" + FixedSizeHex(ResourceLocalizer.AppContext.ElfData.ListaVariabiliElfOriginale(ii).DaDll.Address)
                                    tempRow("NByte") = CStr(ResourceLocalizer.AppContext.ElfData.ListaVariabiliElfOriginale(ii).DaDll.byteSize)
                                    tempRow("ELFVarType") = CStr(ResourceLocalizer.AppContext.ElfData.ListaVariabiliElfOriginale(ii).DaDll.flagELFVarType).Trim

                                    temp_table.Rows.Add(tempRow)


                                    ' The search stops at the exact match, since no better result
                                    ' can follow.
                                    If ResourceLocalizer.AppContext.ElfData.ListaVariabiliElfOriginale(ii).DaDll.Name = Chiave Then
                                        Exit For
                                    End If

                                End If

                            End If
                            ' The cap is checked after each symbol; with maxrows 100 the scan ends
                            ' as soon as the 100th row is added.
                            If temp_table.Rows.Count = maxrows Then Exit For
                        Next
                    End If
                    db.Tables.Add(temp_table)
                End With
            End Using
            ' For more than 100 rows the grid is hidden and a wait cursor shown while rows are
            ' marked and bound, then both are restored below.
            If db.Tables("ListaBruta").Rows.Count > 100 Then
                FlatVariablesList.ListaElfa.Visible = False
                Me.Cursor = Cursors.WaitCursor



            End If
            Dim j As Integer
            Dim j_last_used As Integer
            j = -1
            j_last_used = -1
            Dim usedCondition As String
            For i As Integer = 0 To db.Tables("ListaBruta").Rows.Count - 1
                usedCondition = ""
                ' The project's current row filter is appended, so "Used" counts only variables
                ' visible under that filter.
                If EditorSession.ProjectContext.VariablesTable.DefaultView.RowFilter <> "" Then
                    usedCondition = " AND (" + EditorSession.ProjectContext.VariablesTable.DefaultView.RowFilter + ")"
                End If


                ' Single quotes are doubled for the Select expression, e.g. o'k becomes 'o''k'.
                Dim tr() As DataRow = EditorSession.ProjectContext.VariablesTable.Select("FactoryName = '" + Replace(CStr(db.Tables("ListaBruta").Rows(i).Item("FactoryName")), "'", "''") + "'" + usedCondition)
                If tr.Length > 0 Then
                    db.Tables("ListaBruta").Rows(i).Item("Used") = "X"
                    j_last_used = i
                End If
                ' The exact match records its row index and byte size, then stops the marking
                ' loop.
                If Chiave = CStr(db.Tables("ListaBruta").Rows(i).Item("FactoryName")) Then
                    TrovataLaVariabile = True
                    j = i
                    ByteSingleValueMultiplier = Val(db.Tables("ListaBruta").Rows(i).Item("NByte"))
                    elevatedSize = 1
                    Exit For
                End If
            Next
            Dim ColonneOrdinate As New List(Of String)
            ' An empty column list is passed for the ordering.
            CollegaTabellaAGriglia_conOrdinamento(db.Tables("ListaBruta"), FlatVariablesList.ListaElfa, ColonneOrdinate)
            ' The type column stays in the table but is hidden in the grid.
            FlatVariablesList.ListaElfa.Columns("ELFVarType").Visible = False

            ' The exact match is selected; otherwise the row after the last used one is, e.g. rows
            ' 0-2 used selects row 3, and none used selects row 0.
            If j >= 0 Then
                FlatVariablesList.ListaElfa.CurrentCell = FlatVariablesList.ListaElfa.Rows(j).Cells("FactoryName")
            Else
                If j_last_used + 1 < FlatVariablesList.ListaElfa.Rows.Count Then
                    FlatVariablesList.ListaElfa.CurrentCell = FlatVariablesList.ListaElfa.Rows(j_last_used + 1).Cells("FactoryName")
                End If
            End If
            If db.Tables("ListaBruta").Rows.Count > 100 Then
                Me.Cursor = Cursors.Default
                FlatVariablesList.ListaElfa.Visible = True
            End If


            ' Green means the key names an existing symbol; red means it does not.
            If TrovataLaVariabile = True Then
                NewName.BackColor = Color.LightGreen


                Dim currentSize As Integer
                currentSize = Val(SizeLab.Text)


                ' The matched byte size is passed as both size arguments, with the current size
                ' read from the label, where Val yields 0 for non-numeric text.
                SistemaSizeArray(ByteSingleValueMultiplier, ByteSingleValueMultiplier, elevatedSize, 1, currentSize)
            Else

                NewName.BackColor = Color.Red


            End If

            ' Str adds a leading space for positive numbers, hence the Trim.
            FlatVariablesList.ResultsCount.Text = Trim(Str(FlatVariablesList.ListaElfa.Rows.Count))
            ' Rechecked because the match state and list content may have changed.
            VerificaAbilitazioneComandoAggiorna()

        End If
    End Sub

End Class
End Namespace
