' Refreshes the symbol list shown in the embedded grid from the symbols read from the ELF file, as
' the user types a name in the search box. The public entry point chooses between the structured
' view and the raw view, then updates the dependent controls. In the raw view, a wildcard match
' builds a temporary DataTable of the symbols whose address falls in the selected table's range.
' The table marks the names already present in CurrentTable, is bound to the grid, and then
' decides which row is selected and whether the search box turns green or red.
Option Explicit On
Option Strict Off

Imports ecRange
Imports ResizerClass
Imports ECTCoreClassLibrary
Imports DorroLio
Imports System.Runtime.InteropServices
Imports CalneZa.StringModule
Imports CalneZa.CommonModuleAC
Imports DevComponents.DotNetBar.Controls
Imports ECTCustomControlAC.FormComponentAC
Imports ECTCriptografatore
Imports ECTCoreClassLibrary.ModuloSQLite
Imports ECTCustomControlAC
Imports System.Text.RegularExpressions
Imports GallaNor.SerialModuleAC
Imports ECTSCLibrary
Imports DorroLio.FormModule
Imports CalneZa
Imports System.Threading.Thread
Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the list that matches the active tab, then refreshes the size, layout and
    ''' array-scrollbar controls, because those depend on the list just built.
    ''' </summary>
    Public Sub AggiornaListaVariabili(ByVal Prefisso As String, ByVal NomeDiversoDaDatabase As Boolean)

        If ListsTabControl.SelectedTab.Name = "Strutturata" Then
            AggiornaListaVariabiliIndice0(Prefisso, NomeDiversoDaDatabase)
        Else
            AggiornaListaVariabiliBruta(Prefisso, NomeDiversoDaDatabase)
        End If

        VerificavisibilityUseMaxSize()
        VerificavisibilityLayoutSize()
        VerificaVisibilityArrayPortionScrollBar()
        VerificaAbilitazioneArrayPortionScrollBar()
    End Sub
    ''' <summary>
    ''' Picks the search variant from the SearchModeRegExp option and passes the key and flag
    ''' through unchanged.
    ''' </summary>
    Public Sub AggiornaListaVariabiliBruta(ByVal Chiave As String, ByVal NomeDiversoDaDatabase As Boolean)

        If SearchModeRegExp.Checked Then
            AggiornaListaVariabiliBruta_RegExp(Chiave, NomeDiversoDaDatabase)
        Else
            AggiornaListaVariabiliBruta_Prefisso(Chiave, NomeDiversoDaDatabase)
        End If

    End Sub

    ''' <summary>
    ''' Fills ListaElfa with matching symbols, capped at MaxResultCount rows, and treats an exact
    ''' name match as the single wanted result.
    ''' </summary>
    Public Sub AggiornaListaVariabiliBruta_RegExp(ByVal Chiave As String, ByVal NomeDiversoDaDatabase As Boolean)

        ListaComplessainVB6.ResultsCount.Text = "0"
        ' Val gives 0 for empty or non-numeric text, so any value below 1 falls back to 100 and is
        ' written back to the box.
        Dim MaxCount As Long = Val(ListaComplessainVB6.MaxResultCount.Text)
        If Not MaxCount >= 1 Then
            MaxCount = 100
            ListaComplessainVB6.MaxResultCount.Text = "100"
        End If

        ' An empty key hides the grid and leaves the count at 0 without building any table.
        If Chiave = "" Then
            ListaComplessainVB6.ListaElfa.Visible = False
            Exit Sub

        Else
            ListaComplessainVB6.ListaElfa.Visible = True
        End If

        ' The search text is turned into a pattern for the VB Like operator (* and ? wildcards), which
        ' does the matching below.
        Dim TESTO As String = LikeStringWildcardsPlain(Chiave)
        Dim CHIAVEPIENATROVATA As Boolean = False
        Dim RecordAddress As Integer
        Dim RecordNByte As Integer
        Dim DS_ListaBruta As New DataSet

        Dim Dc_ListaBruta As DataColumn
        Using TAB_ListaBruta As New DataTable("ListaBruta")
            With TAB_ListaBruta
                Dc_ListaBruta = AggiungiCampo("Used", TyDataColumn.StringType, Nothing)
                Dc_ListaBruta.Caption = GetLangItem("frmELFSymbolsCheck", "TXT112", Nothing)
                .Columns.Add(Dc_ListaBruta)

                Dc_ListaBruta = AggiungiCampo("FactoryName", TyDataColumn.StringType, Nothing)
                Dc_ListaBruta.Caption = GetLangItem("frmELFSymbolsCheck", "TXT100", Nothing)
                .Columns.Add(Dc_ListaBruta)

                Dc_ListaBruta = AggiungiCampo("Address", TyDataColumn.StringType, Nothing)
                Dc_ListaBruta.Caption = GetLangItem("frmELFSymbolsCheck", "TXT101", Nothing)
                .Columns.Add(Dc_ListaBruta)

                ' NByte is a Byte column, so a symbol size above 255 cannot be stored in it.
                Dc_ListaBruta = AggiungiCampo("NByte", TyDataColumn.ByteType, Nothing)
                Dc_ListaBruta.Caption = GetLangItem("frmELFSymbolsCheck", "TXT102", Nothing)
                .Columns.Add(Dc_ListaBruta)

                Dc_ListaBruta = AggiungiCampo("ELFVarType", TyDataColumn.StringType, Nothing)
                Dc_ListaBruta.Caption = GetLangItem("frmELFSymbolsCheck", "TXT103", Nothing)
                .Columns.Add(Dc_ListaBruta)

                If Chiave <> "" Then
                    Dim VariablesElf As Integer = UBound(ElfClassObject.ListaVariabiliElfOriginale)
                    For cont = 0 To VariablesElf

                        ' Both bounds are inclusive, so a symbol sitting exactly at the start or
                        ' end address is kept.
                        If ElfClassObject.ListaVariabiliElfOriginale(cont).DaDll.Address >= SelectedTableStartAddress And ElfClassObject.ListaVariabiliElfOriginale(cont).DaDll.Address <= SelectedTableEndAddress Then

                            If ElfClassObject.ListaVariabiliElfOriginale(cont).DaDll.Name Like TESTO Then

                                If ElfClassObject.ListaVariabiliElfOriginale(cont).DaDll.Name = Chiave Then 'exact match has a priority for adding data in list, so everything is deleted
                                    .Rows.Clear()
                                End If

                                Dim Dr_List As DataRow = .NewRow
                                Dr_List.Item("FactoryName") = ElfClassObject.ListaVariabiliElfOriginale(cont).DaDll.Name
                                Dr_List.Item("Address") = "0x" & FixedSizeAddressHex(ElfClassObject.ListaVariabiliElfOriginale(cont).DaDll.Address, 4)
                                Dr_List.Item("NByte") = CStr(ElfClassObject.ListaVariabiliElfOriginale(cont).DaDll.byteSize)
                                Dr_List.Item("ELFVarType") = CStr(ElfClassObject.ListaVariabiliElfOriginale(cont).DaDll.flagELFVarType).Trim
                                .Rows.Add(Dr_List)

                                ' After an exact match the table holds only that one row, because
                                ' the earlier rows were cleared. For example, with the key
                                ' "Speed", a row "SpeedMax" is added first and then removed when
                                ' "Speed" arrives.
                                If ElfClassObject.ListaVariabiliElfOriginale(cont).DaDll.Name = Chiave Then
                                    Exit For
                                End If

                            End If

                        End If

                        ' The cap is tested after each symbol, including ones that don't match. If
                        ' the cap is reached before the exact name is found, that name never
                        ' appears.
                        If .Rows.Count = MaxCount Then Exit For

                    Next

                End If

                DS_ListaBruta.Tables.Add(TAB_ListaBruta)

            End With
        End Using

        ' For large result sets the grid is hidden and the wait cursor is shown while the rows are
        ' bound. Both are restored further down under the same condition.
        If DS_ListaBruta.Tables("ListaBruta").Rows.Count > 100 Then
            ListaComplessainVB6.ListaElfa.Visible = False
            Me.Cursor = Cursors.WaitCursor
        End If

        Dim SelectedData As Integer = -1
        Dim LastUSEDData As Integer = -1

        For M = 0 To DS_ListaBruta.Tables("ListaBruta").Rows.Count - 1
            Dim FiltroListaBruta As String = ""
            ' The current view's filter is ANDed in, so a name counts as used only if it is in a
            ' row that the filter keeps.
            If CurrentTable.DefaultView.RowFilter <> "" Then FiltroListaBruta = " AND " & CurrentTable.DefaultView.RowFilter

            ' Single quotes in the name are doubled so that the DataTable.Select expression stays
            ' valid.
            Dim FindGpRow() As DataRow = CurrentTable.Select("FactoryName = '" & CStr(DS_ListaBruta.Tables("ListaBruta").Rows(M)("FactoryName")).Replace("'", "''") & "'" & FiltroListaBruta)
            If FindGpRow.Length > 0 Then
                DS_ListaBruta.Tables("ListaBruta").Rows(M)("Used") = "X"
                LastUSEDData = M
            End If
            ' The exact match, when present, is the only row. Stopping here leaves the Used marks
            ' of any earlier rows as already set.
            If Chiave = CStr(DS_ListaBruta.Tables("ListaBruta").Rows(M)("FactoryName")) Then
                CHIAVEPIENATROVATA = True
                SelectedData = M
                RecordAddress = Val(DS_ListaBruta.Tables("ListaBruta").Rows(M)("NByte"))
                RecordNByte = 1
                Exit For
            End If
        Next

        Dim L2 As New List(Of String)
        CollegaTabellaAGriglia_conOrdinamento(DS_ListaBruta.Tables("ListaBruta"), ListaComplessainVB6.ListaElfa, L2)

        ListaComplessainVB6.ListaElfa.Columns("ELFVarType").Visible = False

        ' Without an exact match, the row after the last used one is selected. For example, if
        ' rows 0 and 2 are used, row 3 gets the focus, and if no row is used, row 0 does.
        If SelectedData >= 0 Then
            ListaComplessainVB6.ListaElfa.CurrentCell =
                ListaComplessainVB6.ListaElfa.Rows(SelectedData).Cells("FactoryName")

        Else
            If LastUSEDData + 1 < ListaComplessainVB6.ListaElfa.Rows.Count Then
                ListaComplessainVB6.ListaElfa.CurrentCell =
                    ListaComplessainVB6.ListaElfa.Rows(LastUSEDData + 1).Cells("FactoryName")

            End If
        End If

        If DS_ListaBruta.Tables("ListaBruta").Rows.Count > 100 Then
            Me.Cursor = Cursors.Default
            ListaComplessainVB6.ListaElfa.Visible = True
        End If

        ' Green means the typed name exists among the symbols in range. SistemaSizeArray is then
        ' given the value read from that row's NByte column, together with the size label.
        If CHIAVEPIENATROVATA Then
            NewName.BackColor = Color.LightGreen
            SistemaSizeArray(RecordAddress, RecordAddress, RecordNByte, 1, Val(SizeLab.Text))
        Else
            NewName.BackColor = Color.Red
        End If

        ' The count is taken from the grid after binding, not from the loop.
        ListaComplessainVB6.ResultsCount.Text = Trim(Str(ListaComplessainVB6.ListaElfa.Rows.Count))
        VerificaAbilitazioneComandoAggiorna()

    End Sub

End Class
End Namespace
