' A selection dialog. The caller fills the public fields first: the item table with its row filter
' and visible columns, the field table with its columns, and optionally a name to search for. Then
' it shows the form. Load binds the field grid, then the item grid, and fills the field grid's
' Content cells from the item grid's current row. After that, every selection change in the item
' grid repeats this refresh. OK hands back the selected item rows, their count and the first row's
' FactoryName. Cancel and Escape clear those outputs instead.
Option Strict Off
Option Explicit On

Imports CalneZa

Namespace IxdeLio
Public Class FrmListaOggettiDaEreditare

    'Codici restituiti
    Public My_ColumnNamesToShowInTheVariableList(,) As String
    Public My_ColumnNameToSort As String
    ''' <summary>
    ''' Filtering goes through this table's DefaultView. That view is a single object per table, so
    ''' the RowFilter set here stays on it after the form closes.
    ''' </summary>
    Public My_List As DataTable
    Public My_VariableListRowfilter As String

    ''' <summary>
    ''' Output: the item rows chosen with OK. Load and the cancel path set it to Nothing.
    ''' </summary>
    Public My_Record() As DataRow
    Public My_RecordsCount As Integer

    ''' <summary>
    ''' Same layout as My_ColumnNamesToShowInTheVariableList. Names that match no bound column of
    ''' My_FieldList are added to the grid as unbound columns.
    ''' </summary>
    Public My_FieldColumnNamesToShow(,) As String
    Public My_FieldColumnNameToSort As String
    Public My_FieldList As DataTable
    ''' <summary>
    ''' Input: text searched for when the form loads. Output: FactoryName of the first selected row,
    ''' or "" after cancel or when nothing is selected.
    ''' </summary>
    Public My_SourceName As String
    Private IDVariablebindedsource, FieldBindedSource As BindingSource
    ''' <summary>
    ''' Keeps SelectionChanged from calling RefreshCampi while Load is still binding the grids.
    ''' CaricaCampi clears it, and it is set only after the first explicit RefreshCampi.
    ''' </summary>
    Public formcaricato As Boolean 'se il form è visualizzato correttamente, indipendentemente dalla presenza di eventuali campi con tag
    Public Sub New()
        MyBase.New()
        ' Set so that Load runs no initial search unless the caller supplies a name.
        My_SourceName = ""
        'Chiamata richiesta dalla Progettazione Windows Form.
        InitializeComponent()

    End Sub
    Private Sub FrmListaCampiDaEreditare_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Both binding sources are created by CaricaCampi and CaricaValoriEreditari during Load,
        ' so this handler relies on Load having run.
        IDVariablebindedsource.Dispose()
        FieldBindedSource.Dispose()
        MyBase.Dispose()
    End Sub
    Private Sub FrmListaOggettiDaEreditare_KeyDown(eventSender As System.Object, eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        Dim Shift As Integer = eventArgs.KeyData \ &H10000

        ' Escape takes the same exit as Cancel. KeyPreview, set in CaricaValoriEreditari, lets the
        ' form see the key before the focused grid does.
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                'Natural chiusura form
                uscita_frmListaOggettiDaEreditare()

            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Binds the whole field table, unfiltered, to ListaCampiDataGrid and shapes its columns. Among
    ''' these columns, only Inheritable stays editable.
    ''' </summary>
    Sub CaricaCampi()
        Dim i As Integer
        Dim j As Integer
        Dim DV As DataView
        formcaricato = False
        FieldBindedSource = New BindingSource
        DV = My_FieldList.DefaultView
        ' Clears any filter left on the shared DefaultView, so every field row is bound.
        DV.RowFilter = ""
        FieldBindedSource.DataSource = DV
        ListaCampiDataGrid.DataSource = FieldBindedSource


        ' An empty array is resized to one row whose name is Nothing. Nothing compares equal to
        ' "", so the next check fills that name with the first grid column's name.
        If My_FieldColumnNamesToShow.Length = 0 Then
            ReDim My_FieldColumnNamesToShow(0, 1)
        End If

        If My_FieldColumnNamesToShow(0, 0) = "" Then
            My_FieldColumnNamesToShow(0, 0) = ListaCampiDataGrid.Columns(0).Name
        End If
        ' Hides every bound column, then shows and renames the listed ones. For example,
        ' {("Name","Campo")} leaves only the Name column, titled Campo.
        For i = 0 To ListaCampiDataGrid.Columns.Count - 1
            ListaCampiDataGrid.Columns(i).Visible = False
            For j = 0 To UBound(My_FieldColumnNamesToShow)
                If My_FieldColumnNamesToShow(j, 0) = ListaCampiDataGrid.Columns(i).Name Then
                    ListaCampiDataGrid.Columns(i).HeaderText = My_FieldColumnNamesToShow(j, 1)
                    ListaCampiDataGrid.Columns(i).Visible = True
                End If
            Next j
        Next i

        ' RefreshCampi writes Content and Inheritable cells by column name, so a listed name with
        ' no bound column is added here as a visible unbound column.
        For j = 0 To UBound(My_FieldColumnNamesToShow)
            Dim FoundColum As Boolean
            FoundColum = False

            For i = 0 To ListaCampiDataGrid.Columns.Count - 1
                If My_FieldColumnNamesToShow(j, 0) = ListaCampiDataGrid.Columns(i).Name Then
                    FoundColum = True
                    Exit For
                End If
            Next i
            If Not FoundColum Then
                ListaCampiDataGrid.Columns.Add(My_FieldColumnNamesToShow(j, 0), My_FieldColumnNamesToShow(j, 1))
                ListaCampiDataGrid.Columns(ListaCampiDataGrid.Columns.Count - 1).Visible = True
            End If
        Next j

        ' Sorts ascending only when a sort column name is given. The name must match an existing
        ' grid column.
        If My_FieldColumnNameToSort <> "" Then
            ListaCampiDataGrid.Sort(ListaCampiDataGrid.Columns(My_FieldColumnNameToSort), System.ComponentModel.ListSortDirection.Ascending)
        End If

        ' Every column except the last sizes to its content, and the last fills the remaining
        ' width. The last column may be one added by the loop above.
        For i = 0 To ListaCampiDataGrid.Columns.Count - 2
            ListaCampiDataGrid.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next i
        ListaCampiDataGrid.Columns(ListaCampiDataGrid.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ' Inheritable is the only column left editable; it holds the per-field choice the user
        ' makes.
        For i = 0 To ListaCampiDataGrid.Columns.Count - 1
            If ListaCampiDataGrid.Columns(i).Name <> "Inheritable" Then
                ListaCampiDataGrid.Columns(i).ReadOnly = True
            End If
        Next

    End Sub
    ''' <summary>
    ''' Binds the filtered item table to ListaIDVariabiliDataGrid with the same show-and-rename
    ''' scheme as CaricaCampi. Unlike CaricaCampi, it adds no columns, and it leaves no item
    ''' selected as output.
    ''' </summary>
    Sub CaricaValoriEreditari()

        Dim i As Integer
        Dim j As Integer
        Dim DV As DataView

        IDVariablebindedsource = New BindingSource
        DV = My_List.DefaultView
        ' The caller's filter goes on the table's shared DefaultView, so only matching items
        ' appear.
        DV.RowFilter = My_VariableListRowfilter

        IDVariablebindedsource.DataSource = DV
        ListaIDVariabiliDataGrid.DataSource = IDVariablebindedsource

        If My_ColumnNamesToShowInTheVariableList.Length = 0 Then
            ReDim My_ColumnNamesToShowInTheVariableList(0, 1)
        End If

        If My_ColumnNamesToShowInTheVariableList(0, 0) = "" Then
            My_ColumnNamesToShowInTheVariableList(0, 0) = ListaIDVariabiliDataGrid.Columns(0).Name
        End If
        For i = 0 To ListaIDVariabiliDataGrid.Columns.Count - 1
            ListaIDVariabiliDataGrid.Columns(i).Visible = False
            For j = 0 To UBound(My_ColumnNamesToShowInTheVariableList)
                If My_ColumnNamesToShowInTheVariableList(j, 0) = ListaIDVariabiliDataGrid.Columns(i).Name Then
                    ListaIDVariabiliDataGrid.Columns(i).HeaderText = My_ColumnNamesToShowInTheVariableList(j, 1)
                    ListaIDVariabiliDataGrid.Columns(i).Visible = True
                End If
            Next j
        Next i
        If My_ColumnNameToSort <> "" Then
            ListaIDVariabiliDataGrid.Sort(ListaIDVariabiliDataGrid.Columns(My_ColumnNameToSort), System.ComponentModel.ListSortDirection.Ascending)
        End If

        ' Visible columns size to content. The backward loop below then lets the rightmost visible
        ' column fill the spare width.
        For i = 0 To ListaIDVariabiliDataGrid.Columns.Count - 1
            If ListaIDVariabiliDataGrid.Columns(i).Visible Then
                ListaIDVariabiliDataGrid.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            End If
        Next
        For i = ListaIDVariabiliDataGrid.Columns.Count - 1 To 0 Step -1
            If ListaIDVariabiliDataGrid.Columns(i).Visible Then
                ListaIDVariabiliDataGrid.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                Exit For
            End If
        Next
        ' Cleared so that closing the form without OK returns no records.
        My_Record = Nothing
        Me.KeyPreview = True
    End Sub

    Private Sub FrmListaOggettiDaEreditare_FormClosing(eventSender As Object, eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub FrmListaOggettiDaEreditare_KeyPress(eventSender As Object, eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)

        ' Keys.Escape and the Escape character share the code 27, so a key code can be compared
        ' with the character code.
        Select Case KeyAscii
            Case System.Windows.Forms.Keys.Escape
                'Naturale chiusura
                uscita_frmListaOggettiDaEreditare()

            Case Else
        End Select
        ' The character is written back unchanged. A code of 0 marks the key press as handled.
        eventArgs.KeyChar = ChrW(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If

    End Sub
    Private Sub ListaIDVariabiliDataGrid_DoubleClick(sender As Object, e As EventArgs) Handles ListaIDVariabiliDataGrid.DoubleClick

    End Sub
    ''' <summary>
    ''' Cancel path, used by the Cancel button and by Escape. It clears every output before closing,
    ''' so the caller sees nothing selected.
    ''' </summary>
    Sub uscita_frmListaOggettiDaEreditare()
        My_SourceName = ""
        My_Record = Nothing
        My_RecordsCount = 0
        Me.Close()

    End Sub
    ''' <summary>
    ''' If GetRecord throws, the exception is only logged and the form still closes, with the
    ''' outputs as far as GetRecord got.
    ''' </summary>
    Private Sub Comando_Ok_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Comando_Ok.Click
        Try
            GetRecord()
        Catch ex As Exception
            SuperDebugPrint("catch")
        End Try
        Me.Close()
    End Sub
    Private Sub Comanda_annulla_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Comando_annulla.Click
        uscita_frmListaOggettiDaEreditare()
    End Sub
    ''' <summary>
    ''' Copies the underlying DataRow of each selected item-grid row into My_Record, in the order of
    ''' the SelectedRows collection.
    ''' </summary>
    Sub GetRecord()
        Dim r As System.Data.DataRowView
        Dim RegistrazioneCorrente As Windows.Forms.DataGridViewRow
        Dim i As Integer

        My_SourceName = ""
        ' With no selected rows this becomes an empty array. The count is then 0 and My_SourceName
        ' stays "".
        ReDim My_Record(ListaIDVariabiliDataGrid.SelectedRows.Count - 1)
        i = -1
        For Each RegistrazioneCorrente In ListaIDVariabiliDataGrid.SelectedRows
            r = RegistrazioneCorrente.DataBoundItem
            i = i + 1
            My_Record(i) = r.Row
        Next

        My_RecordsCount = ListaIDVariabiliDataGrid.SelectedRows.Count

        If My_RecordsCount > 0 Then
            ' When a row is selected, My_List must have a FactoryName column.
            My_SourceName = My_Record(0).Item("FactoryName")
        End If

    End Sub

    Private Sub ListaIDVariabiliDataGrid_SelectionChanged(sender As Object, e As EventArgs) Handles ListaIDVariabiliDataGrid.SelectionChanged
        If formcaricato Then
            RefreshCampi()
        End If
    End Sub
    ''' <summary>
    ''' Hides or locks special field rows and fixes their Inheritable value, then copies each column
    ''' value of the current item into the Content cell of the field row with the same Name.
    ''' </summary>
    Sub RefreshCampi()
        ' The Name column is hidden, but its cell values are still read below to identify the
        ' rows.
        ListaCampiDataGrid.Columns("Name").Visible = False

        Dim aBindableCurrencyManager As CurrencyManager = CType(Me.BindingContext(ListaCampiDataGrid.DataSource), CurrencyManager)


        ' While binding is active, a DataGridView will not hide the row at the currency manager's
        ' position. Suspending binding lets rows be hidden here, and ResumeBinding at the end
        ' restores it.
        aBindableCurrencyManager.SuspendBinding()


        'ora sul datagrid dei valori ipostatici, rendo invisibili o inmodificabili le variabili che non devono
        'essere ereditate
        Dim i As Integer

        ' TabAdr and Validated are hidden, locked and never inherited. LoggerNBytes, LoggerMaxPer,
        ' CorrectionType and CalibrationTypeID are hidden and locked but always inherited.
        For i = 0 To ListaCampiDataGrid.Rows.Count - 1
            If CType(ListaCampiDataGrid.Rows(i).Cells("Name").Value, String) = "TabAdr" Then
                RendoInvisibileRigaBindata(ListaCampiDataGrid, i)
                ListaCampiDataGrid.Rows(i).ReadOnly = True
                ListaCampiDataGrid.Rows(i).Cells("Inheritable").Value = False
            End If
            If CType(ListaCampiDataGrid.Rows(i).Cells("Name").Value, String) = "Validated" Then
                RendoInvisibileRigaBindata(ListaCampiDataGrid, i)
                ListaCampiDataGrid.Rows(i).ReadOnly = True
                ListaCampiDataGrid.Rows(i).Cells("Inheritable").Value = False
            End If
            If CType(ListaCampiDataGrid.Rows(i).Cells("Name").Value, String) = "LoggerNBytes" Then
                RendoInvisibileRigaBindata(ListaCampiDataGrid, i)
                ListaCampiDataGrid.Rows(i).ReadOnly = True
                ListaCampiDataGrid.Rows(i).Cells("Inheritable").Value = True
            End If
            If CType(ListaCampiDataGrid.Rows(i).Cells("Name").Value, String) = "LoggerMaxPer" Then
                RendoInvisibileRigaBindata(ListaCampiDataGrid, i)
                ListaCampiDataGrid.Rows(i).ReadOnly = True
                ListaCampiDataGrid.Rows(i).Cells("Inheritable").Value = True
            End If
            If CType(ListaCampiDataGrid.Rows(i).Cells("Name").Value, String) = "CorrectionType" Then
                RendoInvisibileRigaBindata(ListaCampiDataGrid, i)
                ListaCampiDataGrid.Rows(i).ReadOnly = True
                ListaCampiDataGrid.Rows(i).Cells("Inheritable").Value = True
            End If
            If CType(ListaCampiDataGrid.Rows(i).Cells("Name").Value, String) = "CalibrationTypeID" Then
                RendoInvisibileRigaBindata(ListaCampiDataGrid, i)
                ListaCampiDataGrid.Rows(i).ReadOnly = True
                ListaCampiDataGrid.Rows(i).Cells("Inheritable").Value = True
            End If
            Dim VARNAMEL As String
            ' Field rows VarNameL0, VarNameL1, and so on hold one entry per language in
            ' LanguageNames. With FilterVarDescLan on and language 1 selected, VarNameL0 and
            ' VarNameL2 are hidden, and VarNameL1 keeps its TranslatedName without ":".
            VARNAMEL = "VarNameL"
            Dim k As Integer
            For k = 0 To UBound(SharedVars.LanguageNames)
                If CType(ListaCampiDataGrid.Rows(i).Cells("Name").Value, String) = VARNAMEL & k.ToString.Trim Then
                    If (k <> SharedVars.extern_Selected_Language) And ECTSystemCoding.FilterVarDescLan Then
                        ListaCampiDataGrid.Rows(i).Visible = False
                    Else
                        ListaCampiDataGrid.Rows(i).Cells("TranslatedName").Value = CType(ListaCampiDataGrid.Rows(i).Cells("TranslatedName").Value, String).Replace(":", "")
                    End If
                End If
            Next
            ' DescL0, DescL1, and so on follow the same language rule as VarNameL.
            VARNAMEL = "DescL"
            For k = 0 To UBound(SharedVars.LanguageNames)
                If CType(ListaCampiDataGrid.Rows(i).Cells("Name").Value, String) = VARNAMEL & k.ToString.Trim Then
                    If (k <> SharedVars.extern_Selected_Language) And ECTSystemCoding.FilterVarDescLan Then
                        ListaCampiDataGrid.Rows(i).Visible = False
                    Else
                        ListaCampiDataGrid.Rows(i).Cells("TranslatedName").Value = CType(ListaCampiDataGrid.Rows(i).Cells("TranslatedName").Value, String).Replace(":", "")
                    End If
                End If
            Next
        Next
        ' The rest runs only when the item grid has a current row. Otherwise the Content cells
        ' keep whatever they last held.
        If Not IDVariablebindedsource.Current Is Nothing Then
            Dim idrow As DataRow = CType(IDVariablebindedsource.Current, DataRowView).Row
            'Tratto caso UseMaxSize
            For i = 0 To ListaCampiDataGrid.Rows.Count - 1
                If CType(ListaCampiDataGrid.Rows(i).Cells("Name").Value, String) = "UseMaxSize" Then
                    Dim NoEle As Boolean = False
                    If idrow.Table.Columns.Contains("IsArray") And idrow.Table.Columns.Contains("UseMaxSize") Then
                        If CBool(idrow.Item("IsArray")) Then
                            NoEle = True
                        End If
                    End If
                    If NoEle = False Then
                        RendoInvisibileRigaBindata(ListaCampiDataGrid, i)
                        ListaCampiDataGrid.Rows(i).ReadOnly = True
                        ListaCampiDataGrid.Rows(i).Cells("Inheritable").Value = False
                    Else
                        RendoVisibileRigaBindata(ListaCampiDataGrid, i)
                        ListaCampiDataGrid.Rows(i).ReadOnly = False
                        ListaCampiDataGrid.Rows(i).Cells("Inheritable").Value = True
                    End If
                    Exit For
                End If
            Next
            Dim colonna As DataColumn
            Dim Riga As DataGridViewRow
            ' Matches each item-table column to the field row whose Name equals the column name.
            ' Field rows with no matching column keep their previous Content.
            For Each colonna In idrow.Table.Columns
                For Each Riga In ListaCampiDataGrid.Rows
                    If CType(Riga.Cells("Name").Value, String) = colonna.ColumnName Then

                        If colonna.ColumnName = "Type" Then
                            ' Type is shown decoded for the Channels and PrimaryChannels tables
                            ' and shown raw for any other table.
                            Dim tablename As String = CType(CType(ListaIDVariabiliDataGrid.DataSource, BindingSource).DataSource, DataView).Table.TableName
                            If tablename = "Channels" Then 'gestione scando a menu dei type di visut e unita
                                Dim [ctype] As Integer = CInt(idrow.Item("Type"))
                                ' The low byte selects the type text and the second byte the
                                ' conversion text. For example, Type 773 (&H0305) gives VU 5 and
                                ' Conv 3, which are looked up as LISTDTYPE5 and LISTCONV3.
                                Dim VU As Integer = [ctype] And &HFF
                                Dim Conv As Integer = ([ctype] \ 256) And &HFF
                                Dim VUStr As String = ""
                                VUStr &= GetLangItem("frmDeviceEditor", "LISTDTYPE" & Trim(Str(VU)))
                                Dim convstr As String
                                Dim yeah As Boolean
                                convstr = GetLangItem("frmDeviceEditor", "LISTCONV" & Trim(Str(Conv)))
                                If yeah Then
                                    VUStr &= " - " & convstr
                                End If
                                Riga.Cells("Content").Value = VUStr
                            ElseIf tablename = "PrimaryChannels" Then
                                Dim CTYLoc As Integer = CType(idrow.Item("Type"), Int32)
                                ' The Type value is padded to two digits to match the ID column,
                                ' so 7 becomes "07". The text then comes from the column named by
                                ' Extern_LinguaSel. When no row matches, Content is left
                                ' unchanged.
                                Dim Rowslist() As DataRow = ListsDataSet.Tables(0).Select("(Type='CalibrationObjectType') AND (ID='" & Trim(Str(CTYLoc)).PadLeft(2, "0") & "')")
                                SuperDebugPrint(Str(Rowslist.Length))
                                If Rowslist.Length > 0 Then
                                    Riga.Cells("Content").Value = Rowslist(0).Item(SharedVars.Extern_LinguaSel)
                                End If


                            Else
                                Riga.Cells("Content").Value = idrow.Item(colonna)
                            End If

                        Else
                            Riga.Cells("Content").Value = idrow.Item(colonna)
                        End If

                        ' Only the first field row with this name receives the value.
                        Exit For
                    End If
                Next
            Next
        End If
        aBindableCurrencyManager.ResumeBinding()

    End Sub

    ''' <summary>
    ''' The call order matters. RefreshCampi reads both grids and binding sources, so it must follow
    ''' CaricaCampi and CaricaValoriEreditari. formcaricato is set only afterwards, so selection
    ''' changes during loading cause no refresh.
    ''' </summary>
    Private Sub FrmListaOggettiDaEreditare_Load(eventSender As Object, eventArgs As System.EventArgs) Handles Me.Load
        AddHandler RICERCATO.Control.PreviewKeyDown, AddressOf SearchText_PreviewKeyDown
        RICERCATO.ToolTipText = SearchToolTipText
        CaricaCampi()
        CaricaValoriEreditari()
        RefreshCampi()
        formcaricato = True
        If My_SourceName <> "" Then
            ' My_SourceName is trimmed and uppercased, and LikeStringWildcardsPlain's result on it
            ' serves as the Like pattern for the search.
            RicercaSecca_Eredita(LikeStringWildcardsPlain(UCase(Trim(My_SourceName))))
        End If
    End Sub
    Private Sub RICERCATO_KeyDown(sender As Object, e As KeyEventArgs) Handles RICERCATO.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter runs the same search as Load, starting after the current row, so pressing
                ' it again moves on to the next match.
                RicercaSecca_Eredita(LikeStringWildcardsPlain(UCase(Trim(RICERCATO.Text))))
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Searches cyclically from the row after the current one to the end, then from row 0 back to
    ''' the current row. For example, with 5 rows and current row 3, it checks 4, 0, 1, 2, 3. It
    ''' compares the uppercased FactoryName, or ID when there is no FactoryName column, against
    ''' Testo with Like.
    ''' </summary>
    Public Sub RicercaSecca_Eredita(Testo As String)
        Dim CorrenteInTab, i As Integer, TrovatoInTab As Integer
        Dim txt As String

        ' With an empty grid there is nothing to search, and the current cell is not touched.
        If ListaIDVariabiliDataGrid.Rows.Count = 0 Then
            Exit Sub
        End If

        If Not ListaIDVariabiliDataGrid.CurrentCell Is Nothing Then
            CorrenteInTab = ListaIDVariabiliDataGrid.CurrentCell.RowIndex
        Else
            CorrenteInTab = 0
        End If

        txt = ""
        If ListaIDVariabiliDataGrid.Columns.Contains("FactoryName") Then
            txt = "FactoryName"
        Else
            txt = "ID"

        End If
        ' -1 means no match. In that case the selection and the field grid stay as they are.
        TrovatoInTab = -1
        For i = CorrenteInTab + 1 To ListaIDVariabiliDataGrid.Rows.Count - 1
            SuperDebugPrint(UCase(ListaIDVariabiliDataGrid.Rows(i).Cells(txt).Value))
            If UCase(ListaIDVariabiliDataGrid.Rows(i).Cells(txt).Value) Like Testo Then
                TrovatoInTab = i
                GoTo fine
            End If
        Next i
        For i = 0 To CorrenteInTab
            SuperDebugPrint(UCase(ListaIDVariabiliDataGrid.Rows(i).Cells(txt).Value))
            If UCase(ListaIDVariabiliDataGrid.Rows(i).Cells(txt).Value) Like Testo Then
                TrovatoInTab = i
                GoTo fine
            End If
        Next i
fine:
        If TrovatoInTab >= 0 Then
            ' Moving the current cell to the match selects that row, and RefreshCampi then shows
            ' its values in the field grid.
            ListaIDVariabiliDataGrid.CurrentCell = ListaIDVariabiliDataGrid.Rows(TrovatoInTab).Cells(ListaIDVariabiliDataGrid.FirstDisplayedScrollingColumnIndex)
            RefreshCampi()
        Else

        End If
    End Sub


    Private Sub ListaCampiDataGrid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles ListaCampiDataGrid.CellContentClick
        ' Clicking a cell's content, such as the Inheritable check box, makes that cell current
        ' and selected.
        ListaCampiDataGrid.CurrentCell = ListaCampiDataGrid.Rows(e.RowIndex).Cells(e.ColumnIndex)
        ListaCampiDataGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
    End Sub

    Private Sub ListaCampiDataGrid_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles ListaCampiDataGrid.CellEnter
    End Sub

    Private Sub ListaCampiDataGrid_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles ListaCampiDataGrid.CurrentCellDirtyStateChanged
        ' Commits each edit at once, so a toggled Inheritable check box updates the bound field
        ' row immediately rather than when the cell loses focus.
        ListaCampiDataGrid.CommitEdit(System.Windows.Forms.DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub ListaCampiDataGrid_SelectionChanged(sender As Object, e As EventArgs) Handles ListaCampiDataGrid.SelectionChanged

    End Sub

    Private Sub RICERCATO_Click(sender As Object, e As EventArgs) Handles RICERCATO.Click
    End Sub

    Private Sub TimerChiusura_Tick(sender As Object, e As EventArgs) Handles TimerChiusura.Tick
        ' Closes the dialog once ClosingApplication is set. Any exception raised while closing is
        ' discarded.
        If ClosingApplication Then
            Try
                Me.Close()
            Catch ex As Exception

            End Try
        End If
    End Sub

End Class
End Namespace
