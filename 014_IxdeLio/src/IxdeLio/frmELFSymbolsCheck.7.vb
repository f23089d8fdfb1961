' Drives the grid of the symbol check form. It filters the current calibration table to the
' selected calibration type and rebuilds the grid columns from whichever data columns exist. It
' marks each FactoryName cell red when NomeErrato rejects it, or orange when another row carries
' the same name. Row states live in PreviousErrorArrayRowColored, indexed by grid row position,
' and RinfrescoColoriGriglia paints only rows whose state differs from
' PreviousErrorArrayRowColoredPrevState, so both arrays must be sized to the row count before
' AggiornaColoriRighe runs. Other handlers search names with wildcards, delete error records that
' IsFactoryNameInElfFile does not find, jump to error rows from a scrollbar, and size an
' array-portion slider in whole elements.
Imports CalneZa.FormAndControlModule
Imports CalneZa.StringModule

Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Row of the last search hit of RICERCATO_KeyDown; set back to the starting row when a search
    ''' finds nothing.
    ''' </summary>
    Dim CurrentRowIndex As Integer
    ''' <summary>
    ''' Colour state per grid row position, set by AggiornaColoriRighe: 1 for an accepted name, 2
    ''' when NomeErrato rejects it, 3 when an accepted name occurs in another row too.
    ''' </summary>
    Private PreviousErrorArrayRowColored() As Byte
    ''' <summary>
    ''' State last painted for each row, compared by RinfrescoColoriGriglia; a fresh ReDim leaves
    ''' zeros, which match no state.
    ''' </summary>
    Private PreviousErrorArrayRowColoredPrevState() As Byte
    ''' <summary>
    ''' Maps a BarErrori position to a grid row index; read by both BarErrori handlers.
    ''' </summary>
    Private index_err() As Integer

    ''' <summary>
    ''' Filters CurrentTable to the selected calibration type, rebinds navigator and grid, and
    ''' recolours the rows. Columns are added only for data columns present, and a running
    ''' ColPosition gives the shown ones consecutive display slots, while hidden ones stay readable
    ''' by name.
    ''' </summary>
    Sub Reload_ELFCheck_Table()

        Dim prevcurs As Cursor

        prevcurs = Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        Dim bindingSource As BindingSource = New BindingSource

        ' The default range covers every address; it stays so when no type is selected or its
        ' Address cannot be converted.
        SelectedTableStartAddress = 0
        SelectedTableEndAddress = Long.MaxValue
        If SelectedTable = "" = False Then
            ' The CalibrationTypes table is filtered on its own ID; other tables on
            ' CalibrationTypeID, whose matching type row supplies Address and Size for the range.
            If CurrentTable.TableName = "CalibrationTypes" Then
                CurrentTable.DefaultView.RowFilter = "ID='" + SelectedTable + "'"
            Else
                CurrentTable.DefaultView.RowFilter = "CalibrationTypeID='" + SelectedTable + "'"
                Dim selectedrow As DataRow()
                selectedrow = DeviceDataSet.Tables("CalibrationTypes").Select("ID = '" + SelectedTable + "'")
                If selectedrow.Length = 1 Then
                    Try
                        SelectedTableStartAddress = CLng(ValTollerante_EsaDecSeparatori(selectedrow(0)("Address"), False))
                        Try
                            ' The end is inclusive: Address 4096 with Size 16 gives 4096..4111. A
                            ' Size of 0 gives 4095, below the start, so the range falls back to
                            ' open-ended.
                            SelectedTableEndAddress = CLng(SelectedTableStartAddress) + CLng(ValTollerante_EsaDecSeparatori(selectedrow(0)("Size"), False)) - 1
                            If SelectedTableEndAddress < SelectedTableStartAddress Then SelectedTableEndAddress = Long.MaxValue
                        Catch
                            SelectedTableEndAddress = Long.MaxValue
                        End Try
                    Catch
                        SelectedTableStartAddress = 0
                    End Try
                End If
            End If
        End If
        ' Navigator and grid are bound to the same BindingSource, so they share one current
        ' position.
        bindingSource.DataSource = CurrentTable.DefaultView
        MyObjectsNavigator.BindingSource = bindingSource

        MyObjectsNavigator.Refresh()

        ' Sized to the table's row count before any colouring pass reads them by grid row;
        ' reallocating zeroes both.
        ReDim PreviousErrorArrayRowColored(CurrentTable.Rows.Count - 1)
        ReDim PreviousErrorArrayRowColoredPrevState(CurrentTable.Rows.Count - 1)

        AggiornaColoriRighe()

        Dim elfcheckgrid As DataGridView
        elfcheckgrid = CurrentTableGrid
        elfcheckgrid.Enabled = False
        elfcheckgrid.AutoGenerateColumns = False

        ' Columns are rebuilt on each reload because the set depends on which data columns the
        ' current table has.
        elfcheckgrid.Columns.Clear()

        Dim ColPosition As Integer = 0
        ' TabAdr is hidden yet still takes a display slot, and stays readable by name for
        ' renumbering after deletions.
        If ShowTabAdrFieldInGrid Then
            elfcheckgrid.Columns.Add("TabAdr", "index")
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DataPropertyName = "TabAdr"
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).ReadOnly = True
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).Visible = False
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DisplayIndex = ColPosition
            ColPosition = ColPosition + 1
        End If

        elfcheckgrid.Columns.Add("FactoryName", GetLangItem("frmELFSymbolsCheck", "CO_FACTORYNAME", Nothing))
        elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DataPropertyName = "FactoryName"
        elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).ReadOnly = True
        elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DisplayIndex = ColPosition
        ColPosition = ColPosition + 1

        If CurrentTable.Columns.Contains("Address") Then
            elfcheckgrid.Columns.Add("Address", GetLangItem("frmELFSymbolsCheck", "CO_ADDRESS", Nothing))
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DataPropertyName = "Address"
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).ReadOnly = True
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).Visible = True
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DisplayIndex = ColPosition
            ColPosition = ColPosition + 1
        End If

        If CurrentTable.Columns.Contains("NByte") Then
            elfcheckgrid.Columns.Add("NByte", GetLangItem("frmELFSymbolsCheck", "CO_NBYTE", Nothing))
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DataPropertyName = "NByte"
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).ReadOnly = True
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).Visible = True
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DisplayIndex = ColPosition
            ColPosition = ColPosition + 1
        End If

        If CurrentTable.Columns.Contains("OffsetByte") Then
            elfcheckgrid.Columns.Add("OffsetByte", GetLangItem("frmELFSymbolsCheck", "CO_OFFSETBYTE", Nothing))
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DataPropertyName = "OffsetByte"
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).ReadOnly = True
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).Visible = False
        End If

        If CurrentTable.Columns.Contains("NByteSingleValue") Then
            elfcheckgrid.Columns.Add("NByteSingleValue", GetLangItem("frmELFSymbolsCheck", "CO_NBYTESINGLEVALUE", Nothing))
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DataPropertyName = "NByteSingleValue"
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).ReadOnly = True
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).Visible = False
        End If

        If CurrentTable.Columns.Contains("Signed") Then
            elfcheckgrid.Columns.Add("Signed", GetLangItem("frmELFSymbolsCheck", "CO_SIGNED", Nothing))
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DataPropertyName = "Signed"
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).ReadOnly = True
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).Visible = True
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DisplayIndex = ColPosition
            ColPosition = ColPosition + 1
        End If

        ' The upper bound is inclusive, so every language index of the editor is checked.
        For ii As Integer = 0 To UBound(SharedVars.LanguageNames)
            ' Str puts a leading space before a non-negative number, which Trim removes: index 0
            ' gives "VarNameL0".
            Dim nomecol As String = "VarNameL" + Trim(Str(ii))
            If CurrentTable.Columns.Contains(nomecol) Then
                elfcheckgrid.Columns.Add(nomecol, nomecol)
                elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DataPropertyName = nomecol
                elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).ReadOnly = True
                elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).Visible = False
            End If
            nomecol = "DescL" + Trim(Str(ii))
            If CurrentTable.Columns.Contains(nomecol) Then
                elfcheckgrid.Columns.Add(nomecol, nomecol)
                elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DataPropertyName = nomecol
                elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).ReadOnly = True
                elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).HeaderText = GetLangItem("frmELFSymbolsCheck", "CO_DESCRIPTION", Nothing)
                ' Only the description of the selected language is shown and takes a display slot;
                ' the others stay hidden.
                elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).Visible = ii = SharedVars.extern_Selected_Language
                If ii = SharedVars.extern_Selected_Language Then
                    elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DisplayIndex = ColPosition
                    ColPosition = ColPosition + 1
                End If
            End If
            nomecol = "ASAPName"
            If CurrentTable.Columns.Contains(nomecol) Then
                elfcheckgrid.Columns.Add(nomecol, nomecol)
                elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DataPropertyName = nomecol
                elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).ReadOnly = True
                elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).Visible = False
            End If
        Next ii

        If CurrentTable.Columns.Contains("UseMaxSize") Then
            elfcheckgrid.Columns.Add("UseMaxSize", GetLangItem("frmELFSymbolsCheck", "CO_USEMAXSIZE", Nothing))
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DataPropertyName = "UseMaxSize"
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).ReadOnly = True
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).Visible = True
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DisplayIndex = ColPosition
            ColPosition = ColPosition + 1
        End If

        If CurrentTable.Columns.Contains("IsArray") Then  'aggiunto per la gestione
            elfcheckgrid.Columns.Add("IsArray", "")
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DataPropertyName = "IsArray"
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).ReadOnly = True
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).Visible = False
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DisplayIndex = ColPosition
            ColPosition = ColPosition + 1
        End If

        If CurrentTable.Columns.Contains("ELFVarType") Then  'aggiunto per la gestione
            elfcheckgrid.Columns.Add("ELFVarType", "")
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DataPropertyName = "ELFVarType"
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).ReadOnly = True
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).Visible = False
            elfcheckgrid.Columns(elfcheckgrid.Columns.Count - 1).DisplayIndex = ColPosition
            ColPosition = ColPosition + 1
        End If

        ' Bound once its columns stand: Mono reads a column's cells from the rows only when it is there at binding.
        elfcheckgrid.DataSource = bindingSource
        elfcheckgrid.Refresh()
        elfcheckgrid.Enabled = True
        elfcheckgrid = Nothing

        ValidationList("ValidationList", CurrentTableGrid)

        ' This pass runs on the rebound grid, whose rebuilt column set includes FactoryName.
        AggiornaColoriRighe()

        Cursor.Current = prevcurs

    End Sub

    ''' <summary>
    ''' Computes the colour state of every grid row, then leaves painting to RinfrescoColoriGriglia.
    ''' Duplicate detection compares each accepted row with every other row, so cost grows with the
    ''' square of the row count. Example: names A, B, A, all accepted, give states 3, 1, 3.
    ''' </summary>
    Sub AggiornaColoriRighe()

        Dim curr As Integer
        Dim NumeroRigheDB As Integer
        Dim FactoryNames() As String

        Dim prevcursor As Cursor 'mettere in ogni sottoprogramma che prevede cambiamento dell'aspetto del controllo

        ' An empty grid leaves nothing to colour, and the cursor is left untouched.
        If CurrentTableGrid.Rows.Count = 0 Then Exit Sub
        prevcursor = Cursor.Current

        Cursor.Current = Cursors.WaitCursor

        NumeroRigheDB = CurrentTableGrid.Rows.Count()

        ReDim FactoryNames(NumeroRigheDB - 1)

        ' Names are copied first so the pairwise loop compares strings instead of reading cells at
        ' each step.
        For curr = 0 To NumeroRigheDB - 1
            FactoryNames(curr) = CStr(CurrentTableGrid.Rows(curr).Cells("FactoryName").Value)
        Next curr

        For curr = 0 To NumeroRigheDB - 1
            If NomeErrato(CStr(CurrentTableGrid.Rows(curr).Cells("FactoryName").Value)) = True Then
                PreviousErrorArrayRowColored(curr) = 2
            Else
                PreviousErrorArrayRowColored(curr) = 1
            End If
        Next curr


        For i As Integer = 0 To NumeroRigheDB - 1

            ' Only accepted names are checked for duplicates; a match marks both rows, so a name
            ' used three times turns all three orange.
            If PreviousErrorArrayRowColored(i) = 1 Then
                For j As Integer = 0 To NumeroRigheDB - 1
                    Dim arePairing As Boolean
                    If j <> i Then

                        arePairing = (FactoryNames(i) = FactoryNames(j))
                        If arePairing = True Then
                            PreviousErrorArrayRowColored(i) = 3
                            PreviousErrorArrayRowColored(j) = 3
                        End If

                    End If
                Next j
            End If
        Next i

        'ripristina i colori della griglia dalla struttura dati interna
        RinfrescoColoriGriglia()

        Cursor.Current = prevcursor
    End Sub

    ''' <summary>
    ''' On Enter, searches FactoryName for the typed pattern starting below the current row and
    ''' wrapping to the top, so repeated Enter steps through successive matches. Example: with five
    ''' rows and row 3 current it checks rows 4, then 0, 1, 2, 3. Other keys do nothing.
    ''' </summary>
    Private Sub RICERCATO_KeyDown(sender As Object, e As KeyEventArgs) Handles RICERCATO.KeyDown
        Dim RowIndex As Integer = -1
        Dim OldRowIndex As Integer
        Dim SearchedFactoryName As String
        OldRowIndex = CurrentRowIndex
        Select Case e.KeyCode
            Case Keys.Enter
                If CurrentTableGrid.CurrentCell Is Nothing = False Then
                    OldRowIndex = CurrentTableGrid.CurrentCell.RowIndex
                Else
                    ' With no current cell the search starts at row 1 and checks row 0 last.
                    OldRowIndex = 0
                End If
                ' Text and names are both upper-cased, so the Like match ignores letter case; the
                ' pattern comes from LikeStringWildcardsPlain.
                SearchedFactoryName = LikeStringWildcardsPlain(UCase(Trim(RICERCATO.Text)))

                For curr As Integer = OldRowIndex + 1 To CurrentTableGrid.Rows.Count() - 1
                    If UCase(CStr(CurrentTableGrid.Rows(curr).Cells("FactoryName").Value)) Like SearchedFactoryName Then
                        RowIndex = curr
                        ' GoTo leaves both loops at the first match.
                        GoTo TROVATO
                    End If
                Next curr
                For curr As Integer = 0 To OldRowIndex
                    If UCase(CStr(CurrentTableGrid.Rows(curr).Cells("FactoryName").Value)) Like SearchedFactoryName Then
                        RowIndex = curr
                        GoTo TROVATO
                    End If
                Next curr
TROVATO:

                If RowIndex >= 0 Then
                    CurrentRowIndex = RowIndex
                    ' Selecting a cell in the first displayed scrolled column moves to the row
                    ' while keeping the current horizontal scroll.
                    CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(RowIndex).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
                Else
                    CurrentRowIndex = OldRowIndex
                End If
        End Select
    End Sub

    ''' <summary>
    ''' After confirmation, deletes each row reported by RecordConErroreNomeELFCheck whose name
    ''' IsFactoryNameInElfFile does not find; error rows whose names it finds are kept and listed in
    ''' a message. It then commits, renumbers TabAdr, recolours and restores the selection.
    ''' </summary>
    Private Sub EliminaErrori_Click(sender As Object, e As EventArgs) Handles EliminaErrori.Click

        If CurrentTableGrid.Rows.Count = 0 Then Exit Sub

        Dim ErrTot As Integer
        Dim ElementiEliminati As Integer
        Dim ListaErrori() As String = {""}

        Dim oldCurrentindex As Integer

        Dim NameDeletedList As New System.Collections.Generic.List(Of String)
        Dim NameList As New System.Collections.Generic.List(Of String)


        ' Eliminare le varibili ELF quando sono in errore
        If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 4, ListaErrori) = MsgBoxResult.Yes Then

            Cursor.Current = Cursors.WaitCursor
            CurrentTableGrid.Enabled = False
            CurrentTableGrid.Visible = False
            ' ErrorCount's result caps the progress bar; the value is raised only while it fits
            ' that maximum, keeping the assignment in range.
            UpdateProgressBar.Maximum = ErrorCount(ErrTot)
            UpdateProgressBar.Value = 0
            UpdateProgressBar.Visible = True
            Me.Refresh()

            oldCurrentindex = CurrentTableGrid.CurrentCell.RowIndex

            ' Walks from the last row upward so removing a row does not shift the rows still to be
            ' visited.
            For index As Integer = CurrentTableGrid.Rows.Count - 1 To 0 Step -1
                Dim FactoryName As String = ""
                If RecordConErroreNomeELFCheck(index, FactoryName) = True Then

                    If IsFactoryNameInElfFile(FactoryName) = False Then

                        ' Deleting the bound row drops it from the default view, and so from the
                        ' grid, at once; AcceptChanges below makes the deletions final in the
                        ' table.
                        CType(CurrentTableGrid.Rows(index).DataBoundItem, DataRowView).Row.Delete()
                        ElementiEliminati = ElementiEliminati + 1
                        If ElementiEliminati <= UpdateProgressBar.Maximum Then UpdateProgressBar.Value = ElementiEliminati

                        NameDeletedList.Add(FactoryName)
                    Else

                        NameList.Add(FactoryName)
                    End If
                End If

            Next

            If NameList.Count > 0 Then
                ' ListaErrori ends as a single element holding all kept names joined by commas,
                ' such as "A, B".
                ReDim ListaErrori(-1)
                ReDim ListaErrori(0)
                ListaErrori(0) = Join(NameList.ToArray, ", ")

                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 94, ListaErrori)
            End If


            ' Message 96 reports that nothing was deleted; the table is left as it was.
            If NameDeletedList.Count = 0 Then

                ReDim ListaErrori(-1)
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 96, ListaErrori)

            Else

                CurrentTable.AcceptChanges()

                If ShowTabAdrFieldInGrid Then
                    ' TabAdr is rewritten to each row's position so the sequence stays 0, 1, 2
                    ' without gaps: after deleting row 1 of three, the former row 2 gets 1. Only
                    ' differing cells are written, then committed.
                    For index As Integer = 0 To CurrentTableGrid.Rows.Count - 1
                        If CType(CurrentTableGrid.Rows(index).Cells("TabAdr").Value, Integer) <> index Then
                            CurrentTableGrid.Rows(index).Cells("TabAdr").Value = index
                        End If
                    Next
                    CurrentTable.AcceptChanges()
                End If

                aggiornaTassoVariazione(True)

                ' The arrays shrink to the new row count, and their zeroed entries force a full
                ' repaint in the colouring below.
                ReDim PreviousErrorArrayRowColored(CurrentTable.Rows.Count - 1)

                ReDim PreviousErrorArrayRowColoredPrevState(CurrentTable.Rows.Count - 1)
            End If


            UpdateProgressBar.Visible = False
            CurrentTableGrid.Enabled = True
            CurrentTableGrid.Visible = True
            CorreggiRappresentazioneVerticalScrollBarDataGridView(CurrentTableGrid)


            AggiornaColoriRighe()

            ModificaInterfacciaInBaseAPresenzaErrori(ErrTot)

            ' Restores the selection to the same position, or to the last row when fewer rows than
            ' that position remain.
            If CurrentTableGrid.Rows.Count > 0 Then
                If oldCurrentindex < CurrentTableGrid.Rows.Count Then
                    CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(oldCurrentindex).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
                Else
                    CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
                End If
            End If
            Cursor.Current = Cursors.Default
            AggiornaUIDaDatabase(False)
        End If

        ' Runs whether or not the deletion was confirmed.
        NameSearchGroupVisibility()

    End Sub

    ''' <summary>
    ''' index_err turns the bar position into a grid row, the same lookup Scroll uses; here it runs
    ''' only when the bar's Maximum is 0.
    ''' </summary>
    Private Sub BarErrori_GotFocus(sender As Object, e As EventArgs) Handles BarErrori.GotFocus
        Dim RecordIndex As Integer
        If BarErrori.Maximum = 0 Then
            RecordIndex = index_err(BarErrori.Value)
            CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(RecordIndex).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
        End If
    End Sub

    ''' <summary>
    ''' Each scroll step selects the grid row that index_err lists for the bar's new value.
    ''' </summary>
    Private Sub BarErrori_Scroll(sender As Object, e As ScrollEventArgs) Handles BarErrori.Scroll
        Dim RecordIndex As Integer
        RecordIndex = index_err(BarErrori.Value)
        CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(RecordIndex).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
    End Sub

    ''' <summary>
    ''' Returns the integer between the last "[" and the last "]" of Name, or 0 when they are
    ''' absent, in the wrong order or enclose no number. "T[12]" gives 12; "T[3][x]" gives 0, since
    ''' the last pair encloses x.
    ''' </summary>
    Function GetCurrentIndex(Name As String) As Integer
        Dim pQuadre1 As Integer
        Dim pQuadre2 As Integer
        pQuadre1 = Name.LastIndexOf("[")
        pQuadre2 = Name.LastIndexOf("]")
        If pQuadre1 > -1 And pQuadre2 > -1 And pQuadre1 < pQuadre2 Then
            Dim valstr As String
            valstr = Name.Substring(pQuadre1 + 1, pQuadre2 - pQuadre1 - 1)
            If IsNumeric(valstr) Then
                Return CInt(valstr)
            End If
        End If
        Return 0
    End Function


    ''' <summary>
    ''' Sets ArrayPortionScrollbar to count whole elements from CurrentIndex to the array end, and
    ''' shows the byte size rounded to whole elements. The slider value stays between 1 and its
    ''' maximum.
    ''' </summary>
    Sub SistemaSizeArray(NbyteSingleValue As Integer, Nbyte As Integer, ArrayElementsCount As Integer, CurrentIndex As Integer, nbyteDatabase As Integer)


        ArrayPortionScrollbar.Enabled = False
        NbyteSingleValueG = NbyteSingleValue

        ArrayPortionScrollbar.Minimum = 1
        ' Elements left from the current index: 10 elements from index 3 give 7; the maximum never
        ' drops below the minimum of 1.
        Dim ArraySetSliderMaxValue As Integer = ArrayElementsCount - CurrentIndex
        If ArraySetSliderMaxValue < 1 Then ArraySetSliderMaxValue = 1
        ArrayPortionScrollbar.Maximum = ArraySetSliderMaxValue

        ArrayPortionScrollbar.SmallChange = 1
        ArrayPortionScrollbar.LargeChange = 1

        ' Raised to at least one element, so the element count below is never 0, which is below
        ' the slider's minimum.
        If nbyteDatabase < NbyteSingleValue Then
            nbyteDatabase = NbyteSingleValue
        End If

        If NbyteSingleValue > 0 Then
            ' CInt rounds the quotient to the nearest integer, halves to even: with 4-byte
            ' elements, 10 bytes (2.5) become 8 and 14 bytes (3.5) become 16.
            If nbyteDatabase Mod NbyteSingleValue <> 0 Then
                nbyteDatabase = CInt(nbyteDatabase / NbyteSingleValue) * NbyteSingleValue
            End If
        End If

        SizeLab.Text = Trim(Str(nbyteDatabase))

        If NbyteSingleValue > 0 Then
            ' The slider shows the element count capped at its maximum: 4-byte elements and 16
            ' bytes give 4 on a slider up to 7. A non-positive element size puts the slider at its
            ' maximum.
            If CInt(nbyteDatabase / NbyteSingleValue) > ArraySetSliderMaxValue Then
                ArrayPortionScrollbar.Value = ArraySetSliderMaxValue
            Else
                ArrayPortionScrollbar.Value = CInt(nbyteDatabase / NbyteSingleValue)
            End If
        Else
            ArrayPortionScrollbar.Value = ArraySetSliderMaxValue
        End If


        SistemaAspettoArrayPortionScrollBarESize()
        If ArrayElementsCount > 0 Then

            ArrayPortionScrollbar.Refresh()

            SizeLab.Visible = True
        Else
            SizeLab.Visible = True
        End If

        VerificaAbilitazioneArrayPortionScrollBar()

    End Sub

    ''' <summary>
    ''' Colours SizeLab. For curve, map, cuboid, shared-axis and type tables it is orange when the
    ''' slider is below its maximum and white otherwise. For any table it turns red when the label's
    ''' bytes exceed the remaining elements' bytes: 4-byte elements with maximum 7 allow 28, so 32
    ''' is red.
    ''' </summary>
    Sub SistemaAspettoArrayPortionScrollBarESize()

        Select Case CurrentTable.TableName
            Case "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids", "CalibrationSharedAxes", "CalibrationTypes"

                If ArrayPortionScrollbar.Value < ArrayPortionScrollbar.Maximum Then
                    SizeLab.BackColor = System.Drawing.Color.Orange
                Else
                    SizeLab.BackColor = System.Drawing.Color.White
                End If
            Case "CalibrationValues"
                SizeLab.BackColor = System.Drawing.Color.White
            Case Else
                SizeLab.BackColor = System.Drawing.Color.White
        End Select

        ' NbyteSingleValueG is the element size stored by SistemaSizeArray, so this check depends
        ' on that call having run first.
        If Val(SizeLab.Text) > NbyteSingleValueG * ArrayPortionScrollbar.Maximum Then
            SizeLab.BackColor = System.Drawing.Color.Red
        End If

    End Sub

    ''' <summary>
    ''' Sorting changes which record sits at each row position, and the colour states are indexed by
    ''' position, so they are recomputed and every row is painted again.
    ''' </summary>
    Private Sub CurrentTableGrid_Sorted(sender As Object, e As EventArgs) Handles CurrentTableGrid.Sorted
        ' Only the painted state is cleared; its zeros match no state, so the comparison in
        ' RinfrescoColoriGriglia passes for every row.
        ReDim PreviousErrorArrayRowColoredPrevState(CurrentTable.Rows.Count - 1)
        AggiornaColoriRighe()
    End Sub

    ''' <summary>
    ''' Paints FactoryName red for state 2, white for 1 and orange for 3, only in rows whose state
    ''' changed since the last paint, and records what it painted. Both arrays need at least as many
    ''' entries as the grid has rows.
    ''' </summary>
    Sub RinfrescoColoriGriglia()

        For i As Integer = 0 To CurrentTableGrid.Rows.Count() - 1
            If PreviousErrorArrayRowColoredPrevState(i) <> PreviousErrorArrayRowColored(i) Then
                Select Case PreviousErrorArrayRowColored(i)
                    Case 2
                        CurrentTableGrid.Rows(i).Cells("FactoryName").Style.BackColor = System.Drawing.Color.Red
                    Case 1
                        CurrentTableGrid.Rows(i).Cells("FactoryName").Style.BackColor = System.Drawing.Color.White
                    Case 3
                        CurrentTableGrid.Rows(i).Cells("FactoryName").Style.BackColor = System.Drawing.Color.Orange
                End Select
                PreviousErrorArrayRowColoredPrevState(i) = PreviousErrorArrayRowColored(i)
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Paints pending state changes when the grid is shown again; rows already painted are skipped
    ''' by the comparison.
    ''' </summary>
    Private Sub CurrentTableGrid_VisibleChanged(sender As Object, e As EventArgs) Handles CurrentTableGrid.VisibleChanged

        If CurrentTableGrid.Visible = True Then
            RinfrescoColoriGriglia()
        End If
    End Sub

    ''' <summary>
    ''' After CaricaMulti the visibility of the name search group is updated, as after deletions.
    ''' </summary>
    Private Sub aggiungi_selezione_variabili_elf_Click(sender As Object, e As EventArgs) Handles aggiungi_selezione_variabili_elf.Click
        CaricaMulti()
        NameSearchGroupVisibility()
    End Sub

End Class
End Namespace
