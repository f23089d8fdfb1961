' Provides the grid and menu behaviour of the database control. It saves and restores a grid's
' current and first-visible cell, handles Ctrl+C and Ctrl+V over the selected cells, and raises
' TableSorted when the column display order changes. Menu clicks either raise events to the host
' or run the open, import, save, export and close flows, which call ChiudiDatabase, CaricaDatabase
' or SuperSalvaDatabase and then refresh the menus. AbilitaMenu and AbilitaMenuTabella work out
' which items are enabled or visible from Attivo, the file extension, a fixed header at the start
' of the file, the version row of MyDataSet and the selected table. AperturaDatabase_in_corso is
' held True while an open or import is running.
Imports System.IO
Imports CalneZa.StringModule
Imports CalneZa.VersionModule
Imports CalneZa.FileModule
Imports System.Text
Imports FileDialogModule

Partial Public Class GallaDorForm
    Inherits System.Windows.Forms.UserControl


#Region "Proprieta"

    ''' <summary>
    ''' Moves the grid back to a stored position in two steps. The current cell comes from
    ''' _savedCurrentRow and _savedCurrentColumn, and the first displayed cell uses
    ''' _columnWidthCache as the row index and _rowHeightCache as the column index. Each step runs
    ''' only if the column exists and is visible and the row exists, because WinForms refuses an
    ''' invisible cell as current or first displayed. The empty Catch drops any failure, such as a
    ''' negative index or a rejected cell change.
    ''' </summary>
    Public Sub RestorePosizione(ByVal Grid As DataGridView)
        Try
            If Grid.Columns.Count > _savedCurrentColumn Then
                If Grid.Columns(_savedCurrentColumn).Visible Then
                    If Grid.Rows.Count > _savedCurrentRow Then
                        ' Assigns only when the cell differs, so no cell-change and validation
                        ' events fire when the grid is already in place.
                        If Grid.CurrentCell Is Nothing Then
                            Grid.CurrentCell = Grid.Rows(_savedCurrentRow).Cells(_savedCurrentColumn)
                        Else
                            If Grid.CurrentCell.RowIndex <> _savedCurrentRow Or Grid.CurrentCell.ColumnIndex <> _savedCurrentColumn Then
                                Grid.CurrentCell = Grid.Rows(_savedCurrentRow).Cells(_savedCurrentColumn)
                            End If
                        End If
                    End If
                End If
                ' This check sits inside the outer column-count test, so the scroll position is
                ' restored only when that first test also passes.
                If Grid.Columns.Count > _rowHeightCache Then
                    If Grid.Columns(_rowHeightCache).Visible Then
                        If Grid.Rows.Count > _columnWidthCache Then
                            If Grid.FirstDisplayedCell Is Nothing Then
                                Grid.FirstDisplayedCell = Grid.Rows(_columnWidthCache).Cells(_rowHeightCache)
                            Else
                                If Grid.FirstDisplayedCell.RowIndex <> _columnWidthCache Or Grid.FirstDisplayedCell.ColumnIndex <> _rowHeightCache Then
                                    Grid.FirstDisplayedCell = Grid.Rows(_columnWidthCache).Cells(_rowHeightCache)
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+C copies the selection in the grid's own clipboard format. Ctrl+V pastes tab- and
    ''' line-separated text, with its top-left corner at the smallest row and column index among the
    ''' selected cells.
    ''' </summary>
    Public Sub CopiaIncolla(ByVal Grid As DataGridView, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.Control And e.KeyCode = Keys.C Then
            Clipboard.SetDataObject(Grid.GetClipboardContent())
            e.Handled = True
            Exit Sub
        End If
        If e.Control And e.KeyCode = Keys.V Then
            ' With nothing selected, pasting has no target area, so it does nothing.
            If Grid.SelectedCells.Count = 0 Then Exit Sub
            Dim MyOldCursor As Cursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor
            ' Starts from the current cell and lowers to the minimum over the selection. For a
            ' selection of rows 3 to 4 and columns 1 to 2, the anchor is (3,1).
            Dim MyFirstRowIndex As Integer = Grid.CurrentCell.RowIndex
            Dim MyFirstColIndex As Integer = Grid.CurrentCell.ColumnIndex
            For Each MyCell As DataGridViewCell In Grid.SelectedCells
                If MyCell.RowIndex < MyFirstRowIndex Then MyFirstRowIndex = MyCell.RowIndex
                If MyCell.ColumnIndex < MyFirstColIndex Then MyFirstColIndex = MyCell.ColumnIndex
            Next
            ' Saves the scroll position so the view can be put back after the paste moves the
            ' current cell.
            Dim MyoldFirstDisplayedRowIndex As Integer = Grid.FirstDisplayedCell.RowIndex
            Dim MyoldFirstDisplayedColIndex As Integer = Grid.FirstDisplayedCell.ColumnIndex

            Dim MyNewCurrentRow As Integer = Grid.CurrentCell.RowIndex
            Dim MyNewCurrentCol As Integer = Grid.CurrentCell.ColumnIndex

            Dim CurrentRow As Integer = MyFirstRowIndex
            Dim CurrentCol As Integer
            ' Clipboard lines map to consecutive rows from the anchor, and pasting stops at the
            ' grid's last row. Text beyond the last column is handled by the Try, which ignores
            ' the out-of-range cell.
            For Each Line As String In PULISCI_STRINGA_ROWHEADER(Clipboard.GetText()).Split(vbCr)
                If CurrentRow >= Grid.RowCount Then Exit For
                If Line.Length > 0 Then
                    CurrentCol = MyFirstColIndex
                    For Each MyStr As String In Line.Split(vbTab)
                        ' A field that is empty after cleaning still moves to the next column, so
                        ' empty fields keep the tab alignment. With the anchor at (3,1), the
                        ' second field of the first line goes to (3,2).
                        If PULISCI_STRINGA(MyStr, False) <> "" Then
                            Try
                                ' Only cells inside the current selection are written, so a
                                ' clipboard block larger than the selection is clipped to it.
                                If Grid.SelectedCells.Contains(Grid.Item(CurrentCol, CurrentRow)) Then
                                    If Not Grid.Columns(CurrentCol).ReadOnly Then
                                        Try
                                            ' Converts the text to the cell's ValueType. If
                                            ' conversion fails, for example letters pasted into a
                                            ' numeric column, that cell is skipped silently and
                                            ' the rest of the paste continues.
                                            Grid.Rows(CurrentRow).Cells(CurrentCol).Value = Convert.ChangeType(PULISCI_STRINGA(MyStr, False), Grid.Rows(CurrentRow).Cells(CurrentCol).ValueType)
                                            ' Tracks the last cell actually written, so the
                                            ' current cell ends on it.
                                            MyNewCurrentRow = CurrentRow
                                            MyNewCurrentCol = CurrentCol
                                        Catch
                                        End Try
                                    End If
                                End If
                            Catch

                            End Try
                        End If
                        CurrentCol += 1
                    Next
                End If
                CurrentRow += 1
            Next
            Grid.CurrentCell = Grid.Rows(MyNewCurrentRow).Cells(MyNewCurrentCol)
            Grid.FirstDisplayedCell = Grid.Rows(MyoldFirstDisplayedRowIndex).Cells(MyoldFirstDisplayedColIndex)

            Cursor.Current = MyOldCursor
        End If
    End Sub
    ''' <summary>
    ''' After a mouse-up on the table, rebuilds the display-order string and raises TableSorted only
    ''' if it differs from the last stored one. Column drags that end in the same order raise
    ''' nothing.
    ''' </summary>
    Private Sub RaiseDisplayOrderChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Tabella.MouseUp
        If CurrentDisplayOrder() <> _pendingStatusText Then
            _pendingStatusText = CurrentDisplayOrder()
            RaiseEvent TableSorted()
        End If
    End Sub
    ''' <summary>
    ''' Builds a fixed-width signature of the column DisplayIndex values in column order. Each value
    ''' is left-padded with zeros to three digits and the values are joined by commas, so indexes 2,
    ''' 0 and 1 give "002,000,001".
    ''' </summary>
    Public Function CurrentDisplayOrder() As String
        Dim result As String = ""
        For I As Integer = 0 To Tabella.Columns.Count - 1
            ' Str puts a leading space before non-negative numbers, so Trim removes it before
            ' padding. For 7, the string is "0007" and the last three characters are "007".
            Dim s As String = "000" & Trim(Str(Tabella.Columns(I).DisplayIndex))
            result &= s.Substring(s.Length - 3, 3)
            If I < Tabella.Columns.Count - 1 Then result &= ","
        Next
        Return result
    End Function

#End Region

#Region "Eventi"

    Private Sub RaiseGeneraleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainSplit.Click
        RaiseEvent Generale_Clickka()
    End Sub

    Private Sub OnMainSplitSplitterMoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles MainSplit.SplitterMoved
        RaiseEvent MainSplit_SplitterMoved_export(sender, e)
    End Sub
    Private Sub RaiseGeneraleClickFromMenu(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainSplit.Click
        RaiseEvent Generale_Clickka()
    End Sub
    Private Sub RaiseGeneraleClickFromToolbar(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainSplit.Click
        RaiseEvent Generale_Clickka()
    End Sub
    ''' <summary>
    ''' Closes whatever is open and refreshes the menus before the file dialog appears. If the user
    ''' cancels, the previous database stays closed.
    ''' </summary>
    Private Sub OnOpenDatabaseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenDatabase.Click
        databasemenu.HideDropDown()
        Dim S As String = ""

        ' Stays True for the whole open sequence and is cleared on every exit path of this
        ' handler.
        AperturaDatabase_in_corso = True
        RaiseEvent SettaIndexAttivo_Event(MyIndex)
        RaiseEvent SettaColoriIndexAttivo_Event()

        ChiudiDatabase()
        AbilitaMenu()
        AbilitaMenuTabella()

        If SaveDialogUtilities.ScegliFileOpen(S) Then
            DatabaseFileName = S
            ' Password change is offered only for files whose extension is not XML. This is set
            ' before loading.
            ChangeParolaMenuItem.Enabled = GetExtension(DatabaseFileName).ToUpper <> "XML"
        Else
            AperturaDatabase_in_corso = False
            Exit Sub
        End If

        ' On success the host runs its post-load steps. On failure the control falls back to the
        ' inactive state and tells the user.
        If CaricaDatabase(DatabaseFileName) Then
            RaiseEvent OperazioniDiCaricamento_event()
        Else
            OperazioniDiAnnullamentoCaricamento()
        End If

        AperturaDatabase_in_corso = False
    End Sub
    ''' <summary>
    ''' Enables or hides the menus from Attivo and the current file. The password item is enabled
    ''' only for extensions other than XML, SDBX, PRLX and DLIX. Export items appear only for an
    ''' unencrypted XML file whose stored version falls inside a supported range.
    ''' </summary>
    Public Sub AbilitaMenu()

        Dim bEnable As Boolean = Attivo
        ChangeParolaMenuItem.Enabled = bEnable And GetExtension(DatabaseFileName).ToUpper <> "XML" And GetExtension(DatabaseFileName).ToUpper <> "SDBX" And GetExtension(DatabaseFileName).ToUpper <> "PRLX" And GetExtension(DatabaseFileName).ToUpper <> "DLIX"

        TablesMenu.Enabled = bEnable
        FieldsMenu.Enabled = bEnable
        RecordMenu.Enabled = bEnable

        CloseDatabaseMenu.Enabled = bEnable

        SaveMenu.Enabled = bEnable
        SaveAsMenu.Enabled = bEnable


        Export.Enabled = bEnable

        Dim cript As Boolean = False
        ' Reads the whole file and compares its first bytes, as ASCII, with a fixed header string
        ' to decide whether it is encrypted. A file shorter than the header is treated as
        ' unencrypted.
        If File.Exists(DatabaseFileName) Then
            Dim EXT As String = Path.GetExtension(DatabaseFileName)
            Dim ByteSrc() As Byte = File.ReadAllBytes(DatabaseFileName)

            'verifico se è un file criptato
            Dim lunHeader As Integer = Len("ENCRYPTED by EFILibCrypt.dll")
            If ByteSrc.Length >= lunHeader Then
                If System.Text.Encoding.ASCII.GetString(ByteSrc, 0, lunHeader) = "ENCRYPTED by EFILibCrypt.dll" Then
                    cript = True
                End If
            End If
        End If

        Dim EsportaVa10 As Boolean = False
        Dim EsportaVa11 As Boolean = False
        If Not (MyDataSet Is Nothing) Then
            ' The version range is checked only when the TabCan, Channels and Version tables are
            ' all present. Row 0 of Version must exist, because it is read here without a check.
            If MyDataSet.Tables.Contains("TabCan") And MyDataSet.Tables.Contains("Channels") And MyDataSet.Tables.Contains("Version") Then
                Dim ver As MyVersion
                ver.Major = MyDataSet.Tables("Version").Rows(0).Item("Major")
                ver.Minor = MyDataSet.Tables("Version").Rows(0).Item("Minor")
                ver.Build = MyDataSet.Tables("Version").Rows(0).Item("Build")
                ver.Revision = MyDataSet.Tables("Version").Rows(0).Item("Revision")

                Dim Ver4_11 As MyVersion
                Ver4_11.Major = 4
                Ver4_11.Minor = 11
                Ver4_11.Build = 0
                Ver4_11.Revision = 0

                Dim Ver4_12 As MyVersion
                Ver4_12.Major = 4
                Ver4_12.Minor = 12
                Ver4_12.Build = 0
                Ver4_12.Revision = 0

                If VersioneMaggioreOUguale_COMPLETA(ver, Ver4_11) And Not VersioneMaggioreOUguale_COMPLETA(ver, Ver4_12) Then
                    EsportaVa10 = True
                End If

                Ver4_11.Major = 4
                Ver4_11.Minor = 12
                Ver4_11.Build = 0
                Ver4_11.Revision = 0

                Ver4_12.Major = 4
                Ver4_12.Minor = 13
                Ver4_12.Build = 0
                Ver4_12.Revision = 0

                If VersioneMaggioreOUguale_COMPLETA(ver, Ver4_11) And Not VersioneMaggioreOUguale_COMPLETA(ver, Ver4_12) Then
                    EsportaVa11 = True
                End If

            End If
        End If

        ExportDevice4_11ToDevice4_10.Visible = bEnable And GetExtension(DatabaseFileName).ToUpper = "XML" And Not cript And EsportaVa10
        ExportDevice4_12ToDevice4_11.Visible = bEnable And GetExtension(DatabaseFileName).ToUpper = "XML" And Not cript And EsportaVa11
        ' This item uses EsportaVa11, so a file in the 4.12 range shows both the 4.12 to 4.11 and
        ' the 4.12 to 4.10 conversions.
        ExportDevice4_12ToDevice4_10.Visible = bEnable And GetExtension(DatabaseFileName).ToUpper = "XML" And Not cript And EsportaVa11


        Export.Visible = bEnable And GetExtension(DatabaseFileName).ToUpper = "XML" And Not cript And (EsportaVa10 Or EsportaVa11)



        ColumnSizeAdjust.Enabled = bEnable


        LIstaTabelle.Visible = bEnable
        nomelab.Visible = bEnable
        ' The table grid is shown only when the control is active and TabellaValida also passes.
        Tabella.Visible = bEnable And TabellaValida()

    End Sub

    Private Sub OnAutoResizeTableColumns(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColumnSizeAdjust.Click
        ' Resizes only a visible table, and shows the wait cursor during the resize.
        If Tabella.Visible Then
            Me.Cursor = Cursors.WaitCursor
            Tabella.AutoResizeColumns()
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub OnChangePasswordClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeParolaMenuItem.Click
        ChangeParolaCode()
    End Sub

    ''' <summary>
    ''' Follows the same sequence as opening a database, but the file comes from the DDB import
    ''' dialog. Password change is always disabled for the imported file.
    ''' </summary>
    Private Sub OnOpenDatabaseAltClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImportFromDDB.Click
        Dim S As String = ""
        AperturaDatabase_in_corso = True
        RaiseEvent SettaIndexAttivo_Event(MyIndex)
        RaiseEvent SettaColoriIndexAttivo_Event()

        ChiudiDatabase()
        AbilitaMenu()
        AbilitaMenuTabella()
        If SaveDialogUtilities.ImportfromDDBSecco(S) Then
            DatabaseFileName = S
            ChangeParolaMenuItem.Enabled = False
        Else
            AperturaDatabase_in_corso = False
            Exit Sub
        End If
        If CaricaDatabase(DatabaseFileName) Then
            RaiseEvent OperazioniDiCaricamento_event()
        Else
            OperazioniDiAnnullamentoCaricamento()
        End If
        AperturaDatabase_in_corso = False

    End Sub

    ''' <summary>
    ''' Passes the current name to EsportaDDBSecco, which replaces it with the chosen DDB path. The
    ''' dataset is saved there, while DatabaseFileName keeps pointing at the original file.
    ''' </summary>
    Private Sub OnExportDdbClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportToDDB.Click
        Dim NomeFile As String = ""

        NomeFile = DatabaseFileName


        If EsportaDDBSecco(NomeFile) Then
            SuperSalvaDatabase(NomeFile, MyDataSet, MyDataSet_Encoding)
        End If

    End Sub

    Private Sub OnSaveDatabaseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveMenu.Click
        SuperSalvaDatabase(DatabaseFileName, MyDataSet, MyDataSet_Encoding)
        SalvaDatabase_Completamento(DatabaseFileName)
    End Sub
    ''' <summary>
    ''' Only when the dialog returns a file does the control switch to it, mark OtherChanges and
    ''' save. Cancelling leaves the name and data as they were.
    ''' </summary>
    Private Sub OnSaveDatabaseAsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveAsMenu.Click
        Dim NomeFile As String = ""


        NomeFile = DatabaseFileName

        If SalvaSecco(NomeFile) Then
            DatabaseFileName = NomeFile
            OtherChanges = True
            SuperSalvaDatabase(DatabaseFileName, MyDataSet, MyDataSet_Encoding)
            SalvaDatabase_Completamento(DatabaseFileName)
        End If


    End Sub
    ''' <summary>
    ''' Splits the current file name with ScomponiNomeFile and uses the restotitolo part as both the
    ''' default extension and the filter pattern. The ByRef name is cleared first, so it holds only
    ''' what the save dialog returns.
    ''' </summary>
    Public Function SalvaSecco(ByRef Nomefile As String) As Boolean
        Dim Titolo As String
        Dim ext As String = ""
        Dim lingua As String = ""
        Dim restotitolo As String = ""
        Dim MonoFile As Boolean

        Call SaveDialogUtilities.ScomponiNomeFile(Nomefile, ext, lingua, restotitolo, MonoFile)


        ext = restotitolo

        Nomefile = ""

        Titolo = "Save to " & restotitolo & " file"

        Dim FilterString As String = "Data Files(*" & restotitolo & ")|*" & restotitolo

        Return SaveDialogUtilities.ScegliFileSave(New SaveFileDialog, Nomefile, Titolo, "", ext, "", FilterString)

    End Function
    ''' <summary>
    ''' Uses the same name splitting as SalvaSecco, but with a fixed title and a DDB filter. The
    ''' default extension still comes from the current file's restotitolo.
    ''' </summary>
    Public Function EsportaDDBSecco(ByRef Nomefile As String) As Boolean
        Dim Titolo As String
        Dim ext As String = ""
        Dim lingua As String = ""
        Dim restotitolo As String = ""
        Dim MonoFile As Boolean

        Call SaveDialogUtilities.ScomponiNomeFile(Nomefile, ext, lingua, restotitolo, MonoFile)

        ext = restotitolo

        Nomefile = ""

        Titolo = "Export to DDB"

        Dim FilterString As String = "Device Data Files(*.DDB)|*.DDB"

        Return SaveDialogUtilities.ScegliFileSave(New SaveFileDialog, Nomefile, Titolo, "", ext, "", FilterString)
    End Function
    ''' <summary>
    ''' After closing, the menus are refreshed and the host is asked to redraw table differences and
    ''' the list of differing tables for the currently selected table index.
    ''' </summary>
    Private Sub OnDatabaseClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseDatabaseMenu.Click
        ChiudiDatabase()
        AbilitaMenu()
        RaiseEvent EvidenziaDifferenzeTabella_event(IndiceRigaSelezionataNellaGridDelleTabelle, True, MyIndex)
        RaiseEvent MostraTabelleDiverseInLista_event()
    End Sub
    Private Sub OnSortBySelectedAreaColumnsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ELVENOXdbPOPSortBySelectedAreaColumns.Click
        ' Hides the grid while EseguiCaricamentoTabella_Programmatico reloads the selected table
        ' with both flags True. Afterwards the host re-highlights differences and the data is
        ' marked as changed.
        Tabella.Visible = False
        EseguiCaricamentoTabella_Programmatico(IndiceRigaSelezionataNellaGridDelleTabelle, True, True)
        RaiseEvent EvidenziaDifferenzeTabella_event(IndiceRigaSelezionataNellaGridDelleTabelle, True, MyIndex)
        OtherChanges = True

    End Sub
    Private Sub OnAddTableClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddTableMenu.Click
        AddTable()
    End Sub
    Private Sub OnRemoveTableClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ELVENOXdbRemoveTableMenu.Click, ELVENOXdbRemoveTablePOP.Click
        EFIDtbRemoveTable()
    End Sub
    Private Sub OnRenameTableClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ELVENOXdbRenameTableMenu.Click, ELVENOXdbRenameTablePOP.Click
        EFIDtbRenameTable()
    End Sub
    Private Sub OnAddFieldClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ELVENOXdbMainMenuAddFieldMenu.Click
        AddField()
    End Sub
    Private Sub OnRenameFieldClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ELVENOXdbMainMenuRenameFieldMenu.Click, ELVENOXdbPOPRenameField.Click
        EFIDtbRenameField()

    End Sub
    Private Sub OnRemoveFieldClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ELVENOXdbMainMenuRemoveFieldMenu.Click, ELVENOXdbPOPRemoveField.Click
        EFIDtbTableRemoveField()
    End Sub

    Private Sub OnRemoveRecordClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ELVENOXdbMainMenuRemoveRecord.Click, ELVENOXdbPOPRemoveRecord.Click
        EFIDtbTableRemoveRecord()
    End Sub
    Private Sub OnAddRecordClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ELVENOXdbMainMenuAddRecordMenu.Click
        EFIdtbTableAddRecord()
    End Sub
    ''' <summary>
    ''' Sets each table-level item separately. Any item falls back to disabled when there is no
    ''' dataset, no selected table, the table is missing, or reading it throws.
    ''' </summary>
    Public Sub AbilitaMenuTabella()
        If MyDataSet Is Nothing Or NomeTabellaSelezionata Is Nothing Then
            ELVENOXdbMainMenuRemoveFieldMenu.Enabled = False
        Else
            Try
                If MyDataSet.Tables.Contains(NomeTabellaSelezionata) Then
                    ' Removing a field needs more than two columns, SonoSolo, and at least one
                    ' row. A table with exactly two columns keeps this item disabled.
                    ELVENOXdbMainMenuRemoveFieldMenu.Enabled = MyDataSet.Tables(NomeTabellaSelezionata).Columns.Count > 2 And SonoSolo And MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count > 0
                Else
                    ELVENOXdbMainMenuRemoveFieldMenu.Enabled = False
                End If
            Catch
                ELVENOXdbMainMenuRemoveFieldMenu.Enabled = False
            End Try
        End If
        If MyDataSet Is Nothing Or NomeTabellaSelezionata Is Nothing Then
            ELVENOXdbPOPRemoveField.Enabled = False
        Else
            Try
                If MyDataSet.Tables.Contains(NomeTabellaSelezionata) Then
                    ELVENOXdbPOPRemoveField.Enabled = MyDataSet.Tables(NomeTabellaSelezionata).Columns.Count > 2 And SonoSolo And MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count > 0
                Else
                    ELVENOXdbPOPRemoveField.Enabled = False
                End If
            Catch
                ELVENOXdbPOPRemoveField.Enabled = False
            End Try
        End If
        If MyDataSet Is Nothing Or NomeTabellaSelezionata Is Nothing Then
            ELVENOXdbMainMenuRenameFieldMenu.Enabled = False
        Else
            Try
                If MyDataSet.Tables.Contains(NomeTabellaSelezionata) Then
                    ELVENOXdbMainMenuRenameFieldMenu.Enabled = SonoSolo And MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count > 0
                Else
                    ELVENOXdbMainMenuRenameFieldMenu.Enabled = False
                End If
            Catch
                ELVENOXdbMainMenuRenameFieldMenu.Enabled = False
            End Try
        End If
        If MyDataSet Is Nothing Or NomeTabellaSelezionata Is Nothing Then
            ELVENOXdbPOPRenameField.Enabled = False
        Else
            Try
                If MyDataSet.Tables.Contains(NomeTabellaSelezionata) Then
                    ELVENOXdbPOPRenameField.Enabled = SonoSolo And MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count > 0
                Else
                    ELVENOXdbPOPRenameField.Enabled = False
                End If
            Catch
                ELVENOXdbPOPRenameField.Enabled = False
            End Try
        End If
        Try
            ELVENOXdbMainMenuAddFieldMenu.Enabled = SonoSolo

        Catch
            ELVENOXdbMainMenuAddFieldMenu.Enabled = False
        End Try


        If MyDataSet Is Nothing Or NomeTabellaSelezionata Is Nothing Then
            ELVENOXdbMainMenuRemoveRecord.Enabled = False
        Else
            Try
                If MyDataSet.Tables.Contains(NomeTabellaSelezionata) Then
                    ELVENOXdbMainMenuRemoveRecord.Enabled = MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count > 0
                Else
                    ELVENOXdbMainMenuRemoveRecord.Enabled = False
                End If
            Catch
                ELVENOXdbMainMenuRemoveRecord.Enabled = False
            End Try
        End If

        Try
            ' VB compares Nothing as equal to an empty string, so a missing table name disables
            ' Add Record just as "" does.
            ELVENOXdbMainMenuAddRecordMenu.Enabled = NomeTabellaSelezionata <> ""

        Catch
            ELVENOXdbMainMenuAddRecordMenu.Enabled = False
        End Try

        If MyDataSet Is Nothing Or NomeTabellaSelezionata Is Nothing Then
            ELVENOXdbRemoveTableMenu.Enabled = False
        Else
            Try

                ' Removing a table needs at least two tables in the dataset, so the last table
                ' cannot be removed.
                ELVENOXdbRemoveTableMenu.Enabled = MyDataSet.Tables.Count > 1

            Catch
                ELVENOXdbRemoveTableMenu.Enabled = False
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Configures and shows the given open dialog. It returns True with the trimmed, upper-cased
    ''' path whenever the dialog's FileName is not blank, so "C:\data\a.xml" comes back as
    ''' "C:\DATA\A.XML". The ShowDialog result itself is not checked.
    ''' </summary>
    Public Function ScegliFileOpen(ByRef FileDialog As OpenFileDialog, ByRef Filename As String, ByVal Titolo As String, ByVal DefaultName As String, ByVal DefaultExt As String, ByVal DefaultDirectory As String, ByVal FilterString As String) As Boolean
        On Error GoTo Fine

        FileDialog.InitialDirectory = DefaultDirectory
        FileDialog.FileName = DefaultName
        FileDialog.Title = Titolo
        FileDialog.DefaultExt = DefaultExt
        FileDialog.Filter = FilterString

        FileDialog.ShowDialog()
        If Trim(FileDialog.FileName) <> "" Then
            Filename = UCase(Trim(FileDialog.FileName))
            ScegliFileOpen = True
            Exit Function
        Else
            Filename = UCase(Trim(FileDialog.FileName))
            ScegliFileOpen = False
            Exit Function
        End If

Esci:
        Exit Function

' If anything raises an error, the name is cleared and the function leaves with its default return
' value, False.
Fine:
        Filename = ""
        Resume Esci

    End Function
    ''' <summary>
    ''' Returns the control to an inactive state after a failed load. The menus are refreshed and an
    ''' error message is shown, which names the file and says when it is encrypted.
    ''' </summary>
    Public Sub OperazioniDiAnnullamentoCaricamento()

        Attivo = False
        AbilitaMenu()
        AbilitaMenuTabella()

        Dim cript As Boolean = False
        ' Runs the same header check as AbilitaMenu, so the message can tell an encrypted file
        ' apart from an unreadable one.
        If File.Exists(DatabaseFileName) Then
            Dim ByteSrc() As Byte = File.ReadAllBytes(DatabaseFileName)

            'verifico se è un file criptato
            Dim lunHeader As Integer = Len("ENCRYPTED by EFILibCrypt.dll")
            If ByteSrc.Length >= lunHeader Then
                If System.Text.Encoding.ASCII.GetString(ByteSrc, 0, lunHeader) = "ENCRYPTED by EFILibCrypt.dll" Then
                    cript = True
                End If
            End If
        End If

        If cript Then
            MsgBox("Can't load '" & DatabaseFileName & "'" & vbCrLf & vbCrLf & "The file is encrypted.", , "!!")
        Else
            MsgBox("Can't load '" & DatabaseFileName & "'", , "!!")
        End If

        Criptok_Originale = ""
        Criptok_Modificata = ""
        ' Runs after the message, which still needs DatabaseFileName. MyDataSet must exist here,
        ' because AcceptChanges is called on it with no Nothing check. Accepting changes and
        ' resetting OtherChanges leaves no pending edits from the failed load.
        MyDataSet.AcceptChanges()
        OtherChanges = False
        DatabaseFileName = ""
    End Sub

    Private Sub OnClonePopClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClonePOP.Click
        RaiseEvent ClonePOP_event(sender, e, MyIndex)
    End Sub
    Private Sub OnCloneSelectedAreaClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ELVENOXdbPOPCloneSelectedArea.Click
        RaiseEvent CloneSelectedAreaPOP_event(sender, e, MyIndex)
    End Sub
    Private Sub RaiseToolStripGeneraleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip1.ItemClicked
        RaiseEvent Generale_Clickka()
    End Sub
    Private Sub OnConvertDevice412To411Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportDevice4_12ToDevice4_11.Click
        Porta12a11()
    End Sub

    Private Sub OnConvertDevice411To410Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportDevice4_11ToDevice4_10.Click
        Porta11o12a10()
    End Sub


    ''' <summary>
    ''' Conversions from 4.11 and from 4.12 down to 4.10 share one routine, Porta11o12a10.
    ''' </summary>
    Private Sub OnConvertDevice411To410ToolClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportDevice4_12ToDevice4_10.Click
        Porta11o12a10()
    End Sub
    ''' <summary>
    ''' Returns True only when a CalibrationSharedAxes table exists and has rows. With no dataset,
    ''' the initial assignment makes it return False.
    ''' </summary>
    Public Function DatabaseContieneAssiCondivisi() As Boolean
        DatabaseContieneAssiCondivisi = False
        If Not (MyDataSet Is Nothing) Then
            If MyDataSet.Tables.Contains("CalibrationSharedAxes") AndAlso MyDataSet.Tables("CalibrationSharedAxes").Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If

        End If
    End Function
    ''' <summary>
    ''' Looks only at row 0 of CommunicationLineSettings. It returns True if either the Line column
    ''' or the Line_Kernel column, when present, holds exactly "K-LINE".
    ''' </summary>
    Public Function DatabaseContieneRiferimentiALineaK() As Boolean
        If Not (MyDataSet Is Nothing) Then
            If MyDataSet.Tables.Contains("CommunicationLineSettings") AndAlso MyDataSet.Tables("CommunicationLineSettings").Rows.Count > 0 Then
                If MyDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line") AndAlso CStr(MyDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line")) = "K-LINE" Then
                    Return True
                End If
                If MyDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") AndAlso CStr(MyDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line_Kernel")) = "K-LINE" Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

#End Region

End Class
